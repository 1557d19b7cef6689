' Event handlers and helpers on the jobs form that tie the job sheet grid to the rates tree. They
' filter the sheet to one rate code across all subsites, move a line to a sibling code, total and
' value a rate, delete a rate from a subsite, and add rate rows together with their parent and
' group rates. The grid shows the shared DataView dv through the binding manager myBMB, and the
' handlers read and write the JobSheet, TheBigTable, Rates and Contractors tables of
' myTenSorJobs.dsTenSoR. mnusFindAllRate_Click builds the popFindAll menu whose items call
' mnuNudgeRate, and dgJobSheet_MouseDown only attaches that menu, recording the clicked row in
' CurrDGRow, while the view is filtered by Code. New rows carry either heading data only or a
' quantity and one price column per contractor, filled from the Rates table for the current job
' version.
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports TenSoR.clsUsefulStuff
Imports System.Data.OleDb

Partial Public Class frmJobs

    Inherits System.Windows.Forms.Form
    '
    '
    '

    Private n As Integer
    '
    Friend Sub mnusFindAllRate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnusFindAllRate.Click
        'Filter by Rate chosen from the RatesTree Context menu
        tvSites.SelectedNode = Nothing
        ' The tag is rounded to three decimals as everywhere else codes are compared; e.g. a tag
        ' of 2710129 gives the filter "Code=2710129", which spans every subsite, so the subsite
        ' tree selection is cleared above.
        dv = New DataView(myTenSorJobs.dsTenSoR.Tables("JobSheet"), "Code=" & _
            CType(Decimal.Round(CType(CurrNode.Tag, Decimal), 3), String), JobSheetSort, DataViewRowState.CurrentRows)
        dv.AllowNew = False
        ' SetDataBinding with an empty member binds the grid straight to the view, and the grid's
        ' DataSourceChanged handler then clears the selection.
        dgJobSheet.SetDataBinding(CType(dv, Object), String.Empty)
        ' myBMB is what later handlers use to move the current row and read myBMB.Current, so it
        ' must be fetched again for each new view.
        myBMB = CType(Me.BindingContext(dv, String.Empty), BindingManagerBase)
        NeedsToReDoSiteShow = True
        '
        SetSiteNameCol()
        '
        '=======================
        'Build popFindAll
        popFindAll.MenuItems.Clear()
        ' Every sibling under the chosen rate's tree parent, except the rate itself, becomes a
        ' menu item; e.g. siblings tagged 2710126, 2710129 and 2710131 with 2710129 chosen give
        ' two items. The Do loop runs at least once, which holds since the parent has the chosen
        ' node as a child.
        Dim CurrTNode As TreeNode = CurrNode.Parent.FirstNode
        Do
            If CurrTNode.Tag <> CurrNode.Tag Then
                ' The caption starts with the nine characters "Nudge to ", so mnuNudgeRate reads
                ' the code from position 9.
                popFindAll.MenuItems.Add(New MenuItem("Nudge to " & _
                    CurrTNode.Tag & " - " & CurrTNode.Text, _
                    New System.EventHandler(AddressOf mnuNudgeRate)))
            End If
            CurrTNode = CurrTNode.NextNode
        Loop Until CurrTNode Is Nothing
        '
    End Sub
    '
    Friend Sub mnuNudgeRate(ByVal sender As Object, ByVal e As System.EventArgs)
        '
        If myBMB.Count <= 0 Then
            ' With no rows in the view there is no line to move.
            Exit Sub
        End If
        '
        Dim dblNudgedCode As Double = Val(CType(CType(sender, Object).text, Object).substring(9, 11))
        ' The code above was read from the caption: Substring(9, 11) takes eleven characters after
        ' "Nudge to " and Val keeps the leading number, so "Nudge to 2710129 - Kerbs" gives
        ' "2710129 - K" and then 2710129.
        Console.WriteLine("Nudging to " & dblNudgedCode & " for row(" & CurrDGRow & ")")
        ' CurrDGRow was set by dgJobSheet_MouseDown at the right click that opened this menu; both
        ' the grid selection and myBMB.Position move to it so myBMB.Current is that line.
        dgJobSheet.Select(CurrDGRow)
        myBMB.Position = CurrDGRow
        '
        '======================================
        Dim myDRV2 As System.Data.DataRowView = CType(myBMB.Current, DataRowView)
        '
        If dblNudgedCode.ToString.EndsWith("0") Then
            ' Codes whose text ends in 0 get no mCode unless they have a fractional part, which
            ' the next test restores: 2710120 leaves mCode null, while 2710129 and 2710125.5 store
            ' the code. A null mCode makes the tooltip show the line's comments.
            myDRV2.Item("mCode") = DBNull.Value
        Else
            myDRV2.Item("mCode") = dblNudgedCode
        End If
        If dblNudgedCode <> Int(dblNudgedCode) Then
            myDRV2.Item("mCode") = dblNudgedCode
        End If
        Dim drNudged As DataRow = myDRV2.Row
        ' Changing Code takes the row out of this view's "Code=" filter, so it leaves the grid.
        myDRV2.Item("Code") = dblNudgedCode
        ' The line takes its new code's rates and mark-ups as the lines do when the job is loaded.
        For Each drContr As DataRow In myTenSorJobs.dsTenSoR.Tables("Contractors").Rows
            If drNudged.Table.Columns.Contains("Col" & drContr.Item("ContID").ToString) Then drNudged.Item("Col" & drContr.Item("ContID").ToString) = DBNull.Value
        Next
        ' The old code's per-contractor price columns were cleared just above, before
        ' SetThisRateCol and SetThisMarkUp_CalcMethods run.
        SetThisRateCol()
        SetThisMarkUp_CalcMethods()
        '=======================================
        'Move back up to previous entry to stay on same row on screen
        If myBMB.Count > 0 Then : myBMB.Position -= 1 : End If
        '
    End Sub
    '
    '==================================================================================================
    '
    Friend Sub dgJobSheet_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgJobSheet.MouseDown
        '
        Dim Myhti As DataGrid.HitTestInfo
        ' The context menu is chosen at each press, so a click on a line offers the Nudge menu
        ' only while the view is filtered to one code by mnusFindAllRate_Click.
        Myhti = dgJobSheet.HitTest(e.X, e.Y)
        Select Case Myhti.Type
            Case DataGrid.HitTestType.Cell, DataGrid.HitTestType.RowHeader
                If dv.RowFilter.StartsWith("Code") Then
                    ' The row number is kept for mnuNudgeRate; -999 marks that no line was hit.
                    CurrDGRow = Myhti.Row
                    dgJobSheet.ContextMenu = popFindAll
                Else
                    CurrDGRow = -999
                    dgJobSheet.ContextMenu = Nothing
                End If
                '
            Case Else
                CurrDGRow = -999
                dgJobSheet.ContextMenu = Nothing
                '
        End Select
    End Sub
    '
    Private Sub dgJobSheet_DataSourceChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgJobSheet.DataSourceChanged
        ' Each view of the job sheet starts with no rows selected, as on Windows.
        DropSelection(dgJobSheet)
    End Sub
    '
    Friend Sub dgJobSheet_Mousemove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgJobSheet.MouseMove
        'Show Tooltips
        Dim Myhti As DataGrid.HitTestInfo
        Dim intRow, intDVCount As Integer
        Dim mydr2 As DataRow
        '
        Dim strToolTipText As String = ToolTip1.GetToolTip(dgJobSheet)
        Dim sNewTTText As String = String.Empty
        '
        If strToolTipText <> strToolTipText.Trim Then
            ' A tip stored with surrounding spaces is replaced by its trimmed form, keeping the
            ' comparison at the end consistent.
            strToolTipText = strToolTipText.Trim
            ToolTip1.SetToolTip(dgJobSheet, strToolTipText)
        End If
        '
        Myhti = dgJobSheet.HitTest(e.X, e.Y)
        Select Case Myhti.Type
            Case DataGrid.HitTestType.Cell, DataGrid.HitTestType.RowHeader
                intRow = Myhti.Row
                intDVCount = dv.Count
                ' Only rows inside the view are read; a hit past the last row leaves the new tip
                ' empty.
                If intRow >= 0 And intRow < intDVCount Then
                    mydr2 = dv.Item(intRow).Row
                    ' Lines with an mCode may have a preset quantity; lines without one show their
                    ' Comments.
                    If Not IsDBNull(mydr2.Item("mCode")) Then
                        If myTenSorJobs.iCurrJobVersion >= 13 Then
                            ' From version 13 the CalcMethod column decides: C or E gives the
                            ' preset message. An empty CalcMethod also matches, since IndexOf of
                            ' an empty string returns 0.
                            If "CE".IndexOf(mydr2.Item("CalcMethod").ToString) > -1 Then
                                sNewTTText = "Quantity is preset for " & _
                                    mydr2.Item("mCode") & "-any quantity entered will be ignored"
                            Else
                                sNewTTText = mydr2.Item("Comments").ToString
                            End If
                        ElseIf mydr2.Item("mCode") = 2710129 Then
                            ' Before version 13 the preset codes are fixed: 2710129 always, and
                            ' 3130123 and 3130126 only up to version 5, after which their comments
                            ' show. Any other mCode leaves the tip empty.
                            sNewTTText = "Quantity is preset for 2710129-any quantity entered will be ignored"
                        ElseIf mydr2.Item("mCode") = 3130123 Then
                            If myTenSorJobs.iCurrJobVersion > 5 Then
                                If Not IsDBNull(mydr2.Item("Comments")) Then : sNewTTText = mydr2.Item("Comments") : End If
                            Else
                                sNewTTText = "Quantity is preset for 3130123-any quantity entered will be ignored"
                            End If
                        ElseIf mydr2.Item("mCode") = 3130126 Then
                            If myTenSorJobs.iCurrJobVersion > 5 Then
                                If Not IsDBNull(mydr2.Item("Comments")) Then : sNewTTText = mydr2.Item("Comments") : End If
                            Else
                                sNewTTText = "Quantity is preset for 3130126-any quantity entered will be ignored"
                            End If
                        End If
                    Else
                        If Not IsDBNull(mydr2.Item("Comments")) Then : sNewTTText = mydr2.Item("Comments") : End If
                    End If
                End If
                '
            Case Else
        End Select
        '
        If strToolTipText.Trim <> sNewTTText.Trim Then
            ' The tip is set again only when the trimmed text changes, so moving within one row
            ' does not reset it on every mouse move.
            ToolTip1.SetToolTip(dgJobSheet, sNewTTText.Trim)
        End If
        '
    End Sub
    '
    Friend Sub mnusTotThisRate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnusTotThisRate.Click
        'Total any Rate 
        '----------------------------------------------------------------------------
        Dim strMsg As String
        ' Sums Quantity over every JobSheet row with this code across all subsites. It values the
        ' total with the rate from TheBigTable or, for a job-specific rate, with the average
        ' contractor rate.
        Dim dblRate As Double = CType(CurrNode.Tag, Double)
        Dim objTotValue As Object = _
            myTenSorJobs.dsTenSoR.Tables("JobSheet").Compute _
            ("Sum (Quantity)", "Code = " & dblRate)
        ' Compute returns DBNull when no row matches or no quantity is set. The message then picks
        ' its reason from the code's form: 2710125.5 is job-specific, 2710120 a heading, and
        ' 2710129 a rate absent from the job.
        If objTotValue Is System.DBNull.Value Then
            '---------------------
            If dblRate <> Int(dblRate) Then
                strMsg = "This rate has no quantities, and therefore no Total Value. This is a 'job specific' rate."
            ElseIf dblRate.ToString.EndsWith("0") Then
                strMsg = "This rate has no quantities, and therefore no Total Value. The likely reason for this is " & _
                    "that this rate is a heading."
            Else
                strMsg = "This rate has no quantities, and therefore no Total Value. The likely reason for this is " & _
                    "that this job does not have that rate anywhere within it."
            End If

        Else
            Dim drRatesRowsMAIN() As DataRow = _
            myTenSorJobs.dsTenSoR.Tables("TheBigTable").Select("Coding = " & dblRate)
            '
            Dim dblAverage As Decimal
            ' A null decrypted main rate marks a job-specific rate, whose value comes from the
            ' Rates rows for this code and job version.
            If IsDBNull(myTenSorJobs.Decrypt(drRatesRowsMAIN(0).Item("Rate"))) Then
                'This is a 'Job Specific' rate
                Dim dblTotRates As Double = 0, intNumRates As Integer = 0
                ' One stored Rate value is excluded by its encrypted text, and only positive
                ' decrypted rates are averaged. Rates 10, 12 and 0 give an average of 11, and a
                ' total quantity of 5 then shows as 55.000.
                Dim drRatesRowsALL() As DataRow = myTenSorJobs.dsTenSoR.Tables("Rates").Select _
                ("Coding=" & dblRate & " AND Version = " & myTenSorJobs.iCurrJobVersion & " AND Rate <> '•ã–ú'")
                If drRatesRowsALL.Length > 0 Then
                    Dim drThisOne As DataRow
                    For Each drThisOne In drRatesRowsALL
                        If myTenSorJobs.Decrypt(drThisOne.Item("Rate")) > 0 Then
                            dblTotRates += myTenSorJobs.Decrypt(drThisOne.Item("Rate"))
                            intNumRates += 1
                        End If
                    Next
                    ' With no positive rate, dblAverage keeps its Decimal default, so the value
                    ' shows as 0.000.
                    If intNumRates > 0 Then dblAverage = (dblTotRates / intNumRates) * objTotValue
                    drThisOne = Nothing
                Else
                    dblAverage = Nothing
                End If
                drRatesRowsALL = Nothing
                '
            Else
                dblAverage = (myTenSorJobs.Decrypt(drRatesRowsMAIN(0).Item("Rate"))) * objTotValue
            End If
            ' Chr(10) puts the value on a second line of the message box.
            strMsg = "The total quantity of this rate is " & objTotValue & CType(Chr(10), String) & _
                "The value of that total at the current average is " & Format(dblAverage, "#0.000")

        End If

        MessageBox.Show(strMsg, "TenSoR - Total of Rate " & dblRate, MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub
    '
    Friend Sub DeleteRate_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        'Delete a Rate using the menu architecture
        '-----------------------------------------------------------------
        Dim strNewSubSiteID As String
        ' The menu item's tag holds the subsite ID, and its text after the first "/" is passed
        ' with that ID to LoadUpSitesTree before the row is looked up.
        strNewSubSiteID = CType(sender, TaggedMenuItem).MenuTag
        Console.WriteLine("Rate=" & CurrNode.Tag.ToString & "; SSiteID=" & strNewSubSiteID)
        LoadUpSitesTree(CType(sender, TaggedMenuItem).Text.Substring(CType(sender, TaggedMenuItem).Text.IndexOf("/") + 1), strNewSubSiteID)
        '
        Dim objJobKey(1) As Object
        objJobKey(0) = strNewSubSiteID
        objJobKey(1) = Decimal.Round(CType(CurrNode.Tag, Decimal), 3)
        ' dv.Find takes a key of subsite ID then code, in the order of the view's sort columns,
        ' and returns the row index or -1.
        Dim intFoundRow As Integer = dv.Find(objJobKey)
        If intFoundRow < myBMB.Count Then
            '
            If intFoundRow + 5 < myBMB.Count Then
                myBMB.Position = intFoundRow + 5
            Else
                myBMB.Position = intFoundRow + 1
            End If
        End If

        myBMB.Position = intFoundRow
        '
        'Test whether a child rate already exists for this rate in this subsite
        Dim drThisRow As DataRow
        ' A rate is not deleted while any child code (a TheBigTable row whose CodeParent is this
        ' code) is still in this subsite. In that case the first such child line is selected, an
        ' exclamation sound plays and the method returns.
        For Each drThisRow In _
                myTenSorJobs.dsTenSoR.Tables("TheBigTable").Select _
                ("CodeParent=" & Decimal.Round(CType(CurrNode.Tag, Decimal), 3))
            Dim drFoundRow() As DataRow = _
                    myTenSorJobs.dsTenSoR.Tables("JobSheet").Select _
                    ("SSiteID='" & strNewSubSiteID & "' AND Code=" & _
                    Decimal.Round(CType(drThisRow.Item("Coding"), Decimal), 3))
            If drFoundRow.Length > 0 Then
                objJobKey(1) = Decimal.Round(CType(drThisRow.Item("Coding"), Decimal), 3)
                intFoundRow = dv.Find(objJobKey)
                If intFoundRow < myBMB.Count Then
                    myBMB.Position = intFoundRow
                End If

                My.Computer.Audio.PlaySystemSound(System.Media.SystemSounds.Exclamation)
                Exit Sub
            End If
        Next
        '
        Dim drFoundRow2() As DataRow = _
        myTenSorJobs.dsTenSoR.Tables("JobSheet").Select _
        ("SSiteID='" & strNewSubSiteID & "' AND Code=" & _
        Decimal.Round(CType(CurrNode.Tag, Decimal), 3))
        ' Only a single undeleted match is removed; with no match nothing is deleted.
        If drFoundRow2.Length = 1 Then
            If drFoundRow2(0).RowState <> DataRowState.Deleted Then
                '
                drFoundRow2(0).Delete()
            End If
        End If
        '
        'A possible Preset situation follows ...
        If Decimal.Round(CType(CurrNode.Tag, Decimal), 3) = 2710129 Then
            ' Delete Rate 2710126
            drFoundRow2 = _
                myTenSorJobs.dsTenSoR.Tables("JobSheet").Select _
                ("SSiteID='" & strNewSubSiteID & "' AND Code=" & _
                Decimal.Round(CType(2710126, Decimal), 3))
            ' Codes 2710129 and 2710126 leave this subsite as a pair, whichever of the two is
            ' deleted.
            If drFoundRow2.Length = 1 Then
                If drFoundRow2(0).RowState <> DataRowState.Deleted Then
                    drFoundRow2(0).Delete()
                End If
            End If
        End If
        '
        If Decimal.Round(CType(CurrNode.Tag, Decimal), 3) = 2710126 Then
            ' Delete Rate 2710129
            drFoundRow2 = _
                myTenSorJobs.dsTenSoR.Tables("JobSheet").Select _
                ("SSiteID='" & strNewSubSiteID & "' AND Code=" & _
                Decimal.Round(CType(2710129, Decimal), 3))
            If drFoundRow2.Length = 1 Then
                If drFoundRow2(0).RowState <> DataRowState.Deleted Then
                    drFoundRow2(0).Delete()
                End If
            End If
        End If
        '
        miCountDelRows += 1
        mnusSaveJob.Enabled = True 'we are tampering with the data with this change
        '
    End Sub
    '
    Friend Sub mnusAddRate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnusAddRate.Click
        'Add a Rate
        '-----------
        If tvSites.SelectedNode Is Nothing AndAlso String.IsNullOrEmpty(sender.tag) Then Exit Sub
        ' The subsite comes from the sender's tag when it has one, otherwise from the selected
        ' subsite node; with neither, the method has already returned.
        If tvSites.SelectedNode IsNot Nothing Then Console.WriteLine("Rate=" & CurrNode.Tag.ToString & "; Subsite=" & tvSites.SelectedNode.Text & _
            " (SSiteID=" & tvSites.SelectedNode.Tag & ")")
        Dim strSSiteID As String
        If Not String.IsNullOrEmpty(sender.tag) Then
            strSSiteID = sender.tag
            If tvSites.SelectedNode Is Nothing OrElse sender.tag <> tvSites.SelectedNode.Tag Then
                ' A tagged subsite other than the selected one is added to the filter by widening
                ' every "')" ending; e.g. "SSiteID IN ('A','B')" becomes "SSiteID IN
                ' ('A','B','C')", so the new line shows in the grid.
                dv.RowFilter = dv.RowFilter.Replace("')", "','" & strSSiteID & "')")
            End If
        Else
            strSSiteID = tvSites.SelectedNode.Tag 'This is the default.
        End If
        AddCodeToJobsheet(CurrNode, strSSiteID)

    End Sub
    '
    Public Sub FindAndAddParents(ByVal pNode As TreeNode, _
            ByVal pCurrSubSiteID As String, _
            Optional ByVal sQuantity As Single = 0, Optional ByVal sSignId As String = "NoSignIDSupplied")
        'RECURSIVE!
        '
        '*****************************************
        '****THIS CODE HANDLES PARENT NODES*******
        '*****************************************
        Dim mydrJobSheet As DataRow
        ' Adds a JobSheet row for the node's rounded code in the subsite if none exists, then
        ' calls itself on the parent even when the row was already there. Only the first call gets
        ' sQuantity and sSignId, so ancestors get quantity 0 and no SignID. For Root > A > B > C,
        ' a call on C adds C, B and A, then stops because A's parent is Root.
        Dim drRateRows() As DataRow
        '
        If Not pNode Is Nothing Then
            Try
                '
                If myTenSorJobs.dsTenSoR.Tables("JobSheet").Select("Code = " & _
                        Decimal.Round(CType(pNode.Tag, Decimal), 3) & " AND SSiteID = '" & pCurrSubSiteID & _
                        "'").Length = 0 Then
                    '
                    mydrJobSheet = myTenSorJobs.dsTenSoR.Tables("JobSheet").NewRow
                    drRateRows = myTenSorJobs.dsTenSoR.Tables("TheBigTable").Select( _
                        "Coding = " & Decimal.Round(CType(pNode.Tag, Decimal), 3))
                    ' Heads that is neither empty nor "RG" marks a heading row, which gets an ID,
                    ' code, subsite, SignID and creation date but no quantity or contractor
                    ' prices.
                    If drRateRows(0).Item("Heads").ToString.Trim <> String.Empty _
                            And drRateRows(0).Item("Heads").ToString.Trim <> "RG" Then
                        mydrJobSheet.Item("Item") = myTenSorJobs.GenerateID("Rate" & _
                            drRateRows(0).Item("Heads").ToString.Trim, sLic)
                        mydrJobSheet.Item("Code") = CType(pNode.Tag, Object)
                        mydrJobSheet.Item("SSiteID") = pCurrSubSiteID
                        mydrJobSheet.Item("SignID") = IIf(sSignId = _
                        "NoSignIDSupplied", System.DBNull.Value, sSignId)
                        mydrJobSheet.Item("rcdCreationDate") = Date.Now
                    Else
                        mydrJobSheet.Item("Item") = myTenSorJobs.GenerateID("Rate" & _
                            drRateRows(0).Item("Heads").ToString.Trim, sLic)
                        Dim drContractor As DataRow
                        Dim dblColName As Integer
                        Dim drAverage() As DataRow
                        Dim strColName As String
                        mydrJobSheet.Item("Code") = CType(pNode.Tag, Object)
                        mydrJobSheet.Item("SSiteID") = pCurrSubSiteID
                        mydrJobSheet.Item("SignID") = IIf(sSignId = _
                        "NoSignIDSupplied", System.DBNull.Value, sSignId)
                        mydrJobSheet.Item("Quantity") = sQuantity
                        mydrJobSheet.Item("rcdCreationDate") = Date.Now
                        '
                        '=======================================================
                        '
                        For Each drContractor In myTenSorJobs.dsTenSoR.Tables _
                                ("Contractors").Rows
                            dblColName = CType(drContractor.Item("ContID"), Integer)
                            ' Only contractors that appear in Rates and have a matching "Col" &
                            ' ContID column in JobSheet get a price: the decrypted rate for this
                            ' code, contractor and job version.
                            If myTenSorJobs.dsTenSoR. _
                                Tables("Rates").Select("ContID=" & _
                                dblColName).Length > 0 Then
                                'one of the "Rates" tables must contain this contractor
                                strColName = "Col" & dblColName.ToString
                                If myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns.Contains(strColName) Then
                                    drAverage = myTenSorJobs.dsTenSoR.Tables("Rates").Select _
                                        ("Coding = " & mydrJobSheet.Item("Code") & _
                                        " AND ContID = " & dblColName & " AND Version = " & myTenSorJobs.iCurrJobVersion)
                                    If drAverage.GetLength(0) > 0 Then
                                        mydrJobSheet.Item(strColName) = myTenSorJobs.Decrypt(drAverage(0).Item("Rate"))
                                    Else
                                        ' With no rate row, or a rate that decrypts to null, the
                                        ' column gets -999 for job versions below 6 and -214747.99
                                        ' from version 6.
                                        If myTenSorJobs.iCurrJobVersion < 6 Then mydrJobSheet. _
                                            Item(strColName) = -999 Else mydrJobSheet. _
                                            Item(strColName) = -214747.99
                                    End If
                                    If IsDBNull(mydrJobSheet.Item(strColName)) Then
                                        If myTenSorJobs.iCurrJobVersion < 6 Then mydrJobSheet. _
                                            Item(strColName) = -999 Else mydrJobSheet. _
                                            Item(strColName) = -214747.99
                                    End If
                                End If
                            End If
                        Next
                        '
                        '=======================================================
                        '
                    End If
                    myTenSorJobs.dsTenSoR.Tables("JobSheet").Rows.Add(mydrJobSheet)
                    ' On Mono the first row of an empty view leaves the job sheet taking no edits.
                    ReleaseCurrentCell(dgJobSheet)
                End If

                ' The climb stops once the parent is TreeView1's first root node. A top-level node
                ' has no parent, and the Nothing passed on ends the next call at its null check.
                If Not pNode.Parent Is TreeView1.Nodes.Item(0) Then
                    FindAndAddParents(pNode.Parent, pCurrSubSiteID)
                End If

            Catch ex As Exception
                ' Any exception ends this call and its climb and is passed on to the caller. The
                ' debugger breaks only when one is attached.
                If Debugger.IsAttached Then Debugger.Break()
                Throw
            End Try
        End If
    End Sub
    '
    Public Sub FindAndAddRelatedRates(ByVal pNode As TreeNode, _
            ByVal pCurrSubSiteID As String, _
            Optional ByVal sQuantity As Single = 0, Optional ByVal sSignId As String = "NoSignIDSupplied")
        ' Adds rows in the subsite for every TheBigTable code sharing the node's GroupAdd number,
        ' the node's own code included, and skips codes already there; a null GroupAdd adds
        ' nothing. Unlike FindAndAddParents, every added row gets the caller's sQuantity and
        ' SignID.
        Try
            '*****************************************
            '****THIS CODE HANDLES RELATED RATES*******
            '*****************************************
            Dim drStartJobSheet As DataRow = _
                    myTenSorJobs.dsTenSoR.Tables("TheBigTable").Select("Coding = " & _
                    Decimal.Round(CType(pNode.Tag, Decimal), 3))(0)
            Dim GAddRow As Object = drStartJobSheet.Item("GroupAdd")
            If IsDBNull(GAddRow) Then Exit Sub
            Dim intGAddCode As Integer = CType(GAddRow, Integer)
            Dim drAddGroup() As DataRow = myTenSorJobs.dsTenSoR.Tables("TheBigTable").Select( _
                        "GroupAdd = " & intGAddCode)
            For Each drStartJobSheet In drAddGroup
                If myTenSorJobs.dsTenSoR.Tables("JobSheet").Select("Code = " & drStartJobSheet.Item("Coding") & _
                        " AND SSiteID = '" & pCurrSubSiteID & "'").Length = 0 Then
                    '
                    Dim mydrJobSheet As DataRow = myTenSorJobs.dsTenSoR.Tables("JobSheet").NewRow
                    With mydrJobSheet
                        ' Same heading or rate split and price filling as in FindAndAddParents,
                        ' applied to each group member.
                        If drStartJobSheet.Item("Heads").ToString.Trim <> String.Empty _
                                And drStartJobSheet.Item("Heads").ToString.Trim <> "RG" Then
                            .Item("Item") = myTenSorJobs.GenerateID("Rate" & _
                                drStartJobSheet.Item("Heads").ToString.Trim, sLic)
                            .Item("Code") = CType(drStartJobSheet.Item(("Coding")), Object)
                            .Item("SSiteID") = pCurrSubSiteID
                            .Item("SignID") = IIf(sSignId = "NoSignIDSupplied", System.DBNull.Value, sSignId)
                            .Item("rcdCreationDate") = Date.Now
                        Else
                            Dim drContractor As DataRow
                            Dim dblColName As Integer
                            Dim drAverage() As DataRow
                            Dim strColName As String
                            .Item("Item") = myTenSorJobs.GenerateID("Rate" & _
                                drStartJobSheet.Item("Heads").ToString.Trim, sLic)
                            .Item("Code") = CType(drStartJobSheet.Item(("Coding")), Object)
                            .Item("SSiteID") = pCurrSubSiteID
                            .Item("SignID") = IIf(sSignId = "NoSignIDSupplied", System.DBNull.Value, sSignId)
                            .Item("Quantity") = sQuantity
                            .Item("rcdCreationDate") = Date.Now
                            '
                            '=======================================================
                            '
                            For Each drContractor In myTenSorJobs.dsTenSoR.Tables("Contractors").Rows
                                dblColName = CType(drContractor.Item("ContID"), Integer)
                                If myTenSorJobs.dsTenSoR.Tables("Rates").Select _
                                    ("ContID=" & dblColName).Length > 0 Then
                                    'one of the "Rates" tables must contain this contractor
                                    strColName = "Col" & dblColName.ToString
                                    If myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns.Contains(strColName) Then
                                        drAverage = myTenSorJobs.dsTenSoR.Tables("Rates").Select _
                                            ("Coding = " & .Item("Code") & _
                                            " AND ContID = " & dblColName & " AND Version = " & myTenSorJobs.iCurrJobVersion)
                                        If drAverage.GetLength(0) > 0 Then
                                            .Item(strColName) = myTenSorJobs.Decrypt(drAverage(0).Item("Rate"))
                                        Else
                                            If myTenSorJobs.iCurrJobVersion < 6 Then .Item(strColName) = -999 Else .Item(strColName) = -214747.99
                                        End If
                                        If IsDBNull(.Item(strColName)) Then
                                            If myTenSorJobs.iCurrJobVersion < 6 Then .Item(strColName) = -999 Else .Item(strColName) = -214747.99
                                        End If
                                    End If
                                End If
                            Next
                            '
                        End If
                    End With
                    myTenSorJobs.dsTenSoR.Tables("JobSheet").Rows.Add(mydrJobSheet)
                End If
            Next

        Catch ex As Exception
            ' The exception is swallowed after the optional debugger break, so rows already added
            ' by the loop stay and the caller carries on.
            If Debugger.IsAttached Then Debugger.Break()
        End Try
    End Sub
    '
End Class
'
