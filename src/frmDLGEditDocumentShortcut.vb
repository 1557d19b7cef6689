Option Explicit On
Option Strict On

Imports System.IO
Imports System.Data

Public Class frmDLGEditDocumentShortcut

    Private Sub frmDLGEditDocumentShortcut_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '' We are going to open the Documents and reset the rowfilter, just in case
        dgvDocumentShortcuts.DataSource = frmMain.t.dsTenSoR.Tables("Documents").DefaultView
        ' DefaultView is one shared view per table, so clearing its filter here also shows every
        ' row to anything else bound to it.
        CType(dgvDocumentShortcuts.DataSource, DataView).RowFilter = String.Empty
        ' Mono's grid commits the view's pending new row before it has a label, and then loses its
        ' place in the rows, so there the new row is a real row with an empty label.
        If OnMono Then
            dgvDocumentShortcuts.AllowUserToAddRows = False
            AddEmptyRow()
        End If
    End Sub

    ''' <summary>On Mono (see Load) the row that has no label yet: one while the dialog is open, none once it closes.</summary>
    Private Sub AddEmptyRow()
        With frmMain.t.dsTenSoR.Tables("Documents")
            If .Select("DocLabel = ''").Length = 0 Then .Rows.Add(String.Empty)
        End With
    End Sub

    Private Sub dgvDocumentShortcuts_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvDocumentShortcuts.CellEndEdit
        If OnMono Then AddEmptyRow()
    End Sub

    Private Sub frmDLGEditDocumentShortcut_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        If Not OnMono Then Exit Sub
        For Each dr As DataRow In frmMain.t.dsTenSoR.Tables("Documents").Select("DocLabel = ''")
            dr.Delete()
        Next
    End Sub

    ''' <summary>
    ''' The button's DialogResult closes the form after this runs. RejectChanges undoes every
    ''' pending change on the table, including any made before this dialog opened.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        '' Reject the changes in the datatable, so they are not recorded later.
        frmMain.t.dsTenSoR.Tables("Documents").RejectChanges()
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click

    End Sub

    ''' <summary>
    ''' These column names must exist in the Documents table, or the lookup returns Nothing and this
    ''' throws.
    ''' </summary>
    Private Sub dgvDocumentShortcuts_DataBindingComplete(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewBindingCompleteEventArgs) Handles dgvDocumentShortcuts.DataBindingComplete
        dgvDocumentShortcuts.Columns("DocLabel").HeaderText = "Label for Menu"
        dgvDocumentShortcuts.Columns("DocPath").HeaderText = "Path to be Opened"
        dgvDocumentShortcuts.Columns("DocIconName").Visible = False
    End Sub

    Private Sub cmsDocumentsPath_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmsDocumentsPath.Opening
        '' Only allow the Set Path command if there is a row or a single cell selected.
        SetPathForThisRowToolStripMenuItem.Enabled = dgvDocumentShortcuts.SelectedRows.Count = 1 Or dgvDocumentShortcuts.SelectedCells.Count = 1
    End Sub

    Private Sub SetPathForThisRowToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SetPathForThisRowToolStripMenuItem.Click
        ' Mono's grid begins an edit on the right-click that opens this menu, and ending it later would
        ' write the cell's old text over the path chosen here.
        dgvDocumentShortcuts.EndEdit()
        Dim Path As New FolderBrowserDialog

        Path.RootFolder = Environment.SpecialFolder.Desktop
        Path.Description = "Select the path that you would like the link to open."

        ' A selected row wins over a single cell. The write below checks in the same order, so it
        ' updates the row it read from.
        If dgvDocumentShortcuts.SelectedRows.Count = 1 Then
            Path.SelectedPath = Convert.ToString(dgvDocumentShortcuts.SelectedRows(0).Cells("DocPath").Value)
        ElseIf dgvDocumentShortcuts.SelectedCells.Count = 1 Then
            Path.SelectedPath = Convert.ToString(dgvDocumentShortcuts.SelectedCells(0).OwningRow.Cells("DocPath").Value)
        End If

        If Path.SelectedPath = String.Empty Then
            Path.SelectedPath = Environment.GetFolderPath(Path.RootFolder)
        End If

        If Path.ShowDialog = DialogResult.OK Then
            If dgvDocumentShortcuts.SelectedRows.Count = 1 Then
                dgvDocumentShortcuts.SelectedRows(0).Cells("DocPath").Value = Path.SelectedPath
            ElseIf dgvDocumentShortcuts.SelectedCells.Count = 1 Then
                dgvDocumentShortcuts.SelectedCells(0).OwningRow.Cells("DocPath").Value = Path.SelectedPath
            End If
        End If
        Path = Nothing
    End Sub

End Class
