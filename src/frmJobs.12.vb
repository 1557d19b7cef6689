Imports Microsoft.Win32.Registry
Imports Microsoft.Win32.RegistryKey
Imports System.Security.AccessControl

Imports System.Drawing.Bitmap
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.ComponentModel
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO

Partial Public Class frmJobs
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region

    Friend Sub mnusEditJSRItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnusEditJSRItem.Click, mnusEditJSRItem2.Click
        Dim myJSRItem As JSRItem
        Dim myfrmSetJSR As frmSetJSRItem
        Dim myrowCurrJS As DataRow()
        If CurrNode Is Nothing Then Exit Sub
        myJSRItem = New JSRItem
        myfrmSetJSR = New frmSetJSRItem
        ' Exactly one TheBigTable row is expected for the node's coding. Index 0 throws if none is
        ' found.
        myrowCurrJS = myTenSorJobs.dsTenSoR.Tables("TheBigTable").Select("Coding=" & Decimal.Round(CurrNode.Tag, 3))
        With myJSRItem
            .Coding = myrowCurrJS(0).Item("Coding")
            .Description = IIf(IsDBNull(myrowCurrJS(0).Item("Description")), sNOTSETYET, myrowCurrJS(0).Item("Description"))
            .Unit = IIf(IsDBNull(myrowCurrJS(0).Item("Unit")), sNOTSETYET, myrowCurrJS(0).Item("Unit"))
            .English = IIf(IsDBNull(myrowCurrJS(0).Item("English")), sNOTSETYET, myrowCurrJS(0).Item("English"))
            .Heads = myrowCurrJS(0).Item("Heads")
            .UserInfo = IIf(IsDBNull(myrowCurrJS(0).Item("UserInfo")), sNOTSETYET, myrowCurrJS(0).Item("UserInfo"))
            ' Notes is built for display only and is never written back.
            .Notes = "Version " & myTenSorJobs.iCurrJobVersion
            .CodeParent = myrowCurrJS(0).Item("CodeParent")
            ' ToString turns DBNull into an empty string, so a null CalcMethod or MarkedUpBy is
            ' saved back as empty text on OK.
            .CalcMethod = myrowCurrJS(0).Item("CalcMethod").ToString
            .MarkedUpBy = myrowCurrJS(0).Item("MarkedUpBy").ToString
        End With
        myfrmSetJSR.t = myTenSorJobs
        myfrmSetJSR.JSRItem = myJSRItem
        If myfrmSetJSR.ShowDialog = Windows.Forms.DialogResult.OK Then
            mnusSaveJob.Enabled = True
            myJSRItem = myfrmSetJSR.JSRItem
            With myJSRItem
                ' Fields still showing the placeholder are not written back, so null stays null.
                ' This also means the placeholder text itself can never be stored.
                If Not .Description = sNOTSETYET Then
                    myrowCurrJS(0).Item("Description") = .Description
                End If
                If Not .Unit = sNOTSETYET Then
                    myrowCurrJS(0).Item("Unit") = .Unit
                End If
                If Not .English = sNOTSETYET Then
                    myrowCurrJS(0).Item("English") = .English
                End If
                If Not .UserInfo = sNOTSETYET Then
                    myrowCurrJS(0).Item("UserInfo") = .UserInfo
                End If
                myrowCurrJS(0).Item("CalcMethod") = .CalcMethod
                myrowCurrJS(0).Item("MarkedUpBy") = .MarkedUpBy
            End With
            LoadUpSoRTree()
            ' The rate's lines on the job sheet take its new calculation and mark-ups.
            SetThisMarkUp_CalcMethods()
        End If
    End Sub

    Friend Sub mnusDelJSRItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnusDelJSRItem.Click
        'check to see if the Item has already been incorp into a JS. If it has, don't be able to delete it
        Dim myrowCurrJS As DataRow()
        Dim myrowCurrRate As DataRow()
        Dim myrowRateNot As DataRow()
        Dim myrowCurrTBT As DataRow()
        Dim sDesc As String
        Dim myrowrates As DataRow

        ' The JobSheet table keys items by Code, while TheBigTable and Rates use Coding. Both are
        ' rounded to three decimals to match.
        myrowCurrJS = myTenSorJobs.dsTenSoR.Tables("JobSheet").Select("Code=" & Decimal.Round(CurrNode.Tag, 3), String.Empty, DataViewRowState.CurrentRows)
        myrowRateNot = myTenSorJobs.dsTenSoR.Tables("TheBigTable").Select("CodeParent=" & Decimal.Round(CurrNode.Tag, 3), String.Empty, DataViewRowState.CurrentRows)
        ' Use in the job is checked before sub-rates, so an item that has both reports only the
        ' job-sheet reason.
        If myrowCurrJS.GetLength(0) > 0 Then       'i.e. have we had it added to our job and used it before now? If so, can't delete it.
            MessageBox.Show("Sorry.TenSoR cannot delete this rate as it has been added to the Job.", "TenSoR - Unable to Delete", MessageBoxButtons.OK)
            Exit Sub
        ElseIf myrowRateNot.GetLength(0) > 0 Then
            MessageBox.Show("Sorry.TenSoR cannot delete this rate as it has sub Rates. Please delete the subrates first.", "TenSoR - Unable to Delete", MessageBoxButtons.OK)
            Exit Sub
        End If
        'check to make sure that user really wants to delete
        Select Case MessageBox.Show("Are you sure you want to remove this rate?", "TenSoR-Double check before delete", MessageBoxButtons.YesNo)
            Case DialogResult.No
                Exit Sub
            Case DialogResult.Yes
                myrowCurrTBT = myTenSorJobs.dsTenSoR.Tables("TheBigTable").Select("Coding=" & Decimal.Round(CurrNode.Tag, 3), String.Empty, DataViewRowState.CurrentRows)
                myrowCurrRate = myTenSorJobs.dsTenSoR.Tables("Rates").Select("Coding=" & Decimal.Round(CurrNode.Tag, 3), String.Empty, DataViewRowState.CurrentRows)

                ' If there is no description, the coding is shown in the confirmation message
                ' instead.
                sDesc = IIf(IsDBNull(myrowCurrTBT(0).Item("Description")), myrowCurrTBT(0).Item("Coding").ToString, myrowCurrTBT(0).Item("Description"))
                Try
                    myrowCurrTBT(0).Delete()
                    MessageBox.Show("Rate '" & sDesc & "' deleted.", "TenSoR - Deletion Performed", MessageBoxButtons.OK)
                    LoadUpSoRTree()
                    mnusSaveJob.Enabled = True
                Catch
                    MessageBox.Show("Unable to remove this rate from TenSoR.", "TenSoR Error", MessageBoxButtons.OK)
                End Try

                Try
                    ' This loops over the array Select returned, not over Rows, so deleting rows
                    ' does not disturb the loop. The rows are marked deleted, so saving the job
                    ' deletes them from the file.
                    For Each myrowrates In myrowCurrRate
                        myrowrates.Delete()
                    Next
                Catch ex As Exception
                    MessageBox.Show("Unable to remove the entered rate prices from TenSoR.", "TenSoR Error", MessageBoxButtons.OK)
                End Try

            Case Else
        End Select
    End Sub

    Friend Sub mnusPriceJobRate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnusPriceJobRate.Click, mnusPriceJSRItem.Click
        Dim JSRRate As JSRItemRates
        Dim myJSRs As JSRs
        Dim myfrmSetJSRs As frmSetJSRs
        Dim drResults As DataRow()
        Dim drThisResult As DataRow
        Dim drRates As DataRow()
        Dim dThisCoding As Decimal
        Dim sEncRate As String
        Dim iRows, iRowCtr As Integer
        Dim dJobRateTot As Decimal
        Dim iJobRateCount As Integer
        Dim drCurrRate As DataRow()
        Dim drCurrRateRow As DataRow
        Dim myiJSR As JSR

        If CurrNode Is Nothing Then Exit Sub

        JSRRate = New JSRItemRates
        myJSRs = New JSRs
        myfrmSetJSRs = New frmSetJSRs
        'get the coding from the highlighted node.. this is the coding for the Job
        dThisCoding = CurrNode.Tag
        sEncRate = String.Empty
        'get all the JobSheets so far... in order of price, lowest to highest.... also, we put contractors that dont do some rates at the bottom
        drResults = myTenSorJobs.dsTenSoR.Tables("JobResults").Select(String.Empty, "cntDisQual ASC, cntDoesntDo ASC,Price ASC")

        'if we have jobsheets, then go and add the jsr rates to the collection for the contractor
        If drResults.Length > 0 Then
            'for each jobsheet ..... lowest to highest in price. we need to store in the drJSRs for the contractor the JSR rates (if any)
            'that rate was changed to a Job Rate. Also we need to store dJobvalue for the contractor.
            For iRowCtr = 1 To myTenSorJobs.dsTenSoR.Tables("JobResults").Rows.Count 'cycle thru row in JobResults...will be in order of price, lowest first
                drThisResult = drResults(iRowCtr - 1)
                'check if it has a set of jsr rates
                drRates = myTenSorJobs.dsTenSoR.Tables("Rates").Select("ContID=" & drThisResult.Item("ContID"))
                'if it has some rates...then find the Rate row for that contractor.
                If drRates.Length > 0 Then
                    ' Like the write-back lookup, this lookup takes the contractor's row at the
                    ' job's version.
                    drCurrRate = myTenSorJobs.dsTenSoR.Tables("Rates").Select("Coding = " & Decimal.Round(dThisCoding, 3) & " AND ContID = " & drThisResult.Item("ContID") & " AND Version = " & myTenSorJobs.iCurrJobVersion)
                    If drCurrRate.Length = 0 Then
                        myJSRs.Add(drThisResult.Item("ContID"), drThisResult.Item("ContName"), Double.MinValue)
                    Else
                        If Not IsDBNull(myTenSorJobs.Decrypt(drCurrRate(0).Item("Rate"))) Then
                            'whack this contractor into the collection with jobsheet and JSR rate + price
                            myJSRs.Add(drThisResult.Item("ContID"), drThisResult.Item("ContName"), myTenSorJobs.Decrypt(drCurrRate(0).Item("Rate")))
                        Else
                            myJSRs.Add(drThisResult.Item("ContID"), drThisResult.Item("ContName"), Double.MinValue)
                        End If
                    End If
                End If
            Next
            JSRRate.Coding = Convert.ToDouble(dThisCoding)
            ' The first three characters of the label are skipped. Val reads only up to the first
            ' character it cannot parse, so "1,234.50" gives 1. Text shorter than three characters
            ' throws.
            JSRRate.JobValue = Val(lblSum1.Text.Substring(3))
            JSRRate.JSRs = myJSRs
            'display the rates and price for the jsr rate... price it
            myfrmSetJSRs.JSR = JSRRate

            If myfrmSetJSRs.ShowDialog = Windows.Forms.DialogResult.OK Then
                mnusSaveJob.Enabled = True
                JSRRate = myfrmSetJSRs.JSR
                For Each myiJSR In JSRRate.JSRs
                    ' Writing back is matched by version as well, so a rate from another version
                    ' gets a new row here rather than being updated.
                    drCurrRate = myTenSorJobs.dsTenSoR.Tables("Rates").Select("Coding = " & Math.Round(JSRRate.Coding, 3) & " AND ContID = " & myiJSR.ContID & " AND Version = " & myTenSorJobs.iCurrJobVersion)
                    sEncRate = myTenSorJobs.Encrypt(myiJSR.Rate)
                    If drCurrRate.Length = 0 Then
                        drCurrRateRow = myTenSorJobs.dsTenSoR.Tables("Rates").NewRow
                        drCurrRateRow.Item("Coding") = Math.Round(JSRRate.Coding, 3)
                        drCurrRateRow.Item("ContID") = myiJSR.ContID
                        drCurrRateRow.Item("Version") = myTenSorJobs.iCurrJobVersion
                        drCurrRateRow.Item("Rate") = sEncRate
                        drCurrRateRow.Item("rcdCreationDate") = Date.Now
                        myTenSorJobs.dsTenSoR.Tables("Rates").Rows.Add(drCurrRateRow)

                        Console.WriteLine("Row Added to Rates:- 1:" & drCurrRateRow.Item("Coding") & ", 2:" & drCurrRateRow.Item("ContID") & ", 3:" & drCurrRateRow.Item("Version") & ", 4:" & drCurrRateRow.Item("Rate") & ", 5:" & drCurrRateRow.Item("rcdCreationDate") & ".")

                    ElseIf drCurrRate(0).Item("Rate") <> sEncRate Then
                        drCurrRate(0).Item("Rate") = sEncRate
                    End If

                    'Now, if there are no entered rates, or the JSR price cannot be calced due to lack of rates/prices then 
                    'place -999 in the incorp. job rate cell, for that column in JobSheet
                    If myiJSR.Rate = Double.MinValue Then
                        Dim drJS As DataRow
                        Dim drJSs As DataRow()
                        drJSs = myTenSorJobs.dsTenSoR.Tables("JobSheet").Select("Code = " & Math.Round(JSRRate.Coding, 3))
                        For Each drJS In drJSs
                            ' The marker for a rate that cannot be priced depends on the job
                            ' version. Versions below 6 use -999, and later versions use
                            ' -214747.99. Anything reading these cells must check for the marker
                            ' that matches the version.
                            If myTenSorJobs.iCurrJobVersion < 6 Then
                                drJS.Item("Col" & myiJSR.ContID.ToString) = -999.0
                            Else
                                drJS.Item("Col" & myiJSR.ContID.ToString) = -214747.99
                            End If
                        Next
                    Else
                        ' Only real rates are averaged. With rates 10 and 20 and one
                        ' Double.MinValue, the total is 30, the count is 2 and the stored average
                        ' is 15.
                        dJobRateTot += myiJSR.Rate
                        iJobRateCount += 1
                        Dim drJS As DataRow
                        'place the JSR price in the incorp. job rate cell, for that column in JobSheet
                        Dim drJSs As DataRow()
                        drJSs = myTenSorJobs.dsTenSoR.Tables("JobSheet").Select("Code = " & Math.Round(JSRRate.Coding, 3))
                        For Each drJS In drJSs
                            ' JobSheet holds one column per contractor, named "Col" followed by
                            ' the ContID. A contractor without such a column throws here.
                            drJS.Item("Col" & myiJSR.ContID.ToString) = myiJSR.Rate
                        Next
                    End If
                Next

                'place the average of all the JSR prices (from contractors) into the incorp. job rate cell in TheBigTable
                Dim drBigTable As DataRow()
                ' The coding must have a row in TheBigTable, because index 0 is used without a
                ' check.
                drBigTable = myTenSorJobs.dsTenSoR.Tables("TheBigTable").Select("Coding=" & Math.Round(JSRRate.Coding, 3))
                If iJobRateCount = 0 Then
                    ' No contractor gave a usable rate, so the total is still 0 and an encrypted 0
                    ' is stored as the job rate.
                    drBigTable(0).Item("Rate") = myTenSorJobs.Encrypt(dJobRateTot / 1) 'avoid divide by 0
                Else
                    drBigTable(0).Item("Rate") = myTenSorJobs.Encrypt(dJobRateTot / iJobRateCount)
                End If
                SetRateColtoDec()
                SetThisRateCol()
            End If
        Else
            MessageBox.Show("Unable to Price Job Rates as the Job has not had its value calculated yet. The likely reason for this is that there are no rates/values yet", "TenSoR - Unable to Price Job Rates", MessageBoxButtons.OK)
        End If
    End Sub

    Public Overridable Sub mnusRptTenderByRate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnusRptTenderByRateNoValues.Click, mnusRptTenderByRate.Click
        Dim iCont As Integer
        Dim myTBR As TenSoRTenderByRateReport
        Dim drContrs As DataRow()
        Dim ThisTN As TreeNode
        Dim res As DialogResult
        Dim ChooseRes As frmJobsChooseResponse
        Try
            Console.Write("Starting mnusRptTenderByRate...")
            If Not myTenSorJobs.dsTenSoR.Tables("JobSheet").Rows.Count > 0 Then Exit Sub
            Set_TenderByRateMenu(False)
            ThisTN = tvSites.SelectedNode
            ' The root is selected, so selecting it again below would not change the selection.
            ' Moving to its first child first makes the reselection at the root a real change. The
            ' root must have at least one child.
            If ThisTN Is tvSites.Nodes(0) Then
                tvSites.SelectedNode = tvSites.Nodes.Item(0).Nodes(0)
                ' The menu was disabled just before this loop. The loop ends only when something
                ' else re-enables mnusRptTenderByRate, so it spins forever if nothing does.
                Do
                    Application.DoEvents()
                Loop While Not mnusRptTenderByRate.Enabled
                Set_TenderByRateMenu(False)
            End If

            tvSites.SelectedNode() = tvSites.Nodes.Item(0)

            Do   'need to wait here tho for data to be retrieved.
                Application.DoEvents()
            Loop While Not mnusRptTenderByRate.Enabled

            myTBR = New TenSoRTenderByRateReport
            With ProgressBar1
                ' Items are told apart by their text: on Mono a click on the menu bar passes a merged copy.
                myTBR.IsNoValues = (CType(sender, MenuItem).Text = mnusRptTenderByRateNoValues.Text)
                ' The range is 18 more than the number of JobSheet rows, so 40 rows give a maximum
                ' of 58.
                .Maximum = 13 + (myTenSorJobs.dsTenSoR.Tables("JobSheet").Rows.Count) + 5
                .Value = 0
                Dim myc As Integer = Val(M_AppSett.GetSetting(TenSoRPrefs.WhichContrToShow))
                '-1 has favcontr pref not been set. Otherwise, a positive non-zero is fav contrs ID
                'its zero if the user has deleted that contr after setting them as fav. In that case, we act like pref not been set.
                If myc < 1 Then
                    myc = ContALL
                End If

                If myc = ContALL Then     'default for the user. the best contractor
                    ' This branch does not check that the best contractor has rates for this
                    ' version. The chosen-contractor branches do.
                    iCont = iBestContrs(0) 'this is the one with the best coverage, then lowest price
                    myTBR.ContID = New TensPrintDoc.TBRrptObj(CStr(iCont))
                    drContrs = myTenSorJobs.dsTenSoR.Tables("Contractors").Select("ContID=" & iCont)
                    myTBR.ContName = New TensPrintDoc.TBRrptObj(CStr(drContrs(0).Item("ContName")))
                    drContrs = myTenSorJobs.dsTenSoR.Tables("JobResults").Select("ContID=" & iCont)

                    If (drContrs.Length > 0) Then
                        If Not IsDBNull(drContrs(0).Item("ValueBeforeRangeMarkup")) Then
                            ' The value before range markup is preferred. Otherwise the markup is
                            ' taken off the price, so Price 1200 with Markup 200 gives 1000. A
                            ' contractor with no JobResults row gets 0.
                            myTBR.JobValue = drContrs(0).Item("ValueBeforeRangeMarkup")
                        Else
                            myTBR.JobValue = drContrs(0).Item("Price") - drContrs(0).Item("Markup")
                        End If
                    Else
                        myTBR.JobValue = 0
                    End If
                    .Value += 1

                ElseIf myTenSorJobs.dsTenSoR.Tables("Rates").Select("Version=" & myTenSorJobs.iCurrJobVersion & " AND ContID=" & myc).Length > 0 Then

                    'If you find any rows in the Rates datatable representing a set of entered rates for this contractor and version, then....
                    myTBR.ContID = New TensPrintDoc.TBRrptObj(CStr(myc))
                    drContrs = myTenSorJobs.dsTenSoR.Tables("Contractors").Select("ContID=" & myc)
                    myTBR.ContName = New TensPrintDoc.TBRrptObj(CStr(drContrs(0).Item("ContName")))
                    drContrs = myTenSorJobs.dsTenSoR.Tables("JobResults").Select("ContID=" & myc)
                    If (drContrs.Length > 0) Then
                        If Not IsDBNull(drContrs(0).Item("ValueBeforeRangeMarkup")) Then
                            myTBR.JobValue = drContrs(0).Item("ValueBeforeRangeMarkup")
                        Else
                            myTBR.JobValue = drContrs(0).Item("Price") - drContrs(0).Item("Markup")
                        End If
                    Else
                        myTBR.JobValue = 0
                    End If

                    .Value += 1
                Else
                    MessageBox.Show("Your favourite Contractor has not submitted rates for this Job Version. Thus TenSoR cannot show this report, as the rates are needed.", "TenSoR - Cannot Show Report", MessageBoxButtons.OK)
                    Exit Sub
                End If
                myTBR.JobVersion = myTenSorJobs.iCurrJobVersion

                ' Only the full report asks for confirmation. The no-values report always runs for
                ' the preselected contractor.
                If CType(sender, MenuItem).Text = mnusRptTenderByRate.Text Then
                    res = MessageBox.Show("The Contractor that is to be used for this report is " & myTBR.ContName.Text & ". Do you want the report to be for this Contractor?", "TenSoR - Report Question.", MessageBoxButtons.YesNoCancel)
                Else
                    res = DialogResult.Yes
                End If

                Select Case res

                    Case DialogResult.Yes
                        DoTenderByRateReport(myTBR, ProgressBar1)
                    Case DialogResult.No
                        ' The chooser is shown again each time the picked contractor has no rates
                        ' for this version. The loop ends on OK or Cancel.
                        Do
                            ChooseRes = DoChooseContr(myTBR)
                        Loop While ChooseRes = frmJobsChooseResponse.ChooseNA
                        If ChooseRes = frmJobsChooseResponse.ChooseOK Then
                            DoTenderByRateReport(myTBR, ProgressBar1)
                        End If
                    Case DialogResult.Cancel
                        .Value = 0
                End Select

                tvSites.SelectedNode = ThisTN

            End With
        Catch ex As Exception
            ' The user is told of the failure and the earlier selection is restored. The debugger
            ' also breaks when one is attached.
            MessageBox.Show("TenSoR was unable to produce the Tender by Rate report. " & ex.Message, "TenSoR Error", MessageBoxButtons.OK)
            If ThisTN IsNot Nothing Then
                tvSites.SelectedNode = ThisTN
            End If
            If Debugger.IsAttached Then
                Debugger.Break()
            End If
        Finally
            Console.WriteLine("Finshed mnusRptTenderByRate.")
        End Try
    End Sub

    Friend Function DoChooseContr(ByRef report As TenSoRTenderByRateReport) As frmJobsChooseResponse
        Dim myfrmChooseContr As frmChooseContr
        Dim iCont As Integer
        myfrmChooseContr = New frmChooseContr
        myfrmChooseContr.ShowDialog(Me)
        ' On cancel the report object is left unchanged.
        If myfrmChooseContr.DialogResult = DialogResult.Cancel Then Return frmJobsChooseResponse.ChooseCancel

        iCont = myfrmChooseContr.Contr.ID
        ' A contractor counts as having submitted only if at least one Rates row exists for the
        ' current job version.
        If myTenSorJobs.dsTenSoR.Tables("Rates").Select("Version=" & myTenSorJobs.iCurrJobVersion & " AND ContID=" & iCont).Length > 0 Then
            'If you find any rows in the Rates datatable representing a set of entered rates for this contractor and version, then....
            report.ContID = New TensPrintDoc.TBRrptObj(CStr(iCont))
            Dim drContrs As DataRow()
            drContrs = myTenSorJobs.dsTenSoR.Tables("Contractors").Select("ContID=" & iCont)
            report.ContName = New TensPrintDoc.TBRrptObj(CStr(drContrs(0).Item("ContName")))
            drContrs = myTenSorJobs.dsTenSoR.Tables("JobResults").Select("ContID=" & iCont)
            If (drContrs.Length > 0) Then
                If Not IsDBNull(drContrs(0).Item("ValueBeforeRangeMarkup")) Then
                    report.JobValue = drContrs(0).Item("ValueBeforeRangeMarkup")
                Else
                    report.JobValue = drContrs(0).Item("Price") - drContrs(0).Item("Markup")
                End If
            Else
                report.JobValue = 0
            End If
            Return frmJobsChooseResponse.ChooseOK
        Else
            MessageBox.Show("This Contractor has not submitted rates for this Job Version. Thus TenSoR cannot show this report, as the rates are needed.", "TenSoR - Cannot Show Report", MessageBoxButtons.OK)
            Return frmJobsChooseResponse.ChooseNA
        End If
    End Function

    ''' <summary>
    ''' Returns the codes of the JSR rows the contractor has no rate for in the current version,
    ''' each followed by ";", such as "1.1;2.3;". An empty input returns an empty string.
    ''' </summary>
    Friend Function AnyJSRsHere(ByVal pdrJSR As DataRow(), ByVal pContID As Integer) As String
        Dim result As String = String.Empty
        Dim AlreadyHaveOne As Boolean
        Dim RateRows As DataRow()

        For i As Integer = 0 To pdrJSR.GetLength(0) - 1 'i.e for each row in DrJSR, i.e each JSR row
            'For a particular JSR, find any rates by the contractor, for a particular contr and version
            RateRows = pdrJSR(i).GetChildRows("RateDescs")(0).GetChildRows("ContrRates")
            'If we have a set of rates by the contr, for a particular contr...
            If RateRows.GetLength(0) > 0 Then
                AlreadyHaveOne = False
                For e As Integer = 0 To RateRows.GetLength(0) - 1
                    ' A JSR counts as covered if any child rate row matches both the current
                    ' version and this contractor.
                    If RateRows(e).Item("Version") = myTenSorJobs.iCurrJobVersion And RateRows(e).Item("ContID") = pContID Then
                        'We have at least one row which represents the contractor entered at least one price.
                        AlreadyHaveOne = True
                    End If
                Next

                If Not AlreadyHaveOne Then
                    result = result & pdrJSR(i).Item("Code") & ";"
                End If
            Else
                'There are no rates present for the contractor for this JSR.
                AlreadyHaveOne = False
                ' IndexOf matches the whole code between ";" separators, so code 1.1 is not found
                ' inside an earlier "11.1;" entry. Only this branch checks for duplicates.
                If (";" & result).IndexOf(";" & pdrJSR(i).Item("Code") & ";") = -1 Then
                    result = result & pdrJSR(i).Item("Code") & ";"
                End If
            End If
        Next
        Return result
    End Function

    Private Function SetFromSetting(ByVal SettingName As TenSoRPrefs, ByVal sDefault As String) As String
        If Not M_AppSett.GetSetting(SettingName) Is Nothing Then
            Return M_AppSett.GetSetting(SettingName)
        Else
            Return sDefault
        End If
    End Function

    ''' <summary>
    ''' Integer and FontStyle settings depend on VB converting the stored value implicitly. A value
    ''' that cannot be converted throws.
    ''' </summary>
    Private Function SetFromSetting(ByVal SettingName As TenSoRPrefs, ByVal sDefault As Integer) As Integer
        If Not M_AppSett.GetSetting(SettingName) Is Nothing Then
            Return M_AppSett.GetSetting(SettingName)
        Else
            Return sDefault
        End If
    End Function

    Private Function SetFromSetting(ByVal SettingName As TenSoRPrefs, ByVal sDefault As FontStyle) As FontStyle
        If Not M_AppSett.GetSetting(SettingName) Is Nothing Then
            Return M_AppSett.GetSetting(SettingName)
        Else
            Return sDefault
        End If
    End Function

    ''' <summary>
    ''' A colour setting is stored as a signed ARGB integer, so "-16777216" gives opaque black.
    ''' ReturnDefaultIfIAmTrue forces the default whatever is stored.
    ''' </summary>
    Private Function SetFromSetting(ByVal SettingName As TenSoRPrefs, ByVal sDefault As Color, Optional ReturnDefaultIfIAmTrue As Boolean = False) As Color

        If (Not M_AppSett.GetSetting(SettingName) Is Nothing) And Not ReturnDefaultIfIAmTrue Then
            Return Color.FromArgb(Val(M_AppSett.GetSetting(SettingName)))
        Else
            Return sDefault
        End If
    End Function

    Private Function ProcessTransparent(ByVal pColour As Color) As Color
        ' Color.Equals also compares whether a colour is a named colour, so Color.White does not
        ' equal FromArgb(-1) even with the same ARGB value. That is why the named white and both
        ' raw ARGB values are tested separately.
        If pColour.Equals(Color.White) Or pColour.Equals(Color.FromArgb(-16777216)) Or pColour.Equals(Color.FromArgb(-1)) Then
            Return Color.Transparent
        Else
            Return pColour
        End If
    End Function

End Class
