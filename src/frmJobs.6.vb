' Prices every contractor for the current job, ranks them, and publishes the outcome to the form.
' RateSumRoutine is the entry point and appears built to run off the UI thread: it fills aryContrs
' from slot 1 upward, rebuilds the JobResults table in dsTenSoR, and always ends by calling
' ReportDoneWorking_CrossThread so the UI thread learns the outcome. CalcBestContrs reads and
' writes the same JobResults rows and aryContrs slots, then copies the best-ranked ContIDs into
' iBestContrs. For versions below 15 it runs before RateSumRoutine clears and rebuilds JobResults,
' so iBestContrs comes from an unfiltered pass.
Option Explicit On
Option Infer Off

Partial Public Class frmJobs
    Inherits System.Windows.Forms.Form

#Region "Variables, etc."

#End Region

#Region "ReCalculate and BestContractors code"
    ''' <summary>
    ''' Recalculates every priced contractor with an empty row filter, upserts one JobResults row
    ''' per ContID, then sorts those rows and fills iBestContrs. Slots past the last sorted row are
    ''' set to 0, and so are slots from j on when the cheapest price is below dNeedFiveAt.
    ''' </summary>
    Public Overridable Sub CalcBestContrs()
        ' aryContrs is filled from index 1, so slot 0 is left as it was.
        Dim iCON As Integer = 1
        ' Highest index of iBestContrs. The fill loop below covers 0 through this value.
        Dim iLast As Integer = iBestContrs.GetLength(0) - 1
        Dim dtJobResults As DataTable = myTenSorJobs.dsTenSoR.Tables("JobResults")
        Dim drJobResult As DataRow
        Dim drContractef As DataRow
        Dim dr() As DataRow

        Try  '...to calc the price for all contrs for this job
            For Each drContractef In myTenSorJobs.dsTenSoR.Tables("Contractors").Rows
                ' Only contractors with at least one Rates row are priced. A contractor without
                ' rates is skipped and does not use up an aryContrs slot.
                If myTenSorJobs.dsTenSoR.Tables("Rates").Select("ContID=" & drContractef.Item("ContID")).Length > 0 Then
                    aryContrs(iCON).ContID = drContractef.Item("ContID")
                    aryContrs(iCON).ContName = drContractef.Item("ContName")
                    'OK lets calculate the job and store the job value
                    aryContrs(iCON).JobCalc = myTenSorJobs.CalcJob(drContractef.Item("ContID"), String.Empty)

                    'OK we have the price for this contractor for this job
                    'now lets stuff the results into the dataset for the BestContrs routine to use, please
                    dr = dtJobResults.Select("ContID = " & drContractef.Item("ContID"))
                    ' A row that already exists for this ContID is updated in place, so each
                    ' contractor keeps one JobResults row. A new row is only added to the table
                    ' after all its fields are set.
                    If dr.Length > 0 Then
                        drJobResult = dr(0)
                    Else
                        drJobResult = dtJobResults.NewRow
                        drJobResult.Item("ContId") = drContractef.Item("ContID")
                        drJobResult.Item("ContName") = drContractef.Item("ContName")
                        drJobResult.Item("rcdCreationDate") = Date.Now()
                    End If
                    With drJobResult
                        ' The job version decides which totals are stored. Version 13 keeps both
                        ' Price/Markup and Price2/Markup2, and the later sort ranks it by Price2.
                        Select Case myTenSorJobs.iCurrJobVersion
                            Case 13
                                .Item("Price") = myTenSorJobs.AddUpJobCalc(aryContrs(iCON).JobCalc)
                                .Item("Markup") = myTenSorJobs.AddUpJobMarkup(aryContrs(iCON).JobCalc)
                                .Item("Price2") = myTenSorJobs.AddUpJobCalc2(aryContrs(iCON).JobCalc)
                                .Item("Markup2") = myTenSorJobs.AddUpJobMarkup2(aryContrs(iCON).JobCalc)
                            Case 14
                                .Item("Price") = myTenSorJobs.AddUpJobCalc2(aryContrs(iCON).JobCalc)
                                .Item("Markup") = myTenSorJobs.AddUpJobMarkup2(aryContrs(iCON).JobCalc)
                            Case Else
                                .Item("Price") = myTenSorJobs.AddUpJobCalc(aryContrs(iCON).JobCalc)
                                .Item("Markup") = myTenSorJobs.AddUpJobMarkup(aryContrs(iCON).JobCalc)
                        End Select


                        ' These two counts are sort keys ahead of price, so a contractor with
                        ' fewer disqualifications ranks first even if it costs more.
                        .Item("cntDoesntDo") = myTenSorJobs.AddUpDoesntDoes(aryContrs(iCON).JobCalc)
                        .Item("cntDisQual") = myTenSorJobs.AddUpDisquals(aryContrs(iCON).JobCalc)
                        .Item("Interested") = String.Empty
                        ' Example: Price 800 plus Markup 150 gives 950. That is below a
                        ' MinThreshold of 1000, so the contractor is marked "Not Interested". A
                        ' DBNull threshold leaves the column empty.
                        If Not IsDBNull(drContractef.Item("MinThreshold")) Then
                            If myTenSorJobs.iCurrJobVersion = 13 Then
                                If (.Item("Price2") + .Item("Markup2")) < drContractef.Item("MinThreshold") Then
                                    .Item("Interested") = "Not Interested"
                                End If
                            Else
                                If (.Item("Price") + .Item("Markup")) < drContractef.Item("MinThreshold") Then
                                    .Item("Interested") = "Not Interested"
                                End If
                            End If
                        End If
                    End With
                    ' dr is still the lookup result from above, so an empty result means
                    ' drJobResult is a new, detached row that must be added.
                    If dr.Length <= 0 Then
                        dtJobResults.Rows.Add(drJobResult)
                    End If
                    iCON += 1 'increment the contractors counter.
                End If
            Next
        Catch eTAex As Threading.ThreadAbortException  'don't bother with these
        Catch genex As Exception
            ' Other errors are rethrown, so the ranking below is skipped. A ThreadAbortException
            ' is swallowed above, but the runtime raises it again at the end of that catch.
            If Debugger.IsAttached Then Debugger.Break()
            Throw
        End Try
        ' An empty filter returns every JobResults row, sorted with fewest disqualifications
        ' first, then fewest doesn't-do items, then lowest price. Version 15 and above sorts by
        ' the Rank column first.
        If myTenSorJobs.iCurrJobVersion = 13 Then
            dr = myTenSorJobs.dsTenSoR.Tables("JobResults").Select(String.Empty, "cntDisQual ASC , cntDoesntDo ASC , Price2 ASC")
        Else
            If myTenSorJobs.iCurrJobVersion >= 15 Then
                dr = myTenSorJobs.dsTenSoR.Tables("JobResults").Select(String.Empty, "Rank ASC , cntDisQual ASC , cntDoesntDo ASC , Price ASC")
            Else
                dr = myTenSorJobs.dsTenSoR.Tables("JobResults").Select(String.Empty, "cntDisQual ASC , cntDoesntDo ASC , Price ASC")
            End If
        End If

        System.Console.WriteLine("BestContrs set:")
        ' j stays 3 unless the ranked rows run out before slot 3; then it becomes the first slot
        ' that got no contractor.
        Dim j As Integer = 3
        ' Example: iBestContrs has 5 slots and there are 2 ranked rows. Slots 0 and 1 get ContIDs,
        ' then at iCON 2 slots 2 to 4 are zeroed and j becomes 2.
        For iCON = 0 To iLast
            ' Slots past the number of ranked rows are set to 0 here.
            If dr.GetLength(0) > iCON Then
                iBestContrs(iCON) = dr(iCON).Item("ContID")
                System.Console.WriteLine(iCON & ":" & dr(iCON).Item("ContName"))
            Else
                System.Console.WriteLine("exited from loop in CalcBestContrs")
                For k As Integer = iCON To iLast
                    iBestContrs(k) = 0
                Next
                If iCON < j Then j = iCON
                Exit For
            End If
        Next
        ' dr(0) is read below, so the price check only runs when at least one row exists.
        If dr.Length = 0 Then
            System.Console.WriteLine("No ranked rows in CalcBestContrs")
        ElseIf myTenSorJobs.iCurrJobVersion = 13 Then
            ' If even the cheapest contractor's price is under dNeedFiveAt, every slot from j on
            ' is cleared. Example: with 10 ranked rows and 5 slots, j stays 3, so slots 3 and 4
            ' are zeroed and "Last 2 removed" is printed.
            If dr(0).Item("Price2") < dNeedFiveAt Then
                For iCON = j To iLast
                    iBestContrs(iCON) = 0
                Next
                System.Console.WriteLine("Last " & (5 - j) & " removed")
            End If
        Else
            If dr(0).Item("Price") < dNeedFiveAt Then
                For iCON = j To iLast
                    iBestContrs(iCON) = 0
                Next
                System.Console.WriteLine("Last " & (5 - j) & " removed")
            End If
        End If


    End Sub

    ''' <summary>
    ''' A WhichContrToShow of -999 prices every contractor and rebuilds JobResults. Any other value
    ''' prices only that ContID into aryContrs(1). Every path ends with a report to the UI thread:
    ''' the requested ID on success, 0 when skipped or failed.
    ''' </summary>
    Public Overridable Sub RateSumRoutine(ByVal WhichContrToShow As Integer)
        ' Detailed calculation output is switched on only when both Alt and Ctrl are held and the
        ' Windows user name equals one fixed value.
        myTenSorJobs.OutputCalculations = (Control.ModifierKeys And Keys.Alt) <> 0 And (Control.ModifierKeys And Keys.Control) <> 0 _
            And (Environment.UserName = "Pat Example")
        ' Start time in ticks (100-nanosecond units), used for the elapsed time logged at the end.
        Dim t1 As Long = Date.Now.Ticks
        ' With nothing in myBMB, or a row filter starting with "Code", no pricing runs but the UI
        ' is still told the work is done.
        If myBMB.Count = 0 Then
            ReportDoneWorking_CrossThread(0)
        ElseIf dv.RowFilter.StartsWith("Code") Then
            ReportDoneWorking_CrossThread(0)
        Else
            Try
                'Carry out the rate summation code here, and stick the results in aryContrs, please.
                'OK clear down the array
                Array.Clear(aryContrs, 0, aryContrs.Length)
                'do we have to calc all contrs for this job
                If WhichContrToShow = -999 Then
                    Dim dtJobResults As DataTable = myTenSorJobs.dsTenSoR.Tables("JobResults")
                    Dim drJobResult As DataRow
                    Dim drContractef As DataRow
                    Dim dr() As DataRow
                    Dim iCON As Integer = 1

                    ' Columns are added on demand so the assignments below never hit a missing
                    ' column. Price2 and Markup2 are only needed for version 13.
                    If Not dtJobResults.Columns.Contains("Markup") Then dtJobResults.Columns.Add(New DataColumn("Markup", GetType(Decimal)))
                    If Not dtJobResults.Columns.Contains("ValueBeforeRangeMarkup") Then dtJobResults.Columns.Add(New DataColumn("ValueBeforeRangeMarkup", GetType(Decimal)))

                    Select Case myTenSorJobs.iCurrJobVersion
                        Case 13
                            If Not dtJobResults.Columns.Contains("Price2") Then dtJobResults.Columns.Add(New DataColumn("Price2", GetType(Decimal)))
                            If Not dtJobResults.Columns.Contains("Markup2") Then dtJobResults.Columns.Add(New DataColumn("Markup2", GetType(Decimal)))
                    End Select

                    ' Called before any rows are cleared or recalculated.
                    myTenSorJobs.SetRankIntoJobResults()

                    If myTenSorJobs.iCurrJobVersion < 15 Then 'this code dirrerent for V2017+ due to changed to MinThreshold sum
                        ' CalcBestContrs only runs when a row filter is set. It uses its own
                        ' unfiltered pass, and those rows are wiped straight after, so JobResults
                        ' ends up with the filtered figures.
                        If dv.RowFilter <> String.Empty Then CalcBestContrs()

                        'OK we now need to goto and calc all contra prices for this job
                        iCON = 1
                        ' Error details and results are cleared first so that rows from an earlier
                        ' run cannot survive.
                        myTenSorJobs.dsTenSoR.Tables("JobErrorDetail").Rows.Clear()
                        dtJobResults.Rows.Clear()
                        Dim drRates As DataTable = myTenSorJobs.dsTenSoR.Tables("Rates")
                        Dim drJOBSHEET As DataTable = myTenSorJobs.dsTenSoR.Tables("JobSheet")

                        '...calc the price for all contrs for this job
                        For Each drContractef In myTenSorJobs.dsTenSoR.Tables("Contractors").Rows
                            If drRates.Select("ContID=" & drContractef.Item("ContID")).Length > 0 Then
                                ' A contractor also needs a matching JobSheet column. For example,
                                ' ContID 7 needs a column named "Col7", otherwise it is skipped.
                                If drJOBSHEET.Columns.Contains("Col" & drContractef.Item("ContID").ToString) Then
                                    aryContrs(iCON).ContID = drContractef.Item("ContID")
                                    aryContrs(iCON).ContName = drContractef.Item("ContName")
                                    'OK lets calculate the job and store the job value
                                    Dim CalcJobClass() As JobCalc
                                    CalcJobClass = myTenSorJobs.CalcJob(drContractef.Item("ContID"), dv.RowFilter)
                                    aryContrs(iCON).JobCalc = CalcJobClass

                                    'OK we have the price for this contractor for this job
                                    'now lets stuff the results into the dataset for the BestContrs routine to use, please
                                    dr = dtJobResults.Select("ContID = " & drContractef.Item("ContID"))
                                    If dr.Length > 0 Then
                                        drJobResult = dr(0)
                                    Else
                                        drJobResult = dtJobResults.NewRow
                                        drJobResult.Item("ContId") = drContractef.Item("ContID")
                                        drJobResult.Item("ContName") = drContractef.Item("ContName")
                                        drJobResult.Item("rcdCreationDate") = Date.Now()
                                    End If

                                    With drJobResult
                                        Select Case myTenSorJobs.iCurrJobVersion
                                            Case 13
                                                .Item("Price") = myTenSorJobs.AddUpJobCalc(CalcJobClass)
                                                .Item("Markup") = myTenSorJobs.AddUpJobMarkup(CalcJobClass)
                                                .Item("Price2") = myTenSorJobs.AddUpJobCalc2(CalcJobClass)
                                                .Item("Markup2") = myTenSorJobs.AddUpJobMarkup2(CalcJobClass)
                                            ' In this branch the version is always below 15, so
                                            ' this case covers version 14 only.
                                            Case Is > 13
                                                .Item("Price") = myTenSorJobs.AddUpJobCalc2(CalcJobClass)
                                                .Item("Markup") = myTenSorJobs.AddUpJobMarkup2(CalcJobClass)
                                            Case Else
                                                .Item("Price") = myTenSorJobs.AddUpJobCalc(CalcJobClass)
                                                .Item("Markup") = myTenSorJobs.AddUpJobMarkup(CalcJobClass)
                                        End Select

                                        .Item("cntDoesntDo") = myTenSorJobs.AddUpDoesntDoes(CalcJobClass)
                                        .Item("cntDisQual") = myTenSorJobs.AddUpDisquals(CalcJobClass)
                                        .Item("Interested") = String.Empty
                                        'get the MinThreshold if available.
                                        If Not IsDBNull(drContractef.Item("MinThreshold")) Then
                                            If myTenSorJobs.iCurrJobVersion = 13 Then
                                                If (.Item("Price2") + .Item("Markup2")) < drContractef.Item("MinThreshold") Then
                                                    .Item("Interested") = "Not Interested"
                                                End If
                                            Else
                                                If (.Item("Price") + .Item("Markup")) < drContractef.Item("MinThreshold") Then
                                                    .Item("Interested") = "Not Interested"
                                                End If
                                            End If
                                        End If
                                    End With
                                    If dr.Length <= 0 Then
                                        dtJobResults.Rows.Add(drJobResult)
                                    End If

                                    iCON += 1 'increment the contractors counter.
                                End If
                            End If
                        Next
                    Else
                        'OK lets run the calculation now
                        Dim ContJobValueExclRanges As List(Of ContractorJobCalc2017) = myTenSorJobs.CalculateJobValue()
                        'OK we now need to goto and calc all contra prices for this job
                        iCON = 1
                        dtJobResults.Rows.Clear()

                        'just for iCurrJobVersion >= 15 (2017+)
                        '...calc the price for all contrs for this job.
                        For Each contID As ContractorJobCalc2017 In ContJobValueExclRanges
                            'OK lets calculate the job and store the job value
                            Dim CalcJobClass() As JobCalc
                            aryContrs(iCON).ContID = contID.ContID
                            aryContrs(iCON).ContName = contID.ContName
                            CalcJobClass = myTenSorJobs.CalcJob2017(contID.ContID, dv.RowFilter, ContJobValueExclRanges)
                            aryContrs(iCON).JobCalc = CalcJobClass
                            'OK we have the price for this contractor for this job
                            'now lets stuff the results into the dataset for the BestContrs routine to use, please
                            dr = dtJobResults.Select("ContID = " & contID.ContID)
                            If dr.Length > 0 Then
                                drJobResult = dr(0)
                            Else
                                drJobResult = dtJobResults.NewRow
                                drJobResult.Item("ContId") = contID.ContID
                                drJobResult.Item("ContName") = contID.ContName
                                drJobResult.Item("rcdCreationDate") = Date.Now()
                            End If

                            With drJobResult
                                ' From version 15 on, Price and Markup always come from
                                ' AddUpJobCalc and AddUpJobMarkup. The value before range markup
                                ' is copied straight from the list entry.
                                .Item("Price") = myTenSorJobs.AddUpJobCalc(CalcJobClass)
                                .Item("Markup") = myTenSorJobs.AddUpJobMarkup(CalcJobClass)
                                .Item("ValueBeforeRangeMarkup") = contID.JobValueExcRanges

                                .Item("cntDoesntDo") = myTenSorJobs.AddUpDoesntDoes(CalcJobClass)
                                .Item("cntDisQual") = myTenSorJobs.AddUpDisquals(CalcJobClass)
                                .Item("Interested") = String.Empty
                                'get the MinThreshold if available.
                                If Not IsDBNull(contID.MinThreshold) Then
                                    If (.Item("Price") + .Item("Markup")) < contID.MinThreshold Then
                                        .Item("Interested") = "Not Interested"
                                    End If
                                End If
                            End With
                            If dr.Length <= 0 Then
                                dtJobResults.Rows.Add(drJobResult)
                            End If

                            iCON += 1 'increment the contractors counter.
                        Next

                    End If
                Else
                    'OK Single contractor
                    Dim dr() As DataRow
                    ' In the single-contractor path only aryContrs(1) is filled. Array.Clear above
                    ' has already reset the other slots.
                    dr = myTenSorJobs.dsTenSoR.Tables("Contractors").Select("ContID=" & WhichContrToShow)
                    ' Unlike the all-contractor path, the rates check is limited to the current
                    ' job version.
                    If myTenSorJobs.dsTenSoR.Tables("Rates").Select("Version=" & myTenSorJobs.iCurrJobVersion & " AND ContID=" & WhichContrToShow).Length > 0 Then
                        If dr.Length = 0 Then
                            ' A ContID missing from Contractors falls back to a full run over all
                            ' contractors.
                            RateSumRoutine(ContALL)
                        Else
                            aryContrs(1).ContID = WhichContrToShow
                            aryContrs(1).ContName = dr(0).Item("ContName")
                            If myTenSorJobs.iCurrJobVersion < 15 Then
                                aryContrs(1).JobCalc = myTenSorJobs.CalcJob(WhichContrToShow, dv.RowFilter)
                            Else 'this code dirrerent for V2017+ due to changed to MinThreshold sum
                                Dim ContJobValueExclRanges As List(Of ContractorJobCalc2017) = myTenSorJobs.CalculateJobValue()
                                aryContrs(1).JobCalc = myTenSorJobs.CalcJob2017(WhichContrToShow, dv.RowFilter, ContJobValueExclRanges)
                            End If
                        End If
                    Else
                        'No rates have been entered yet for this contr for this job version
                        aryContrs(1).ContID = WhichContrToShow
                        aryContrs(1).ContName = dr(0).Item("ContName")
                        ' A Nothing JobCalc marks a contractor that has no rates for this job
                        ' version.
                        aryContrs(1).JobCalc = Nothing
                    End If
                End If

                ' Reached only when nothing threw, so the requested contractor is reported. Both
                ' catch blocks report 0 instead.
                ReportDoneWorking_CrossThread(WhichContrToShow)

            Catch eTAex As Threading.ThreadAbortException
                ReportDoneWorking_CrossThread(0)
            Catch genex As Exception
                If Debugger.IsAttached Then Debugger.Break()
                ReportDoneWorking_CrossThread(0)
            End Try
        End If
        ' The tooltip is switched back on whatever path was taken above.
        ToolTip1.Active = True


        System.Console.WriteLine("RateSumRoutine took: " & (Date.Now.Ticks - t1) & " and completed at " & Date.Now)
    End Sub

    ''' <summary>
    ''' Runs the dRDW delegate synchronously on the form's UI thread. Any exception from Invoke,
    ''' such as when the form's handle no longer exists, is discarded so the worker thread keeps
    ''' running.
    ''' </summary>
    Private Sub ReportDoneWorking_CrossThread(ByVal pWhichContrToShow As Integer)
        Try : Me.Invoke(dRDW, New Object() {pWhichContrToShow}) : Catch wtf As Exception : End Try
    End Sub
#End Region


End Class
