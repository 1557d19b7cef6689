''' <summary>
''' Edits one JSRItem: the JSRItem setter fills the text boxes and two combo boxes from a passed
''' item, and the getter builds a new item from whatever the controls hold. The setter must run
''' before the getter, since the getter falls back to the stored item's MarkedUpBy when the
''' MarkedUpBy box is empty. The MarkedUpBy list holds a default entry followed by the distinct
''' MarkedUpBy values of TheBigTable. Changing that box's selection or text rewrites
''' txtMarkedUpBy_Desc with a readable breakdown from AngliciseMarkedUpBy.
''' </summary>
Public Class frmSetJSRItem

    ''' <summary>
    ''' Sentinel entry; the getter swaps it for the most common MarkedUpBy value, and
    ''' AngliciseMarkedUpBy describes it with a fixed sentence.
    ''' </summary>
    Private sDefaultMarkedUpBy As String = "Default MarkedUpBy"
    ''' <summary>
    ''' Item last given to the setter; the getter reads it only for MarkedUpBy when the combo box is
    ''' blank.
    ''' </summary>
    Private passedInJSR As JSRItem
    Friend Property t As TenSoR = Nothing

    Public Property JSRItem() As JSRItem
        Get
            Dim Result As JSRItem
            Result = New JSRItem

            ' Val reads the leading number of the text, so "12ab" gives 12 and non-numeric text
            ' gives 0.
            Result.Coding = Val(txtCoding.Text) 'check that its a number??
            Result.Description = txtDescription.Text
            Result.Unit = txtUnit.Text
            Result.English = txtEnglish.Text
            Result.Heads = txtHeads.Text
            Result.UserInfo = txtUserInfo.Text
            Result.Notes = txtNotes.Text
            Result.CodeParent = Val(txtCodeParent.Text)  'check that its a number??

            ' Only the first character of the chosen description is kept as the method code; with
            ' nothing chosen the code is "A".
            If cboCalcMethods.SelectedItem IsNot Nothing Then
                Result.CalcMethod = cboCalcMethods.SelectedItem.ToString.Substring(0, 1)
            Else
                Result.CalcMethod = "A"
            End If

            If cboMarkedUpBy.SelectedItem IsNot Nothing Then
                ' Three cases: the sentinel becomes the most common value, a list item is used as
                ' shown, and otherwise typed text or the passed item's value is used.
                If cboMarkedUpBy.SelectedItem = sDefaultMarkedUpBy Then
                    Result.MarkedUpBy = t.GetMostCommonMarkedUpBy
                Else
                    Result.MarkedUpBy = cboMarkedUpBy.SelectedItem.ToString 'there might be whitespace problems???
                End If
            Else
                If cboMarkedUpBy.Text.Trim <> String.Empty Then
                    ' Typed text that matches no list item is taken as it stands, untrimmed.
                    Result.MarkedUpBy = cboMarkedUpBy.Text 'this is an ElegantHack to force whatever is in the combobox into the JSR
                Else
                    Result.MarkedUpBy = passedInJSR.MarkedUpBy
                End If
            End If


            Return Result
        End Get
        Set(ByVal pJSR As JSRItem)
            passedInJSR = pJSR
            'Populate all the fields
            frmMain.t.CheckCalculations()
            ' The setter later matches pJSR.CalcMethod against these descriptions by prefix.
            cboCalcMethods.Items.Clear()
            For Each kvp As KeyValuePair(Of String, CalculationMethod) In frmMain.t.Calculations
                cboCalcMethods.Items.Add(kvp.Value.Description)
            Next
            'build the cboMarkedUpBy
            Dim mostCommonMarkedUpBy As String = t.GetMostCommonMarkedUpBy
            cboMarkedUpBy.Items.Clear()
            ' Index 0 is always the sentinel, which the selection below relies on.
            cboMarkedUpBy.Items.Add(sDefaultMarkedUpBy)
            If t IsNot Nothing Then
                Dim dvZ As DataView
                dvZ = t.dsTenSoR.Tables("TheBigTable").DefaultView
                ' The shared default view is unfiltered and sorted first, so the copy holds every
                ' MarkedUpBy value in order.
                dvZ.RowFilter = String.Empty
                dvZ.Sort = "MarkedUpBy"
                Dim cZ As DataRow
                ' ToTable with True keeps distinct values, so a value used by many rows is listed
                ' once.
                For Each cZ In dvZ.ToTable(True, "MarkedUpBy").Rows 'careful: this is a real datatable
                    cboMarkedUpBy.Items.Add(cZ("MarkedUpBy").ToString)
                Next
            End If


            txtCoding.Text = pJSR.Coding
            txtHeads.Text = pJSR.Heads
            txtCodeParent.Text = pJSR.CodeParent
            txtNotes.Text = pJSR.Notes
            cboCalcMethods.SelectedIndex = cboCalcMethods.FindString(pJSR.CalcMethod)
            'the most common markedupby is shown as the default
            If pJSR.MarkedUpBy = mostCommonMarkedUpBy Then
                ' An item whose MarkedUpBy equals the most common value is shown as the default
                ' entry rather than by name.
                cboMarkedUpBy.SelectedIndex = 0
            Else
                ' FindString matches by prefix and returns -1 when nothing matches, which leaves
                ' no selection.
                cboMarkedUpBy.SelectedIndex = cboMarkedUpBy.FindString(pJSR.MarkedUpBy)
            End If

            ' Items still holding the placeholder description show their four texts as hints with
            ' empty boxes, so the getter returns empty strings unless the user types.
            If pJSR.Description = "Type Description of this Item" Then 'careful: this is in the DAL tooo, as a single line constant
                'put the Hint there
                txtDescription.HintDetails.HintText = pJSR.Description
                txtDescription.Text = String.Empty
                txtUnit.HintDetails.HintText = pJSR.Unit
                txtUnit.Text = String.Empty
                txtEnglish.HintDetails.HintText = pJSR.English
                txtEnglish.Text = String.Empty
                txtUserInfo.HintDetails.HintText = pJSR.UserInfo
                txtUserInfo.Text = String.Empty
            Else
                txtDescription.Text = pJSR.Description
                txtUnit.Text = pJSR.Unit
                txtEnglish.Text = pJSR.English
                txtUserInfo.Text = pJSR.UserInfo
            End If
        End Set
    End Property

    Private Sub txtDescription_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDescription.TextChanged
        ' English mirrors Description on every change, so the setter's order, Description before
        ' English, is what keeps the passed English value.
        txtEnglish.Text = txtDescription.Text
    End Sub

    Private Sub TextboxesAutoSelect(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles txtCodeParent.Enter, _
            txtCoding.Enter, _
            txtDescription.Enter, _
            txtEnglish.Enter, _
            txtHeads.Enter, _
            txtNotes.Enter, _
            txtUnit.Enter, _
            txtUserInfo.Enter
        ' Late-bound call; every handled control is a text box, so entering one selects all its
        ' text.
        sender.SelectAll()
    End Sub


    ''' <summary>
    ''' Builds one line per individual markup: the markup in brackets, a stop note when AllowAnother
    ''' is false, then the Coding of each row whose MarkUp matches; a markup on rows coded 10 and 20
    ''' gives "(markup) - 10 - 20".
    ''' </summary>
    Private Function AngliciseMarkedUpBy(ByVal pMarkedUpBy As String) As String
        Dim sResult As String = String.Empty
        If pMarkedUpBy = sDefaultMarkedUpBy Then
            sResult = "Uses the default setting for MarkedUpBy"
        Else
            Dim dv As DataView
            dv = t.dsTenSoR.Tables("TheBigTable").DefaultView()
            Dim individualmarkup As String
            Dim cmc As CalcMethodCode
            For Each individualmarkup In frmMain.t.getIndividualMarkups(pMarkedUpBy)
                cmc = New CalcMethodCode(individualmarkup)
                dv.RowFilter = "MarkUp=" & cmc.Markup
                If cmc.AllowAnother Then
                    sResult = sResult & "(" & individualmarkup.ToString & ") - "
                Else
                    sResult = sResult & "(" & individualmarkup.ToString & " and stop[when present] ) - "
                End If
                Dim drv As DataRowView
                For Each drv In dv
                    sResult = sResult & drv("Coding") & " - "
                Next
                ' Trimming removes the trailing " - " left after the last Coding.
                sResult = sResult.Trim.TrimEnd("-").Trim & Environment.NewLine
            Next
            ' The filter is cleared because this default view is the same one the setter reads.
            dv.RowFilter = String.Empty
            dv = Nothing
        End If
        Return sResult
    End Function

    Private Sub cboMarkedUpBy_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboMarkedUpBy.SelectedIndexChanged
        ' With nothing selected, the default description is shown.
        If cboMarkedUpBy.SelectedItem Is Nothing Then
            txtMarkedUpBy_Desc.Text = AngliciseMarkedUpBy(sDefaultMarkedUpBy)
        Else
            txtMarkedUpBy_Desc.Text = AngliciseMarkedUpBy(cboMarkedUpBy.SelectedItem)
        End If
    End Sub

    Private Sub cboMarkedUpBy_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboMarkedUpBy.TextChanged
        ' Blank text falls back to the default description; other text, typed or selected, is
        ' described as it stands.
        If cboMarkedUpBy.Text.Trim = String.Empty Then
            txtMarkedUpBy_Desc.Text = AngliciseMarkedUpBy(sDefaultMarkedUpBy)
        Else
            txtMarkedUpBy_Desc.Text = AngliciseMarkedUpBy(cboMarkedUpBy.Text)
        End If
    End Sub
End Class
