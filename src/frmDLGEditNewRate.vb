''' <summary>
''' A dialog for editing one contractor's rate row. Assigning the row through myDataRow fills the
''' contractor, code and description labels from frmMain.t's dataset, and sets the spinner from the
''' decrypted Rate. Each of the three buttons writes an encrypted value back into that same row and
''' closes with OK. The value is either the spinner amount, a disqualified sentinel or a no-value
''' sentinel. The row's Version chooses which pair of sentinels is used, so the setter must run
''' before any button is clicked; the constructor ensures this.
''' </summary>
Public Class frmDLGEditNewRate
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The buttons write Rate straight into this row, so the change lands in the caller's table
    ''' with no value handed back.
    ''' </summary>
    Private _DR As DataRow
    ''' <summary>
    ''' Its True default holds only until the myDataRow setter sets it from the row's Version.
    ''' </summary>
    Private IsOLDVersion As Boolean = True

    Public Sub New(ByVal pDR As DataRow, Optional ByVal sInfoForUser As String = "", _
                              Optional ByVal sDialogTitle As String = "")
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        If OnMono Then udRate.Controls(1).BringToFront() ' Mono docks the text under the spinner, as frmDLGPrinterMargins tells
        ' An empty argument leaves the designer's text in place.
        If sInfoForUser <> String.Empty Then
            lblInfo.Text = sInfoForUser
        End If
        If sDialogTitle <> String.Empty Then
            Text = sDialogTitle
        End If
        myDataRow = pDR
    End Sub

    Public Property myDataRow() As DataRow
        Get
            Return _DR
        End Get
        Set(ByVal Value As DataRow)
            _DR = Value
            With frmMain.t
                ' Select returns an array and (0) takes the first match, so a ContID with no
                ' contractor row throws.
                lblContractor.Text = .dsTenSoR.Tables("Contractors").Select("ContID=" & _DR.Item("ContID"))(0).Item("ContName")
                lblCode.Text = _DR.Item("Coding")
                ' The description row must match both the Coding and a Notes value made of the
                ' prefix character followed by this row's Version.
                lblDescription.Text = .dsTenSoR.Tables("TheBigTable").Select("Coding=" & _DR.Item("Coding") & " AND Notes='þ" & _
                       _DR.Item("Version") & "'")(0).Item("Description")

                ' For example, Version 5 gives the old sentinels -999 and -1, while Version 6
                ' gives -214747.99 and -214747.77.
                IsOLDVersion = (_DR.Item("Version") < 6)
                If IsOLDVersion = False Then
                    btnDD.Text = "No Value(not disqualified)"
                End If
                '-1 is no value (but qual),
                '-999/-214747.99 is disqualified
                '-214747.77 is no value (but qual),
                Dim dRate As Double = _
                  If(_DR.Item("Rate") Is DBNull.Value, _
                       If(IsOLDVersion, -999, -214747.99), _
                       CDbl(.Decrypt(_DR.Item("Rate"))))
                ' Exact Double matching works because the buttons store these same constants. A
                ' DBNull Rate falls into the disqualified case for its version.
                Select Case dRate
                    Case -1
                        udRate.Value = 0
                        lblInfo.Text &= vbNewLine & "Previously rated as 'Doesn't Do'"
                    Case -214747.77
                        udRate.Value = 0
                        lblInfo.Text &= vbNewLine & "Previously rated as 'No Value'"
                    Case -999, -214747.99
                        udRate.Value = 0
                        lblInfo.Text &= vbNewLine & "Previously rated as 'Disqualified'"
                    Case Else
                        udRate.Value = CDec(dRate)
                End Select
            End With
        End Set
    End Property

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        ' A spinner value of 0 is stored as a real zero rate, not as a sentinel.
        _DR.Item("Rate") = frmMain.t.Encrypt(CDbl(udRate.Value))
        Me.Close()
    End Sub

    Private Sub btnDQ_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDQ.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        If IsOLDVersion Then
            _DR.Item("Rate") = frmMain.t.Encrypt(-999.0)
        Else
            _DR.Item("Rate") = frmMain.t.Encrypt(-214747.99)
        End If
        Me.Close()
    End Sub

    Private Sub btnDD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDD.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        If IsOLDVersion Then
            _DR.Item("Rate") = frmMain.t.Encrypt(-1.0)
        Else
            _DR.Item("Rate") = frmMain.t.Encrypt(-214747.77)
        End If
        Me.Close()
    End Sub
End Class
