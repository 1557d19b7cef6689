' Lets a user edit the rows of TheBigTable in a parent grid and a child grid once a password panel
' has been passed. On unlock, five tables are merged from frmMain.t's data set into the form's own
' myT.dsTenSoR. The grids then get styles and DataView bindings, and the filter combos are filled.
' Moving to a parent row filters the child view to rows under that row's Coding with the same
' Notes, and sets column defaults so new child rows start under it. Edits raise ListChanged, which
' enables the save menu. Saving first logs code changes into TBTChanges, then merges the tables
' back and updates through frmMain.t, with mSaveFailed reporting the outcome to the menu and
' closing handlers.
Imports System.ComponentModel

Partial Public Class frmSoR
    Inherits System.Windows.Forms.Form

#Region " Member Variables "
    ''' <summary>
    ''' Manager for DataGrid1's current row over myDV. It is assigned in SetBindings, so it holds
    ''' nothing until the password has been accepted.
    ''' </summary>
    Private WithEvents myBMB As BindingManagerBase
    ''' <summary>
    ''' Manager for DataGrid2's current row over myChildDV, also assigned in SetBindings.
    ''' </summary>
    Private WithEvents myChildBMB As BindingManagerBase
    ''' <summary>
    ''' Both views sit on the one TheBigTable, so a column DefaultValue set through this view also
    ''' applies to rows added through myDV.
    ''' </summary>
    Private WithEvents myChildDV As DataView
    ''' <summary>
    ''' Parent view, sorted by Notes then Coding and filtered by the version, coding and parent
    ''' filter strings.
    ''' </summary>
    Private WithEvents myDV As DataView
    ''' <summary>
    ''' Cleared at the start of each Save and set only in its Catch, then read by callers after Save
    ''' returns.
    ''' </summary>
    Private mSaveFailed As Boolean

#End Region

#Region " Form level & Event Handlers "

    ''' <summary>
    ''' Until the password is accepted, only the password panel shows and the schedule menu is
    ''' hidden.
    ''' </summary>
    Private Sub frmSoR_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        pnlMain.Visible = False
        pnlPassword.Visible = True
        mnuScheduleActions.Visible = False
    End Sub

    Private Sub btnPassword_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPassword.Click
        ' Any other text does nothing and shows no message, leaving the password panel in place.
        If txtPassword.Text.Trim = "letmein" Then
            Try
                Me.Cursor = Cursors.WaitCursor
                ' From here on, edits go to myT.dsTenSoR and stay out of frmMain.t until Save
                ' merges them back. If any step throws, the later steps are skipped and the main
                ' panel stays hidden.
                myT.dsTenSoR.Merge(frmMain.t.dsTenSoR.Tables("TheBigTable"))
                myT.dsTenSoR.Merge(frmMain.t.dsTenSoR.Tables("Rates"))
                myT.dsTenSoR.Merge(frmMain.t.dsTenSoR.Tables("TBTChanges"))
                myT.dsTenSoR.Merge(frmMain.t.dsTenSoR.Tables("VersDates"))
                myT.dsTenSoR.Merge(frmMain.t.dsTenSoR.Tables("Mivolin"))

                Show()
                Refresh()
                'Switch the menu items around
                mnusSaveSoRChanges.Visible = True
                ' The save menu shows but stays disabled until a ListChanged handler sees an edit.
                mnusSaveSoRChanges.Enabled = False
                mnuScheduleActions.Visible = True

                ' Each call builds a fresh style, so the two grids do not share style objects.
                LoadUpDGStyles(DataGrid1)
                LoadUpDGStyles(DataGrid2)

                pnlMain.Visible = True
                pnlPassword.Visible = False

                ' SetBindings must come first, because SetCombos writes myDV.RowFilter and the
                ' position moves below need myBMB.
                SetBindings()
                RefreshListOfCalcMethods()
                RefreshListOfApplyTos()
                SetCombos()
                ' Moving away and back raises myBMB.CurrentChanged, which filters the child grid
                ' and sets the new-row defaults for the first row. With a single row the move
                ' clamps and no event fires, so the handler is called directly.
                myBMB.Position += 1
                myBMB.Position -= 1
                If myBMB.Count = 1 Then myBMB_CurrentChanged(myBMB, EventArgs.Empty)

            Catch ex As Exception
                If Debugger.IsAttached Then Debugger.Break()
                GARRADEX.Logging.WriteLog(EventLogEntryType.Error, System.Reflection.MethodInfo.GetCurrentMethod, ex.Message, False)
            End Try

            ' Placed after the Try, so the cursor is reset whether loading succeeded or failed.
            Me.Cursor = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Builds one table style of thirteen columns mapped to TheBigTable; a grid shows only these
    ''' columns, in this order, for any list of that name. Errors are logged, and the grid keeps
    ''' whatever styles it had.
    ''' </summary>
    Private Sub LoadUpDGStyles(ByVal pDG As DataGrid)
        Dim myTableStyleBIGTABLE As New DataGridTableStyle
        Dim myColumn As SoRColourTextBoxColumn

        Try
            'TheBigTable
            myTableStyleBIGTABLE.MappingName = "TheBigTable"
            myColumn = New SoRColourTextBoxColumn(HorizontalAlignment.Left, String.Empty, "Version", "Notes", String.Empty, True, 50)
            myTableStyleBIGTABLE.GridColumnStyles.Add(myColumn)
            myColumn = New SoRColourTextBoxColumn(HorizontalAlignment.Left, String.Empty, "Code", "Coding", String.Empty, False, 70)
            myTableStyleBIGTABLE.GridColumnStyles.Add(myColumn)
            myColumn = New SoRColourTextBoxColumn(HorizontalAlignment.Left, "", "Parent Rate", "CodeParent", "", False, 70)
            myTableStyleBIGTABLE.GridColumnStyles.Add(myColumn)
            myColumn = New SoRColourTextBoxColumn(HorizontalAlignment.Left, "", "Description", "Description", "", False, 300)
            myTableStyleBIGTABLE.GridColumnStyles.Add(myColumn)
            myColumn = New SoRColourTextBoxColumn(HorizontalAlignment.Left, "", "English Desc", "English", "", False, 225)
            myTableStyleBIGTABLE.GridColumnStyles.Add(myColumn)
            myColumn = New SoRColourTextBoxColumn(HorizontalAlignment.Left, "", "Unit", "Unit", "", False, 40)
            myTableStyleBIGTABLE.GridColumnStyles.Add(myColumn)
            myColumn = New SoRColourTextBoxColumn(HorizontalAlignment.Left, "", "Heads", "Heads", "", False, 25)
            myTableStyleBIGTABLE.GridColumnStyles.Add(myColumn)
            myColumn = New SoRColourTextBoxColumn(HorizontalAlignment.Left, "", "Work Type(Mivolin)", "Mivolin", "", False, 25)
            myTableStyleBIGTABLE.GridColumnStyles.Add(myColumn)
            myColumn = New SoRColourTextBoxColumn(HorizontalAlignment.Left, "", "MarkUp", "MarkUp", "", True, 25)
            myTableStyleBIGTABLE.GridColumnStyles.Add(myColumn)
            myColumn = New SoRColourTextBoxColumn(HorizontalAlignment.Left, "", "MarkedUpBy", "MarkedUpBy", "", True, 25)
            myTableStyleBIGTABLE.GridColumnStyles.Add(myColumn)
            myColumn = New SoRColourTextBoxColumn(HorizontalAlignment.Left, "", "CalcMethod", "CalcMethod", "", True, 25)
            myTableStyleBIGTABLE.GridColumnStyles.Add(myColumn)
            myColumn = New SoRColourTextBoxColumn(HorizontalAlignment.Left, "", "ApplyTo", "ApplyTo", "", True, 25)
            myTableStyleBIGTABLE.GridColumnStyles.Add(myColumn)

            myColumn = New SoRColourTextBoxColumn(HorizontalAlignment.Left, "", "GroupAdd", "GroupAdd", "", True, 25)
            myTableStyleBIGTABLE.GridColumnStyles.Add(myColumn)

            ' The style takes effect because the bound DataViews report their table's name,
            ' TheBigTable, as the list name.
            pDG.TableStyles.Add(myTableStyleBIGTABLE)
        Catch ex As Exception
            If Debugger.IsAttached Then Debugger.Break()
            GARRADEX.Logging.WriteLog(EventLogEntryType.Error, System.Reflection.MethodInfo.GetCurrentMethod, ex.Message, False)
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the three filter combos from the live rows, then applies the selected version to
    ''' myDV. Each combo starts with its wildcard entry and then gets each distinct value once, in
    ''' row order.
    ''' </summary>
    Private Sub SetCombos()
        Try
            Dim dr As DataRow

            'Clear controls out
            cboVersions.Items.Clear()
            cboCoding.Items.Clear()
            cboParent.Items.Clear()

            'Add in the "All" (being the * character)
            cboVersions.Items.Add("*")

            'Add in the "all >-1's"
            cboCoding.Items.Add("> -1")
            cboParent.Items.Add("> -1")

            For Each dr In myT.dsTenSoR.Tables("TheBigTable").Rows
                ' Deleted rows are skipped because their current values cannot be read. A Notes
                ' value of DBNull makes CStr throw, which leaves the combos only partly filled.
                If dr.RowState <> DataRowState.Deleted And dr.RowState <> DataRowState.Detached Then
                    If Not cboVersions.Items.Contains(ConvertNotesToVersDesc(CStr(dr("Notes")))) Then cboVersions.Items.Add(ConvertNotesToVersDesc(CStr(dr("Notes"))))
                    If Not cboCoding.Items.Contains(dr("Coding")) Then cboCoding.Items.Add(dr("Coding"))
                    If Not cboParent.Items.Contains(dr("CodeParent")) Then cboParent.Items.Add(dr("CodeParent"))
                End If
            Next

            ' Coding and Parent start on their "> -1" entry. Versions start on the last item,
            ' which is the last new version met in row order, or "*" when the table has no rows.
            cboCoding.SelectedIndex = 0
            cboParent.SelectedIndex = 0
            cboVersions.SelectedIndex = cboVersions.Items.Count - 1

            ' sFiltC and sFiltP are used as they stand, so each must already hold a complete
            ' filter expression or RowFilter throws.
            sFiltV = "Notes LIKE '" + ConvertVersDescToNotes(cboVersions.SelectedItem.ToString) + "'"
            myDV.RowFilter = sFiltV + " AND " + sFiltC + " AND " + sFiltP
        Catch ex As Exception
            If Debugger.IsAttached Then Debugger.Break()
            GARRADEX.Logging.WriteLog(EventLogEntryType.Error, System.Reflection.MethodInfo.GetCurrentMethod, ex.Message, False)
        End Try
    End Sub
    ''' <summary>
    ''' Creates the parent and child views and binds the grids to them. The child view starts
    ''' unfiltered until a parent row becomes current.
    ''' </summary>
    Private Sub SetBindings()
        Try
            myDV = GetCurrentDV()
            myChildDV = New DataView(myT.dsTenSoR.Tables("TheBigTable"), "", "Notes,Coding", Data.DataViewRowState.CurrentRows)

            DataGrid1.SetDataBinding(myDV, "")
            DataGrid2.SetDataBinding(myChildDV, "")
            ' Same source and empty member as the grid bindings, taken from the grids' own binding
            ' context (on Mono the SplitContainer holding them has its own), so these managers
            ' follow the grids' current rows.
            myBMB = DataGrid1.BindingContext(myDV, "")
            ' Assigning WithEvents fields moves the Handles clauses onto these new managers, so a
            ' rebinding rewires the handlers.
            myChildBMB = DataGrid2.BindingContext(myChildDV, "")
        Catch ex As Exception
            If Debugger.IsAttached Then Debugger.Break()
            GARRADEX.Logging.WriteLog(EventLogEntryType.Error, System.Reflection.MethodInfo.GetCurrentMethod, ex.Message, False)
        End Try
    End Sub
    ''' <summary>
    ''' Returns a new parent view on TheBigTable with current rows only, new rows allowed and the
    ''' three filter parts joined by AND. An empty part would leave a dangling AND and make
    ''' RowFilter throw.
    ''' </summary>
    Private Function GetCurrentDV() As DataView
        Dim dv As New DataView(myT.dsTenSoR.Tables("TheBigTable"), "", "Notes,Coding", Data.DataViewRowState.CurrentRows)

        dv.AllowNew = True
        dv.RowFilter = sFiltV + " AND " + sFiltC + " AND " + sFiltP
        Return dv
    End Function

    ''' <summary>
    ''' TrickleChanges runs first so its change-log rows join the merge. The menu stays enabled
    ''' after a failed save so the user can try again, and is disabled after a successful one.
    ''' </summary>
    Private Sub mnusSaveSoRChanges_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnusSaveSoRChanges.Click
        TrickleChanges()
        Save()
        mnusSaveSoRChanges.Enabled = mSaveFailed
    End Sub

    ''' <summary>
    ''' Skipped entirely when ForceClose is set. Pending grid edits are committed before the change
    ''' tests so those tests see them. An exception here is logged and the form still closes,
    ''' because e.Cancel stays unset.
    ''' </summary>
    Private Sub frmSoR_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        If myT.dsTenSoR.Tables("TheBigTable") IsNot Nothing Then
            GARRADEX.Logging.WriteLog(EventLogEntryType.Information, System.Reflection.MethodInfo.GetCurrentMethod, "frmSoR_Closing:ForceClose=" & ForceClose.ToString, True)

            If Not ForceClose Then
                Try
                    myChildBMB.EndCurrentEdit()
                    myBMB.EndCurrentEdit()

                    ' Only these three tables trigger the prompt; changes held only in TBTChanges
                    ' or Mivolin do not, though Save merges them.
                    If myT.dsTenSoR.Tables("TheBigTable").Select("", "", DataViewRowState.Added).GetLength(0) > 0 Or _
                    myT.dsTenSoR.Tables("TheBigTable").Select("", "", DataViewRowState.ModifiedCurrent).GetLength(0) > 0 Or _
                    myT.dsTenSoR.Tables("TheBigTable").Select("", "", DataViewRowState.Deleted).GetLength(0) > 0 Or _
                    myT.dsTenSoR.Tables("VersDates").Select("", "", DataViewRowState.ModifiedCurrent).GetLength(0) > 0 Or _
                    myT.dsTenSoR.Tables("VersDates").Select("", "", DataViewRowState.Added).GetLength(0) > 0 Or _
                    myT.dsTenSoR.Tables("VersDates").Select("", "", DataViewRowState.Deleted).GetLength(0) > 0 Or _
                    myT.dsTenSoR.Tables("Rates").Select("", "", DataViewRowState.ModifiedCurrent).GetLength(0) > 0 Or _
                    myT.dsTenSoR.Tables("Rates").Select("", "", DataViewRowState.Added).GetLength(0) > 0 Or _
                    myT.dsTenSoR.Tables("Rates").Select("", "", DataViewRowState.Deleted).GetLength(0) > 0 Then
                        Select Case MessageBox.Show("Do you want to save the changes that you have made?", "TenSoR - Save Changes", MessageBoxButtons.YesNoCancel)
                            Case System.Windows.Forms.DialogResult.No
                                'Do Nothing
                            Case System.Windows.Forms.DialogResult.Yes
                                ' Runs before Save so the change-log rows are already in
                                ' TBTChanges when it is merged. The menu save path calls it the
                                ' same way.
                                TrickleChanges()
                                Me.Cursor = Cursors.WaitCursor
                                Save()
                                Me.Cursor = Cursors.Default
                                ' A failed save keeps the form open so the changes are not lost.
                                If mSaveFailed Then e.Cancel = True
                            Case System.Windows.Forms.DialogResult.Cancel
                                e.Cancel = True
                        End Select
                    End If

                Catch ex As Exception
                    If Debugger.IsAttached Then Debugger.Break()
                    GARRADEX.Logging.WriteLog(EventLogEntryType.Error, System.Reflection.MethodInfo.GetCurrentMethod, ex.Message, False)
                End Try
            End If
        End If


    End Sub

    ''' <summary>
    ''' Goes through Close, so the save prompt in frmSoR_Closing still runs.
    ''' </summary>
    Private Sub MenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem1.Click
        Me.Close()
    End Sub

