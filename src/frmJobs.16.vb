' Lets the user rename a Site or SubSite and cut, copy and paste a SubSite in the sites tree. Copy
' stages the selected SubSite row, its JobSheet lines and, for lines with fractional codes, the
' matching TheBigTable and Rates rows into tables prefixed "t" inside frmMain.t.dsTenSoR, where
' every job window can reach them. Cut runs Copy through PerformClick and then deletes the source
' rows. Paste reads those staged tables into this job's DataSet under the selected Site, so a Copy
' must have run first. It gives new IDs, de-duplicates names and rates, and sends lines whose
' codes have no "RateDescs" child rows to frmRateNudge until none are left.
Imports System.Data.SqlClient
Imports System.Math
Partial Public Class frmJobs
    Inherits System.Windows.Forms.Form
    Private Delegate Sub ReportDoneWorking_Delegate(ByVal Arg As Object)
#Region " My Global Variables "
#End Region


    Private Enum VerificationResult
        VerifiedOK
        VerifiedAfterCorrection
        CouldntVerify
    End Enum

    Friend Enum frmJobsChooseResponse
        ChooseOK
        ChooseNA
        ChooseCancel
    End Enum



    ''' <summary>
    ''' Renames the selected node's row in place in the "Sites" or "SubSites" table, refusing names
    ''' already used in the same scope.
    ''' </summary>
    Friend Sub mnusRenameSite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnusRenameSite.Click
        Dim SiteTypeLbl As String
        Dim sSTmp As String
        Dim sCleanName As String
        Dim SiteTSort As String
        Dim r() As DataRow
        ' Image index 5 marks a Site node, and any other index is treated as a SubSite.
        SiteTypeLbl = IIf(tvSites.SelectedNode.ImageIndex = 5, "Site", "SubSite")
        With tvSites.SelectedNode()
            ' The node whose text equals sNameOfMarkupSSite can never be renamed.
            If .Text <> myTenSorJobs.sNameOfMarkupSSite Then
                sSTmp = InputBox("Enter a new name for This " & SiteTypeLbl & "..", "TenSoR " & SiteTypeLbl & " Names", .Text)
                ' Adding "s" turns the label into the table name, "Sites" or "SubSites", which is
                ' used for the Select calls below.
                SiteTypeLbl += "s"
                ' Cancelling the InputBox returns an empty string, so the name stays as it is.
                If sSTmp <> String.Empty And sSTmp <> .Text Then
                    If SiteTypeLbl = "Sites" Then
                        SiteTSort = String.Empty
                    Else
                        ' The "S" prefix switches the column names from SiteName/SiteID to
                        ' SSiteName/SSiteID.
                        SiteTSort = "S"
                    End If

                    If SiteTypeLbl = "Sites" Then
                        sCleanName = SiteTSort + "SiteName = '" & sSTmp.Replace("'", "''") & "'"
                    Else
                        ' SubSite names only need to be unique within the parent Site. For
                        ' example, renaming to O'Hare under parent tag 12 gives SiteID='12' AND
                        ' SSiteName = 'O''Hare'.
                        sCleanName = "SiteID='" & .Parent.Tag & "' AND " & SiteTSort & "SiteName = '" & sSTmp.Replace("'", "''") & "'"
                    End If


                    r = myTenSorJobs.dsTenSoR.Tables(SiteTypeLbl).Select(sCleanName)
                    If r.Length = 0 Then 'we are not going to rename it to an existing name..
                        Try
                            ' The row is found by both its ID and its current name. If nothing
                            ' matches, r(0) throws, and the message below reports 0 as detail 3.
                            r = myTenSorJobs.dsTenSoR.Tables(SiteTypeLbl).Select(SiteTSort + "SiteID='" & .Tag & "' AND " & SiteTSort & "SiteName = '" & .Text.Replace("'", "''") & "'")
                            r(0)(SiteTSort + "SiteName") = sSTmp
                            ' The job sheet's Site/SubSite names are rebuilt when the renamed node is selected again.
                            NeedsToReDoSiteShow = True
                            LoadUpSitesTree(sSTmp, .Tag)
                            Me.mnusSaveJob.Enabled = True
                        Catch ex As Exception
                            Dim k As String = String.Empty
                            MessageBox.Show("Error Renaming01: " & _
                                "Please inform Alex at Contoso Support, or Jamie Doe. " & _
                                "Please make a note of, and pass on these details:" & Chr(13) & Chr(10) & _
                                "1." & SiteTypeLbl & "; 2." & SiteTSort & "; 3." & r.GetLength(0) & _
                                "; 4." & sSTmp & "; 5." & .Tag & "; 6." & .Text & ";" & Chr(13) & Chr(10) & _
                                "7." & ex.Message, "TenSoR Error", MessageBoxButtons.OK)
                        End Try
                    Else
                        MessageBox.Show("That name already exists in the list of " & SiteTypeLbl & ". Please try again with a different name.", "TenSoR Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit Sub
                    End If
                End If

            Else
                MessageBox.Show("You cannot rename this SubSite.The name is fixed by TenSoR!", "TenSoR - Cannot rename", MessageBoxButtons.OK)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Copy only works on SubSite nodes (image index 6). The staged tables outlive this form
    ''' because they live in frmMain.t's DataSet.
    ''' </summary>
    Friend Sub mnusCopySite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnusCopySite.Click
        If Not tvSites.SelectedNode Is Nothing AndAlso tvSites.SelectedNode.ImageIndex = 6 Then
            ' Only tSubSites is checked, but all four staged tables are removed together, so they
            ' are expected to always exist as a set. Removing a table by a name that is not
            ' present throws ArgumentException.
            If frmMain.t.dsTenSoR.Tables.Contains("tSubSites") Then
                frmMain.t.dsTenSoR.Tables.Remove("tSubSites")
                frmMain.t.dsTenSoR.Tables.Remove("tJobSheet")
                frmMain.t.dsTenSoR.Tables.Remove("tTheBigTable")
                frmMain.t.dsTenSoR.Tables.Remove("tRates")
            End If
            Dim dtSubSites As DataTable, dtJobSheet As DataTable, dtrL As DataRow, dcL As DataColumn, rL() As DataRow
            Dim dtTheBigTable As DataTable, dtRates As DataTable
            ' Clone copies the structure without any rows. The SQL extended properties are then
            ' cleared, so the staged tables carry no statements.
            dtSubSites = myTenSorJobs.dsTenSoR.Tables("SubSites").Clone
            dtSubSites.TableName = "tSubSites"
            dtSubSites.ExtendedProperties("SQLs") = Nothing
            dtSubSites.ExtendedProperties("SQLi") = Nothing
            dtSubSites.ExtendedProperties("SQLu") = Nothing
            dtSubSites.ExtendedProperties("SQLd") = Nothing
            dtJobSheet = New DataTable
            dtJobSheet.TableName = "tJobSheet"
            frmMain.t.dsTenSoR.Tables.Add(dtSubSites)
            For Each dcL In myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns
                ' SiteID is added as a plain column without its expression, so it holds the value
                ' copied from the source row.
                If dcL.ColumnName = "SiteID" Then
                    dtJobSheet.Columns.Add(New DataColumn(dcL.ColumnName, dcL.DataType))
                Else
                    dtJobSheet.Columns.Add(New DataColumn(dcL.ColumnName, dcL.DataType, dcL.Expression))
                End If
            Next
            dtJobSheet.ExtendedProperties("SQLs") = Nothing
            dtJobSheet.ExtendedProperties("SQLd") = Nothing
            dtJobSheet.ExtendedProperties("SQLu") = Nothing
            dtJobSheet.ExtendedProperties("SQLi") = Nothing
            frmMain.t.dsTenSoR.Tables.Add(dtJobSheet)

            dtTheBigTable = myTenSorJobs.dsTenSoR.Tables("TheBigTable").Clone
            dtTheBigTable.TableName = "tTheBigTable"
            dtTheBigTable.ExtendedProperties("SQLs") = Nothing
            dtTheBigTable.ExtendedProperties("SQLi") = Nothing
            dtTheBigTable.ExtendedProperties("SQLu") = Nothing
            dtTheBigTable.ExtendedProperties("SQLd") = Nothing
            frmMain.t.dsTenSoR.Tables.Add(dtTheBigTable)

            dtRates = myTenSorJobs.dsTenSoR.Tables("Rates").Clone
            dtRates.TableName = "tRates"
            dtRates.ExtendedProperties("SQLs") = Nothing
            dtRates.ExtendedProperties("SQLi") = Nothing
            dtRates.ExtendedProperties("SQLu") = Nothing
            dtRates.ExtendedProperties("SQLd") = Nothing
            frmMain.t.dsTenSoR.Tables.Add(dtRates)


            ' Only the first matching SubSite row is staged. If the Select finds no row, rL(0)
            ' throws.
            rL = myTenSorJobs.dsTenSoR.Tables("SubSites").Select("SSiteID = '" & tvSites.SelectedNode.Tag & "'")

            dtrL = dtSubSites.NewRow
            dtrL.ItemArray = rL(0).ItemArray
            dtSubSites.Rows.Add(dtrL)

            rL = myTenSorJobs.dsTenSoR.Tables("JobSheet").Select("SSiteId = '" & tvSites.SelectedNode.Tag & "'")
            Dim dtrO As DataRow
            For Each dtrO In rL
                dtrL = dtJobSheet.NewRow
                dtrL.ItemArray = dtrO.ItemArray
                dtJobSheet.Rows.Add(dtrL)
                ' A line whose code has a fractional part needs its TheBigTable entry copied too.
                ' For example, Code 1204.5 differs from Int 1204, while 1204 would not.
                If dtrO("Code") <> Int(dtrO("Code")) Then
                    'Add a sub-item as well (if a slave of a master rate)
                    dtrL = dtTheBigTable.NewRow()
                    Dim r2(), rAT() As DataRow
                    ' Only the first TheBigTable match is staged, but every Rates row with the
                    ' same Coding is staged.
                    r2 = myTenSorJobs.dsTenSoR.Tables("TheBigTable").Select("Coding = " & dtrO("Code"))
                    If r2.Length > 0 Then
                        dtrL.ItemArray = r2(0).ItemArray
                        dtTheBigTable.Rows.Add(dtrL)
                        rAT = myTenSorJobs.dsTenSoR.Tables("Rates").Select("Coding = " & dtrO("Code"))
                        If rAT.Length > 0 Then
                            Dim rTH As DataRow
                            For Each rTH In rAT
                                dtrL = dtRates.NewRow
                                dtrL.ItemArray = rTH.ItemArray
                                dtRates.Rows.Add(dtrL)
                            Next
                        End If
                    End If
                End If
            Next
            ' Every job window offers Paste from now on.
            frmMain.SitePasteAvailable = True
        Else
            ' sCopyText reads "Cut" while the Cut handler is driving this method, so the failure
            ' message names the right action.
            MessageBox.Show("Unable to " & sCopyText.ToLower & " SubSite", "TenSoR " & sCopyText & " failure!", MessageBoxButtons.OK)
        End If
    End Sub


    Friend Sub mnusCutSite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnusCutSite.Click
        If Not tvSites.SelectedNode Is Nothing AndAlso tvSites.SelectedNode.ImageIndex = 6 Then
            ' PerformClick runs the Copy handler synchronously, which stages the data before the
            ' source rows below are deleted. sCopyText is restored straight afterwards.
            sCopyText = "Cut"
            mnusCopySite.PerformClick()
            sCopyText = "Copy"
            Dim rL() As DataRow, r As DataRow
            rL = myTenSorJobs.dsTenSoR.Tables("SubSites").Select("SSiteID = '" & tvSites.SelectedNode.Tag & "'")
            For Each r In rL
                ' Delete only marks the rows as deleted until the DataSet changes are accepted.
                ' Rows still in the Added state are removed at once.
                r.Delete()
            Next

            rL = myTenSorJobs.dsTenSoR.Tables("JobSheet").Select("SSiteId = '" & tvSites.SelectedNode.Tag & "'")
            For Each r In rL
                r.Delete()
            Next

            LoadUpSitesTree("", "")
            Me.mnusSaveJob.Enabled = True
        Else
            MessageBox.Show("Unable to cut a site.Please select a SubSite", "TenSoR Cut failure!", MessageBoxButtons.OK)
        End If
    End Sub

    ''' <summary>
    ''' Paste is only allowed on a Site node (image index 5). The staged SubSite is attached to that
    ''' Site.
    ''' </summary>
    Friend Sub mnusPasteSite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnusPasteSite.Click

        If Not tvSites.SelectedNode Is Nothing Then
            If tvSites.SelectedNode.ImageIndex = 5 Then
                Dim bSomeRatesLost As Boolean = False
                Dim sLostRateCodes As String = String.Empty
                'Copy the SubSite Data

                Dim tSubSites As DataTable = frmMain.t.dsTenSoR.Tables("tSubSites")
                Dim SubSites As DataTable = myTenSorJobs.dsTenSoR.Tables("SubSites")
                Dim NewParentSiteId As String = tvSites.SelectedNode.Tag, NewSSiteParentId As String
                Dim drL As DataRow = SubSites.NewRow
                'Copy the TheBigTable (and Rates) Data
                Dim tTBT As DataTable = frmMain.t.dsTenSoR.Tables("tTheBigTable")
                Dim TBT As DataTable = myTenSorJobs.dsTenSoR.Tables("TheBigTable")
                ' This job's first TheBigTable row acts as a template. Its Notes value overwrites
                ' the Notes of every pasted row, and the table must have at least one row.
                Dim tTBTrow As DataRow = TBT.Rows(0)
                ' This is set as soon as any staged row has been processed, even if the duplicate
                ' check then skipped it.
                Dim HaveCopiedTBT As Boolean = False  'just checking to see if we actually moved any....

                Try
                    For Each drI As DataRow In tTBT.Rows
                        drL = TBT.NewRow
                        For Each dcI As DataColumn In TBT.Columns
                            If tTBT.Columns.Contains(dcI.ColumnName) Then
                                drL(dcI.ColumnName) = drI(dcI.ColumnName)
                            Else
                                drL(dcI.ColumnName) = dcI.DefaultValue
                            End If
                        Next
                        If tTBTrow("Notes") <> drL("Notes").ToString Then drL("Notes") = tTBTrow("Notes")
                        ' A row is only added when no row with the same Coding and Notes exists,
                        ' so pasting twice adds nothing new.
                        If TBT.Select("Coding=" & drL("Coding") & " AND Notes='" & drL("Notes").ToString.Replace("'", "''") & "'").Length = 0 Then
                            TBT.Rows.Add(drL)
                        End If
                        HaveCopiedTBT = True

                    Next
                Catch ex As Exception
                    If Debugger.IsAttached Then Debugger.Break()
                End Try

                Dim tRATES As DataTable = frmMain.t.dsTenSoR.Tables("tRates")
                Dim RATES As DataTable = myTenSorJobs.dsTenSoR.Tables("Rates")
                ' The first Rates row supplies this job's Version, which replaces the Version of
                ' each pasted rate.
                Dim tRATErow As DataRow = RATES.Rows(0)
                Try
                    For Each drI As DataRow In tRATES.Rows
                        drL = RATES.NewRow
                        For Each dcI As DataColumn In RATES.Columns
                            If tRATES.Columns.Contains(dcI.ColumnName) Then
                                drL(dcI.ColumnName) = drI(dcI.ColumnName)
                            Else
                                drL(dcI.ColumnName) = dcI.DefaultValue
                            End If
                        Next
                        If tRATErow("Version") <> drL("Version").ToString Then drL("Version") = tRATErow("Version")
                        ' A rate is only added when its contract and version already hold some
                        ' other coding and do not yet hold this one. For example, ContID 3,
                        ' Version 2, Coding 1204.5 is added if 1204 exists there but 1204.5 does
                        ' not.
                        If RATES.Select("ContID=" & drL("ContID") & " AND Version=" & drL("Version") & " AND Coding<>" & drL("Coding")).Length > 0 _
                            AndAlso RATES.Select("ContID=" & drL("ContID") & " AND Version=" & drL("Version") & " AND Coding=" & drL("Coding")).Length = 0 Then
                            RATES.Rows.Add(drL)
                        End If


                    Next
                Catch ex As Exception
                    If Debugger.IsAttached Then Debugger.Break()
                End Try



                drL = SubSites.NewRow
                ' Only the first staged SubSite row is used.
                drL.ItemArray = tSubSites.Rows(0).ItemArray
                drL("SSiteID") = myTenSorJobs.GenerateID("SSite", sLic)
                drL("SiteID") = NewParentSiteId
                'we need to know how many SubSites with the same name are going to be pasted in this site
                'so we can account for them...
                Dim SSiteName As String = drL("SSiteName")
                ' Removes an earlier copy prefix. For example, "Copy(2) of Roof" becomes "Roof",
                ' so the new prefix is not stacked on the old one.
                If SSiteName.StartsWith("Copy(") Then SSiteName = SSiteName.Substring(SSiteName.IndexOf(") of ") + 5)
                ' The LIKE pattern has wildcards on both sides, so every name in the target Site
                ' that contains the base name is counted.
                Dim rSh() As DataRow = myTenSorJobs.dsTenSoR.Tables("SubSites").Select("SiteID='" & NewParentSiteId & "' AND SSiteName LIKE '*" & SSiteName.Replace("'", "''") & "*'")
                If rSh.GetLength(0) = 0 Then
                    drL("SSiteName") = SSiteName
                Else
                    ' For example, if "Roof" and "Copy(1) of Roof" already exist, 2 rows match and
                    ' the new name becomes "Copy(2) of Roof".
                    drL("SSiteName") = "Copy(" & rSh.GetLength(0) & ") of " & SSiteName
                End If

                drL("rcdCreationDate") = Date.Now
                NewSSiteParentId = drL("SSiteID")

                SubSites.Rows.Add(drL)
                Dim tJobSheet As DataTable = frmMain.t.dsTenSoR.Tables("tJobSheet")
                Dim JobSheet As DataTable = myTenSorJobs.dsTenSoR.Tables("JobSheet")
                'Copy the JobSheet Information
                Dim trL As DataRow

                'We need to test for the Item field in JobSheet being a duplicate against all of the Item fields in (this) JobSheet

                For Each trL In tJobSheet.Rows
                    drL = JobSheet.NewRow
                    ' Whole rows are copied when the column counts agree. Otherwise only Code,
                    ' Quantity and Comments carry over.
                    If drL.ItemArray.Length = trL.ItemArray.Length Then
                        drL.ItemArray = trL.ItemArray
                    Else

                        drL("Code") = trL("Code")
                        drL("Quantity") = trL("Quantity")
                        drL("Comments") = trL("Comments")
                    End If
                    ' The new Item reuses the text before the first hyphen of the old Item, so
                    ' "JS-00042" gives the prefix "JS". An old Item must contain a hyphen, or
                    ' Substring is given -1 and throws.
                    drL("Item") = myTenSorJobs.GenerateID(trL("Item").ToString.Substring(0, trL("Item").ToString.IndexOf("-")), sLic)
                    drL("SSiteID") = NewSSiteParentId
                    drL("rcdCreationDate") = Date.Now
                    'need to make sure that the resulting rateCode is within the physical range allowed!
                    If drL.GetChildRows("RateDescs").Length = 0 Then
                        'Some of these rate codes are off the range (within term..as we have switched  the current term 
                        ' unbeknown to the 'outside world'
                        bSomeRatesLost = True
                        ' Codes are collected as a comma-joined list, for example
                        ' "1204.5,1207.25,". The trailing comma is trimmed further down before the
                        ' list is used in an IN filter.
                        sLostRateCodes &= drL("Code") & ","
                    End If

                    ' A clash on Item retries with a fresh Item ID until the add succeeds. Any
                    ' other failure to add skips the row.
                    Dim HaveWeSuceeded As Boolean = False
                    Do
                        Try

                            JobSheet.Rows.Add(drL)
                            HaveWeSuceeded = True
                        Catch ex As ConstraintException
                            drL("Item") = myTenSorJobs.GenerateID(trL("Item").ToString.Substring(0, trL("Item").ToString.IndexOf("-")), sLic)
                            HaveWeSuceeded = False
                        Catch ex As Exception
                            Exit Do
                        End Try
                    Loop Until HaveWeSuceeded

                Next
                'Refresh the SoR if necessary


                If HaveCopiedTBT Then
                    ' The SoR tree is only rebuilt when staged TheBigTable rows were processed.
                    LoadUpSoRTree()
                    SetRateCodeVis()
                End If

                LoadUpSitesTree("", "")
                SetSiteNameCol()

                Me.mnusSaveJob.Enabled = True
                sLostRateCodes = sLostRateCodes.Trim(",")

                'Here we need a loop to show the nudger every time..
                If bSomeRatesLost Then
                    ' Clearing the selection keeps the site view from reacting while rows are
                    ' deleted or re-coded.
                    tvSites.SelectedNode = Nothing
                    Dim dvNudge As DataView
                    Do
                        ' The view is rebuilt on each pass. Deleted rows, and rows re-coded to a
                        ' code outside the list, drop out, and the loop ends when none remain. The
                        ' filter covers the whole JobSheet, not only the pasted SubSite.
                        dvNudge = New DataView(myTenSorJobs.dsTenSoR.Tables("JobSheet"), "Code in (" & sLostRateCodes & ")", JobSheetSort, DataViewRowState.CurrentRows)
                        If dvNudge.Count > 0 Then
                            Dim dvRowV As DataRowView = dvNudge(0)
                            Dim frmRateNudger As New frmRateNudge(dvNudge, myTenSorJobs.iCurrJobVersion)
                            frmRateNudger.ShowDialog()
                            ' Closing the nudger without a choice (NotSetYet) deletes the line
                            ' just like DeleteRow. Any other result leaves the row in place, so
                            ' the same row is offered again.
                            Select Case frmRateNudger.Result
                                Case frmRateNudge.NudgeResult.NotSetYet, frmRateNudge.NudgeResult.DeleteRow
                                    dvRowV.Delete()
                                Case frmRateNudge.NudgeResult.ChangeNumber
                                    dvRowV("Code") = frmRateNudger.NewRateCode
                            End Select

                        Else
                            Exit Do
                        End If

                    Loop
                    ' The flag makes the Site/SubSite names on the job sheet get rebuilt after
                    ' lines were deleted or re-coded.
                    Me.NeedsToReDoSiteShow = True
                    SetSiteNameCol()
                End If
                SetRateColtoDec()
                ' The pasted and re-coded lines take this job's rates, shown codes and mark-ups.
                SetRateCodeVis()
                SetThisRateCol()
                SetThisMarkUp_CalcMethods()
            End If
        End If

    End Sub

End Class
