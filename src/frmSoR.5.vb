' Edits the mark-up and calculation settings of rows shown in two data grids, and filters the main
' view by version, coding and parent. HelperShowMarkUp_WhatAmIMarkedUpBy reads the current row's
' MarkedUpBy string, splits it with myT.getIndividualMarkups, and fills two lists: one with rows
' whose MarkUp code appears in that string, and one with the rest. The move and make-exclusive
' handlers then rewrite that string as code entries ending in '>' or '|'. The helper sets the
' fields selectedDG and selectedDV from the grid passed in, and the button and combo handlers edit
' the current row through them. The version, coding and parent filter parts are kept in the fields
' sFiltV, sFiltC and sFiltP, and all three are joined again into myDV.RowFilter whenever one
' changes.
Imports TenSoR.GARRADEX

Partial Public Class frmSoR
    Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' Shows the markup information. Which rows a particular item is affected by and which items are not affected by some rows.
        ''' </summary>
        ''' <param name="pDG">The data grid.</param>
        Private Sub HelperShowMarkUp_WhatAmIMarkedUpBy(ByVal pDG As DataGrid)
        Dim RowMarkupStrings As String
        Dim MarkupFilteredDV As DataView
        Dim drv As DataRowView
        Dim cnt As Integer
        Dim cnt2 As Integer
        Dim pCoding As Single
        Dim MarkupCodes As New List(Of Integer)
        Dim sSDF As String = String.Empty
        ' Each grid is paired with its own view: DataGrid1 with myDV, DataGrid2 with myChildDV.
        ' Any other grid leaves the shared selection unchanged, and the method returns before
        ' anything is shown or the move buttons are reset.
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
            ' With no current row (index -1) the markup string is empty. The affected list then
            ' stays empty, and the labels show -1 as the coding.
            If selectedDG.CurrentRowIndex = -1 Then
                RowMarkupStrings = String.Empty
            Else
                RowMarkupStrings = selectedDV.Item(selectedDG.CurrentRowIndex).Item("MarkedUpBy").ToString
            End If
            cnt = 0
            cnt2 = 0
            ' pCoding is a Single, so the row's Coding is converted implicitly on assignment.
            If selectedDG.CurrentRowIndex = -1 Then
                pCoding = -1
            Else
                pCoding = selectedDV.Item(selectedDG.CurrentRowIndex).Item("Coding")
            End If

            ' Both tooltips are cleared here and set again only after their list is filled. A list
            ' left part-filled by an exception therefore carries no tooltip.
            ToolTip1.SetToolTip(lbMarkUps_AffectedBy, String.Empty)
            ToolTip1.SetToolTip(lbMarkUps_NotAffectedBy, String.Empty)
            pnlMarkUps_AffectedBy.Visible = True

            With lbMarkUps_AffectedBy
                .Items.Clear()
                ' Entries are handled in the order getIndividualMarkups returns them, and this
                ' list is not sorted, so that order is the order displayed.
                For Each cmls As String In myT.getIndividualMarkups(RowMarkupStrings)
                    'The first element is the  .Markup
                    Dim CMfromStored As New CalcMethodCode(cmls)

                    ' ToTable copies only the rows that pass myDV's current RowFilter. Filtering
                    ' the copy's default view leaves myDV's own filter untouched.
                    MarkupFilteredDV = myDV.ToTable.DefaultView
                    MarkupFilteredDV.RowFilter = "MarkUp=" & CMfromStored.Markup

                    For Each drv In MarkupFilteredDV
                        'Look for extra issues
                        ' An entry starts "(12)" or "(12 & stop)"; "(1" alone would also find "(12".
                        Dim iFound As Integer = Math.Max(.FindString("(" & drv.Item("MarkUp") & ")"), .FindString("(" & drv.Item("MarkUp") & " &"))
                        ' A later row with the same code is appended to the existing entry. For
                        ' example, codings 101 then 102 under code 12 give '(12 & stop) - 101 -
                        ' 102 - '. cnt counts rows, not entries.
                        If iFound > -1 Then
                            .Items(iFound) &= drv.Item("Coding") & " - "
                        Else
                            ' The first row seen for a code decides the entry's form. When the
                            ' stored entry's AllowAnother is set, the entry is a plain '(code)';
                            ' otherwise ' & stop' is added. The move and make-exclusive handlers
                            ' strip that suffix when they read the code back.
                            If CMfromStored.AllowAnother Then
                                'Not sure this case exists
                                .Items.Add("(" & drv.Item("MarkUp") & ")" & " - " & drv.Item("Coding") & " - ")
                            Else
                                'These all need the >stop code
                                .Items.Add("(" & drv.Item("MarkUp") & " & stop" & ")" & " - " & drv.Item("Coding") & " - ")
                            End If
                        End If
                        cnt += 1
                    Next
                Next
                ToolTip1.SetToolTip(lbMarkUps_AffectedBy, "These are listed in the order that they affect the rate (which only matters if one stops further calculations).")
            End With

            With lbMarkUps_NotAffectedBy
                .Items.Clear()
                ' Sorted orders the entries by their text compared as strings, so each new entry
                ' is placed in that order as it is added.
                .Sorted = True
                For Each cmls As String In myT.getIndividualMarkups(RowMarkupStrings)
                    'The first element is the  .Markup
                    Dim CMfromStored As New CalcMethodCode(cmls)
                    ' A code repeated in the stored string is added once, so the filter gets one
                    ' clause per distinct code. For example, codes 3, 7, 3 give 'MarkUp <> 3 AND
                    ' MarkUp <> 7'.
                    If Not MarkupCodes.Contains(CMfromStored.Markup) Then
                        MarkupCodes.Add(CMfromStored.Markup)
                        If sSDF = String.Empty Then
                            sSDF = "MarkUp <> " & CMfromStored.Markup
                        Else
                            sSDF &= " AND " & "MarkUp <> " & CMfromStored.Markup
                        End If
                    End If
                Next

                ' When the row has no markups, sSDF stays empty and sets no filter. Every row with
                ' a non-empty MarkUp is then listed as not affecting it.
                MarkupFilteredDV = myDV.ToTable.DefaultView
                MarkupFilteredDV.RowFilter = sSDF

                For Each drv In MarkupFilteredDV
                    If drv.Item("MarkUp").ToString = String.Empty Then
                        'do nothing as this is a text/subheading row
                        'basically signals the start of the indirects?
                    Else
                        ' Only the '(code)' form is searched for, because this list never adds the
                        ' ' & stop' form.
                        If .FindString("(" & drv.Item("MarkUp") & ")") > -1 Then
                            .Items(.FindString("(" & drv.Item("MarkUp") & ")")) &= drv.Item("Coding") & " - "
                        Else
                            .Items.Add("(" & drv.Item("MarkUp") & ")" & " - " & drv.Item("Coding") & " - ")
                        End If
                        cnt2 += 1
                    End If
                Next
                ToolTip1.SetToolTip(lbMarkUps_NotAffectedBy, "These are listed in order of their MarkUp code.")
            End With
            ' Because the counts are of rows, a code shared by three rows adds three to its count.
            lblMarkUps_AffectedBy.Text = pCoding.ToString & " affected by (" & cnt & ")"
            lblMarkUps_NotAffectedBy.Text = pCoding.ToString & " is not affected by (" & cnt2 & ")"
        Catch ex As Exception
            ' With a debugger attached, execution breaks here. Either way the message is then
            ' logged without rethrowing.
            If System.Diagnostics.Debugger.IsAttached Then Stop
            GARRADEX.Logging.WriteLog(EventLogEntryType.Error, System.Reflection.MethodInfo.GetCurrentMethod, ex.Message, False)
        End Try

        ' Runs after the Try whether or not it succeeded, so the move buttons are reset to match
        ' whatever the lists now hold.
        SetMarkUps_AffectedBy_MoveButtons()
    End Sub

    ''' <summary>
    ''' Adds each selected not-affected code to the current row's MarkedUpBy string, then redraws
    ''' through RefreshScreen.
    ''' </summary>
    Private Sub btnMarkUps_MoveToAffectedBy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMarkUps_MoveToAffectedBy.Click
        Dim cd As Integer
        Dim s As String
        Dim i As Integer
        ' The row index is read once, before the loop, so every selected code is written to that
        ' same row.
        Dim idx As Integer = selectedDG.CurrentRowIndex
        Try
            For Each i In lbMarkUps_NotAffectedBy.SelectedIndices
                'Get the markup code from the string.
                cd = Val(lbMarkUps_NotAffectedBy.Items(i).ToString.TrimStart("("))
                'Get the existing markedup by string.
                s = selectedDV.Item(idx).Item("MarkedUpBy").ToString
                ' s is re-read from the row on each pass, so codes added earlier in the loop are
                ' seen and selections accumulate. For example, '3>' with 7 and 9 selected becomes
                ' '3>7>9>'. A code already present as 'code>' or 'code|' is left as it is.
                If Not myT.getIndividualMarkups(s).Contains(cd & ">") AndAlso Not myT.getIndividualMarkups(s).Contains(cd & "|") Then
                    'Add the markupby code to the markedup by string.
                    s &= cd & ">"
                End If
                selectedDV.Item(idx).Item("MarkedUpBy") = s
            Next
        Catch ex As Exception
            If System.Diagnostics.Debugger.IsAttached Then Stop
            GARRADEX.Logging.WriteLog(EventLogEntryType.Error, System.Reflection.MethodInfo.GetCurrentMethod, ex.Message, False)
        End Try
        ' This is outside the Try, so the screen is redrawn even after a failure, and entries
        ' already written stay written.
        RefreshScreen(idx)
    End Sub
    Private Sub btnMarkUps_MoveToNotAffectedBy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMarkUps_MoveToNotAffectedBy.Click
        Dim cd As Integer
        Dim s As String
        Dim i As Integer
        Dim idx As Integer = selectedDG.CurrentRowIndex
        Try
            ' Val reads the leading digits after '(' and stops at ')' or '&'. So '(12 & stop) -
            ' 101 - ' and '(12) - 101 - ' both give 12, and both stored forms of that code are
            ' then removed.
            For Each i In lbMarkUps_AffectedBy.SelectedIndices
                'Get the markup code from the string.
                cd = Val(lbMarkUps_AffectedBy.Items(i).ToString.TrimStart("("))
                'Get the existing markedup by string.
                s = selectedDV.Item(idx).Item("MarkedUpBy").ToString
                'In case it is already there, remove it.
                s = ReplaceMarkUpEntry(ReplaceMarkUpEntry(s, cd & ">", String.Empty), cd & "|", String.Empty)
                selectedDV.Item(idx).Item("MarkedUpBy") = s
            Next
        Catch ex As Exception
            If System.Diagnostics.Debugger.IsAttached Then Stop
            GARRADEX.Logging.WriteLog(EventLogEntryType.Error, System.Reflection.MethodInfo.GetCurrentMethod, ex.Message, False)
        End Try
        RefreshScreen(idx)
    End Sub
    Private Sub cboMarkUps_CalcMethod_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboMarkUps_CalcMethod.SelectedIndexChanged
        ' Nothing is written while SettingDisplay is True, so selection changes made while that
        ' flag is held leave the row alone.
        If Not SettingDisplay Then
            If cboMarkUps_CalcMethod.SelectedIndex >= 0 Then
                ' Only the text before ' -' is stored; for example, 'A - text' stores 'A'. Each
                ' item needs ' -' in it, otherwise IndexOf returns -1 and Substring is given a
                ' negative length.
                Dim s As String = cboMarkUps_CalcMethod.SelectedItem.ToString.Substring(0, cboMarkUps_CalcMethod.SelectedItem.ToString.IndexOf(" -"))
                selectedDV.Item(selectedDG.CurrentRowIndex).Item("CalcMethod") = s
            End If
        End If
    End Sub
    Private Sub cboMarkUps_ApplyTo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboMarkUps_ApplyTo.SelectedIndexChanged
        If Not SettingDisplay Then
            If cboMarkUps_ApplyTo.SelectedIndex >= 0 Then
                ' Same rule as the calculation method combo: the code before ' -' is written to
                ' ApplyTo of the selected row.
                Dim s As String = cboMarkUps_ApplyTo.SelectedItem.ToString.Substring(0, cboMarkUps_ApplyTo.SelectedItem.ToString.IndexOf(" -"))
                selectedDV.Item(selectedDG.CurrentRowIndex).Item("ApplyTo") = s
            End If
        End If
    End Sub
    Private Sub btnMarkUps_MakeExclusive_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMarkUps_MakeExclusive.Click
        Dim sMarkup As String
        Dim pDG As DataGrid = Nothing
        Dim ridx As Integer
        Try
            ' Extracts the code from the selected entry. '(12 & stop) - 101 - ' is cut after '('
            ' and before ' &', and '(12) - 101 - ' before ')', both giving '12'. With nothing
            ' selected, SelectedItem is Nothing, the error is logged and pDG stays Nothing.
            sMarkup = lbMarkUps_AffectedBy.SelectedItem.ToString
            sMarkup = sMarkup.Substring(sMarkup.IndexOf("(") + 1)
            If sMarkup.IndexOf(" &") <> -1 Then
                sMarkup = sMarkup.Substring(0, sMarkup.IndexOf(" &")).Trim
            Else
                sMarkup = sMarkup.Substring(0, sMarkup.IndexOf(")")).Trim
            End If

            pDG = selectedDG
            ridx = selectedDG.CurrentRowIndex
            ' Switches the code between its two stored forms: 'code>' becomes 'code|'; otherwise
            ' 'code|' is replaced by 'code>'.
            If myT.getIndividualMarkups(selectedDV.Item(selectedDG.CurrentRowIndex).Item("MarkedUpBy").ToString).Contains(sMarkup & ">") Then
                selectedDV.Item(selectedDG.CurrentRowIndex).Item("MarkedUpBy") = ReplaceMarkUpEntry(selectedDV.Item(selectedDG.CurrentRowIndex).Item("MarkedUpBy").ToString, sMarkup & ">", sMarkup & "|")
            Else
                selectedDV.Item(selectedDG.CurrentRowIndex).Item("MarkedUpBy") = ReplaceMarkUpEntry(selectedDV.Item(selectedDG.CurrentRowIndex).Item("MarkedUpBy").ToString, sMarkup & "|", sMarkup & ">")
            End If
        Catch ex As Exception
            If System.Diagnostics.Debugger.IsAttached Then Stop
            GARRADEX.Logging.WriteLog(EventLogEntryType.Error, System.Reflection.MethodInfo.GetCurrentMethod, ex.Message, False)
        End Try
        ' pDG is Nothing only when the failure came before it was assigned, and in that case no
        ' repositioning is done.
        If Not pDG Is Nothing Then
            If pDG Is DataGrid1 Then
                ' Moving to the first row, then the last, then back to ridx changes the position
                ' at least once when there are two or more rows. Controls bound through the
                ' manager are then given the edited row again, even if ridx was already current.
                With myBMB
                    .Position = 0
                    .Position = .Count - 1
                    .Position = ridx
                End With
            ElseIf pDG Is DataGrid2 Then
                ' The child grid gets the same sequence through its own binding manager.
                With myChildBMB
                    .Position = 0
                    .Position = .Count - 1
                    .Position = ridx
                End With
            End If
        End If
    End Sub
    Private Sub lblInfo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblInfo.Click
        ' Tag holds the first coding that DO_InfoOnRows found without a calculation method. It is
        ' Nothing until that method has found at least one such row.
        If Not lblInfo.Tag Is Nothing Then
            For Each drv As DataRowView In myDV
                ' Val turns the Tag text back into a number for comparison with Coding. Exit For
                ' stops at the first match, so when codings are duplicated only one row gets the
                ' defaults.
                If drv.Item("Coding") = Val(lblInfo.Tag) Then
                    drv.Item("MarkedUpBy") = "1>"
                    drv.Item("CalcMethod") = "A"
                    Exit For
                End If
            Next
        End If
    End Sub
    Private Sub mnuCopyCalcMarkupFromPrevRow_Click(sender As Object, e As EventArgs) Handles mnuCopyCalcMarkupFromPrevRow.Click
        Try
            ' Always works on DataGrid1's current row in myDV, whatever grid selectedDG refers to.
            Dim drv As DataRowView = myDV.Item(DataGrid1.CurrentRowIndex)
            ' A DBNull Heads counts as empty, so such a row goes down the copy path.
            Dim sHeads As String = If(IsDBNull(drv.Item("Heads")), String.Empty, drv.Item("Heads"))
            Select Case sHeads.Trim
                Case "S", "H", "SH", "RH"
                    ' these are specific to one budget
                Case Else
                    ' The first row has no previous row, so nothing changes for it.
                    If DataGrid1.CurrentRowIndex > 0 Then
                        Dim drvPrev As DataRowView = myDV.Item(DataGrid1.CurrentRowIndex - 1)
                        sHeads = If(IsDBNull(drvPrev.Item("Heads")), String.Empty, drvPrev.Item("Heads"))
                        ' Copies only from a previous row whose Heads is blank. All five mark-up
                        ' fields are copied together, so the current row ends up with exactly the
                        ' previous row's setup.
                        If sHeads.Trim = String.Empty Then
                            With drvPrev
                                drv.Item("GroupAdd") = .Item("GroupAdd")
                                drv.Item("MarkUp") = .Item("MarkUp")
                                drv.Item("MarkedUpBy") = .Item("MarkedUpBy")
                                drv.Item("CalcMethod") = .Item("CalcMethod")
                                drv.Item("ApplyTo") = .Item("ApplyTo")
                            End With
                            DataGrid1.Refresh()
                        End If
                    End If
            End Select
        Catch ex As Exception
            If System.Diagnostics.Debugger.IsAttached Then Stop
            GARRADEX.Logging.WriteLog(EventLogEntryType.Error, System.Reflection.MethodInfo.GetCurrentMethod, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Counts the rows visible in myDV whose Heads and CalcMethod are both blank. It keeps the
    ''' first such Coding for the label text and for the Tag that lblInfo_Click reads.
    ''' </summary>
    Private Sub DO_InfoOnRows()
        Dim drv As DataRowView
        Dim cnt As Integer = 0
        Dim cd As String = String.Empty
        Dim suggest31 As String = System.Environment.NewLine & "Click here to set the defaults('Rate * Quantity' and marked up by Series 31)"
        Try
            For Each drv In myDV
                ' And evaluates both sides. ToString on DBNull gives an empty string, so null
                ' fields count as blank.
                If drv.Item("Heads").ToString.Trim = String.Empty And drv.Item("CalcMethod").ToString.Trim = String.Empty Then
                    cnt += 1
                    If cd = String.Empty Then
                        cd = drv.Item("Coding")
                    End If
                End If
            Next
            ' For example, three such rows with 1050 first give '3 rows need setting the
            ' Calculation Method ( 1050 is the first)' plus the suggestion line. No such rows
            ' hides the label.
            Select Case cnt
                Case 0
                    lblInfo.Visible = False
                Case 1
                    lblInfo.Visible = True
                    lblInfo.Text = cnt & " row needs setting the Calculation Method ( " & cd & ")" & suggest31
                    lblInfo.Tag = cd
                Case Else
                    lblInfo.Visible = True
                    lblInfo.Text = cnt & " rows need setting the Calculation Method ( " & cd & " is the first)" & suggest31
                    lblInfo.Tag = cd
            End Select
        Catch ex As Exception
            If System.Diagnostics.Debugger.IsAttached Then Stop
            GARRADEX.Logging.WriteLog(EventLogEntryType.Error, System.Reflection.MethodInfo.GetCurrentMethod, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the whole RowFilter of myDV from the three stored parts, replacing only the coding
    ''' part.
    ''' </summary>
    Private Sub cboCodingFilter()
        'Just do the whole thing.
        If Not cboCoding.SelectedItem Is Nothing Then
            ' An item containing '>' loses its '=', so '>5000' gives 'Coding  >5000' rather than
            ' 'Coding = >5000'.
            sFiltC = "Coding = " & cboCoding.SelectedItem.ToString
            If sFiltC.IndexOf(">") > -1 Then sFiltC = sFiltC.Replace("=", "")
            ' The parts are joined with AND, so sFiltV and sFiltP must already hold complete
            ' expressions for the combined filter to parse.
            myDV.RowFilter = sFiltV & " AND " & sFiltC & " AND " & sFiltP
        End If
    End Sub
    Private Sub cboCoding_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboCoding.SelectionChangeCommitted
        'This is a one off so there is no need to update the bound table(myDT) though there may be value in it, for the price change monitoring(at a later date).
        cboCodingFilter()
    End Sub
    Private Sub cboCoding_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cboCoding.KeyUp
        ' FindString takes the first item that starts with the typed text, ignoring case. With no
        ' match the index becomes -1, SelectedItem is Nothing, and cboCodingFilter leaves the
        ' filter as it was.
        If e.KeyCode = Keys.Enter Then
            'CODING comboBox picked the coding and sets the filter. 
            cboCoding.SelectedIndex = cboCoding.FindString(cboCoding.Text)
            cboCodingFilter()
        End If
    End Sub

    Private Sub cboParentFilter()
        ' Text matching no parent leaves nothing selected, and the filter as it was.
        If cboParent.SelectedItem Is Nothing Then Exit Sub
        ' Same '>' handling as the coding part, applied to CodeParent.
        sFiltP = "CodeParent = " & cboParent.SelectedItem.ToString
        If sFiltP.IndexOf(">") > -1 Then sFiltP = sFiltP.Replace("=", "")
        myDV.RowFilter = sFiltV & " AND " & sFiltC & " AND " & sFiltP
    End Sub
    Private Sub cboParent_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboParent.SelectionChangeCommitted
        cboParentFilter()
    End Sub
    Private Sub cboParent_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cboParent.KeyUp
        If e.KeyCode = Keys.Enter Then
            'PARENT comboBox picked the parent and sets the filter. 
            cboParent.SelectedIndex = cboParent.FindString(cboParent.Text)
            cboParentFilter()
        End If
    End Sub

    Private Sub cboVersionsFilter()
        ' These statics keep their values between calls. The last nonzero width of each Mivolin
        ' column survives while it is hidden and is restored when a later version shows it; 25 is
        ' used until a width has been saved.
        Static lastV1wdth As Integer = 25
        Static lastV2wdth As Integer = 25
        'This is a one off so there is no need to update the bound table(myDT) though there may be value in it, for the price change monitoring(at a later date).
        Try
            ' The version's notes form becomes a LIKE pattern, for example Notes LIKE 'þ7'. An
            ' unknown description gives the pattern '*'.
            sFiltV = "Notes LIKE '" & ConvertVersDescToNotes(cboVersions.SelectedItem.ToString) & "'"
            myDV.RowFilter = sFiltV & " AND " & sFiltC & " AND " & sFiltP
            ' Val reads the digits left after "þ" is removed. An unknown version gives "*", which
            ' Val reads as 0, so the Mivolin column is hidden for it and for versions up to 5.
            If Val(ConvertVersDescToNotes(cboVersions.SelectedItem.ToString).Replace("þ", String.Empty)) > 5 Then
                DataGrid1.TableStyles(0).GridColumnStyles("Mivolin").Width = lastV1wdth
                DataGrid2.TableStyles(0).GridColumnStyles("Mivolin").Width = lastV2wdth
            Else
                ' A width is saved only when it is above zero, so hiding a column that is already
                ' hidden keeps the earlier width.
                If DataGrid1.TableStyles(0).GridColumnStyles("Mivolin").Width > 0 Then
                    lastV1wdth = DataGrid1.TableStyles(0).GridColumnStyles("Mivolin").Width
                End If
                DataGrid1.TableStyles(0).GridColumnStyles("Mivolin").Width = 0
                If DataGrid2.TableStyles(0).GridColumnStyles("Mivolin").Width > 0 Then
                    lastV2wdth = DataGrid2.TableStyles(0).GridColumnStyles("Mivolin").Width
                End If
                DataGrid2.TableStyles(0).GridColumnStyles("Mivolin").Width = 0
            End If

            ' The title shows the version and its date range. 'N/K' appears when the description
            ' is not found; 'Date Not Set' appears when it is not found or has no later live row.
            Text = "Schedule : " & cboVersions.SelectedItem.ToString & "(From " & ConvertVersDescToDatesFrom(cboVersions.SelectedItem.ToString) & " to " & ConvertVersDescToDatesTo(cboVersions.SelectedItem.ToString) & ")"
        Catch ex As Exception
            If System.Diagnostics.Debugger.IsAttached Then Stop
            GARRADEX.Logging.WriteLog(EventLogEntryType.Error, System.Reflection.MethodInfo.GetCurrentMethod, ex.Message, False)
        End Try
        ' Called outside the Try, so the missing-method notice is recounted against the new filter
        ' even if part of this method failed.
        DO_InfoOnRows()
    End Sub
    Private Sub cboVersions_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboVersions.SelectionChangeCommitted
        cboVersionsFilter()
    End Sub
    Private Sub cboVersions_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cboVersions.KeyUp
        If e.KeyCode = Keys.Enter Then
            'VERSIONS comboBox picked the version id and sets the filter. 
            cboVersions.SelectedIndex = cboVersions.FindString(cboVersions.Text)
            cboVersionsFilter()
        End If
    End Sub

    Private Function ConvertVersDescToNotes(ByVal pYear As String) As String
        ' Single quotes in the description are doubled so the value stays one string literal in
        ' the Select expression. Only the first matching row is used.
        Dim dr() As DataRow = myT.dsTenSoR.Tables("VersDates").Select("Descr='" & Replace(pYear, "'", "''") & "'", String.Empty, DataViewRowState.CurrentRows)
        Dim cne As String
        If dr.GetLength(0) > 0 Then
            ' For example, Vers 7 gives 'þ7', the text that cboVersionsFilter matches against
            ' Notes.
            cne = "þ" & dr(0).Item("Vers")
        Else
            cne = "*"
        End If
        Return cne
    End Function
    Private Function ConvertNotesToVersDesc(ByVal pNotes As String) As String
        ' The reverse of ConvertVersDescToNotes: 'þ7' becomes Vers=7. pNotes must be 'þ' followed
        ' by an integer, otherwise CInt throws, and nothing here catches it.
        Dim dr() As DataRow = myT.dsTenSoR.Tables("VersDates").Select("Vers=" & CInt(pNotes.Replace("þ", String.Empty)), String.Empty, DataViewRowState.CurrentRows)
        Dim cne As String
        If dr.GetLength(0) > 0 Then
            cne = dr(0).Item("Descr")
        Else
            cne = "N/K"
        End If
        Return cne
    End Function

    ''' <summary>
    ''' Uses the same Descr lookup as ConvertVersDescToNotes but returns the row's DateFrom, or
    ''' 'N/K' when no row matches.
    ''' </summary>
    Private Function ConvertVersDescToDatesFrom(ByVal pVersDesc As String) As String
        Dim dr() As DataRow = myT.dsTenSoR.Tables("VersDates").Select("Descr='" & Replace(pVersDesc, "'", "''") & "'", String.Empty, DataViewRowState.CurrentRows)
        Dim cne As String
        If dr.GetLength(0) > 0 Then
            cne = dr(0).Item("DateFrom")
        Else
            cne = "N/K"
        End If
        Return cne
    End Function
    ''' <summary>
    ''' The end date is the day before the DateFrom of the next live VersDates row. Rows are taken
    ''' in the table's own row order, not sorted by date. For example, a following row that starts
    ''' on day D gives D minus one day, returned as a String in the current culture's format. A
    ''' match on the last live row, or no match, gives 'Date Not Set'.
    ''' </summary>
    Private Function ConvertVersDescToDatesTo(ByVal pVersDesc As String) As String
        Dim returnDate As Boolean = False
        For Each dr As DataRow In myT.dsTenSoR.Tables("VersDates").Rows
            ' Deleted and detached rows are skipped, both as the match and as the following row,
            ' since reading a deleted row's current values throws.
            If Not (dr.RowState = DataRowState.Deleted) And Not (dr.RowState = DataRowState.Detached) Then
                If returnDate Then
                    Return CDate(dr.Item("DateFrom")).AddDays(-1)
                Else
                    ' Compares descriptions ignoring case.
                    If dr.Item("Descr").ToString.ToLower = pVersDesc.ToLower Then
                        returnDate = True
                    End If
                End If
            End If
        Next
        Return "Date Not Set"
    End Function

    Private Function SetNewRate(ByVal pParentCode As Double) As Double
        Return 9999999
    End Function
    ''' <summary>
    ''' Enables the save item when TheBigTable, Rates or VersDates has any added, modified or
    ''' deleted row. The check runs each time the form's menu starts.
    ''' </summary>
    Private Sub frmSoR_MenuStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MenuStart
        With myT.dsTenSoR
            ' Or does not short-circuit, so all nine Selects run every time. Each Select returns
            ' only the rows in one row state.
            mnusSaveSoRChanges.Enabled = .Tables("TheBigTable").Select(String.Empty, "", DataViewRowState.Added).GetLength(0) > 0 Or _
                                            .Tables("TheBigTable").Select(String.Empty, "", DataViewRowState.ModifiedCurrent).GetLength(0) > 0 Or _
                                            .Tables("TheBigTable").Select(String.Empty, "", DataViewRowState.Deleted).GetLength(0) > 0 Or _
                                            .Tables("Rates").Select(String.Empty, "", DataViewRowState.ModifiedCurrent).GetLength(0) > 0 Or _
                                            .Tables("Rates").Select(String.Empty, "", DataViewRowState.Added).GetLength(0) > 0 Or _
                                            .Tables("Rates").Select(String.Empty, "", DataViewRowState.Deleted).GetLength(0) > 0 Or _
                                            .Tables("VersDates").Select(String.Empty, "", DataViewRowState.ModifiedCurrent).GetLength(0) > 0 Or _
                                            .Tables("VersDates").Select(String.Empty, "", DataViewRowState.Added).GetLength(0) > 0 Or _
                                            .Tables("VersDates").Select(String.Empty, "", DataViewRowState.Deleted).GetLength(0) > 0
        End With
    End Sub

End Class