#End Region

#Region " Saving code "

    ''' <summary>
    ''' Errors are logged and not rethrown; mSaveFailed tells callers that the save failed.
    ''' </summary>
    Public Sub Save()
        ' Reset first so a value left over from an earlier failed save is not reported again.
        mSaveFailed = False
        Try
            ' Every table is merged before the single Update. If Update throws, AcceptChanges is
            ' skipped, so the local rows keep their row states and a retry merges them again.
            frmMain.t.dsTenSoR.Merge(myT.dsTenSoR.Tables("TheBigTable"))
            frmMain.t.dsTenSoR.Merge(myT.dsTenSoR.Tables("Rates"))
            frmMain.t.dsTenSoR.Merge(myT.dsTenSoR.Tables("TBTChanges"))
            frmMain.t.dsTenSoR.Merge(myT.dsTenSoR.Tables("VersDates"))
            frmMain.t.dsTenSoR.Merge(myT.dsTenSoR.Tables("Mivolin"))
            frmMain.t.Update()
            ' The form's copy is saved too, so the next merge finds each row by its saved key.
            myT.dsTenSoR.AcceptChanges()

            ' Runs only after Update and AcceptChanges have both succeeded.
            frmMain.t.ResetVersionNumber(Now)
        Catch ex As Exception
            mSaveFailed = True
            If Debugger.IsAttached Then Debugger.Break()
            GARRADEX.Logging.WriteLog(EventLogEntryType.Error, System.Reflection.MethodInfo.GetCurrentMethod, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Adds one TBTChanges row for each modified TheBigTable row whose Coding differs between its
    ''' original and current versions. For example, a row recoded from 1200 to 1210 gives CodeFrom
    ''' 1200 and CodeTo 1210, along with its old and new Description. Rows that are only added or
    ''' deleted, or whose other columns alone changed, log nothing.
    ''' </summary>
    Public Sub TrickleChanges()
        Try

            Dim drr As DataRow()
            Dim drInserting As DataRow
            Dim i As Integer
            Dim CodeHasChanged As Boolean

            'check your TB for modified rows
            drr = myT.dsTenSoR.Tables("TheBigTable").Select("", "", DataViewRowState.ModifiedCurrent)
            If drr.GetLength(0) > 0 Then

                ' The first pass only decides whether the second pass runs, and the second pass
                ' repeats the same test row by row.
                CodeHasChanged = False
                For i = 0 To drr.GetLength(0) - 1
                    If drr(i)("Coding", DataRowVersion.Original) <> drr(i)("Coding", DataRowVersion.Current) Then
                        CodeHasChanged = True
                    End If
                Next


                If CodeHasChanged Then

                    For i = 0 To drr.GetLength(0) - 1

                        If drr(i)("Coding", DataRowVersion.Original) <> drr(i)("Coding", DataRowVersion.Current) Then
                            'Build up a TBTCHANGE record
                            drInserting = myT.dsTenSoR.Tables("TBTChanges").NewRow
                            With drInserting
                                ' Year-first text, so sorting the text also sorts the entries by
                                ' time.
                                .Item("DD") = Now.ToString("yyyy/MM/dd HH:mm:ss")           'NOT Change Version
                                .Item("CodeFrom") = drr(i)("Coding", DataRowVersion.Original)
                                .Item("CodeTo") = drr(i)("Coding", DataRowVersion.Current)
                                .Item("DescFrom") = drr(i)("Description", DataRowVersion.Original)
                                .Item("DescTo") = drr(i)("Description", DataRowVersion.Current)
                                myT.dsTenSoR.Tables("TBTChanges").Rows.Add(drInserting)
                            End With
                        End If

                    Next

                End If

            End If

        Catch ex As Exception
            If Debugger.IsAttached Then Debugger.Break()
            GARRADEX.Logging.WriteLog(EventLogEntryType.Error, System.Reflection.MethodInfo.GetCurrentMethod, ex.Message, False)
        End Try
    End Sub

#End Region

#Region " Data binding events "

    Private Sub myChildBMB_CurrentChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles myChildBMB.CurrentChanged
        ' A CurrentRowIndex of -1 means the child grid has no current row, for example when the
        ' view is empty.
        If DataGrid2.CurrentRowIndex > -1 Then
            ShowMarkUp(DataGrid2)
        End If
    End Sub

    ' On Mono the manager raises CurrentChanged before the PositionChanged that moves the grid, so
    ' this also runs on PositionChanged, when the grid's current row is the manager's.
    Private Sub myBMB_CurrentChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles myBMB.CurrentChanged, myBMB.PositionChanged
        ' Filters the child view to the current parent's children and primes the table's defaults
        ' so a row added in either grid starts as such a child.
        Dim dv As DataView
        Try
            dv = myChildDV

            If DataGrid1.CurrentRowIndex > -1 Then
                ' Coding is inserted unquoted and compared as a number, while apostrophes in Notes
                ' are doubled for the quoted literal. For example, Coding 1200 with Notes V1 gives
                ' CodeParent = 1200 AND Notes = 'V1'.
                dv.RowFilter = "CodeParent = " & myDV(DataGrid1.CurrentRowIndex).Item("Coding") & " AND Notes = '" & myDV(DataGrid1.CurrentRowIndex).Item("Notes").ToString.Replace("'", "''") & "'"
                DataGrid2.CaptionText = "ChildRows of " & myDV(DataGrid1.CurrentRowIndex).Item("Coding") & " - " & myDV(DataGrid1.CurrentRowIndex).Item("Description")

                dv.Table.Columns("Notes").DefaultValue = myDV(DataGrid1.CurrentRowIndex).Item("Notes")
                dv.Table.Columns("CodeParent").DefaultValue = myDV(DataGrid1.CurrentRowIndex).Item("Coding")
                ' The new code is derived from the parent's Coding. ItemAdded recomputes it, so
                ' each following new row gets a fresh value.
                dv.Table.Columns("Coding").DefaultValue = SetNewRate(CDbl(myDV(DataGrid1.CurrentRowIndex).Item("Coding")))

                ' This time is fixed when the parent row changes. The child ItemAdded handler
                ' refreshes it, but the parent handler does not.
                dv.Table.Columns("rcdCreationDate").DefaultValue = System.DateTime.Now

                ' The child gets the next heading level (S to H, H to SH, SH to RH, RH to none).
                ' Any other value gives no heading level.
                Select Case myDV(DataGrid1.CurrentRowIndex).Item("Heads").ToString
                    Case "S"
                        dv.Table.Columns("Heads").DefaultValue = "H"
                    Case "H"
                        dv.Table.Columns("Heads").DefaultValue = "SH"
                    Case "SH"
                        dv.Table.Columns("Heads").DefaultValue = "RH"
                    Case "RH"
                        dv.Table.Columns("Heads").DefaultValue = ""
                    Case Else
                        dv.Table.Columns("Heads").DefaultValue = ""
                End Select

                ' Fixed starting values for every new row of the table, whichever grid adds it.
                dv.Table.Columns("MarkedUpBy").DefaultValue = "1>"
                dv.Table.Columns("CalcMethod").DefaultValue = "A"

            Else
                ' With no current parent row, the child grid shows every current row of the table.
                dv.RowFilter = String.Empty
            End If
            dv = Nothing
            ' Runs in both branches, so the parent grid's mark-up display follows each move.
            ShowMarkUp(DataGrid1)

        Catch ex As Exception
            If Debugger.IsAttached Then Debugger.Break()
            GARRADEX.Logging.WriteLog(EventLogEntryType.Error, System.Reflection.MethodInfo.GetCurrentMethod, ex.Message, False)
        End Try

    End Sub


    ''' <summary>
    ''' Re-primes the Coding and creation-time defaults after each child insert and enables saving
    ''' on an add, change or delete. Other change types such as resets leave the menu alone.
    ''' </summary>
    Private Sub myChildDV_ListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs) Handles myChildDV.ListChanged
        Try
            Select Case e.ListChangedType
                Case ListChangedType.ItemAdded
                    myChildDV.Table.Columns("Coding").DefaultValue = SetNewRate(CDbl(myChildDV.Table.Columns("CodeParent").DefaultValue))

                    myChildDV.Table.Columns("rcdCreationDate").DefaultValue = System.DateTime.Now

                    Console.WriteLine("myChildDV.ItemAdded")
                    ' The menu is touched only while the form is not being disposed, since
                    ' ListChanged can fire while it is torn down.
                    If Not Me.Disposing AndAlso Not Me.IsDisposed Then mnusSaveSoRChanges.Enabled = True
                Case ListChangedType.ItemChanged
                    Console.WriteLine("myChildDV.ItemChanged")
                    If Not Me.Disposing AndAlso Not Me.IsDisposed Then mnusSaveSoRChanges.Enabled = True
                Case ListChangedType.ItemDeleted
                    Console.WriteLine("myChildDV.ItemDeleted")
                    If Not Me.Disposing AndAlso Not Me.IsDisposed Then mnusSaveSoRChanges.Enabled = True
            End Select

        Catch ex As Exception
            If Debugger.IsAttached Then Debugger.Break()
            GARRADEX.Logging.WriteLog(EventLogEntryType.Error, System.Reflection.MethodInfo.GetCurrentMethod, ex.Message, False)
        End Try
        ' Outside the Try, so it runs after every change type, including when the handler has
        ' failed.
        DO_InfoOnRows()
    End Sub

    ''' <summary>
    ''' Works like the child handler, except that it does not refresh rcdCreationDate. It also
    ''' rebuilds the mark-up list after every change.
    ''' </summary>
    Private Sub myDV_ListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs) Handles myDV.ListChanged
        Try
            Select Case e.ListChangedType
                Case ListChangedType.ItemAdded
                    myDV.Table.Columns("Coding").DefaultValue = SetNewRate(CDbl(myDV.Table.Columns("CodeParent").DefaultValue))
                    Console.WriteLine("myDV.ItemAdded")
                    If Not Me.Disposing AndAlso Not Me.IsDisposed Then mnusSaveSoRChanges.Enabled = True
                Case ListChangedType.ItemChanged
                    Console.WriteLine("myDV.ItemChanged")
                    If Not Me.Disposing AndAlso Not Me.IsDisposed Then mnusSaveSoRChanges.Enabled = True
                Case ListChangedType.ItemDeleted
                    Console.WriteLine("myDV.ItemDeleted")
                    If Not Me.Disposing AndAlso Not Me.IsDisposed Then mnusSaveSoRChanges.Enabled = True
            End Select

        Catch ex As Exception
            If Debugger.IsAttached Then Debugger.Break()
            GARRADEX.Logging.WriteLog(EventLogEntryType.Error, System.Reflection.MethodInfo.GetCurrentMethod, ex.Message, False)
        End Try
        RefreshListOfMarkUps()
        DO_InfoOnRows()
    End Sub

    ''' <summary>
    ''' Rebuilds the mark-up combo while SuspendDVRefresh is off. The combo gets two fixed entries,
    ''' then one entry for each distinct non-empty MarkUp in the selected version, each entry
    ''' listing the codes that carry that MarkUp. For example, MarkUp 5 on codes 1200 and 1210 gives
    ''' "5 - 1200,1210".
    ''' </summary>
    Friend Sub RefreshListOfMarkUps()
        Dim dt As DataTable
        Dim dr As DataRow
        Dim drSrc As DataRow
        Dim sDefault, sSrcNotes As String
        Dim coll As ComboBox.ObjectCollection

        Try
            If Not SuspendDVRefresh Then
                ' With Sorted on, the entries are ordered by their text rather than by the order
                ' they are added.
                cboMarkUps_MarkUpGroup.Sorted = True
                coll = cboMarkUps_MarkUpGroup.Items
                coll.Clear()

                coll.Add(" Not a Mark Up item")
                coll.Add("Make into New Mark Up item")

                With myT.dsTenSoR.Tables("TheBigTable").DefaultView
                    ' This clears any filter on the table's shared DefaultView, so ToTable sees
                    ' every current row, and the cleared filter stays cleared for any other user
                    ' of that view.
                    .RowFilter = String.Empty
                    ' Distinct on Notes and MarkUp together, so each mark-up value appears once
                    ' per version.
                    dt = .ToTable(True, "Notes", "MarkUp")
                End With


                sSrcNotes = ConvertVersDescToNotes(CStr(cboVersions.SelectedItem))
                For Each dr In dt.Rows
                    If dr("Notes") = sSrcNotes Then
                        If dr("MarkUp").ToString <> String.Empty Then
                            sDefault = CStr(dr("MarkUp") & " - ")
                            ' This search covers the whole table rather than the selected version
                            ' only, so codes from other versions with the same MarkUp value are
                            ' listed too.
                            For Each drSrc In myT.dsTenSoR.Tables("TheBigTable").Select("MarkUp=" & dr("MarkUp"))
                                ' The test matches whole codes in the list, so a code already in
                                ' the entry is not added again.
                                If Not (sDefault.Contains(" - " & drSrc.Item("Coding") & ",") OrElse sDefault.Contains("," & drSrc.Item("Coding") & ",")) Then
                                    sDefault = sDefault & drSrc.Item("Coding") & ","
                                End If
                            Next
                            ' Drops the trailing comma that follows the last code.
                            coll.Add(sDefault.TrimEnd(","c))
                        End If
                    End If
                Next
                coll = Nothing
            End If
        Catch ex As Exception
            If Debugger.IsAttached Then Debugger.Break()
            GARRADEX.Logging.WriteLog(EventLogEntryType.Error, System.Reflection.MethodInfo.GetCurrentMethod, ex.Message, False)
        End Try
    End Sub


#End Region

End Class
