''' <summary>
''' Asks for a product code. OK takes it only when ProdCode can read an expiry date from it that has
''' not passed; the caller saves PCode.
''' </summary>
Public Class frmEnterProdCode
    Inherits Form

    Public PCode As New ProdCode
    Friend WithEvents txtCode As New TextBox
    Friend WithEvents btnOK As New Button
    Friend WithEvents btnCancel As New Button

    Public Sub New()
        Text = "TenSoR - Enter Product Code"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(340, 80)
        txtCode.SetBounds(12, 12, 316, 20)
        btnOK.SetBounds(172, 44, 75, 24)
        btnOK.Text = "OK"
        btnCancel.SetBounds(253, 44, 75, 24)
        btnCancel.Text = "Cancel"
        btnCancel.DialogResult = DialogResult.Cancel
        Controls.AddRange(New Control() {txtCode, btnOK, btnCancel})
        AcceptButton = btnOK
        CancelButton = btnCancel
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        Dim pc As New ProdCode
        pc.PCode = txtCode.Text.Trim
        Dim dExpiry As DateTime
        Try
            dExpiry = pc.ExpiryDate
        Catch ex As Exception
            MessageBox.Show("That product code is not valid. Please check it and try again.", Text, MessageBoxButtons.OK)
            Exit Sub
        End Try
        If pc.PCode = String.Empty OrElse dExpiry <= Now Then
            MessageBox.Show("That product code has expired. Please contact GARRADEX Ltd for a new activation code.", Text, MessageBoxButtons.OK)
            Exit Sub
        End If
        PCode = pc
        DialogResult = DialogResult.OK
    End Sub
End Class
