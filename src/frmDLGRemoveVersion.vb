' Lists the given version strings in a combo box and exposes the one the user picks as
' VersionToRemove.
Option Explicit On 
Public Class frmDLGRemoveVersion
    Public VersionToRemove As String

    Private Sub New()
        Call InitializeComponent()
    End Sub

    Public Sub New(ByVal pListOfVersions() As String)

        ' Chains to the private constructor so the controls exist before the list is filled.
        Me.New()
        cboPrevVersions.Items.Clear()
        For Each item As String In pListOfVersions
            cboPrevVersions.Items.Add(item)
        Next
    End Sub

    Private Sub cboPrevVersions_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboPrevVersions.SelectedIndexChanged
        ' Selecting an item enables OK; until then VersionToRemove stays Nothing.
        btnOK.Enabled = True
        VersionToRemove = cboPrevVersions.SelectedItem
    End Sub
End Class
