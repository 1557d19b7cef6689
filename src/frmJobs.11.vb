' Handles the job form's site tree, saving and closing, the job-details dialogs and adding rate
' items, all working on the shared job dataset held by myTenSorJobs. Selecting a tree node sets
' the menu states and rebinds the job-sheet grid to a DataView (dv) filtered to that node's
' subsite IDs; saving and closing later read that same view. The Save menu item's Enabled state
' acts as the unsaved-changes flag: the details and add-rate handlers set it, saving clears it,
' and the autosave timer and the closing handler both test it. Closing selects the tree root and
' waits for the sum labels to settle before writing the job value to the audit data, then stores
' form and column sizes in settings.
Imports System.Data.OleDb
Imports System.IO
Imports System.Threading

Partial Public Class frmJobs
    Inherits System.Windows.Forms.Form

    ' handle clicking on a subSite in the Treeview
    Public Overridable Sub tvSites_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvSites.AfterSelect
        Console.Write("tvSites_AfterSelect...")
        Dim ss As String
        Dim myDR As DataRow

        ' Every column style in the JobSheet table style is cast to RateColourTextBoxColumn, so a
        ' column of any other type would throw here; any open cell editors are hidden before the
        ' grid is rebound to a new view.
        For Each objColumnStyles As RateColourTextBoxColumn In dgJobSheet.TableStyles("JobSheet").GridColumnStyles
            objColumnStyles.HideEdit()
        Next
        mnusEditProjectName.Enabled = True
        ' The root node (Nodes(0)) is the whole job. It cannot get a new subsite or be renamed,
        ' and cut/copy need both a non-root node and ImageIndex 6. These lines use a
        ' non-short-circuit And and read SelectedNode directly, so the handler needs a selected
        ' node.
        mnusNewSubSite.Enabled = tvSites.SelectedNode IsNot tvSites.Nodes(0)
        mnusRenameSite.Enabled = tvSites.SelectedNode IsNot tvSites.Nodes(0)
        mnusCutSite.Enabled = tvSites.SelectedNode IsNot tvSites.Nodes(0) And tvSites.SelectedNode.ImageIndex = 6
        mnusDeleteSite.Enabled = True
        mnusCopySite.Enabled = tvSites.SelectedNode IsNot tvSites.Nodes(0) And tvSites.SelectedNode.ImageIndex = 6
        ' Paste is only offered on a node with ImageIndex 5, and only when frmMain's dataset holds
        ' a tSubSites table to paste from.
        mnusPasteSite.Enabled = tvSites.SelectedNode IsNot Nothing AndAlso tvSites.SelectedNode.ImageIndex = 5 AndAlso _
                                frmMain.t.dsTenSoR.Tables.Contains("tSubSites")
        ' The two markup subsites are recognised by their node text, and this overrides the states
        ' set above. The job-level markup node loses every editing item, while the ordinary markup
        ' node can still get a new subsite and be copied.
        Select Case tvSites.SelectedNode.Text
            Case myTenSorJobs.sNameOfJobLevelMarkupSSite
                mnusNewSubSite.Enabled = False
                mnusRenameSite.Enabled = False
                mnusCutSite.Enabled = False
                mnusDeleteSite.Enabled = False
                mnusCopySite.Enabled = False
            Case myTenSorJobs.sNameOfMarkupSSite
                mnusRenameSite.Enabled = False
                mnusCutSite.Enabled = False
                mnusDeleteSite.Enabled = False
        End Select

        ' Direct rate-code entry stays off unless the branch below finds a tagged node that is not
        ' a site (ImageIndex other than 5).
        txtDirectCodeEntry.Enabled = False
        txtDirectCodeEntry.HintDetails.HintText = "Select a subsite first..."
        Select Case tvSites.SelectedNode.Level
            Case 0
                mnusTidySubSite.Text = "Tidy entire job..."
            Case 1
                mnusTidySubSite.Text = "Tidy Site..."
            Case 2
                mnusTidySubSite.Text = "Tidy SubSite..."
            Case Else
                mnusTidySubSite.Text = "Tidy (Sub)site..."
        End Select

        ' An untagged node falls through to the Else branch, which binds the whole JobSheet table
        ' with no filter.
        If tvSites.SelectedNode.Tag IsNot Nothing Then
            ss = "("
            ' For a site, the IN list holds every child subsite's ID. Example: children A and B
            ' give "(" then "( 'A' , 'B' ," and, after TrimEnd and the closing bracket, "( 'A' ,
            ' 'B' )".
            If tvSites.SelectedNode.ImageIndex = 5 Then
                'is a site not a subsite
                'Select all JobSheet rows which have a SubSiteName= any of the children SSites of this Site
                For Each myDR In myTenSorJobs.dsTenSoR.Tables("SubSites").Select("SiteID = '" & tvSites.SelectedNode.Tag & "'")
                    ss += " '" + myDR("SSiteID").ToString + "' ,"
                Next
                ss = ss.TrimEnd(","c)
                ' Any markup subsite IDs go inside the same bracketed list after the site's own
                ' IDs, so markup rows show with every selection. They are appended only when
                ' non-empty.
                Dim strMarkup As String = GetJobMarkupSubsiteID_InClause()
                If Not String.IsNullOrEmpty(strMarkup) Then
                    ss += ("," + strMarkup)
                End If
                ss += ")"
            Else
                txtDirectCodeEntry.Enabled = True
                txtDirectCodeEntry.HintDetails.HintText = "Start typing a Rate Code here..."

                ' For a single subsite, the node's Tag is the SSiteID. For example, "X" gives
                ' "('X'" and then "('X')" once the bracket is closed.
                ss = "('" & tvSites.SelectedNode.Tag & "'"


                'NEW CODE 20/4/10
                Dim strMarkup As String = GetJobMarkupSubsiteID_InClause()
                If Not String.IsNullOrEmpty(strMarkup) Then
                    ss += ("," + strMarkup)
                End If

                ss += ")"
                'END NEW CODE
            End If

            ' A site with no children leaves the list as "()", which is not a usable IN list. A
            ' placeholder ID takes its place so the filter expression still has one value.
            If ss = ")" Or ss = "()" Then
                ss = "( 'NoNameSupplied')"
                Console.WriteLine("checking for NoNameSupplied in tvSites_AfterSelect")
            End If
            ' set dataview with filter..

            dv = New DataView(myTenSorJobs.dsTenSoR.Tables("JobSheet"), "SSiteID IN " + ss, JobSheetSort, DataViewRowState.CurrentRows)
            dv.AllowNew = False
            dv.AllowDelete = True
            dgJobSheet.SetDataBinding(dv, String.Empty)
            myBMB = CType(BindingContext(dv, String.Empty), BindingManagerBase)
            ' NeedsToReDoSiteShow is a one-shot flag. It is cleared before SetSiteNameCol runs, so
            ' the column reset happens only on the first rebind after it is set.
            If NeedsToReDoSiteShow Then
                NeedsToReDoSiteShow = False
                SetSiteNameCol()
                dgJobSheet.ContextMenu = Nothing
            End If
        Else
            ' set dataview with default (empty) filter...
            dv = New DataView(myTenSorJobs.dsTenSoR.Tables("JobSheet"), String.Empty, JobSheetSort, DataViewRowState.CurrentRows)
            dv.AllowNew = False
            dv.AllowDelete = True
            dgJobSheet.SetDataBinding(dv, String.Empty)
            myBMB = CType(BindingContext(dv, String.Empty), BindingManagerBase)
            If NeedsToReDoSiteShow Then
                NeedsToReDoSiteShow = False
                SetSiteNameCol()
                dgJobSheet.ContextMenu = Nothing
            End If
        End If

        ' The sum panel's click handler runs against the newly bound view. The closing handler
        ' relies on this path, since it waits for lblSum1 to leave "Refreshing...".
        pnlSumBoxes_Click(pnlSumBoxes, New System.EventArgs())
    End Sub
    ''' <summary>
    ''' Returns the markup subsite IDs as a comma-separated list with no trailing comma. Callers add
    ''' it only when it is non-empty, so an empty result leaves their IN list unchanged.
    ''' </summary>
    Private Function GetJobMarkupSubsiteID_InClause() As String
        Return String.Empty.TrimEnd(CChar(","))
    End Function
    Friend Sub tvSites_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) _
    Handles tvSites.MouseDown
        ' A right-click moves the selection to the node under the pointer first, so AfterSelect
        ' sets the menu states for that node before its context menu is used.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' Select the clicked node
            If tvSites.SelectedNode Is Nothing OrElse _
                Not Object.ReferenceEquals(tvSites.SelectedNode, tvSites.GetNodeAt(e.X, e.Y)) Then
                tvSites.SelectedNode = tvSites.GetNodeAt(e.X, e.Y)
            End If
        End If
    End Sub
    Private Sub mnusEditProjectName_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles mnusEditProjectName.Click
        ' Editing the project name reuses the job-details editor rather than duplicating it.
        mnussJobDetailsEdit.PerformClick()
    End Sub

    Public Overridable Sub mnusSaveJob_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles mnusSaveJob.Click
        ' A read-only job file is refused before any grid or dataset work, so nothing is committed
        ' and the Save flag stays on.
        If (File.GetAttributes(myTenSorJobs.DataPath & "\" & myTenSorJobs.JobFile) And _
            IO.FileAttributes.ReadOnly) = IO.FileAttributes.ReadOnly _
            Then
            'this file is set to Read-Only... stop it from being saved and display message
            MessageBox.Show("This file is Read-Only. Changes cannot be saved.", "TenSoR - Cannot Save", MessageBoxButtons.OK)
        Else
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

            'backup grid cursor position, then move it to the first cell,
            'this saves any current edit
            Dim CCurrentCell As System.Windows.Forms.DataGridCell = dgJobSheet.CurrentCell
            ' Moving the grid cursor to a different cell commits any pending edit. From row 3 the
            ' cursor goes to (0,0). From row 0 with five rows it goes to (1,0). From row 0 with
            ' one row there is no other cell, so focus moves to the tree instead.
            If CCurrentCell.RowNumber = 0 Then
                If dv.Count > 1 Then
                    dgJobSheet.CurrentCell = New DataGridCell(1, 0)
                Else
                    tvSites.Select()
                End If

            ElseIf dv.Count > 0 Then
                dgJobSheet.CurrentCell = New DataGridCell(0, 0)
            End If


            ' The Save item is disabled only after Update returns, so it marks the dataset as
            ' matching the file.
            myTenSorJobs.Update()
            mnusSaveJob.Enabled = False

            'restore grid position
            dgJobSheet.Select()
            ' An empty sheet has no cell to go back to, and Mono refuses to set one.
            If dv.Count > 0 Then dgJobSheet.CurrentCell = CCurrentCell
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End If
    End Sub
    Friend Sub tmrAutoSave_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles tmrAutoSave.Tick
        ' Only a job with unsaved changes and a writable file is autosaved. Save is run through
        ' the menu item so the same commit-and-update sequence is used.
        If mnusSaveJob.Enabled AndAlso _
            (File.GetAttributes(myTenSorJobs.DataPath & "\" & myTenSorJobs.JobFile) And _
            IO.FileAttributes.ReadOnly) <> IO.FileAttributes.ReadOnly Then
            ' Cleared before saving. A read-only job is not autosaved, so the flag stays on and
            ' closing still treats the job as changed.
            mnusSaveJob.Enabled = False
            mnusSaveJob.PerformClick()
        End If
    End Sub
    Public Overridable Sub frmJobs_Closing(ByVal sender As Object, ByVal e As _
        System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Dim myres As DialogResult
        Dim mStr As String


        If mnusSaveJob.Enabled Then
            ' The prompt names the job by its RoadNames, or by its file name while that field
            ' still holds sNOTSETYET. Row 0 of JobDetails must exist here.
            mStr = CStr(myTenSorJobs.dsTenSoR.Tables("JobDetails").Rows(0)("RoadNames"))
            If mStr = sNOTSETYET Then mStr = myTenSorJobs.JobFile

            If (File.GetAttributes(myTenSorJobs.DataPath & "\" & myTenSorJobs.JobFile) And _
                IO.FileAttributes.ReadOnly) = IO.FileAttributes.ReadOnly Then
                ' the file cannot be saved anyway, so ask if it is OK to close
                myres = MessageBox.Show("There have been changes to this data (" & mStr & ");" & _
                    " this file is Read-Only. If you close now you will lose those changes. Is this OK?", _
                    "TenSoR Save Enquiry", _
                    MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                ' For a read-only file, Yes closes and drops the changes, and No keeps the form
                ' open.
                If myres = DialogResult.Yes Then
                    'Abort
                ElseIf myres = DialogResult.No Then
                    e.Cancel = True
                End If
            Else
                myres = MessageBox.Show("There have been changes to this data (" & mStr & "). Do you want to save them?" & _
                    " Pressing No will revert the file to its previous state.", "TenSoR Save Enquiry", _
                    MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                ' Yes saves and then closes, No closes without saving, and Cancel keeps the form
                ' open.
                Select Case myres
                    Case DialogResult.Yes

                        mnusSaveJob.PerformClick()
                    Case DialogResult.No
                    Case DialogResult.Cancel
                        e.Cancel = True
                End Select
            End If
        End If
        ' do not go through all this if pressed cancel to not close the project
        If e.Cancel = False And tvSites.GetNodeCount(False) > 0 Then

            ' update currJobValue on JobAudit when closing a job
            'first set to topmost site before making the call

            If Not tvSites.SelectedNode Is tvSites.Nodes(0) Then
                ' select the top of the tree
                tvSites.SelectedNode = tvSites.Nodes(0)
                ' After the root is selected, messages are pumped until lblSum1 stops showing
                ' "Refreshing...", so the results read next reflect the whole job. This loop has
                ' no timeout.
                Set_TenderByRateMenu(False)
                Do
                    Application.DoEvents()

                Loop While lblSum1.Text = "Refreshing..."
            End If


            Dim rsSearch() As DataRow
            Dim myDR As DataRow
            ' rsSearch(0) is read below, so the audit Jobs table must hold a row for this job
            ' file.
            rsSearch = frmMain.tAud.dsTenSoR.Tables("Jobs").Select("JobFileName='" + _
                myTenSorJobs.JobFile + "'")

            Dim myrows() As DataRow
            ' Job version 13 keeps its price in Price2; other versions use Price. The sort puts
            ' rows with the fewest disqualifications, then the fewest "doesn't do" items, then the
            ' lowest price first, so myrows(0) is the preferred result.
            If myTenSorJobs.iCurrJobVersion = 13 Then
                myrows = myTenSorJobs.dsTenSoR.Tables("JobResults").Select(String.Empty, "cntDisqual , cntDoesntDo , Price2")
            Else
                myrows = myTenSorJobs.dsTenSoR.Tables("JobResults").Select(String.Empty, "cntDisqual , cntDoesntDo , Price")
            End If

            If Not myrows Is Nothing Then
                If myrows.GetLength(0) = 0 Then
                    ' no results, update audit with 0
                    UpdateAudit("CurrJobValue", 0)
                Else
                    ' A job with no linked ContID takes the best row across all results. A linked
                    ' job re-selects only that contractor's results, and myrows(0) then needs at
                    ' least one such row.
                    If IsDBNull(rsSearch(0)("ContID")) Then
                        ' not linked to a tender so look at all the sites, pick the lowest Total of the ones accepted
                        myDR = myrows(0)
                        If myTenSorJobs.iCurrJobVersion = 13 Then
                            UpdateAudit("CurrJobValue", myDR("Price2"))
                        Else
                            UpdateAudit("CurrJobValue", myDR("Price"))
                        End If
                    Else
                        'has an associated, linked rate
                        If myTenSorJobs.iCurrJobVersion = 13 Then
                            myrows = myTenSorJobs.dsTenSoR.Tables("JobResults").Select("ContID=" & _
                                        rsSearch(0)("ContID"), "cntDisqual , cntDoesntDo , Price2")
                        Else
                            myrows = myTenSorJobs.dsTenSoR.Tables("JobResults").Select("ContID=" & _
                                        rsSearch(0)("ContID"), "cntDisqual , cntDoesntDo , Price")
                        End If
                        'pick the lowest total of the ones accepted
                        myDR = myrows(0)
                        If myTenSorJobs.iCurrJobVersion = 13 Then
                            UpdateAudit("CurrJobValue", myDR("Price2"))
                        Else
                            UpdateAudit("CurrJobValue", myDR("Price"))
                        End If
                    End If
                End If
            End If

            ' let us close the thread
            If thr IsNot Nothing Then
                If Not thr.ThreadState = System.Threading.ThreadState.Stopped Then
                    thr.Abort()
                End If
            End If

            ' save size of frm and panels in Settings......
            M_AppSett.SaveSetting(TenSoRPrefs.FormSizeJobsHeight, CStr(Me.Height))
            M_AppSett.SaveSetting(TenSoRPrefs.FormSizeJobsWidth, CStr(Me.Width))

            M_AppSett.SaveSetting(TenSoRPrefs.ControlSizeJobSheetHeight, CStr(dgJobSheet.Height))
            M_AppSett.SaveSetting(TenSoRPrefs.ControlSizeSiteTreeWidth, CStr(tvSites.Width))
            M_AppSett.SaveSetting(TenSoRPrefs.ControlSizeSoRTreeWidth, CStr(TreeView1.Width))

            M_AppSett.SaveSetting(TenSoRPrefs.ControlSizeJobSheetColComments, CStr(dgJobSheet.TableStyles(0). _
                                              GridColumnStyles("Comments").Width))

            M_AppSett.SaveSetting(TenSoRPrefs.ControlSizeJobSheetColQuantity, CStr(dgJobSheet.TableStyles(0). _
                                              GridColumnStyles("Quantity").Width))
            M_AppSett.SaveSetting(TenSoRPrefs.ControlSizeJobSheetColRateCode, CStr(dgJobSheet.TableStyles(0). _
                                              GridColumnStyles("mCode").Width))
            If dgJobSheet.TableStyles(0).GridColumnStyles.Contains("Description") Then
                M_AppSett.SaveSetting(TenSoRPrefs.ControlSizeJobSheetColRateDescsC, CStr(dgJobSheet.TableStyles(0). _
                                                  GridColumnStyles("Description").Width))
            End If
            If dgJobSheet.TableStyles(0).GridColumnStyles.Contains("English") Then
                M_AppSett.SaveSetting(TenSoRPrefs.ControlSizeJobSheetColRateDescsE, CStr(dgJobSheet.TableStyles(0). _
                                                  GridColumnStyles("English").Width))
            End If
            M_AppSett.SaveSetting(TenSoRPrefs.ControlSizeJobSheetColSiteName, CStr(dgJobSheet.TableStyles(0). _
                                              GridColumnStyles("SiteName").Width))
            M_AppSett.SaveSetting(TenSoRPrefs.ControlSizeJobSheetColUnit, CStr(dgJobSheet.TableStyles(0). _
                                              GridColumnStyles("Unit").Width))
        End If
    End Sub


    Friend Sub PaintCell(ByVal sender As Object, ByVal e As MouseEventArgs)
    End Sub

    Friend Sub frmJobs_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus
        ' The paste state is re-read from frmMain's shared flag each time this form gains focus or
        ' is activated.
        mnusPasteSite.Enabled = frmMain.SitePasteAvailable
        Console.Write("at frmJobs_GotFocus")

    End Sub

    Friend Sub frmJobs_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        mnusPasteSite.Enabled = frmMain.SitePasteAvailable
        Console.WriteLine("at frmJobs_Activated")
    End Sub

    Friend Sub mnussJobDetailsView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnussJobDetailsView.Click
        Dim mystr As String = String.Empty
        Dim dt As DataTable = myTenSorJobs.dsTenSoR.Tables("JobDetails")

        ' The details are built as one tab-aligned text block from row 0. The version line shows
        ' the version's text followed by its number in brackets.
        If dt.Rows.Count >= 1 Then
            mystr &= ( _
                    sProjDescr + vbTab + ": " & _
                    dt.Rows(0)("Description") & vbCrLf _
                   )
            mystr &= ( _
                     sProjRoadNames + vbTab + ": " & _
                     dt.Rows(0)("RoadNames") & vbCrLf _
                     )
            mystr += ("FileName   " + vbTab + ": " + myTenSorJobs.JobFile + vbCrLf)
            mystr &= ( _
                        "Version       " + vbTab + ": " & _
                        myTenSorJobs.GetVersionText(dt.Rows(0)("JobVersion")) & "(" & _
                        dt.Rows(0)("JobVersion").ToString & ")" & vbCrLf _
                     )
            mystr += ( _
                        "Creation Date" + vbTab + ": " + _
                        CDate(dt.Rows(0)("rcdCreationDate")).ToShortDateString _
                     )

            MessageBox.Show(mystr, " TenSoR - Job Details", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Else
            MessageBox.Show("No Job Details have been set yet. Please use the Tools/Job Details/Edit menu item to set the Details", "TenSoR - Missing Information", MessageBoxButtons.OK, MessageBoxIcon.Information)

        End If
    End Sub

    Friend Sub mnussJobDetailsEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnussJobDetailsEdit.Click

        Dim myJD As New JobDetails
        ' JobDetails is a global class stored in Modules
        Dim frmJD As New frmSetJobDetails

        ' Existing details are loaded from row 0 into the dialog object. A job without details
        ' first gets a default row, so row 0 exists for the write-back below.
        If myTenSorJobs.dsTenSoR.Tables("JobDetails").Rows.Count >= 1 Then
            myJD.Description = CType(myTenSorJobs.dsTenSoR.Tables("JobDetails").Rows(0)("Description"), String)
            myJD.RoadNames = CType(myTenSorJobs.dsTenSoR.Tables("JobDetails").Rows(0)("RoadNames"), String)
            myJD.Engineer = CType(myTenSorJobs.dsTenSoR.Tables("JobDetails").Rows(0)("Engineer"), String)
        Else
            Dim myNewRow As DataRow
            myNewRow = myTenSorJobs.dsTenSoR.Tables("JobDetails").NewRow()
            ' Defaults come from the job file name, which must be at least eight characters. Its
            ' first three characters become the Engineer, and characters 4 to 8 are read as an OLE
            ' Automation date number for the creation date.
            myNewRow("Engineer") = myTenSorJobs.JobFile.Substring(0, 3)
            myNewRow("RoadNames") = sNOTSETYET
            myNewRow("Description") = sNOTSETYET
            myNewRow("JobFileName") = myTenSorJobs.JobFile
            myNewRow("JobVersion") = myTenSorJobs.iCurrJobVersion
            myNewRow("InternalVersion") = 333
            myNewRow("rcdCreationDate") = Date.FromOADate(CDbl(myTenSorJobs.JobFile.Substring(3, 5)))

            myTenSorJobs.dsTenSoR.Tables("JobDetails").Rows.Add(myNewRow)
        End If

        frmJD.Address = myJD

        ' set the prompt of the form!
        frmJD.mProjDesc = sProjDescr
        frmJD.mProjRN = sProjRoadNames
        frmJD.mProjEng = sProjENG

        ' Only an OK result writes the edited values back, marks the job unsaved, records them in
        ' settings and the audit, and rebuilds the site tree.
        If frmJD.ShowDialog() = Windows.Forms.DialogResult.OK Then
            mnusSaveJob.Enabled = True
            myJD = frmJD.Address
            myTenSorJobs.dsTenSoR.Tables("JobDetails").Rows(0)("Description") = myJD.Description
            myTenSorJobs.dsTenSoR.Tables("JobDetails").Rows(0)("RoadNames") = myJD.RoadNames
            myTenSorJobs.dsTenSoR.Tables("JobDetails").Rows(0)("Engineer") = myJD.Engineer

            M_AppSett.SaveSetting(TenSoRPrefs.LastFileDescr, myJD.RoadNames) 'store road names from Job Details in Settings
            UpdateAudit("JobDescr", myJD.RoadNames & "-" & myJD.Description)
            LoadUpSitesTree(String.Empty, String.Empty)

            'if need be update the form's File menu
            Dim i As Integer
            Dim j As Integer
            Dim k As Integer
            Dim s As String = String.Empty
            ' Val turns a non-numeric setting into 0, and the loop then does nothing.
            Dim iMaxCnt As Integer = CInt(Val(M_AppSett.GetSetting(TenSoRPrefs.MaxFilesToRemember)))
            For i = 1 To iMaxCnt
                ' Recent-file slots use keys made by joining a prefix with the slot number. For
                ' slot 2, "9992" holds the file name, while "9982" and "9972" receive the road
                ' names and description.
                If M_AppSett.GetSetting(CStr(999) + i.ToString) = myTenSorJobs.JobFile Then
                    'set names in setting
                    M_AppSett.SaveSetting(CStr(998) + i.ToString, myJD.RoadNames)
                    M_AppSett.SaveSetting(CStr(997) + i.ToString, myJD.Description)
                    'update the forms if any are open
                    If myJD.RoadNames <> sNOTSETYET And myJD.Description <> sNOTSETYET Then
                        'change menu captions
                        Dim myMnu As Menu = frmMain.FrmMain.Menu
                        If myMnu.MenuItems.Count > 0 Then
                            For j = 0 To myMnu.MenuItems.Count - 1
                                If myMnu.MenuItems(j).Text = "&File" Then
                                    For k = myMnu.MenuItems(j).MenuItems.Count - 1 To 0 Step -1
                                        ' The length check skips one-character captions.
                                        If myMnu.MenuItems(j).MenuItems(k).Text.Length > 1 Then
                                            If myMnu.MenuItems(j).MenuItems(k).Text.StartsWith("&" + CStr(i) + " ") Then
                                                myMnu.MenuItems(j).MenuItems(k).Text = "&" + i.ToString + _
                                                    " " + myJD.RoadNames + "(" + myJD.Description + ")"
                                            End If
                                        End If
                                    Next


                                End If
                            Next
                        End If
                    End If
                    ' Only the first slot matching this job file is updated.
                    Exit For
                End If
            Next


        End If

    End Sub

    Friend Sub mnusAddJobRate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnusAddJobRate.Click
        Dim NewSheet As New JSRItem
        Dim myfrm As New frmSetJSRItem
        Dim TheGoodOnes() As DataRow

        ' The selected SoR node's Tag is read as the parent code. New item codes fall strictly
        ' between that value and the next whole number.
        NewSheet.CodeParent = CDbl(TreeView1.SelectedNode.Tag)

        TheGoodOnes = myTenSorJobs.dsTenSoR.Tables("TheBigTable").Select _
                ("Coding>" & NewSheet.CodeParent & " AND Coding<" & NewSheet.CodeParent + 1.0, "Coding")

        ' give new sheet a coding that has not been used before in this parent....
        If TheGoodOnes.GetLength(0) < 1000 Then
            NewSheet.Coding = NewSheet.CodeParent
            ' be sure that the max value is unique
            Do
                NewSheet.Coding += 0.001
                TheGoodOnes = myTenSorJobs.dsTenSoR.Tables("TheBigTable").Select _
                    ("Coding=" & Math.Round(NewSheet.Coding, 3).ToString, "Coding")

            Loop While TheGoodOnes.GetLength(0) > 0
        Else
            MessageBox.Show("Error! Limit reached of number of items that can be added to this Rate!", _
                "TenSoR - Overflow of Storage", MessageBoxButtons.OK)
            Exit Sub
        End If

        ' populate with defaults and display dialog
        NewSheet.Description = "Type Description of this Item"
        NewSheet.Unit = "What is the unit of this rate?"
        NewSheet.English = "Type and abbreviated Description for the 'English' version"
        NewSheet.Heads = "RG"

        NewSheet.UserInfo = "Type any comments for User Information"

        NewSheet.Notes = "Version " + CStr(myTenSorJobs.iCurrJobVersion)
        NewSheet.CalcMethod = "A"
        ' Jobs before version 15 get a fixed MarkedUpBy value. Later versions copy the value most
        ' common in the job.
        If myTenSorJobs.iCurrJobVersion < 15 Then
            NewSheet.MarkedUpBy = "1>"
        Else
            NewSheet.MarkedUpBy = myTenSorJobs.GetMostCommonMarkedUpBy()
        End If
        myfrm.t = myTenSorJobs
        myfrm.JSRItem = NewSheet
        If myfrm.ShowDialog() = Windows.Forms.DialogResult.OK Then
            NewSheet = myfrm.JSRItem
            mnusSaveJob.Enabled = True
            Dim myDR As DataRow
            myDR = myTenSorJobs.dsTenSoR.Tables("TheBigTable").NewRow()
            ' The code is worked out again after the dialog closes, against the current table and
            ' the CodeParent the dialog returned. It is then rounded to three decimals through the
            ' "#.000" format.
            TheGoodOnes = myTenSorJobs.dsTenSoR.Tables("TheBigTable").Select _
                    ("Coding>" & NewSheet.CodeParent & " AND Coding<" & NewSheet.CodeParent + 1.0, "Coding")

            ' give new sheet a coding that has not been used before in this parent....
            If TheGoodOnes.GetLength(0) < 1000 Then
                NewSheet.Coding = NewSheet.CodeParent
                ' be sure that the max value is unique
                Do
                    NewSheet.Coding += 0.001
                    TheGoodOnes = myTenSorJobs.dsTenSoR.Tables("TheBigTable").Select _
                        ("Coding=" & Math.Round(NewSheet.Coding, 3).ToString, "Coding")

                Loop While TheGoodOnes.GetLength(0) > 0
                'just trim the decimal to 3 dp...
                NewSheet.Coding = CDbl(NewSheet.Coding.ToString("#.000"))

            Else
                MessageBox.Show("Error! Limit reached of number of items that can be added to this Rate!", "TenSoR - Overflow of Storage", MessageBoxButtons.OK)
                Exit Sub
            End If

            myDR("Coding") = NewSheet.Coding
            myDR("Description") = NewSheet.Description
            myDR("Unit") = NewSheet.Unit
            myDR("English") = NewSheet.English
            myDR("Heads") = NewSheet.Heads
            ' A new item starts with a zero rate, stored in the table's encoded form. Its Notes
            ' column is built from a fixed character and the job version, not from the dialog's
            ' Notes text.
            myDR("Rate") = myTenSorJobs.Encrypt(0.0)

            myDR("UserInfo") = NewSheet.UserInfo
            myDR("Notes") = ChrW(254) & CStr(myTenSorJobs.iCurrJobVersion)

            myDR("CodeParent") = NewSheet.CodeParent
            myDR("rcdCreationDate") = Date.Now()
            myDR("CalcMethod") = NewSheet.CalcMethod
            myDR("MarkedUpBy") = NewSheet.MarkedUpBy
            myTenSorJobs.dsTenSoR.Tables("TheBigTable").Rows.Add(myDR)

            ' SHOW NEW TREE
            LoadUpSoRTree()

            ' expand the node and make it visible!!!
            TreeView1.SelectedNode = FindSelNode(TreeView1.Nodes(0), NewSheet.CodeParent)
            If Not TreeView1.SelectedNode Is Nothing Then
                TreeView1.SelectedNode.Expand()
                TreeView1.SelectedNode.EnsureVisible()
            End If
        End If

    End Sub


End Class
