''' <summary>
''' Shown while frmMain loads: it shows frmMain.sSplashText and closes itself once the loader
''' thread has finished.
''' </summary>
Public Class frmSplash
    Inherits Form

    ''' <summary>
    ''' tmrPoll is a Windows Forms timer, so each tick runs on the UI thread and can update the
    ''' label and close this form without marshalling.
    ''' </summary>
    Private ReadOnly lblText As New Label
    Private WithEvents tmrPoll As New Timer

    Public Sub New()
        FormBorderStyle = FormBorderStyle.None
        StartPosition = FormStartPosition.CenterScreen
        ShowInTaskbar = False
        TopMost = True
        Size = New Size(360, 90)
        BackColor = Color.White
        lblText.Dock = DockStyle.Fill
        lblText.TextAlign = ContentAlignment.MiddleCenter
        lblText.Text = "TenSoR" & vbCrLf & "Loading..."
        Controls.Add(lblText)
        tmrPoll.Interval = 200
        tmrPoll.Start()
    End Sub

    Private Sub tmrPoll_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrPoll.Tick
        lblText.Text = "TenSoR" & vbCrLf & frmMain.sSplashText
        ' While frmMain.Thr is still Nothing the splash stays up, so it closes only after the
        ' loader thread has been started and has then ended.
        If frmMain.Thr IsNot Nothing AndAlso Not frmMain.Thr.IsAlive Then
            tmrPoll.Stop()
            Hide()
            Close()
        End If
    End Sub
End Class
