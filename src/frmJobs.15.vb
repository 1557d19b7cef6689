' Links a tree of rate codes (TreeView1), a tree of sites and subsites (tvSites) and a job sheet
' grid that reads the JobSheet table of myTenSorJobs.dsTenSoR through myBMB and the view dv. A
' code typed as "number : text" is located in the code tree and passed to AddCodeToJobsheet, which
' adds it and its parents under the selected subsite and then reselects the new row in the user's
' own sort order. The site menus create, reuse or delete rows in the Sites, SubSites and JobSheet
' tables and rebuild the sites tree through LoadUpSitesTree. The tidy command scans the job sheet
' in two passes: the first flags rows and asks for confirmation, the second deletes them. Several
' branches depend on myTenSorJobs.iCurrJobVersion, with thresholds at 13 and 15, and most edits
' enable the save menu item.
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports System.Linq

Partial Public Class frmJobs
    Inherits System.Windows.Forms.Form
#Region " Windows Form Designer generated code "

#End Region
#Region " Declarations "
#End Region

    ''' <summary>
    ''' Runs each time the grid's current cell moves. The Quantity column is editable only when the
    ''' current row's Item starts with "RATE-" or "RATERG"; every other row makes it read-only. The
    ''' format is "f4" while the Quantity cell itself is current, so 1234.5 shows as 1234.5000
    ''' without group separators for editing, and "n4" otherwise, which shows 1,234.5000.
    ''' </summary>
    Public Overridable Sub dgJobSheet_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgJobSheet.CurrentCellChanged
        ' Relies on myBMB having a current row; drv is read before any position change below.
        Dim drv As DataRowView = myBMB.Current
        With dgJobSheet.TableStyles.Item("JobSheet")
            Dim sQuantity As String = "Quantity"
            .GridColumnStyles.Item(sQuantity).ReadOnly = Not (drv.Item("Item").ToString.StartsWith("RATE-") Or drv.Item("Item").ToString.StartsWith("RATERG"))
            If .GridColumnStyles(dgJobSheet.CurrentCell.ColumnNumber).HeaderText = sQuantity Then
                ' Adding Count before taking the modulus folds a position just outside the list
                ' back inside it: with 5 rows, a position of -1 becomes (−1+5) Mod 5 = 4, and a
                ' position of 5 becomes 0.
                myBMB.Position = (myBMB.Position + myBMB.Count) Mod myBMB.Count ' this should ALWAYS keep us in the list!
                CType(.GridColumnStyles(sQuantity), RateColourTextBoxColumn).Format = "f4"
            Else
                CType(.GridColumnStyles(sQuantity), RateColourTextBoxColumn).Format = "n4"
            End If
        End With
    End Sub

