''' <summary>
''' Asks for a product code. OK takes it only when ProdCode reads from it an expiry date that has not
''' passed; the caller saves PCode.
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
        ' ProdCode reports a code it cannot read, and gives it a date that has passed.
        If pc.PCode = String.Empty OrElse pc.ExpiryDate <= Now Then Exit Sub
        PCode = pc
        DialogResult = DialogResult.OK
    End Sub
End Class
