Partial Public Class frmJobs
    Inherits System.Windows.Forms.Form

    '1
    Public Overridable Sub mnusRankedSummary_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnusRankedSummary.Click
        Dim MyStartingNode As TreeNode
        '15 mar 04 Try & remember the starting node of the tvSites treeview.
        '225 aug05
        If myTenSorJobs.dsTenSoR.Tables("JobSheet").Rows.Count <= 0 Then Exit Sub

        ' Kept so the same node can be selected again after the report (see the end of this
        ' method), because the steps below move the selection to the root.
        MyStartingNode = tvSites.SelectedNode


        '1 jul 08 TenSoR_BugFix
        'Display price for ALL contractor's rates to be set, then print out an RankedSummary report
        'call the routine to PRICE UP ALL CONTRACTORS!!!
        Set_TenderByRateMenu(False)
        ' Moving to the first child of the root and then back to the root makes the later root
        ' selection a real change. Selecting the node that is already selected raises no selection
        ' events. This needs the root to have at least one child, or Nodes(0) throws.
        tvSites.SelectedNode = tvSites.Nodes(0).Nodes(0)
        ' Set_TenderByRateMenu(False) runs first so this wait cannot end at once. It pumps
        ' messages until mnusRptTenderByRate.Enabled is True again.
        Do
            Application.DoEvents()
        Loop Until mnusRptTenderByRate.Enabled

        '225 aug05
        Set_TenderByRateMenu(False)
        tvSites.SelectedNode = tvSites.Nodes(0)
        Do
            Application.DoEvents()
        Loop Until mnusRptTenderByRate.Enabled

        '225 aug05
        Set_TenderByRateMenu(False)
        ' The third pass runs RateSumRoutine for ContALL. It waits on the same menu flag as the
        ' two selection passes above.
        RateSumRoutine(ContALL)
        Do
            Application.DoEvents()
        Loop Until mnusRptTenderByRate.Enabled

        Dim MyTBRpt As New TenSoRRankedSummaryReport


        With ProgressBar1
            ' The bar gets three header steps plus one step per printed row, and printed rows
            ' never outnumber JobResults rows, so Value stays within Maximum. With 10 JobResults
            ' rows the Maximum is 28 and Value reaches at most 13.
            .Maximum = 13 + myTenSorJobs.dsTenSoR.Tables("JobResults").Rows.Count + 5
            .Value = 0

            MyTBRpt.colTitle = New TensPrintDoc.TBRrptObj("Ranked Summary Report", True, New Font("Arial", 24, FontStyle.Bold, GraphicsUnit.Point), New SolidBrush(Color.Blue), New SolidBrush(Color.Transparent), TensPrintDoc.TenSoRAlign.Left, True)
            '2
            With ProgressBar1
                .Value += 1
            End With

            Dim MyJobDetailsRow As DataRow = myTenSorJobs.dsTenSoR.Tables("JobDetails").Rows(0)


            Dim str2FooterWrite As String = DateTime.Now.ToShortDateString & " - " & MyJobDetailsRow.Item("RoadNames") & vbCrLf & MyJobDetailsRow.Item("Description")
            MyTBRpt.colFooter = New TensPrintDoc.TBRrptObj(str2FooterWrite, True, New Font("Arial", 10, FontStyle.Regular, GraphicsUnit.Point), New SolidBrush(Color.Blue), New SolidBrush(Color.Transparent), TensPrintDoc.TenSoRAlign.Left, True)
            '3
            With ProgressBar1
                .Value += 1
            End With


            '08-feb-07
            MyTBRpt.colContLine = New TensPrintDoc.TBRrptObj("ContLine", True, New Font("Arial", 10, FontStyle.Regular, GraphicsUnit.Point), New SolidBrush(Color.Black), New SolidBrush(Color.Transparent), TensPrintDoc.TenSoRAlign.Left, True)
            '4
            With ProgressBar1
                .Value += 1
            End With

            '=================================================================================================================
            'Make the RANKED RankedSummaryDT here
            Dim RankedSummaryDT As New DataTable("TemprptDT")

            RankedSummaryDT.Columns.Add("ContName", System.Type.GetType("System.String"))
            RankedSummaryDT.Columns.Add("Price", System.Type.GetType("System.Double"))
            RankedSummaryDT.Columns.Add("cntDoesntDo", System.Type.GetType("System.Int32"))
            RankedSummaryDT.Columns.Add("cntDisQual", System.Type.GetType("System.Int32"))
            ' The Rank column exists only from job version 15. The row copy and the report columns
            ' test the same condition, so all three must change together.
            If myTenSorJobs.iCurrJobVersion >= 15 Then RankedSummaryDT.Columns.Add("Rank", System.Type.GetType("System.Int32"))

            ' Sort keys for DataTable.Select, all ascending. Fewer disqualified items rank first,
            ' then fewer missing rates, then the lower price. Version 13 sorts on Price2, and
            ' version 15 and later put Rank ahead of all three.
            Dim goodFilter As String
            If myTenSorJobs.iCurrJobVersion = 13 Then
                goodFilter = "cntDisQual , cntDoesntDo , Price2"
            ElseIf myTenSorJobs.iCurrJobVersion >= 15 Then
                goodFilter = "Rank, cntDisQual , cntDoesntDo , Price"
            Else
                goodFilter = "cntDisQual , cntDoesntDo , Price"
            End If
            ' Runs before the Select below, which sorts on Rank for version 15 and later.
            myTenSorJobs.SetRankIntoJobResults()
            Dim filteredResults() As DataRow
            ' -999 takes every result row. Any other value keeps only the rows whose ContID equals
            ' ContALL.
            If ContALL = -999 Then
                'just sort the results
                filteredResults = myTenSorJobs.dsTenSoR.Tables("JobResults").Select(String.Empty, goodFilter, DataViewRowState.CurrentRows)
            Else
                'Select All for only one Contractor (because u chose to see job for contractor X only, and thats what U wanna print n rank
                filteredResults = myTenSorJobs.dsTenSoR.Tables("JobResults").Select("ContID=" & ContALL, goodFilter, DataViewRowState.CurrentRows)
            End If

            Dim Res As DataRow
            Dim tempRow As DataRow
            ' An empty selection gives a report with headings and no rows.
            For i As Integer = 0 To filteredResults.GetLength(0) - 1
                Res = filteredResults(i)
                tempRow = RankedSummaryDT.NewRow

                tempRow("ContName") = Res("ContName")
                If myTenSorJobs.iCurrJobVersion = 13 Then
                    ' Version 13 prints Price2 under the Price heading, so the printed figure
                    ' matches the value the rows were sorted on.
                    tempRow("Price") = Res("Price2")
                Else
                    tempRow("Price") = Res("Price")
                End If
                tempRow("cntDoesntDo") = Res("cntDoesntDo")
                tempRow("cntDisQual") = Res("cntDisQual")
                If myTenSorJobs.iCurrJobVersion >= 15 Then tempRow("Rank") = Res("Rank")

                RankedSummaryDT.Rows.Add(tempRow)
                With ProgressBar1
                    .Value += 1
                End With
            Next

            Console.WriteLine("Report Table has " & RankedSummaryDT.Rows.Count & " rows")
            MyTBRpt.DataTable = RankedSummaryDT


            '08-feb-07 MyTBRpt.Columns.Add(label to show heading,NONblank column name to get total,k-weight for heading and most widths (25 ok),<-- yep it's true)
            MyTBRpt.Columns.Add("Contractor", "ContName", 35)
            MyTBRpt.Columns.Add("Price", "Price", 25)
            MyTBRpt.Columns.Add("No Rate", "cntDoesntDo", 15)
            MyTBRpt.Columns.Add("Doesn't Do", "cntDisQual", 15)
            If myTenSorJobs.iCurrJobVersion >= 15 Then MyTBRpt.Columns.Add("Rank", "Rank", 8)


            Console.WriteLine("Completed setup for RankedSummary report")

            'Try to Print Document
            Dim PrintPreview As New PrintPreviewDialog()
            ' InvalidPrinterException is caught before the general Exception, so printer faults
            ' get their own message. Finally closes the dialog on every path.
            Try
                PrintPreview.Document = MyTBRpt
                PrintFromPreview(PrintPreview)
                PrintPreview.WindowState = FormWindowState.Maximized
                PrintPreview.ShowDialog()
            Catch PrinterException As System.Drawing.Printing.InvalidPrinterException
                MessageBox.Show("Printer error caused TenSoR to fail in printing this report.", "TenSoR - Printer problem", MessageBoxButtons.OK)
            Catch PrintException As Exception
                MessageBox.Show("Non-printer related error caused TenSoR to fail in printing this report.", "TenSoR - Print problem", MessageBoxButtons.OK)
            Finally
                If PrintPreview IsNot Nothing Then PrintPreview.Close()
                PrintPreview.Dispose()
                DisposeRptObj(MyTBRpt.colTitle)
                DisposeRptObj(MyTBRpt.colFooter)
                DisposeRptObj(MyTBRpt.colContLine)
            End Try

        End With
        MyTBRpt = Nothing

        With ProgressBar1
            .Value = 0
        End With
        '225 aug05
        'When you come back from the report, reset the selected node to JBD
        '1 jul 08 TenSoR_BugFix
        If MyStartingNode IsNot Nothing Then
            ' Any error while restoring the selection is ignored, because the report has already
            ' been shown by this point.
            Try
                tvSites.SelectedNode = MyStartingNode
            Catch ex As Exception
            End Try
        End If
    End Sub

    Friend Sub mnusShowJSRs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnusShowJSRs.Click
        Dim MyRootNode As TreeNode = TreeView1.Nodes(0)
        '08-feb-07 test treeview that may be shared with stuff on the left in future
        TreeView1.BeginUpdate()
        ExpandJSRs(MyRootNode)
        TreeView1.EndUpdate()
        ' After ExpandJSRs this is the last matching node in depth-first order, or the node
        ' selected before if none matched.
        Dim candNode As TreeNode = TreeView1.SelectedNode
        CurrNode = candNode
        If candNode IsNot Nothing Then
            '1 aug 2008
            mnusPriceJobRate.Enabled = (candNode.Tag <> Int(candNode.Tag))
            mnusPriceJSRItem.Visible = (candNode.Tag <> Int(candNode.Tag))
            mnusEditJSRItem2.Visible = (candNode.Tag <> Int(candNode.Tag))
            mnuJSRItemSeparator2.Visible = (candNode.Tag <> Int(candNode.Tag))
        End If
    End Sub

    Friend Sub ExpandJSRs(ByVal pNode As TreeNode)
        ' The Nodes collection contains all the child
        ' nodes of the current node passed in.
        '08-feb-07 Possibly share with stuff in future on the left tree.

        '1 aug 2014 - mod to get around item nos which are just careless entire numbers. Only select real Job Specific Rates
        For Each tnc As TreeNode In pNode.Nodes
            ' The Tag is late-bound and compared with its integer part, so only non-whole item
            ' numbers are selected.
            If tnc.Tag <> Int(tnc.Tag) Then
                tnc.EnsureVisible()
                ' Each match replaces the previous selection. Only the last match visited stays
                ' selected, and EnsureVisible expands its parents.
                tnc.TreeView.SelectedNode = tnc
            End If

            ' Recursively call ExpandJSRs for each child of the
            ' current node.
            If tnc.Nodes.Count > 0 Then
                ExpandJSRs(tnc)
            End If

        Next tnc

    End Sub

    ''' <summary>
    ''' Console dump of a report object. Both brushes must be SolidBrush, or the casts throw
    ''' InvalidCastException.
    ''' </summary>
    Friend Sub ConsoleShowRptObjProps(ByVal pRptObj As TensPrintDoc.TBRrptObj)
        Console.WriteLine("ReportName=" & pRptObj.Text)
        Console.WriteLine(StrDup(pRptObj.Text.Length, "="))
        Console.WriteLine("Alignment = " & pRptObj.Alignment.ToString)
        Console.WriteLine("BBrush.Color=" & CType(pRptObj.BBrush, SolidBrush).Color.ToString)
        Console.WriteLine("FBrush.Color=" & CType(pRptObj.FBrush, SolidBrush).Color.ToString)
        Console.WriteLine("FontFamily=" & pRptObj.Font.FontFamily.Name)
        Console.WriteLine("FontStyle=" & pRptObj.Font.Style.ToString)
        Console.WriteLine("FontSize=" & pRptObj.Font.Size)
        Console.WriteLine("=")
    End Sub

    Private Sub DisposeRptObj(ByVal pRptObj As TensPrintDoc.TBRrptObj)
        pRptObj.Font.Dispose()
        pRptObj.BBrush.Dispose()
        pRptObj.FBrush.Dispose()
    End Sub

    Friend Sub mnusCompareRates_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnusCompareRates.Click
        '1 jul 2008 TenSoR_BugFix
        Dim MyStartingNode As TreeNode
        Dim MyCompareRatesForm As frmCompareRates
        '15 mar 04 Try & remember the starting node of the tvSites treeview.
        '225 aug05
        MyStartingNode = tvSites.SelectedNode


        '1 jul 08 TenSoR_BugFix
        'call the routine to PRICE UP ALL CONTRACTORS!!!
        Set_TenderByRateMenu(False)
        ' When the root is already selected, selecting it again raises no events. The panel's
        ' click handler is called directly instead to get the same refresh.
        If MyStartingNode IsNot Nothing AndAlso MyStartingNode Is tvSites.Nodes(0) Then
            pnlSumBoxes_Click(pnlSumBoxes, New System.EventArgs)
        Else
            tvSites.SelectedNode = tvSites.Nodes(0)
        End If

        ' Waits for the summary label to leave "Refreshing...". If the label already shows other
        ' text, the loop ends after one pass.
        Do
            Application.DoEvents()
        Loop Until lblSum1.Text <> "Refreshing..."

        ' RateSumRoutine is skipped when the saved ContractorID setting already equals ContALL.
        If Val(M_AppSett.GetSetting(TenSoRPrefs.WhichContrToShow)) = ContALL Then
            'Already done RateSum... no need to do it again
        Else
            RateSumRoutine(ContALL)
        End If

        MyCompareRatesForm = New frmCompareRates

        MyCompareRatesForm.SitesSorted = tvSites.Sorted
        MyCompareRatesForm.t = myTenSorJobs
        ' Retry from the compare form asks for a valuation. The method returns straight after
        ' ValuationStart whatever it decided, so the starting node is not restored on this path.
        If MyCompareRatesForm.ShowDialog(Me) = DialogResult.Retry Then
            'User wants to create a Valuation for an overpriced Contractor with an underpriced line!!!
            'Setup a Valuation for chosen contractor.
            '---------------------------------------------
            ValuationStart(MyCompareRatesForm.tWhichContr)
            'Needed to save & close ofcourse
            Exit Sub
        End If

        Set_TenderByRateMenu(False)
        ' The starting node is re-selected only when the selection has moved, so no needless
        ' refresh is started.
        If MyStartingNode IsNot Nothing AndAlso MyStartingNode IsNot tvSites.SelectedNode Then
            tvSites.SelectedNode = MyStartingNode
            Do
                Application.DoEvents()
            Loop Until lblSum1.Text <> "Refreshing..."

        End If

    End Sub

    ''' <summary>
    ''' Each overload writes to the single audit Jobs row for this job file. If no row matches,
    ''' MyDRs(0) throws. This string overload stores only the listed fields and ignores all others.
    ''' </summary>
    Public Sub UpdateAudit(ByVal pFieldName As String, ByVal pValue As String)
        Dim MyDRs As DataRow() = frmMain.tAud.dsTenSoR.Tables("Jobs").Select("JobFileName='" & Replace(Me.myTenSorJobs.JobFile, "'", "''") & "'")

        Select Case pFieldName
            Case "EngName", "UniqueJobNo", "OrderNo", "JobDescr", "CostCode", "ContName"
                MyDRs(0).Item(pFieldName) = pValue
                ' The checksum is recomputed after every write so that it covers the new value.
                UpdateCheckSum(MyDRs(0))
            Case "JobFileName"
                'exclude
                Exit Sub
        End Select
    End Sub

    Public Sub UpdateAudit(ByVal pFieldName As String, ByVal pValue As Long)
        Dim MyDRs As DataRow() = frmMain.tAud.dsTenSoR.Tables("Jobs").Select("JobFileName='" & Replace(Me.myTenSorJobs.JobFile, "'", "''") & "'")

        ' Val turns the number into a Double before it is stored.
        MyDRs(0).Item(pFieldName) = Val(pValue)
        UpdateCheckSum(MyDRs(0))

    End Sub

    Public Sub UpdateAudit(ByVal pFieldName As String, ByVal pValue As Date)
        Dim MyDRs As DataRow() = frmMain.tAud.dsTenSoR.Tables("Jobs").Select("JobFileName='" & Replace(Me.myTenSorJobs.JobFile, "'", "''") & "'")

        ' Only the two listed date fields are stored, and rcdCreationDate is explicitly left
        ' alone.
        Select Case pFieldName
            Case "OrderNoCreationDate", "JobStartDate"
                MyDRs(0).Item(pFieldName) = pValue
                UpdateCheckSum(MyDRs(0))

            Case "rcdCreationDate"
                'Exclude (never has a valuation ever been made before.)
                'Do nothing
                Exit Sub
        End Select
    End Sub

    Public Sub UpdateAudit(ByVal pFieldName As String, ByVal pValue As Integer)
        Dim MyDRs As DataRow() = frmMain.tAud.dsTenSoR.Tables("Jobs").Select("JobFileName='" & Replace(Me.myTenSorJobs.JobFile, "'", "''") & "'")

        MyDRs(0).Item(pFieldName) = Val(pValue)
        UpdateCheckSum(MyDRs(0))
    End Sub

    Public Sub UpdateAudit(ByVal pFieldName As String, ByVal pValue As Double)
        Dim MyDRs As DataRow() = frmMain.tAud.dsTenSoR.Tables("Jobs").Select("JobFileName='" & Replace(Me.myTenSorJobs.JobFile, "'", "''") & "'")

        MyDRs(0).Item(pFieldName) = Val(pValue)
        UpdateCheckSum(MyDRs(0))
    End Sub

    Public Sub UpdateAudit(ByVal pFieldName As String, ByVal pValue As Boolean)
        Dim MyDRs As DataRow() = frmMain.tAud.dsTenSoR.Tables("Jobs").Select("JobFileName='" & Replace(Me.myTenSorJobs.JobFile, "'", "''") & "'")

        MyDRs(0).Item(pFieldName) = pValue
        UpdateCheckSum(MyDRs(0))
    End Sub

    Public Sub UpdateCheckSum(ByRef pDR As DataRow)
        pDR.Item("rcdCheckSum") = myTenSorJobs.CheckSum(pDR)
    End Sub

    Friend Sub SiteNameWidthChange(ByVal sender As System.Object, ByVal e As System.EventArgs)
        SetSiteNameCol()
    End Sub

    Friend Function CreateValuation(ByVal pContID As Integer) As Boolean
        'Return false if user cancells the creation of a new blank Valuation
        '-------------------------------------------------------------------
        CreateValuation = True
        ' Every early return below restores the default cursor and returns False.
        Me.Cursor = Cursors.WaitCursor

        'Must get the new valuation number here
        Dim MaxValNo As Integer
        ' Max over an empty ValDetail table gives DBNull, so the first valuation is numbered 1.
        ' With valuations 1 to 3 on file, the new one is 4.
        If (IsDBNull(myTenSorJobs.dsTenSoR.Tables("ValDetail").Compute("Max(ValuationNo)", String.Empty))) Then
            MaxValNo = 0
        Else
            MaxValNo = CType(myTenSorJobs.dsTenSoR.Tables("ValDetail").Compute("Max(ValuationNo)", String.Empty), Integer)
        End If

        Dim VComment As String
        ' InputBox returns an empty string both for a blank entry and for Cancel, so either one
        ' stops here.
        VComment = InputBox("Please enter a comment for this Valuation. If you leave the comment blank or press Cancel you can cancel the Valuation (last chance to stop)", "TenSoR - New Valuation")
        If VComment = String.Empty Then
            MessageBox.Show("No comment was entered. TenSoR will not create a new Valuation.", "TenSoR - Cancelled New Valuation", MessageBoxButtons.OK)
            Me.Cursor = Cursors.Default
            CreateValuation = False
            Exit Function
        End If

        ' The new row is built now but is added only at the end. None of the early returns leaves
        ' a partial valuation in ValDetail.
        Dim MyValDetailDR As DataRow = myTenSorJobs.dsTenSoR.Tables("ValDetail").NewRow
        MyValDetailDR.Item("Item") = myTenSorJobs.GenerateID("Val", sLic)
        MyValDetailDR.Item("ValuationNo") = MaxValNo + 1
        MyValDetailDR.Item("Comment") = VComment
        MyValDetailDR.Item("ValuationCompleted") = False
        MyValDetailDR.Item("rcdCreationDate") = DateTime.Now

        '23 apr 04 Copy the last Completed Val's Valuations
        If MaxValNo >= 1 Then
            'Copy the Qty (nothing else is editable in Val)

            '30 jan 2008 XC Ensure dsTenSoR.Valuations are saved to JOB file!

            mnusSaveJob.PerformClick()

            'Mark the LAST valuation as completed.
            Dim MyValDetailDRs As DataRow() = myTenSorJobs.dsTenSoR.Tables("ValDetail").Select("ValuationNo=" & MaxValNo)
            ' The previous valuation is closed before its quantities are carried forward.
            If MyValDetailDRs.GetLength(0) > 0 Then MyValDetailDRs(0).Item("ValuationCompleted") = True

            Dim tempValVal As DataRow
            Dim tempVal As DataRow
            'Select ONLY NON-deleted Items
            Dim MyValDRs As DataRow() = myTenSorJobs.dsTenSoR.Tables("Valuations").Select("ValuationNo=" & MaxValNo)
            ' Only Item and Qty are copied into the new valuation number, with a fresh creation
            ' date.
            For Each tempVal In MyValDRs
                tempValVal = myTenSorJobs.dsTenSoR.Tables("Valuations").NewRow
                tempValVal.Item("Item") = tempVal.Item("Item")
                tempValVal.Item("ValuationNo") = MaxValNo + 1
                tempValVal.Item("Qty") = tempVal.Item("Qty")
                tempValVal.Item("rcdCreationDate") = DateTime.Now
                myTenSorJobs.dsTenSoR.Tables("Valuations").Rows.Add(tempValVal)
            Next

        Else
            'IF First time Valuation set contractor's Price to its minimum Ranked form
            '-------------------------------------------------------------------------
            'ie: eg If UI_ContractorList="Displaying all (Ranked) Contractors"
            'if ContID of chosen Contr is in the JobResults DataTable as Rank=1 then
            'set DV ITemstrings to ONLY show Rates from that contractor
            'this should default to Price only anyway
            '-------------------------------------------------------------------------
            '26 jul 08 this is just for jobs w/o rank. Allow awarding of any contractor. Just use current order.
            '28 nov 05 Allow for version 15 (i) Contractors with Rank can be selected without problem, but Contrs without rank cannot be selected also.
            'So allow creation of a Valuation if chosen contractor is not ranked for these job versions.

            'Contr may not have ranks in this version, but what is ranking doing to the 1st Val of a contractor. nuthing. so it can be all ignored.

            '1 jul 08 TenSoR_BugFix
            'call the routine to PRICE UP ALL CONTRACTORS!!!
            If tvSites.SelectedNode IsNot tvSites.Nodes(0) Then
                Set_TenderByRateMenu(False)
                tvSites.SelectedNode = tvSites.Nodes(0)
                Do
                    Application.DoEvents()
                Loop Until lblSum1.Text <> "Refreshing..."
            Else
                '225 aug05
                Set_TenderByRateMenu(False)
                tvSites.SelectedNode = tvSites.Nodes(0).Nodes(0)
                Do
                    Application.DoEvents()
                Loop Until mnusRptTenderByRate.Enabled

                '225 aug05
                Set_TenderByRateMenu(False)
                tvSites.SelectedNode = tvSites.Nodes(0)
                Do
                    Application.DoEvents()
                Loop Until mnusRptTenderByRate.Enabled

                '225 aug05
                Set_TenderByRateMenu(False)
                RateSumRoutine(ContALL)
                Do
                    Application.DoEvents()
                Loop Until lblSum1.Text <> "Refreshing..."
            End If
            '-----------------------------------------------------------------------------------------

            Dim MyContID As Integer = pContID
            ' Throws if pContID is not in Contractors.
            Dim MyCont As String = myTenSorJobs.dsTenSoR.Tables("Contractors").Select("ContID=" & pContID)(0).Item("ContName")


            ' The contractor must have rates for the current job version. ThisRate then reads that
            ' contractor's column, so ContID 7 gives the expression "Col7".
            If myTenSorJobs.dsTenSoR.Tables("Rates").Select("Version=" & myTenSorJobs.iCurrJobVersion & " AND ContID=" & MyContID).Length > 0 Then
                'u can select this rate 
                myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns("ThisRate").Expression = "Col" & MyContID.ToString
                Dim MyRankDR() As DataRow = myTenSorJobs.dsTenSoR.Tables("Contractors").Select("ContID=" & MyContID)
            Else
                'Not available for THIS contractor.
                MessageBox.Show("This Contractor has not submitted rates for this Job Version. Thus TenSoR cannot create a new Valuation. Please choose a different Contractor.", "TenSoR - Invalid Contractor", MessageBoxButtons.OK)
                Me.Cursor = Cursors.Default
                Return False
            End If

            '17 dEC 2004
            'Before LOCKING IN Val set all Rates to Minimum forms ! (?)
            'SO that DISPLAY oF RATES in valuation is sensible
            '27 JAN 2006 SO that pricing of Valuations is sensible etc.
            '-1-----------------------------------------------------------------------
            Dim catrows() As DataRow = myTenSorJobs.dsTenSoR.Tables("JobSheet").Select("Max(Child(RateDescs).Heads) = 'RG' ", String.Empty, DataViewRowState.CurrentRows)

            '2-------------------------------------
            'Not one Item is using MCs so just do the renames for individual contractors if they still use Job-Specific Rates.
            If catrows.GetLength(0) > 0 Then
                Dim Msg As String
                ' A non-empty message lists the rates still needing prices for this contractor,
                ' and the valuation is refused.
                Msg = AnyJSRsHere(catrows, MyContID)
                If Msg.Length > 0 Then
                    'There are JSRs which are being used and which have no versions with this Cont prices in them.
                    MessageBox.Show("TenSoR is unable to continue with the valuation process. There are Job-Specific Rates which need Pricing up for this contractor.These are (" & Msg & ")", "TenSoR -Cannot Show Report", MessageBoxButtons.OK)
                    Me.Cursor = Cursors.Default
                    Return False
                End If
            Else
                catrows = Nothing
            End If
            '3-------------------------------------
            'End of catering for Job-Specific Rates ONLY (existing contractor of this job version has no prices for at least one rate.
            '1-----------------------------------------------------------------------

            'Replace ALL DataViews with chosen contractor's results
            Dim Res() As DataRow
            If myTenSorJobs.iCurrJobVersion = 13 Then
                Res = myTenSorJobs.dsTenSoR.Tables("JobResults").Select("ContID=" & MyContID, "cntDisQual , cntDoesntDo , Price2", DataViewRowState.CurrentRows)
            Else
                Res = myTenSorJobs.dsTenSoR.Tables("JobResults").Select("ContID=" & MyContID, "cntDisQual , cntDoesntDo , Price", DataViewRowState.CurrentRows)
            End If
            ' Res(0) needs at least one JobResults row for the contractor. Disqualified or
            ' missing-rate counts are only logged here and do not block the award.
            If Res(0).Item("cntDisQual") > 0 Or Res(0).Item("cntDoesntDo") > 0 Then
                Console.WriteLine("Chosen Contr for Valuation : DQ=" & Res(0).Item("cntDisQual") & ";DD=" & Res(0).Item("cntDoesntDo"))
            End If

            '=================================
            'WRITE AUDIT TRAIL HERE!!!!!
            '=================================
            Dim JobDR As DataRow() = frmMain.tAud.dsTenSoR.Tables("Jobs").Select("JobFileName='" & myTenSorJobs.JobFile.Replace("'", "''") & "'")
            '16 apr 06 Need 2 audit jOB attributes...(for initial contractor O/P) --> or output chosen contr here
            '30 jul 06  RATE must be Changed for EACH variant of a job here. This is important
            'Add init props for audit trail
            UpdateAudit("ContID", MyContID)
            UpdateAudit("ContName", MyCont)

            ' The first current JobDetails row is marked as awarded before the valuation row is
            ' added.
            Dim MyJobDetailsRow As DataRow = myTenSorJobs.dsTenSoR.Tables("JobDetails").Select(String.Empty, String.Empty, DataViewRowState.CurrentRows)(0)
            MyJobDetailsRow.Item("Awarded") = True
            MyJobDetailsRow.Item("AwardedTo") = MyContID

            If myTenSorJobs.iCurrJobVersion = 13 Then
                ' The argument is an Object, so the UpdateAudit overload is picked at run time
                ' from the value's actual type.
                UpdateAudit("JobValueAtOrderDate", Res(0).Item("Price2"))
            Else
                UpdateAudit("JobValueAtOrderDate", Res(0).Item("Price"))
            End If
            'Add init props for audit trail end

        End If
        ' Both branches reach here, so every confirmed valuation gets exactly one new ValDetail
        ' row.
        myTenSorJobs.dsTenSoR.Tables("ValDetail").Rows.Add(MyValDetailDR)

        Me.Cursor = Cursors.Default
        CreateValuation = True
    End Function

    Friend Sub ValuationStart(ByVal pContID As Integer)
        'Make a check to see if the user wants to create a VALUATION now 
        'About to create a VALUATION
        If CreateValuation(pContID) Then
            'Minor mods need to append an item to the AT here 27 Jan 2016 (.PerformClick() saves even if nuthin has been done and Val is started.)
            mnusSaveJob.PerformClick()
            Me.Close()
            frmMain.tAud.Update()

            Dim ShouldBeTiled As Boolean = False
            ' A stored MdiTiled value of "True" makes the new window open maximized.
            If M_AppSett.GetSetting(TenSoRPrefs.LoadJobsMaxd) IsNot Nothing AndAlso M_AppSett.GetSetting(TenSoRPrefs.LoadJobsMaxd) = "True" Then
                ShouldBeTiled = True
            End If

            '12 nov 2015 Summary Run BUGFIX
            Dim CurrAudRow As DataRow() = frmMain.tAud.dsTenSoR.Tables("Jobs").Select("JobFileName='" & Replace(M_AppSett.GetSetting(TenSoRPrefs.LastFileName), "'", "''") & "'")

            Dim MyFrmValuations As New frmValuations
            MyFrmValuations.iContID = CurrAudRow(0).Item("ContID")
            MyFrmValuations.MdiParent = frmMain.FrmMain
            If ShouldBeTiled Then MyFrmValuations.WindowState = FormWindowState.Maximized
            MyFrmValuations.Show()
            '11 FEB 09 - To prevent TTwo TenSoR VISION!!!!!
            MyFrmValuations.MenuItem1.PerformClick()

        End If
        'End of ValuationStart Sub
    End Sub

    Private Sub tvSites_BeforeSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tvSites.BeforeSelect
        'No need to use "IsVersionLocked" since CURRJobPrice 
        'was/w'd be used in the JobsPrereqs, and the ValNo updated.
        '------------------------------------------
        'Always stop them changing the selected contractor
        'Use the IsVersionLocked since the ValNo is irrelevant
        'if no Vals have ever been (L)aunched.
        '------------------------------------------------------

        If IsVersionLocked And dv.Count > 0 Then
            e.Cancel = True
            tvSites.SelectedNode = Nothing
            Console.Write("#~#~#")
        Else
            e.Cancel = False
            IsVersionLocked = False
        End If
    End Sub

    Friend Sub tvSites_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvSites.MouseMove
        'Only show the hint label if they are over a node
        If tvSites.GetNodeAt(e.X, e.Y) IsNot Nothing Then
            ' The hint is shown only in the same locked state that blocks selection. It is placed
            ' 15 pixels right of and below the cursor.
            Label1.Visible = (IsVersionLocked And dv.Count > 0)
            '11 dec 09
            Label1.Text = "You must right-click the Rates listed below, and change them to rates that are in this version."
            Label1.Top = e.Y + 15
            Label1.Left = e.X + 15
        Else
            Label1.Visible = False
        End If
    End Sub

    Friend Sub tvSites_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvSites.MouseEnter
        If dv Is Nothing Then
            Label1.Visible = False
        Else
            Label1.Visible = (IsVersionLocked And dv.Count > 0)
        End If
    End Sub
    Friend Sub tvSites_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvSites.MouseLeave
        Label1.Visible = False
    End Sub


    Private Sub MenuItem7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem7.Click
        Me.Close()
    End Sub

    Private Sub mnusSortSite_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnusSortSite.Click
        ' Sorting is toggled and the site tree reloaded so that nodes appear in the new order.
        tvSites.Sorted = Not tvSites.Sorted
        mnusSortSite.Checked = tvSites.Sorted

        LoadUpSitesTree("", "")
    End Sub

    Public Overridable Sub dv_ListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs) Handles dv.ListChanged
        ' Only deletions enable saving here. Other list changes leave the menu as it is.
        If e.ListChangedType = System.ComponentModel.ListChangedType.ItemDeleted Then
            mnusSaveJob.Enabled = True
        End If
    End Sub
End Class
