' Fills a panel of labels named lblSum1, lblSum2 and so on with contractor price totals for the
' current job, and lets the user grow and refresh that panel. ShowRateSumLabels has three modes
' chosen by its argument: Nothing blanks every box, -999 ranks contractors from the JobResults
' table into one box per place, and any other value is taken as a ContID and shows a contractor's
' name, DD/DQ counts and total in the first three boxes. Ranking mode stores each place's ContID
' both in iBestContrs and in the label's Tag, which the double-click handler and the contractor
' mode later read. Clicking the panel adds any missing labels up to the RunningTotNumber setting,
' then starts UpdateSumBoxes on a new thread.
Imports System.Threading

Partial Public Class frmJobs
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Arg must be Nothing or a value CType can turn into an Integer; the conversion sits outside
    ''' any Try, so a bad value throws to the caller. Every path that returns normally ends by
    ''' enabling the tender-by-rate menu.
    ''' </summary>
    Public Overridable Sub ShowRateSumLabels(ByVal Arg As Object)
        ' Added to tooltips only when the selected site node is the markup site.
        Dim sNoteMarkupItems As String = " (applies to non-markup items)"
        Dim i As Integer, iPlace As Integer, lblSum As Label
        Dim iNumBoxes As Integer
        Dim aryRows() As DataRow
        Dim drBest As DataRow
        Dim sSuffix As String
        Dim iCalcType As Integer
        Dim sGetsetting As String
        Dim bPrice2Set As Boolean
        Dim ctlSum As Control

        ' This branch casts every panel control to Label, so the panel must hold only labels here.
        If Arg Is Nothing Then
            'Blank the sum boxes
            For i = 0 To pnlSumBoxes.Controls.Count - 1
                lblSum = pnlSumBoxes.Controls(i)
                lblSum.Text = "No Calculation done."
            Next
        Else
            ' Only job version 13 shows a second price (Price2, Markup2) beside the first, with
            ' the two marked [O] and [N].
            bPrice2Set = (myTenSorJobs.iCurrJobVersion = 13)
            iCalcType = CType(Arg, Integer)
            ' -999 selects ranking mode; any other number is treated as a ContID.
            If iCalcType = -999 Then
                Try
                    'Display the 3 Best rates against that supplier (if no Id was specified)
                    sGetsetting = M_AppSett.GetSetting(TenSoRPrefs.RunningTotNumber)
                    ' A missing or blank setting is saved as 3 so later reads agree; Val gives 0
                    ' for non-numeric text, and then no box passes the visibility test at the end.
                    If sGetsetting Is Nothing OrElse sGetsetting.Trim.Length = 0 Then
                        M_AppSett.SaveSetting(TenSoRPrefs.RunningTotNumber, 3.ToString)
                        iNumBoxes = 3
                    Else
                        iNumBoxes = Val(sGetsetting)
                    End If

                    '01/09/08: Rank the Jobresults based on offer acceptance critera. Can be altered by the user in the Tools>Options>Miscellaneous dialog
                    myTenSorJobs.SetRankIntoJobResults()

                    ' A label's place comes from the digits in its name, not its index in
                    ' Controls, so lblSum3 always shows third place; a name that is not lblSum
                    ' plus a number makes Convert.ToInt16 throw and ends the loop in the Catch.
                    For i = 1 To pnlSumBoxes.Controls.Count
                        lblSum = pnlSumBoxes.Controls(i - 1)

                        lblSum.Visible = True

                        iPlace = Convert.ToInt16(lblSum.Name.Replace("lblSum", (String.Empty))) - 1
                        lblSum.Text = String.Empty
                        Me.ToolTip1.SetToolTip(lblSum, (String.Empty))
                        ' While dv has a row filter, a place that already holds a ContID keeps
                        ' that contractor instead of re-sorting; And evaluates both sides. If that
                        ' contractor has no JobResults row, the box stays blank.
                        If iBestContrs(iPlace) <> 0 And dv.RowFilter <> (String.Empty) Then
                            aryRows = myTenSorJobs.dsTenSoR.Tables("JobResults").Select("ContID=" & iBestContrs(iPlace))
                            If aryRows.GetLength(0) > 0 Then
                                drBest = aryRows(0)
                            Else
                                Continue For
                            End If

                        Else
                            ' Otherwise rows sort by fewest cntDisQual, then fewest cntDoesntDo,
                            ' then price: version 13 orders by Price2, versions 15 and up put Rank
                            ' first, the rest use Price. The place-th row wins (lblSum2 takes
                            ' aryRows(1)) and its ContID is remembered in iBestContrs.
                            If myTenSorJobs.iCurrJobVersion = 13 Then
                                aryRows = myTenSorJobs.dsTenSoR.Tables("JobResults").Select(String.Empty, "cntDisQual ASC , cntDoesntDo ASC , Price2 ASC")
                            ElseIf myTenSorJobs.iCurrJobVersion >= 15 Then
                                aryRows = myTenSorJobs.dsTenSoR.Tables("JobResults").Select(String.Empty, "Rank ASC , cntDisQual ASC , cntDoesntDo ASC , Price ASC")
                            Else
                                aryRows = myTenSorJobs.dsTenSoR.Tables("JobResults").Select(String.Empty, "cntDisQual ASC , cntDoesntDo ASC , Price ASC")
                            End If

                            ' Fewer rows than places leaves this box with the empty text set
                            ' above.
                            If aryRows.GetLength(0) > iPlace Then
                                drBest = aryRows(iPlace)
                                iBestContrs(iPlace) = CType(drBest.Item("ContID"), Integer)
                            Else
                                Continue For
                            End If

                        End If

                        ' The ContID in Tag is what SumLabels_Double_Click reads, and an Integer
                        ' Tag is what the contractor mode skips when building lblSum2 and lblSum3.
                        lblSum.Tag = iBestContrs(iPlace)

                        ' Ordinal suffix for the tooltip; 11, 12 and 13 are not listed and so get
                        ' "th", while 22 gets "nd".
                        Select Case (iPlace + 1)
                            Case 1, 21, 31, 41, 51, 61, 71, 81, 91
                                sSuffix = "st"
                            Case 2, 22, 32, 42, 52, 62, 72, 82, 92
                                sSuffix = "nd"
                            Case 3, 23, 33, 43, 53, 63, 73, 83, 93
                                sSuffix = "rd"
                            Case Else
                                sSuffix = "th"
                        End Select
                        Dim bShow2ndMarkup As Boolean
                        ' In version 13 the plain display also needs Markup2 to be zero; in other
                        ' versions Markup alone decides.
                        If bPrice2Set Then bShow2ndMarkup = drBest.Item("Markup2") = 0 Else bShow2ndMarkup = True
                        ' Plain display, e.g. Price 1250.4 gives "1: 1250", or in version 13 with
                        ' Price2 1300 gives "1: [O]1250([N]1300)". Decimal.Round uses banker's
                        ' rounding, so 1250.5 shows 1250.
                        If drBest.Item("Markup") = 0 And bShow2ndMarkup Then

                            ' All three branches build the same text; they differ only in whether
                            ' the tooltip adds the markup-site note.
                            If Not Me.tvSites.SelectedNode Is Nothing Then
                                If Me.tvSites.SelectedNode.Text = myTenSorJobs.sNameOfMarkupSSite Then
                                    If bPrice2Set Then
                                        lblSum.Text = (iPlace + 1) & ": [O]"
                                    Else
                                        lblSum.Text = (iPlace + 1) & ": "
                                    End If

                                    lblSum.Text &= Decimal.Round(CDec(drBest.Item("Price")), 0)
                                    If bPrice2Set Then
                                        lblSum.Text &= "([N]" & Decimal.Round(CDec(drBest.Item("Price2")), 0) & ")"
                                    End If

                                    Me.ToolTip1.SetToolTip(lblSum, ((iPlace + 1) & sSuffix & " Priced Contractor:") & drBest.Item("ContName") & sNoteMarkupItems)
                                Else
                                    If bPrice2Set Then
                                        lblSum.Text = (iPlace + 1) & ": [O]"
                                    Else
                                        lblSum.Text = (iPlace + 1) & ": "
                                    End If
                                    lblSum.Text &= Decimal.Round(CDec(drBest.Item("Price")), 0)
                                    If bPrice2Set Then
                                        lblSum.Text &= "([N]" & Decimal.Round(CDec(drBest.Item("Price2")), 0) & ")"
                                    End If
                                    Me.ToolTip1.SetToolTip(lblSum, ((iPlace + 1) & sSuffix & " Priced Contractor:") & drBest.Item("ContName"))
                                End If
                            Else
                                If bPrice2Set Then
                                    lblSum.Text = (iPlace + 1) & ": [O]"
                                Else
                                    lblSum.Text = (iPlace + 1) & ": "
                                End If
                                lblSum.Text &= Decimal.Round(CDec(drBest.Item("Price")), 0)
                                If bPrice2Set Then
                                    lblSum.Text &= "([N]" & Decimal.Round(CDec(drBest.Item("Price2")), 0) & ")"
                                End If
                                Me.ToolTip1.SetToolTip(lblSum, ((iPlace + 1) & sSuffix & " Priced Contractor:") & drBest.Item("ContName"))
                            End If
                        Else
                            If bPrice2Set Then
                                lblSum.Text = (iPlace + 1) & ": [O]"
                            Else
                                lblSum.Text = (iPlace + 1) & ": "
                            End If
                            ' Markup display as base+markup=total, e.g. Price 1250.4 and Markup
                            ' 200 give "1: 1050+200=1250".
                            lblSum.Text &= Decimal.Round(CDec(drBest.Item("Price")) - CDec(drBest.Item("Markup")), 0) & "+" & Decimal.Round(CDec(drBest.Item("Markup")), 0) & "=" & Decimal.Round(CDec(drBest.Item("Price")), 0)
                            If bPrice2Set Then
                                ' The second price shows base+markup without its total; the two
                                ' totals appear in the tooltip instead.
                                lblSum.Text &= "([N]" & Decimal.Round(CDec(drBest.Item("Price2")) - CDec(drBest.Item("Markup2")), 0) & "+" & Decimal.Round(CDec(drBest.Item("Markup2")), 0) & ")"

                                Me.ToolTip1.SetToolTip(lblSum, ((iPlace + 1) & sSuffix & " Priced Contractor:") & drBest.Item("ContName") & "(" & Decimal.Round(CDec(drBest.Item("Price")), 0) & "/" & Decimal.Round(CDec(drBest.Item("Price2")), 0) & " inc Markups)")
                            Else
                                Me.ToolTip1.SetToolTip(lblSum, ((iPlace + 1) & sSuffix & " Priced Contractor:") & drBest.Item("ContName") & "(" & Decimal.Round(CDec(drBest.Item("Price")), 0) & " inc Markups)")
                            End If

                        End If

                        ' The colour is reset first so a reused label loses its old warning; DQ is
                        ' tested after DD, so Tomato wins when both counts are above zero, e.g.
                        ' text ending "DD=2DQ=1".
                        lblSum.BackColor = SystemColors.Window
                        If drBest.Item("cntDoesntDo") > 0 Then
                            lblSum.Text &= ("DD=") & drBest.Item("cntDoesntDo")
                            lblSum.BackColor = Color.Yellow
                        End If
                        If drBest.Item("cntDisQual") > 0 Then
                            lblSum.Text &= ("DQ=") & drBest.Item("cntDisQual")
                            lblSum.BackColor = Color.Tomato
                        End If

                    Next

                    For i = 1 To pnlSumBoxes.Controls.Count
                        ' Boxes numbered above iNumBoxes are hidden even though they were filled,
                        ' e.g. with five labels and a setting of 3, lblSum4 and lblSum5 are
                        ' hidden.
                        pnlSumBoxes.Controls(i - 1).Visible = (Convert.ToInt16(pnlSumBoxes.Controls(i - 1).Name.Replace("lblSum", String.Empty)) <= iNumBoxes)
                    Next
                Catch ex As Exception
                    ' Any error in ranking mode is swallowed; labels keep what was set before the
                    ' failure, and the Break fires only under an attached debugger.
                    If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Break()
                End Try

            Else
                'Display best rate and a link to the job sheet screen for the lowest 3 rates
                For Each ctlSum In pnlSumBoxes.Controls
                    ' Contractor mode uses only the first three boxes and hides the rest.
                    If ctlSum.Name = "lblSum1" Or ctlSum.Name = "lblSum2" Or ctlSum.Name = "lblSum3" Then
                        ctlSum.Visible = True
                    Else
                        ctlSum.Visible = False
                    End If
                Next

                ' The Rates test asks whether iCalcType has rate rows for the current job version,
                ' but the name, counts and totals shown all come from aryContrs(1).
                Try

                    'First populate for lblSum1
                    If myTenSorJobs.dsTenSoR.Tables("Rates").Select("Version=" & myTenSorJobs.iCurrJobVersion & " AND ContID=" & iCalcType).Length > 0 Then

                        lblSum1.Text = aryContrs(1).ContName
                        Me.ToolTip1.SetToolTip(Me.lblSum1, (String.Empty))


                        'Then populate for lblSum2
                        ' An Integer Tag is the ContID a ranking run left for the double-click, not text.
                        If lblSum2.Tag Is String.Empty OrElse TypeOf lblSum2.Tag Is Integer Then
                            ' A Tag that is neither the String.Empty instance nor an Integer is
                            ' shown as the label's text in place of the DD/DQ counts.
                            lblSum2.Text = "Doesnt Do:" & myTenSorJobs.AddUpDoesntDoes(aryContrs(1).JobCalc) & "Disqual:" & myTenSorJobs.AddUpDisquals(aryContrs(1).JobCalc)
                        Else
                            lblSum2.Text = CStr(lblSum2.Tag)
                        End If

                        'Populate the tooltip to show the DD's and DQ's
                        Dim aryDDDQ() As DataRow
                        ' Lists JobSheet rows outside the fixed Code list whose ThisRate equals
                        ' one of two marker values, sorted by Code; versions below 6 use one pair
                        ' of markers and later versions another.
                        If myTenSorJobs.iCurrJobVersion < 6 Then
                            aryDDDQ = myTenSorJobs.dsTenSoR.Tables("JobSheet").Select("NOT (Code IN (2710123,2710126,2710129,3110123,3110126,3110200,3110233,3130123,3130126)) AND (ThisRate = " & -999.0 & " OR ThisRate = " & -1.0 & ")", "Code")
                        Else
                            aryDDDQ = myTenSorJobs.dsTenSoR.Tables("JobSheet").Select("NOT (Code IN (2710123,2710126,2710129,3110123,3110126,3110200,3110233,3130123,3130126)) AND (ThisRate = " & -214747.99 & " OR ThisRate = " & -214747.77 & ")", "Code")
                        End If

                        Dim sDDDQ As String = String.Empty
                        ' Codes are joined with trailing commas and the last comma trimmed, e.g.
                        ' 101 and 205 become "101,205".
                        For i = 0 To aryDDDQ.Length - 1
                            sDDDQ = sDDDQ & (aryDDDQ(i).Item("Code") & ",")
                        Next
                        If String.IsNullOrEmpty(sDDDQ) Then sDDDQ = "No DD/DQ,"
                        sDDDQ = sDDDQ.TrimEnd(","c)
                        Me.ToolTip1.SetToolTip(Me.lblSum2, sDDDQ)

                        'Then populate for lblSum3
                        'check if there are no markups associated with this template version

                        Dim dPriceSum As Decimal = 0
                        Dim dMarkupSum As Decimal = 0
                        Dim dPriceSum2 As Decimal = 0
                        Dim dMarkupSum2 As Decimal = 0
                        ' Versions below 13 total the first price and markup, version 13 totals
                        ' both pairs, and later versions put the second-price totals into the
                        ' first-price variables.
                        Select Case myTenSorJobs.iCurrJobVersion
                            Case Is < 13
                                dPriceSum = myTenSorJobs.AddUpJobCalc(aryContrs(1).JobCalc)
                                dMarkupSum = myTenSorJobs.AddUpJobMarkup(aryContrs(1).JobCalc)

                            Case 13
                                dPriceSum = myTenSorJobs.AddUpJobCalc(aryContrs(1).JobCalc)
                                dMarkupSum = myTenSorJobs.AddUpJobMarkup(aryContrs(1).JobCalc)
                                dPriceSum2 = myTenSorJobs.AddUpJobCalc2(aryContrs(1).JobCalc)
                                dMarkupSum2 = myTenSorJobs.AddUpJobMarkup2(aryContrs(1).JobCalc)

                            Case Is > 13
                                dPriceSum = myTenSorJobs.AddUpJobCalc2(aryContrs(1).JobCalc)
                                dMarkupSum = myTenSorJobs.AddUpJobMarkup2(aryContrs(1).JobCalc)
                        End Select

                        ' With markup the text reads base+markup=total to two places, e.g.
                        ' dPriceSum 1500.5 and dMarkupSum 300 give "1200.5+300=1500.5".
                        If dMarkupSum = 0 Then
                            'No Markup
                            If bPrice2Set Then
                                lblSum3.Text = "[O]"
                            Else
                                lblSum3.Text = String.Empty
                            End If

                            ' Text in a non-Integer Tag is put before the total; a ContID left by
                            ' a ranking run is omitted.
                            lblSum3.Text &= If(TypeOf lblSum3.Tag Is Integer, String.Empty, lblSum3.Tag) & Decimal.Round(dPriceSum, 2)
                            If bPrice2Set Then
                                lblSum3.Text &= "([N]" & Decimal.Round(dPriceSum2, 2) & ")"
                            End If
                        Else
                            'There is a markup
                            If bPrice2Set Then
                                lblSum3.Text = "[O]"
                            Else
                                lblSum3.Text = String.Empty
                            End If
                            lblSum3.Text &= If(TypeOf lblSum3.Tag Is Integer, String.Empty, lblSum3.Tag) & Decimal.Round(dPriceSum - dMarkupSum, 2) & "+" & Decimal.Round(dMarkupSum, 2) & "=" & Decimal.Round(dPriceSum, 2)
                            If bPrice2Set Then
                                ' Shown only for version 13, where the second pair of sums was
                                ' filled.
                                lblSum3.Text &= "([N]" & Decimal.Round(dPriceSum2 - dMarkupSum2, 2) & "+" & Decimal.Round(dMarkupSum2, 2) & "=" & Decimal.Round(dPriceSum2, 2) & ")"
                            End If


                        End If

                        'If the selected node is the MarkupsSite then
                        'the TooltipText is set to be a note about markup items not applying tooltips
                        'Else the tooltip text is set to an empty string
                        If Me.tvSites.SelectedNode.Text = myTenSorJobs.sNameOfMarkupSSite Then
                            ' The note about non-markup items is only shown while the markup site
                            ' is selected.
                            Me.ToolTip1.SetToolTip(Me.lblSum3, sNoteMarkupItems)
                            Console.WriteLine("Tooltips set to DD/DQ rates")
                        Else
                            Me.ToolTip1.SetToolTip(Me.lblSum3, (String.Empty))
                            Console.WriteLine("Tooltips set to ''")
                        End If

                    ElseIf aryContrs(1).ContName Is Nothing OrElse aryContrs(1).ContName.Trim = (String.Empty) Then
                        ' No rate rows and no contractor name: the three labels together read as
                        ' one message, top to bottom.
                        lblSum1.Text = "No calculations"
                        Me.ToolTip1.SetToolTip(Me.lblSum1, (String.Empty))

                        lblSum2.Text = "have been done."
                        Me.ToolTip1.SetToolTip(Me.lblSum2, (String.Empty))

                        lblSum3.Text = "Click to recalculate."
                        Me.ToolTip1.SetToolTip(Me.lblSum3, (String.Empty))
                        Console.WriteLine("Tooltips set to ''")
                    Else
                        ' A named contractor without rate rows for the current job version.
                        lblSum1.Text = aryContrs(1).ContName
                        Me.ToolTip1.SetToolTip(Me.lblSum1, (String.Empty))

                        lblSum2.Text = "No Rates submitted"
                        Me.ToolTip1.SetToolTip(Me.lblSum2, (String.Empty))

                        lblSum3.Text = "for this Job Version"
                        Me.ToolTip1.SetToolTip(Me.lblSum3, (String.Empty))
                        Console.WriteLine("Tooltips set to ''")

                    End If

                Catch ex As Exception
                    ' As in ranking mode, errors are swallowed and the labels keep what was
                    ' already set.
                    If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Break()
                End Try
            End If

        End If

        '22/11/07 set the jobsheet tendered by rate menu option with its button
        Set_TenderByRateMenu(True)
    End Sub

    ''' <summary>
    ''' Grows the panel to the configured number of boxes, marks every label as refreshing and hands
    ''' the filling to a background thread.
    ''' </summary>
    Private Sub pnlSumBoxes_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlSumBoxes.Click
        ' Disabled while refreshing; ShowRateSumLabels ends by passing True.
        Set_TenderByRateMenu(False)

        Dim i As Integer, iCount As Integer = 0, sGetsetting As String
        Dim iNumBoxes As Integer
        Dim ctl As Control
        Dim lbl As Label = Nothing

        sGetsetting = M_AppSett.GetSetting(TenSoRPrefs.RunningTotNumber)
        If sGetsetting Is Nothing OrElse sGetsetting.Trim.Length = 0 Then
            M_AppSett.SaveSetting(TenSoRPrefs.RunningTotNumber, 3.ToString)
            iNumBoxes = 3
        Else
            iNumBoxes = Val(sGetsetting)
        End If


        ' iCount ends as the number of labels already in the panel.
        For Each ctl In pnlSumBoxes.Controls
            If TypeOf ctl Is Label Then
                iCount += 1
                CType(ctl, Label).Text = "Refreshing..."
            End If
        Next

        For Each ctl In pnlSumBoxes.Controls
            ' Finds the label named lblSum plus iCount, the highest one when names run from 1
            ' without gaps; if none matches, lbl stays Nothing and no labels are added.
            If TypeOf ctl Is Label AndAlso ctl.Name = "lblSum" & iCount Then
                lbl = CType(ctl, Label)
                Exit For
            End If
        Next

        pnlSumBoxes.SuspendLayout()

        'Recreate the labels based on the position and size of the first one(lblSum1)->as this is anchored to the Right and Top  while the others are not
        If Not lbl Is Nothing Then
            Dim lblNew As Label
            ' Adds only what is missing, e.g. 3 labels and a setting of 5 add lblSum4 and lblSum5;
            ' when the setting is not above iCount, nothing is added and no label is removed.
            For i = iCount + 1 To iNumBoxes
                lblNew = New Label
                lblNew.Name = "lblSum" & i
                lblNew.Left = lbl.Left
                lblNew.Height = lbl.Height
                lblNew.Width = lbl.Width
                ' Each new label sits one pixel below the previous one, and lbl then moves to it
                ' so the next is stacked beneath.
                lblNew.Top = lbl.Top + lbl.Height + 1
                lblNew.BorderStyle = BorderStyle.FixedSingle
                lblNew.FlatStyle = FlatStyle.Popup
                lblNew.Anchor = AnchorStyles.Right Or AnchorStyles.Top
                pnlSumBoxes.Controls.Add(lblNew)
                lbl = lblNew
            Next

        End If

        pnlSumBoxes.ResumeLayout()

        'Populate the labels 
        Console.Write("pnlSumBoxes_Click...")
        ' A new thread is created on every click, since a Thread object cannot be started twice.
        If thr Is Nothing Then
            thr = New Threading.Thread(AddressOf UpdateSumBoxes)
            thr.Name = "UpdateSumBoxes"
            thr.Start()
        Else
            ' Only a thread whose state is exactly Running is aborted; otherwise the old thread is
            ' left alone and the reference is replaced.
            If thr.ThreadState = Threading.ThreadState.Running Then thr.Abort()
            thr = New Threading.Thread(AddressOf UpdateSumBoxes)
            thr.Name = "UpdateSumBoxes"
            thr.Start()
        End If

    End Sub

    ''' <summary>
    ''' Runs only while both Alt and Ctrl are held; it looks up the contractor whose ContID is in
    ''' the label's Tag.
    ''' </summary>
    Private Sub SumLabels_Double_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblSum3.DoubleClick, lblSum2.DoubleClick, lblSum1.DoubleClick, lblSum4.DoubleClick, lblSum5.DoubleClick
        If ((ModifierKeys And Keys.Alt) <> 0 And (ModifierKeys And Keys.Control) <> 0) Then
            Try
                ' sender.tag is late bound, so any sender with a Tag property works.
                If Not (sender.tag Is Nothing) Then
                    If TypeOf (sender.tag) Is Integer Then
                        Dim iRateContID As Integer
                        iRateContID = CInt(sender.tag)
                        Dim o As TenSoR.ContrJobCalc
                        For Each o In Me.aryContrs
                            If o.ContID = iRateContID Then
                                If Not o.JobCalc Is Nothing Then
                                    ' A matching contractor with a JobCalc only breaks into an
                                    ' attached debugger; nothing is changed.
                                    If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Break()
                                End If
                            End If
                        Next
                    End If
                End If
            Catch ex As Exception
                ' Errors are swallowed, breaking only under an attached debugger.
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Break()
            End Try
        End If


    End Sub

End Class
