' Drives the markups tab of the rates form: it fills the calculation-method and apply-to choices,
' shows the markup settings of the current row of DataGrid1 or DataGrid2, and keeps each rate's
' MarkUp group and MarkedUpBy text in step with the user's edits. ShowMarkUp must run before the
' handlers, because its first helper sets selectedDG and selectedDV, which every later step
' indexes with the grid's CurrentRowIndex. SettingDisplay stops the group combo's handler from
' treating a redisplay as a user change. SuspendDVRefresh is held True while a view's filter is
' swapped row by row. MarkedUpBy is a run of entries with no separator, each a group number ending
' in '|' or '>'; the entries are split by myT.getIndividualMarkups and rebuilt by
' ReplaceMarkUpEntry.
Partial Public Class frmSoR
    Inherits System.Windows.Forms.Form

#Region "Calculations - Markups"

    ''' <summary>
    ''' Rebuilds the calculation-method choices from the descriptions in myT.Calculations after
    ''' myT.CheckCalculations has run. Sorted is set first, so the list is alphabetical and not in
    ''' dictionary order. HelperShowMarkUp_IsThisAMarkup later finds a row's CalcMethod in this list
    ''' by prefix match on these descriptions.
    ''' </summary>
    Friend Sub RefreshListOfCalcMethods()
        Try
            cboMarkUps_CalcMethod.Sorted = True

            Dim CM As ComboBox.ObjectCollection
            CM = cboMarkUps_CalcMethod.Items
            ' Clearing first keeps repeated calls from adding duplicate entries.
            CM.Clear()

            myT.CheckCalculations()
            For Each KVP As KeyValuePair(Of String, CalculationMethod) In myT.Calculations
                CM.Add(KVP.Value.Description)
            Next KVP

            CM = Nothing

        Catch ex As Exception
            If Debugger.IsAttached Then Debugger.Break()
            GARRADEX.Logging.WriteLog(EventLogEntryType.Error, System.Reflection.MethodBase.GetCurrentMethod, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Each fixed entry starts with its one-letter code, so FindString on a stored "S" selects "S -
    ''' Site". The first entry is what index 0 selects when a row has no ApplyTo value.
    ''' </summary>
    Friend Sub RefreshListOfApplyTos()
        Dim AT As ComboBox.ObjectCollection
        AT = cboMarkUps_ApplyTo.Items
        AT.Clear()
        AT.Add(" - No value")
        AT.Add("J - Job")
        AT.Add("S - Site")
        AT.Add("U - Subsite")
    End Sub

    ''' <summary>
    ''' HelperShowMarkUp_IsThisAMarkup and HelperShowMarkUp_WhatDoesThisAffect both leave their
    ''' controls unchanged for any grid other than DataGrid1 or DataGrid2.
    ''' </summary>
    Friend Sub ShowMarkUp(ByVal pDG As DataGrid)

        ' Have we selected where to display the information?

        HelperShowMarkUp_IsThisAMarkup(pDG)

        ' Work out what this Mark Up affects, and add to the list boxes

        HelperShowMarkUp_WhatDoesThisAffect(pDG)

        ' Work out what this Mark Up is affected by, and add to the list boxes

        HelperShowMarkUp_WhatAmIMarkedUpBy(pDG)

    End Sub

    ' Is this a Mark Up?

    Private Sub HelperShowMarkUp_IsThisAMarkup(ByVal pDG As DataGrid)
        Try
            ' The grid's row index is used directly on the paired view, so DataGrid1 must go with
            ' myDV and DataGrid2 with myChildDV.
            If pDG Is DataGrid1 Then
                selectedDG = DataGrid1
                selectedDV = myDV
            ElseIf pDG Is DataGrid2 Then
                selectedDG = DataGrid2
                selectedDV = myChildDV
            Else
                Exit Sub
            End If

            ' While this is True, the SelectedIndex assignments below are ignored by
            ' cboMarkUps_MarkUpGroup_SelectedIndexChanged, so a redisplay cannot reassign the
            ' row's group.
            SettingDisplay = True

            ' A CurrentRowIndex of -1 means there is no current row; each field below then falls
            ' back to empty, and the combos are disabled.
            If selectedDG.CurrentRowIndex = -1 Then
                lblMarkUps_ThisRateMarksUpAs.Text = "Mark Up code for --"
            Else
                lblMarkUps_ThisRateMarksUpAs.Text = "Mark Up code for " & selectedDV(selectedDG.CurrentRowIndex)("Coding").ToString
            End If

            ' Show MarkUp details (if it is markup)

            Dim strValue As String
            If selectedDG.CurrentRowIndex = -1 Then
                strValue = String.Empty
            Else
                strValue = selectedDV(selectedDG.CurrentRowIndex)("MarkUp").ToString
            End If

            If String.IsNullOrEmpty(strValue) Then
                cboMarkUps_MarkUpGroup.SelectedIndex = 0
            Else
                ' FindString returns -1 when no item starts with the value, so an unknown group
                ' clears the selection instead of throwing.
                cboMarkUps_MarkUpGroup.SelectedIndex = cboMarkUps_MarkUpGroup.FindString(strValue)
            End If
            If selectedDG.CurrentRowIndex = -1 Then
                cboMarkUps_MarkUpGroup.Enabled = False
            Else
                ' A row's group can be edited only when its Heads column is blank; rows with any
                ' Heads text stay read-only.
                cboMarkUps_MarkUpGroup.Enabled = selectedDV(selectedDG.CurrentRowIndex)("Heads").ToString.Trim = String.Empty
            End If
            If selectedDG.CurrentRowIndex = -1 Then
                strValue = String.Empty
            Else
                strValue = selectedDV(selectedDG.CurrentRowIndex)("CalcMethod").ToString
            End If
            If String.IsNullOrEmpty(strValue) Then
                cboMarkUps_CalcMethod.SelectedIndex = 0
            Else
                cboMarkUps_CalcMethod.SelectedIndex = cboMarkUps_CalcMethod.FindString(strValue)
            End If
            If selectedDG.CurrentRowIndex = -1 Then
                cboMarkUps_CalcMethod.Enabled = False
            Else
                cboMarkUps_CalcMethod.Enabled = selectedDV(selectedDG.CurrentRowIndex)("Heads").ToString.Trim = String.Empty
            End If
            If selectedDG.CurrentRowIndex = -1 Then
                strValue = String.Empty
            Else
                strValue = selectedDV(selectedDG.CurrentRowIndex)("ApplyTo").ToString
            End If
            If String.IsNullOrEmpty(strValue) Then
                cboMarkUps_ApplyTo.SelectedIndex = 0
            Else
                cboMarkUps_ApplyTo.SelectedIndex = cboMarkUps_ApplyTo.FindString(strValue)
            End If
            ' ApplyTo can be edited only when some group entry other than the first is selected; a
            ' SelectedIndex of -1 or 0 disables it.
            cboMarkUps_ApplyTo.Enabled = cboMarkUps_MarkUpGroup.SelectedIndex > 0

        Catch ex As Exception
            If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Break()
            GARRADEX.Logging.WriteLog(EventLogEntryType.Error, System.Reflection.MethodBase.GetCurrentMethod, ex.Message, False)
        End Try
        ' This is reset after End Try, so an exception while filling the combos cannot leave the
        ' handler guard stuck.
        SettingDisplay = False
    End Sub

    ''' <summary>
    ''' MarkedUpBy with the whole entry pFrom (a group and its ending, as "7>") replaced by pTo. An
    ''' entry of another group that ends the same way, as "17>", stays.
    ''' </summary>
    Private Function ReplaceMarkUpEntry(ByVal pMarkedUpBy As String, ByVal pFrom As String, ByVal pTo As String) As String
        Dim s As String = String.Empty
        For Each sEntry As String In myT.getIndividualMarkups(pMarkedUpBy)
            ' Entries are joined with no separator, so each one carries its own ending, and an
            ' empty pTo drops the entry. If getIndividualMarkups yields "7>" and "17>" for
            ' "7>17>", then pFrom "7>" with pTo "9>" gives "9>17>". Every equal entry is replaced,
            ' not just the first.
            s &= If(sEntry = pFrom, pTo, sEntry)
        Next
        Return s
    End Function

    ''' <summary>
    ''' Stepping the position to the first row, then the last, then back to iCurrRow makes the
    ''' position change even when iCurrRow is already current, so whatever listens for position
    ''' changes runs again after an edit.
    ''' </summary>
    Private Sub RefreshScreen(ByVal iCurrRow As Integer)
        If selectedDG Is DataGrid1 Then
            With myBMB
                .Position = 0
                .Position = .Count - 1
                .Position = iCurrRow
            End With
        ElseIf selectedDG Is DataGrid2 Then
            With myChildBMB
                .Position = 0
                .Position = .Count - 1
                .Position = iCurrRow
            End With
        End If
    End Sub

    ''' <summary>
    ''' Applies the user's group choice to the current row of selectedDG and can cascade it to other
    ''' rates. The value -999 in iOriginal and iNew means no group: iOriginal keeps it when the
    ''' row's MarkUp is blank, and iNew keeps it for the "Not a Mark Up item" entry.
    ''' </summary>
    Private Sub cboMarkUps_MarkUpGroup_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboMarkUps_MarkUpGroup.SelectedIndexChanged

        ' This skips the selections made by a redisplay and the -1 index that FindString gives
        ' when nothing matched.
        If SettingDisplay Then Exit Sub
        If cboMarkUps_MarkUpGroup.SelectedIndex < 0 Then Exit Sub

        Dim iOriginal As Integer = -999
        Dim iNew As Integer = -999

        Try

            ' What markup group is this mark up

            If selectedDV(selectedDG.CurrentRowIndex)("MarkUp").ToString.Trim <> String.Empty Then
                iOriginal = CInt(selectedDV(selectedDG.CurrentRowIndex)("MarkUp"))
            End If

            ' irate is the row's Coding as an integer and is used only in the prompt texts.
            Dim irate As Integer = CInt(selectedDV(selectedDG.CurrentRowIndex)("Coding"))

            Select Case cboMarkUps_MarkUpGroup.SelectedItem.ToString
                Case " Not a Mark Up item"
                    ' Not markup enabled, therefore logic would say iNew = -999, but because logic equals -999 anyway, no need to repeat logic
                Case "Make into New Mark Up item"
                    Dim dr() As Data.DataRow
                    ' This takes the distinct group numbers sorted descending, so the first row
                    ' holds the highest. The new group is one above it: existing groups 3, 7 and
                    ' 12 give 13, and no groups yet give 1. An empty view leaves the rate unchanged.
                    dr = myDV.ToTable(True, "MarkUp").Select(String.Empty, "MarkUp DESC")
                    If dr.Length < 1 Then Exit Sub
                    iNew = If(IsDBNull(dr(0)("MarkUp")), 0, dr(0)("MarkUp")) + 1
                Case Else
                    ' Other items are read as "<group> - ...", and the number before " -" is
                    ' taken, so "12 - ..." gives 12.
                    iNew = Convert.ToInt32(cboMarkUps_MarkUpGroup.SelectedItem.ToString.Substring(0, cboMarkUps_MarkUpGroup.SelectedItem.ToString.IndexOf(" -")))
            End Select

            ' A row that already had a group goes through the prompts and cascades below; a row
            ' with no group simply takes iNew.
            If iOriginal <> -999 Then

                ' Choosing the row's existing group again changes nothing apart from the redisplay
                ' at the end.
                If iOriginal <> iNew Then

                    Dim strOriginal As String
                    Dim strNew As String

                    If iOriginal = -999 Then
                        strOriginal = "<no markup>"
                    Else
                        strOriginal = iOriginal
                    End If

                    If iNew = -999 Then
                        strNew = "<no markup>"
                    Else
                        strNew = iNew
                    End If

                    ' With a default of No, answering No leaves the row and both cascades
                    ' untouched, and the final ShowMarkUp puts the combo back to the stored group.
                    If MessageBox.Show("Do you really want to change " & CInt(irate) & " from MarkUp " & strOriginal & " to " & strNew & "?", "TenSoR - Double check", MessageBoxButtons.YesNo, MessageBoxIcon.Stop,
                                       MessageBoxDefaultButton.Button2) = DialogResult.Yes Then

                        If iNew = -999 Then
                            selectedDV(selectedDG.CurrentRowIndex)("MarkUp") = DBNull.Value
                        Else
                            selectedDV(selectedDG.CurrentRowIndex)("MarkUp") = iNew
                        End If

                        strOriginal = iOriginal.ToString("#")
                        Dim dv As DataView = GetCurrentDV()
                        ' The clause is added to the view's own filter with AND, so this relies on
                        ' GetCurrentDV returning a view whose RowFilter is not empty. The count in
                        ' the next prompt is the number of rows in that view that still carry the
                        ' old group number.
                        dv.RowFilter &= " AND MarkUp=" & iOriginal


                        If MessageBox.Show("Do you want to allow TenSoR to adjust all rates that were also in Markup group " & CInt(iOriginal) & " (" & dv.Count & " rate(s))?", "TenSoR - Cascade change?", MessageBoxButtons.YesNo, MessageBoxIcon.Question,
                                                             MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                            Dim dRV As DataRowView
                            ' Each matching row moves to the same new group, or has its group
                            ' cleared when iNew is -999.
                            For Each dRV In dv
                                If iNew = -999 Then
                                    dRV("MarkUp") = DBNull.Value
                                Else
                                    dRV("MarkUp") = iNew
                                End If
                            Next dRV
                        End If

                        If MessageBox.Show("Do you want to allow TenSoR to adjust all rates that were previously Marked Up By " & CInt(irate) & "?", "TenSoR - Cascade change?", MessageBoxButtons.YesNo, MessageBoxIcon.Question,
                                                             MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                            strOriginal = iOriginal.ToString("#")
                            dv = GetCurrentDV()

                            ' LIKE '%7|%' is a substring test, so rows with entries such as "17|"
                            ' also match. The exact-entry replacement below is what leaves those
                            ' entries alone, and the two endings are rewritten in separate passes.
                            dv.RowFilter &= " AND (MarkedUpBy LIKE '%" & strOriginal & "|%' OR MarkedUpBy LIKE '%" & strOriginal & ">%')"

                            Dim dRV As DataRowView
                            For Each dRV In dv
                                If iNew = -999 Then
                                    ' Removing group 7 turns "7|17>" into "17>".
                                    dRV("MarkedUpBy") = ReplaceMarkUpEntry(ReplaceMarkUpEntry(dRV("MarkedUpBy").ToString, strOriginal & "|", String.Empty), strOriginal & ">", String.Empty)
                                Else
                                    ' Renumbering group 7 to 9 turns "7|17>" into "9|17>", and
                                    ' each entry keeps its own ending.
                                    dRV("MarkedUpBy") = ReplaceMarkUpEntry(ReplaceMarkUpEntry(dRV("MarkedUpBy").ToString, strOriginal & "|", iNew.ToString("#") & "|"), strOriginal & ">", iNew.ToString("#") & ">")
                                End If
                            Next dRV
                        End If
                    End If
                End If
            Else
                ' No originally selected, so adding as new mark-up
                If iNew <> -999 Then
                    ' Choosing "Not a Mark Up item" for a row that has no group changes nothing.
                    selectedDV(selectedDG.CurrentRowIndex)("MarkUp") = iNew
                End If
            End If

        Catch ex As Exception
            If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Break()
            GARRADEX.Logging.WriteLog(EventLogEntryType.Error, System.Reflection.MethodBase.GetCurrentMethod, ex.Message, False)
        End Try

        ' This also runs after an exception or a declined prompt, so the combos again show what is
        ' stored on the row. The only exception is the empty-view exit, which skips it.
        ShowMarkUp(selectedDG)
    End Sub

    ''' <summary>
    ''' Splits every other rate with a blank Heads into two lists: rates whose MarkedUpBy has an
    ''' entry for the current row's group, with either ending, and rates that do not. It reads from
    ''' myDV even when DataGrid2 is selected, and it works on a detached copy made by ToTable.
    ''' </summary>
    Private Sub HelperShowMarkUp_WhatDoesThisAffect(ByVal pDG As DataGrid)

        If pDG Is DataGrid1 Then
            selectedDG = DataGrid1
            selectedDV = myDV
        ElseIf pDG Is DataGrid2 Then
            selectedDG = DataGrid2
            selectedDV = myChildDV
        Else
            Exit Sub
        End If

        Try
            Dim strValue As String
            If selectedDG.CurrentRowIndex = -1 Then
                strValue = String.Empty
            Else
                strValue = selectedDV(pDG.CurrentRowIndex)("MarkUp").ToString
            End If

            lbMarkUps_Affects.Items.Clear()
            lbMarkUps_NotAffects.Items.Clear()

            Dim dv As DataView
            Dim dRV As DataRowView
            Dim iRatesAffected As Integer = 0
            Dim iRatesNotAffected As Integer = 0
            Dim fCoding As Single
            If selectedDG.CurrentRowIndex = -1 Then
                ' Single.MinValue stands for no current row. In that case the group is also empty,
                ' so the panel is hidden and this value is never compared.
                fCoding = Single.MinValue
            Else
                fCoding = selectedDV(pDG.CurrentRowIndex)("Coding")
            End If

            If Not String.IsNullOrEmpty(strValue) Then
                pnlMarkUps_Affects.Visible = True

                dv = myDV.ToTable.DefaultView
                For Each dRV In dv
                    ' Rows with Heads text, and the current rate itself, are left out of both
                    ' lists.
                    If dRV("Heads").ToString.Trim = String.Empty AndAlso dRV("Coding") <> fCoding Then
                        ' Entries are compared whole, so for group 7 an entry "17>" does not
                        ' count. Either "7|" or "7>" places the rate in the affects list.
                        If myT.getIndividualMarkups(dRV("MarkedUpBy").ToString).Contains(strValue & "|") Or myT.getIndividualMarkups(dRV("MarkedUpBy").ToString).Contains(strValue & ">") Then
                            lbMarkUps_Affects.Items.Add(String.Format(dRV("Coding"), "0000000"))
                            iRatesAffected += 1
                        Else
                            lbMarkUps_NotAffects.Items.Add(String.Format(dRV("Coding"), "0000000"))
                            iRatesNotAffected += 1
                        End If
                    End If
                Next dRV
                lblMarkUps_Affects.Text = fCoding.ToString & " affects (" & iRatesAffected & ")"
                lblMarkUps_NotAffects.Text = fCoding.ToString & " does not affect (" & iRatesNotAffected & ")"
                ' The lists were just refilled with nothing selected, so the move buttons are
                ' reset to match.
                SetMarkUps_Affects_MoveButtons()
            Else
                ' The panel is hidden when the current row has no group or there is no current
                ' row.
                pnlMarkUps_Affects.Visible = False
            End If
        Catch ex As Exception
            If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Break()
            GARRADEX.Logging.WriteLog(EventLogEntryType.Error, System.Reflection.MethodBase.GetCurrentMethod, ex.Message, False)
        End Try
    End Sub

    Private Sub lbMarkUps_Affects_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbMarkUps_Affects.SelectedIndexChanged, lbMarkUps_NotAffects.SelectedIndexChanged
        SetMarkUps_Affects_MoveButtons()
    End Sub

    ''' <summary>
    ''' Each move button is enabled only while its source list has a selection. The arrow doubles
    ''' when more than one item is selected, so two selected affected rates show "--&gt;".
    ''' </summary>
    Private Sub SetMarkUps_Affects_MoveButtons()

        btnMarkUps_MoveToNotAffects.Enabled = lbMarkUps_Affects.SelectedItems.Count > 0
        Select Case lbMarkUps_Affects.SelectedItems.Count
            Case 0, 1
                btnMarkUps_MoveToNotAffects.Text = "->"
            Case Is > 1
                btnMarkUps_MoveToNotAffects.Text = "-->"
        End Select

        btnMarkUps_MoveToAffects.Enabled = lbMarkUps_NotAffects.SelectedItems.Count > 0
        Select Case lbMarkUps_NotAffects.SelectedItems.Count
            Case 0, 1
                btnMarkUps_MoveToAffects.Text = "<-"
            Case Is > 1
                btnMarkUps_MoveToAffects.Text = "<--"
        End Select

    End Sub

    ''' <summary>
    ''' Adds an entry for the current row's group, ending in '&gt;', to the MarkedUpBy of each rate
    ''' selected in lbMarkUps_NotAffects. Each rate is found by narrowing the view's starting filter
    ''' to its Coding and editing the first match.
    ''' </summary>
    Private Sub btnMarkUps_MoveToAffects_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMarkUps_MoveToAffects.Click
        ' The row index is captured before any edit, because RefreshScreen returns to it
        ' afterwards.
        Dim i As Integer = selectedDG.CurrentRowIndex
        Try
            Dim strRate As String
            Dim dr As DataRowView
            Dim dv As DataView = GetCurrentDV()
            Dim dvStartingRowFilter As String = dv.RowFilter
            ' For group 7, strMark is "7>".
            Dim strMark As String = selectedDV(i)("MarkUp") & ">"
            Cursor = Cursors.WaitCursor
            ' This stays True while the filter is swapped for each rate, and is cleared before the
            ' starting filter is restored.
            SuspendDVRefresh = True
            For Each Indx As Integer In lbMarkUps_NotAffects.SelectedIndices
                strRate = lbMarkUps_NotAffects.Items(Indx).ToString
                dv.RowFilter = dvStartingRowFilter & " AND Coding=" & strRate
                If dv.Count > 0 Then
                    dr = dv(0)
                    ' A new entry is appended directly, so "3>" becomes "3>7>". An existing "7>"
                    ' is not added twice, while an existing "7|" stays beside the new entry.
                    If Not myT.getIndividualMarkups(dr("MarkedUpBy").ToString).Contains(strMark) Then
                        dr("MarkedUpBy") = dr("MarkedUpBy").ToString & strMark
                    End If
                End If
            Next
            SuspendDVRefresh = False
            dv.RowFilter = dvStartingRowFilter
        Catch ex As Exception
            If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Break()
            GARRADEX.Logging.WriteLog(EventLogEntryType.Error, System.Reflection.MethodBase.GetCurrentMethod, ex.Message, False)
        End Try

        ' This runs even after an exception, and the cursor is reset afterwards.
        RefreshScreen(i)
        Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Removes every entry for the current row's group, with either ending, from the MarkedUpBy of
    ''' each rate selected in lbMarkUps_Affects. It uses the same per-rate filter narrowing as
    ''' btnMarkUps_MoveToAffects_Click.
    ''' </summary>
    Private Sub btnMarkUps_MoveToNotAffects_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMarkUps_MoveToNotAffects.Click

        Dim i As Integer = selectedDG.CurrentRowIndex
        Dim strRate As String
        Dim dr As DataRowView
        Dim dv As DataView = GetCurrentDV()
        Dim dvStartingRowFilter As String = dv.RowFilter
        ' This is set before Try, and it is cleared with the filter restored after End Try, so
        ' both happen even if one rate fails.
        SuspendDVRefresh = True

        Try
            Dim strMark As String
            For Each Indx As Integer In lbMarkUps_Affects.SelectedIndices
                strRate = lbMarkUps_Affects.Items(Indx).ToString
                dv.RowFilter = dvStartingRowFilter & " AND Coding=" & strRate
                If dv.Count > 0 Then
                    dr = dv(0)
                    strMark = selectedDV(i)("MarkUp") & ">"
                    ' For group 7, "3>7>7|" becomes "3>" after the '>' pass and then the '|' pass.
                    If myT.getIndividualMarkups(dr("MarkedUpBy").ToString).Contains(strMark) Then
                        dr("MarkedUpBy") = ReplaceMarkUpEntry(dr("MarkedUpBy").ToString, strMark, String.Empty)
                    End If
                    strMark = selectedDV(i)("MarkUp") & "|"
                    If myT.getIndividualMarkups(dr("MarkedUpBy").ToString).Contains(strMark) Then
                        dr("MarkedUpBy") = ReplaceMarkUpEntry(dr("MarkedUpBy").ToString, strMark, String.Empty)
                    End If
                End If
            Next

        Catch ex As Exception
            If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Break()
            GARRADEX.Logging.WriteLog(EventLogEntryType.Error, System.Reflection.MethodBase.GetCurrentMethod, ex.Message, False)
        End Try
        SuspendDVRefresh = False
        dv.RowFilter = dvStartingRowFilter
        RefreshScreen(i)
    End Sub

    Private Sub lbMarkUps_AffectedBy_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbMarkUps_AffectedBy.SelectedIndexChanged, lbMarkUps_NotAffectedBy.SelectedIndexChanged
        SetMarkUps_AffectedBy_MoveButtons()
    End Sub

    ''' <summary>
    ''' btnMarkUps_MakeExclusive is enabled only when exactly one affected-by rate is selected. Its
    ''' image and tooltip flip depending on whether that item's text contains " stop".
    ''' </summary>
    Private Sub SetMarkUps_AffectedBy_MoveButtons()
        Try
            btnMarkUps_MoveToNotAffectedBy.Enabled = lbMarkUps_AffectedBy.SelectedItems.Count > 0
            btnMarkUps_MoveToAffectedBy.Enabled = lbMarkUps_NotAffectedBy.SelectedItems.Count > 0

            ' The tooltip is cleared first, so it holds no old text when the button ends up
            ' disabled.
            ToolTip1.SetToolTip(btnMarkUps_MakeExclusive, String.Empty)
            Select Case lbMarkUps_AffectedBy.SelectedItems.Count
                Case 0
                    btnMarkUps_MoveToNotAffectedBy.Text = "->"
                    ToolTip1.SetToolTip(btnMarkUps_MoveToNotAffectedBy, String.Empty)
                    btnMarkUps_MakeExclusive.Enabled = False
                    btnMarkUps_MakeExclusive.Image = Nothing
                Case 1
                    btnMarkUps_MoveToNotAffectedBy.Text = "->"
                    ToolTip1.SetToolTip(btnMarkUps_MoveToNotAffectedBy, "Stop selected rate from being Marked Up")
                    btnMarkUps_MakeExclusive.Enabled = True
                    ' ToLower makes the test match " Stop" or " STOP" as well.
                    If lbMarkUps_AffectedBy.SelectedItem.ToString.ToLower.Contains(" stop") Then
                        btnMarkUps_MakeExclusive.Image = My.Resources.IMG_Continue
                        ToolTip1.SetToolTip(btnMarkUps_MakeExclusive, "Make this rate apply all these markups.")
                    Else
                        btnMarkUps_MakeExclusive.Image = My.Resources.IMG_Stop
                        ToolTip1.SetToolTip(btnMarkUps_MakeExclusive, "Make this rate stop applying markups if this one is active.")
                    End If
                Case Is > 1
                    btnMarkUps_MoveToNotAffectedBy.Text = "-->"
                    ToolTip1.SetToolTip(btnMarkUps_MoveToNotAffectedBy, "Stop selected rates from being Marked Up")
                    btnMarkUps_MakeExclusive.Enabled = False
                    btnMarkUps_MakeExclusive.Image = Nothing
            End Select

            Select Case lbMarkUps_NotAffectedBy.SelectedItems.Count
                Case 0
                    btnMarkUps_MoveToAffectedBy.Text = "<-"
                    ToolTip1.SetToolTip(btnMarkUps_MoveToAffectedBy, String.Empty)
                Case 1
                    btnMarkUps_MoveToAffectedBy.Text = "<-"
                    ToolTip1.SetToolTip(btnMarkUps_MoveToAffectedBy, "Start selected rate being Marked Up")
                Case Is > 1
                    btnMarkUps_MoveToAffectedBy.Text = "<--"
                    ToolTip1.SetToolTip(btnMarkUps_MoveToAffectedBy, "Start selected rates being Marked Up")
            End Select
        Catch ex As Exception
            If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Break()
            GARRADEX.Logging.WriteLog(EventLogEntryType.Error, System.Reflection.MethodBase.GetCurrentMethod, ex.Message, False)
        End Try
    End Sub

#End Region

End Class