#Region "Treeview functions"

    ''' <summary>
    ''' A null node or an empty subsite ID makes this a no-op. vParams holds the key (subsite ID,
    ''' node tag) in the same order as the temporary sort "SSiteID, Code", because dv.Find matches
    ''' its array against the view's sort columns.
    ''' </summary>
    Private Sub AddCodeToJobsheet(ByVal pTN As TreeNode, ByVal pSSiteID As String)
        If pTN Is Nothing Then Exit Sub
        If String.IsNullOrEmpty(pSSiteID) Then Exit Sub
        Dim vParams(1) As Object
        vParams(0) = pSSiteID
        vParams(1) = pTN.Tag

        ' The node is added for the subsite along with its parents, with "NoSignIDSupplied" passed
        ' as the sign ID.
        FindAndAddParents(pTN, vParams(0), 0, "NoSignIDSupplied")
        ' For jobs below version 13, two specific codes also bring in an adjacent node: 2710126
        ' adds the next sibling and 2710129 adds the previous one. The tag is rounded to three
        ' decimals before it is compared. From version 13 on, FindAndAddRelatedRates is used
        ' instead.
        If myTenSorJobs.iCurrJobVersion < 13 Then
            If Decimal.Round(CDec(pTN.Tag), 3) = 2710126 Then
                FindAndAddParents(pTN.NextNode, vParams(0), 0, "NoSignIDSupplied")
            End If
            If Decimal.Round(CDec(pTN.Tag), 3) = 2710129 Then
                FindAndAddParents(pTN.PrevNode, vParams(0), 0, "NoSignIDSupplied")
            End If
        Else
            FindAndAddRelatedRates(pTN, vParams(0), 0, "NoSignIDSupplied")
        End If
        ' The grid helpers run again once the new rows exist, and the job is marked as having
        ' changes to save.
        SetRateColtoDec()
        SetRateCodeVis()
        SetSiteNameCol()
        SetThisMarkUp_CalcMethods()
        Me.mnusSaveJob.Enabled = True
        ' The user's sort is kept so it can be restored, since Find only works on the view's
        ' current sort key.
        Dim vSort As String = dv.Sort
        dv.Sort = "SSiteID, Code"
        ' dv.Find returns -1 when no row has this key; the grid cell is set at column 4 of the
        ' found row.
        Dim vRow As Integer = dv.Find(vParams)
        dgJobSheet.CurrentCell = New DataGridCell(vRow, 4)
        If Not vSort = "SSiteID, Code" Then
            ' The new row itself is found again after the user's sort is restored.
            Dim vNewRow As DataRow = dv.Item(vRow).Row
            dv.Sort = vSort
            ' The search is by DataRow reference, so it holds whatever index the user's sort gives
            ' the row. If no row matches, the loop leaves vRow equal to dv.Count.
            For vRow = 0 To dv.Count - 1
                If dv.Item(vRow).Row Is vNewRow Then Exit For
            Next
            dgJobSheet.CurrentCell = New DataGridCell(vRow, 4)
        End If
    End Sub

    ''' <summary>
    ''' Acts only on Enter. For input "42 : Some text", vCodeNumber is 42 and "Some text" is passed
    ''' to FindAndExpand. The code is added only if the node left selected afterwards has a tag
    ''' equal to the typed number and a site node is selected, so a search that lands on a different
    ''' node adds nothing.
    ''' </summary>
    Private Sub txtDirectCodeEntry_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtDirectCodeEntry.KeyUp
        If e.KeyCode = Keys.Enter Then
            ' Input takes the form "number : text". Text without a colon, or whose part before
            ' the first colon is not numeric, is ignored.
            If txtDirectCodeEntry.Text.Contains(":") AndAlso IsNumeric(txtDirectCodeEntry.Text.Substring(0, txtDirectCodeEntry.Text.IndexOf(":")).Trim) Then
                Dim vCodeNumber As Double = CDbl(txtDirectCodeEntry.Text.Substring(0, txtDirectCodeEntry.Text.IndexOf(":")).Trim)
                FindAndExpand(Me.TreeView1.Nodes(0), txtDirectCodeEntry.Text.Substring(txtDirectCodeEntry.Text.IndexOf(":") + 1).Trim, vCodeNumber)
                If Not Me.TreeView1.SelectedNode Is Nothing Then
                    If Me.TreeView1.SelectedNode.Tag = vCodeNumber AndAlso Not Me.tvSites.SelectedNode Is Nothing Then
                        AddCodeToJobsheet(Me.TreeView1.SelectedNode, Me.tvSites.SelectedNode.Tag.ToString)
                    End If
                End If
            End If
        End If
    End Sub

#End Region

#Region "Menu click actions"

    ''' <summary>
    ''' Before the site menu opens, tvSites_AfterSelect runs again for the current selection, so
    ''' whatever that handler sets up reflects the node now selected. The console line is trace
    ''' output only.
    ''' </summary>
    Private Sub mnumSite_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnumSite.Popup
        Console.WriteLine("mnumSite_Popup")
        tvSites_AfterSelect(tvSites, New TreeViewEventArgs(Me.tvSites.SelectedNode))
    End Sub

    ''' <summary>
    ''' Only writes the number of popup menu items to the console.
    ''' </summary>
    Friend Sub popSites_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles popSites.Popup
        Console.WriteLine("popSites.count of menuitems=" & popSites.MenuItems.Count)
    End Sub

    ''' <summary>
    ''' The Do loop runs at most two passes. In pass 0 candidate rows get the RowError "Proposed
    ''' delete" and are counted. After a Yes to the confirmation, pass 1 repeats the same scan and
    ''' deletes them. Both counts are reset at the start of each pass, so the final message reports
    ''' the pass that ran last.
    ''' </summary>
    Private Sub mnusTidySubSite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnusTidySubSite.Click
        Dim bAllowTopLevelCodeDeleteIfEmpty As Boolean = True  ' for now
        Dim iPass As Integer = 0, iRowsDelCount As Integer = 0, iHeadingsDelCount As Integer = 0, i As Integer
        Try
            Me.Cursor = Cursors.WaitCursor
            Dim dr1 As DataRowView
            Dim bDeleteThis As Boolean = False
            Dim dr2 As DataRow
            Dim rDel() As DataRow
            Do
                iRowsDelCount = 0 : iHeadingsDelCount = 0
                '============================================================================================
                ' Start with the rates. We also need to check the head code is still in the JobSheet as well.
                '============================================================================================
                For i = Me.dv.Count - 1 To 0 Step -1
                    ' The loop runs from the last index down, so a dv.Delete(i) in pass 1 only
                    ' shifts rows that have already been visited.
                    dr1 = Me.dv(i)
                    bDeleteThis = False
                    If dr1.Item("Item").ToString.StartsWith("RATE-") Or dr1.Item("Item").ToString.StartsWith("RATERG-") Then
                        ' OrElse makes DBNull and blank quantities short-circuit before the
                        ' numeric comparison with 0 is reached.
                        If IsDBNull(dr1.Item("Quantity")) OrElse dr1.Item("Quantity").ToString.Trim = String.Empty OrElse dr1.Item("Quantity") = 0 Then
                            If myTenSorJobs.iCurrJobVersion >= 13 Then
                                ' From version 13, a zero-quantity rate is kept when its
                                ' CalcMethod is found in "CEG". For example, "E" gives IndexOf 1
                                ' and is kept, while "X" gives -1 and is deleted.
                                If "CEG".IndexOf(dr1.Item("CalcMethod").ToString) <= -1 Then
                                    bDeleteThis = True
                                End If
                            Else
                                ' Before version 13, three listed codes are kept even at zero
                                ' quantity. Code is read as a string and matched against integer
                                ' Case values.
                                Select Case dr1.Item("Code").ToString
                                    Case 2710129, 3130123, 3130126
                                        ' nothing
                                    Case Else
                                        bDeleteThis = True
                                End Select
                            End If
                            If bDeleteThis Then
                                ' Pass 0 moves the grid to each flagged row so the marks are
                                ' visible before the user confirms.
                                If iPass = 0 Then
                                    dr1.Row.RowError = "Proposed delete"
                                    dgJobSheet.CurrentRowIndex = i
                                Else
                                    dv.Delete(i)
                                End If
                                iRowsDelCount += 1
                            End If
                        End If
                    End If
                Next
                '============================================================================================
                ' And now the top level codes without any jobsheet rows. Note we're assuming they're the only
                ' codes which will NOT have any jobsheet rows.
                '============================================================================================
                dv.Sort = "Code ASC"
                ' Headings are scanned in ascending Code order. This replaces the user's sort, and
                ' Finally restores JobSheetSort.
                For i = dv.Count - 1 To 0 Step -1
                    dr1 = dv(i)
                    ' We have to test if there are any rows in the jobsheet for this SSiteID/heading code combination. If not, then we can delete the codes.
                    ' We need to check all of the children as well, and are some of them jobsheet codes?
                    bDeleteThis = True
                    ' Every descendant code of this row is checked for job sheet rows under the
                    ' same subsite. A descendant with no rows does not block deletion while
                    ' bAllowTopLevelCodeDeleteIfEmpty is True. Where rows do exist, bNoErrs
                    ' becomes False as soon as any of them has no error, so the heading goes only
                    ' if all of them carry an error, such as the "Proposed delete" set above.
                    Dim dlChildren As List(Of DataRow) = GetAllChildren(dr1("Code").ToString)
                    ' A row whose code has no descendants is never counted as a heading.
                    If dlChildren.Count > 0 Then
                        For Each dr2 In dlChildren
                            rDel = myTenSorJobs.dsTenSoR.Tables("JobSheet").Select("Code=" & dr2.Item("Coding") & " AND SSiteID='" & dr1.Item("SSiteID") & "'")
                            If rDel.Length = 0 Then
                                bDeleteThis = bDeleteThis And bAllowTopLevelCodeDeleteIfEmpty
                            Else
                                Dim bNoErrs As Boolean = True
                                For Each r In rDel
                                    If r.HasErrors = False Then
                                        bNoErrs = False
                                    End If
                                Next
                                bDeleteThis = bDeleteThis And bNoErrs
                            End If
                        Next
                        If bDeleteThis Then
                            If iPass = 0 Then
                                dr1.Row.RowError = "Proposed delete"
                                dgJobSheet.CurrentRowIndex = i
                            Else
                                dv.Delete(i)
                            End If
                            iHeadingsDelCount += 1
                        End If
                    End If
                Next i
                ' A pass that finds nothing ends the tidy at once, before any confirmation is
                ' asked.
                If iRowsDelCount + iHeadingsDelCount = 0 Then
                    MsgBox("Nothing to tidy.")
                    Exit Do
                End If
                If iPass <= 0 Then
                    ' The question is asked only after pass 0. Declining clears the errors on
                    ' every row in the view and zeroes both counts, so Finally reports nothing.
                    If MsgBox("This will delete " & iRowsDelCount & " rate(s) and " & iHeadingsDelCount & " heading(s). It cannot be undone. Do you want to proceed?", MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then
                        For i = Me.dv.Count - 1 To 0 Step -1
                            dv(i).Row.ClearErrors()
                        Next
                        iRowsDelCount = 0
                        iHeadingsDelCount = 0 : Exit Do
                    End If
                End If
                ' Advancing to 2 after pass 1 ends the loop.
                iPass += 1
            Loop While iPass <= 1

        Catch ex As Exception
            ' Errors are shown to the user. Finally still restores the cursor and the user's sort. A
            ' failure in pass 1 can leave some rows already deleted.
            If Debugger.IsAttached Then Debugger.Break()
            ' Counts are zeroed only when the failure happened in pass 0, where nothing had been
            ' deleted yet.
            If iPass = 0 Then
                iRowsDelCount = 0 : iHeadingsDelCount = 0
            End If
            MsgBox("The tidy could not be completed: " & ex.Message)
        Finally
            Me.Cursor = Cursors.Default
            ' The user's sort is restored even after an error, and the counts are reported only if
            ' deletions were confirmed.
            dv.Sort = Me.JobSheetSort
            If iRowsDelCount + iHeadingsDelCount > 0 Then MsgBox(iRowsDelCount & " zero quantity row(s) deleted, and " & iHeadingsDelCount & " headings deleted.")
        End Try
    End Sub

    ''' <summary>
    ''' Builds every descendant of pCode in TheBigTable by recursion on CodeParent and Coding. Each
    ''' level lists its direct children first and appends their descendants after them. For example,
    ''' if A has children B and C, and B has child D, the result for A is B, C, D. An exception is
    ''' swallowed and the list gathered so far at that level is returned.
    ''' </summary>
    Private Function GetAllChildren(ByVal pCode As String) As List(Of DataRow)
        Dim dlCurrentLevel As New List(Of DataRow)
        Dim dlCurrentLevelChildren As New List(Of DataRow)
        Try
            ' pCode goes into the filter unquoted, so CodeParent is compared as a number.
            dlCurrentLevel.AddRange(myTenSorJobs.dsTenSoR.Tables("TheBigTable").Select(String.Concat("CodeParent=", pCode)))
            For Each x As DataRow In dlCurrentLevel
                dlCurrentLevelChildren.AddRange(GetAllChildren(x.Item("Coding")))
            Next
            dlCurrentLevel.AddRange(dlCurrentLevelChildren)
        Catch ex As Exception
            If Debugger.IsAttached Then Debugger.Break()
        End Try
        Return dlCurrentLevel
    End Function

#End Region

#Region "Site and Subsite functions."

    ''' <summary>
    ''' An empty name, as returned when the InputBox is cancelled, skips the dialog logic. The two
    ''' reserved markup names are refused. A name that already exists is not duplicated; that site
    ''' is loaded into the tree instead. Apostrophes are doubled so the name stays a valid filter
    ''' literal.
    ''' </summary>
    Friend Sub mnusNewSite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnusNewSite.Click
        Dim drSitesToAdd() As DataRow
        Dim vSiteName As String = InputBox("Enter a Name for This Site..", "TenSoR Site Names", "")
        If vSiteName <> String.Empty Then
            Select Case vSiteName
                Case myTenSorJobs.sNameOfJobLevelMarkupSSite, myTenSorJobs.sNameOfMarkupSSite
                    MessageBox.Show(vSiteName & " cannot be used as a Site name. Please try again with a different Site Name.",
                                    "TenSoR Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Case Else
                    drSitesToAdd = myTenSorJobs.dsTenSoR.Tables("Sites").Select("SiteName = '" & vSiteName.Replace("'", "''") & "'")
                    If drSitesToAdd.Length = 0 Then
                        CreateSite(vSiteName)
                    Else
                        With drSitesToAdd(0)
                            LoadUpSitesTree(.Item("SiteName"), .Item("SiteID"))
                        End With
                    End If
            End Select
        End If
        ' Runs whatever the user entered, even after a cancel: from version 15, a site with the
        ' job-level markup name is created if none exists yet.
        If myTenSorJobs.iCurrJobVersion >= 15 Then
            drSitesToAdd = myTenSorJobs.dsTenSoR.Tables("Sites").Select("SiteName = '" & myTenSorJobs.sNameOfJobLevelMarkupSSite & "'")
            If drSitesToAdd.Length = 0 Then CreateSite(myTenSorJobs.sNameOfJobLevelMarkupSSite)
        End If
    End Sub

    ''' <summary>
    ''' Requires a selected node in tvSites. ImageIndex 5 marks a site node, whose own tag is the
    ''' site ID; for any other node the parent's tag is used. A name already present under that site
    ''' is reselected rather than added again.
    ''' </summary>
    Friend Sub mnusNewSubSite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnusNewSubSite.Click
        Dim drTestSubSites() As DataRow
        Dim vSiteId As String, vErrString As String
        Dim vSubSiteName As String = InputBox("Enter a Name for This Subsite..", "TenSoR Subsite Names", "")
        If vSubSiteName = String.Empty Then Exit Sub
        Select Case tvSites.SelectedNode.ImageIndex
            Case 5
                vSiteId = CStr(tvSites.SelectedNode.Tag)
            Case Else
                vSiteId = CStr(tvSites.SelectedNode.Parent.Tag)
        End Select
        drTestSubSites = myTenSorJobs.dsTenSoR.Tables("SubSites").Select("SSiteName = '" & vSubSiteName.Replace("'", "''") & "' AND SiteID = '" & vSiteId & "'")
        If drTestSubSites.Length = 0 Then
            Select Case vSubSiteName.ToLower
                ' The comparison is case-insensitive. Typing "MarkUp" matches "markup", so the
                ' name is replaced by sNameOfMarkupSSite and the user is told.
                Case myTenSorJobs.sNameOfMarkupSSite.ToLower, "rate31", "markup", "sitemarkup"
                    If myTenSorJobs.iCurrJobVersion >= 13 Then
                        vErrString = "Site-level Mark Up rates"
                    Else
                        vErrString = "Series 31 rates"
                    End If
                    If vSubSiteName.ToLower <> myTenSorJobs.sNameOfMarkupSSite.ToLower Then
                        MessageBox.Show("That Subsite Name cannot be used. TenSoR has adjusted to the current name for " & vErrString & ".", "TenSoR", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        MessageBox.Show("That Subsite Name will be used for " & vErrString & " only.", "TenSoR", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                    vSubSiteName = myTenSorJobs.sNameOfMarkupSSite
                ' The job-level markup name is accepted only from version 15. Earlier versions set
                ' the "Don't Add" marker, which the check below uses to skip creation.
                Case myTenSorJobs.sNameOfJobLevelMarkupSSite.ToLower
                    If myTenSorJobs.iCurrJobVersion >= 15 Then
                        vErrString = "That Subsite Name will be used for Job-level Mark Up rates only."
                        vSubSiteName = myTenSorJobs.sNameOfJobLevelMarkupSSite
                    Else
                        vErrString = "That Subsite name cannot be used. Sorry."
                        vSubSiteName = "Don't Add"
                    End If
                    MessageBox.Show(vErrString, "TenSoR", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Select
            If vSubSiteName <> "Don't Add" Then
                ' The lookup is repeated because a reserved name may have been replaced by one
                ' that already exists under this site.
                drTestSubSites = myTenSorJobs.dsTenSoR.Tables("SubSites").Select("SSiteName = '" & vSubSiteName.Replace("'", "''") & "' AND SiteID = '" & vSiteId & "'")
                If drTestSubSites.Length = 0 Then
                    CreateSubSite(vSubSiteName, vSiteId)
                Else
                    With drTestSubSites(0)
                        LoadUpSitesTree(.Item("SSiteName"), .Item("SSiteID"))
                    End With
                End If
            End If
        Else
            With drTestSubSites(0)
                LoadUpSitesTree(.Item("SSiteName"), .Item("SSiteID"))
            End With

        End If
    End Sub

    ''' <summary>
    ''' The new site gets an ID from GenerateID("Site", sLic) and appears in the tree at once. It
    ''' also gets exactly one subsite: the job-level markup subsite when the site itself has the
    ''' job-level markup name, otherwise the site-level markup subsite.
    ''' </summary>
    Private Sub CreateSite(ByVal pSiteName As String)
        Dim drNewSite As DataRow = myTenSorJobs.dsTenSoR.Tables("Sites").NewRow
        Dim vSiteID As String = myTenSorJobs.GenerateID("Site", sLic)
        drNewSite.Item("SiteID") = vSiteID
        drNewSite.Item("SiteName") = pSiteName
        drNewSite.Item("rcdCreationDate") = Date.Now
        myTenSorJobs.dsTenSoR.Tables("Sites").Rows.Add(drNewSite)
        LoadUpSitesTree(pSiteName, vSiteID)
        If pSiteName = myTenSorJobs.sNameOfJobLevelMarkupSSite Then
            CreateSubSite(myTenSorJobs.sNameOfJobLevelMarkupSSite, vSiteID)
        Else
            CreateSubSite(myTenSorJobs.sNameOfMarkupSSite, vSiteID)
        End If
    End Sub

    ''' <summary>
    ''' Adds the subsite row and its tree node. For a job-level markup subsite in version 15 or
    ''' later, it then seeds the job sheet with rate nodes from the code tree.
    ''' </summary>
    Private Sub CreateSubSite(ByVal pSubSiteName As String, ByVal pSiteId As String)
        Dim drNewSubSite As DataRow
        Dim tnNew As TreeNode
        Dim vSSiteId As String = myTenSorJobs.GenerateID("SSite", sLic)
        drNewSubSite = myTenSorJobs.dsTenSoR.Tables("SubSites").NewRow
        drNewSubSite.Item("SSiteID") = vSSiteId
        drNewSubSite.Item("SSiteName") = pSubSiteName
        drNewSubSite.Item("SiteID") = pSiteId
        drNewSubSite.Item("rcdCreationDate") = Date.Now
        myTenSorJobs.dsTenSoR.Tables("SubSites").Rows.Add(drNewSubSite)
        LoadUpSitesTree(pSubSiteName, drNewSubSite.Item("SSiteID"))
        If pSubSiteName = myTenSorJobs.sNameOfJobLevelMarkupSSite And myTenSorJobs.iCurrJobVersion >= 15 Then
            ' If node 3140127 is found, it is used only when its text contains " range". If it is
            ' not found, node 3140227 is used instead, and that node is added without the text
            ' check.
            tnNew = FindSelNode(TreeView1.Nodes(0), 3140127)
            If Not tnNew Is Nothing Then
                If tnNew.Text.ToLower.Contains(" range") Then
                    FindAndAddParents(tnNew, vSSiteId, 0, "NoSignIDSupplied")
                    ' In this single-line form, both statements after the inner Then belong to it.
                    ' A further sibling is therefore added only when the node before it contains "
                    ' range", up to three more, which makes four nodes at most.
                    If (Not tnNew.NextNode Is Nothing) Then If tnNew.Text.ToLower.Contains(" range") Then tnNew = tnNew.NextNode : FindAndAddParents(tnNew, vSSiteId, 0, "NoSignIDSupplied")
                    If (Not tnNew.NextNode Is Nothing) Then If tnNew.Text.ToLower.Contains(" range") Then tnNew = tnNew.NextNode : FindAndAddParents(tnNew, vSSiteId, 0, "NoSignIDSupplied")
                    If (Not tnNew.NextNode Is Nothing) Then If tnNew.Text.ToLower.Contains(" range") Then tnNew = tnNew.NextNode : FindAndAddParents(tnNew, vSSiteId, 0, "NoSignIDSupplied")
                End If
            Else
                tnNew = FindSelNode(TreeView1.Nodes(0), 3140227)
                If Not tnNew Is Nothing Then
                    FindAndAddParents(tnNew, vSSiteId, 0, "NoSignIDSupplied")
                    If (Not tnNew.NextNode Is Nothing) Then If tnNew.Text.ToLower.Contains(" range") Then tnNew = tnNew.NextNode : FindAndAddParents(tnNew, vSSiteId, 0, "NoSignIDSupplied")
                    If (Not tnNew.NextNode Is Nothing) Then If tnNew.Text.ToLower.Contains(" range") Then tnNew = tnNew.NextNode : FindAndAddParents(tnNew, vSSiteId, 0, "NoSignIDSupplied")
                    If (Not tnNew.NextNode Is Nothing) Then If tnNew.Text.ToLower.Contains(" range") Then tnNew = tnNew.NextNode : FindAndAddParents(tnNew, vSSiteId, 0, "NoSignIDSupplied")
                End If
            End If
        End If
        mnusSaveJob.Enabled = True
    End Sub

    ''' <summary>
    ''' ImageIndex 5 selects the Sites branch, and any other node selects SubSites. Rows are removed
    ''' with DataRow.Delete, which marks them for deletion at the next save. Each branch rebuilds
    ''' the sites tree with LoadUpSitesTree("", "").
    ''' </summary>
    Friend Sub mnusDeleteSite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnusDeleteSite.Click
        Dim drSSiteToDelete(), drSiteToDelete(), drSubSitesTODelete() As DataRow
        Dim rSSite As DataRow, rSite As DataRow
        Dim tblToUpdate As String = IIf(tvSites.SelectedNode.ImageIndex = 5, "Sites", "SubSites")
        Dim tn As TreeNode = tvSites.SelectedNode
        Select Case tblToUpdate
            Case "Sites"
                drSSiteToDelete = myTenSorJobs.dsTenSoR.Tables("SubSites").Select("SiteID='" & tn.Tag & "'")
                ' A site with no subsites is deleted after a confirmation for each matching Sites
                ' row.
                If drSSiteToDelete.Length = 0 Then
                    drSiteToDelete = myTenSorJobs.dsTenSoR.Tables("Sites").Select("SiteID='" & tn.Tag & "'")
                    If drSiteToDelete.Length > 0 Then
                        For Each rSite In drSiteToDelete
                            If MessageBox.Show("You are about to delete Site:" & rSite.Item("SiteName") & ". Do you want to go ahead?", "TenSoR - Site Delete Check", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                                rSite.Delete()
                            End If
                        Next
                        LoadUpSitesTree("", "")
                        Me.mnusSaveJob.Enabled = True
                    Else
                        MessageBox.Show("Delete of empty site failed (Err:mDSC01). Please contact your administrator for further support.",
                                        "TenSoR - Error", MessageBoxButtons.OK)
                    End If
                    Exit Sub
                End If
                ' The wording follows the count: 1 gives "is 1 Subsite", and 3 gives "are 3
                ' Subsites".
                If MessageBox.Show("TenSoR has detected that there " & IIf(drSSiteToDelete.Length = 1, "is 1 Subsite", "are " & (drSSiteToDelete.Length) & " Subsites") &
                                   " attached to this Site.Are you sure you want to delete this site? (This will remove " &
                                   IIf(drSSiteToDelete.Length = 1, "the associated subsite", "the associated Subsites") & " as well.)",
                                   "TenSoR - Final Check", MessageBoxButtons.YesNo) = DialogResult.Yes Then
                    drSiteToDelete = myTenSorJobs.dsTenSoR.Tables("Sites").Select("SiteID='" & tn.Tag & "'")
                    If drSiteToDelete.Length > 0 Then
                        For Each rSite In drSiteToDelete
                            ' For each site, the job sheet rows of each subsite are deleted first,
                            ' then the subsite, then the site, so no job sheet row is left
                            ' pointing at a removed subsite.
                            drSubSitesTODelete = myTenSorJobs.dsTenSoR.Tables("SubSites").Select("SiteID='" & tn.Tag & "'")
                            If drSubSitesTODelete.Length > 0 Then
                                For Each rSSite In drSubSitesTODelete
                                    For Each rJS As DataRow In myTenSorJobs.dsTenSoR.Tables("JobSheet").Select("SSiteID='" & rSSite.Item("SSiteID") & "'")
                                        rJS.Delete()
                                    Next
                                    rSSite.Delete()
                                Next
                            Else
                                MessageBox.Show("Delete of related subsites failed (Err:mDSC02). Please contact your administrator for further support.",
                                                "TenSoR - Error", MessageBoxButtons.OK)
                            End If
                            rSite.Delete()
                        Next
                    Else
                        MessageBox.Show("Delete of site failed (Err:mDSC03). Please contact your administrator for further support.",
                                        "TenSoR - Error", MessageBoxButtons.OK)
                    End If
                    LoadUpSitesTree("", "")
                    Me.mnusSaveJob.Enabled = True
                Else
                    MessageBox.Show("Delete cancelled.", "TenSoR - Message", MessageBoxButtons.OK)
                End If
                Exit Sub
            Case "SubSites"
                ' Each matching subsite has its own confirmation. Its job sheet rows are deleted
                ' before the subsite row.
                drSSiteToDelete = myTenSorJobs.dsTenSoR.Tables("SubSites").Select("SSiteID='" & tn.Tag & "'")
                If drSSiteToDelete.Length > 0 Then
                    For Each rSSite In drSSiteToDelete
                        If MessageBox.Show("You are about to delete Subsite:" & rSSite.Item("SSiteName") & ". Do you want to go ahead?", "TenSoR - Subsite Delete Check", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                            For Each rJS As DataRow In myTenSorJobs.dsTenSoR.Tables("JobSheet").Select("SSiteID='" & rSSite.Item("SSiteID") & "'")
                                rJS.Delete()
                            Next
                            rSSite.Delete()
                        End If
                    Next
                    LoadUpSitesTree("", "")
                    Me.mnusSaveJob.Enabled = True
                Else
                    MessageBox.Show("Delete of empty subsite failed (Err:mDSC04). Please contact your administrator for further support.",
                                    "TenSoR - Error", MessageBoxButtons.OK)
                End If
            Case Else
                Exit Sub
        End Select
    End Sub

#End Region

End Class
