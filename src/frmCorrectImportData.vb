''' <summary>
''' Password-gated dialog for picking a schedule version, then a contractor, then a rate coding,
''' showing that rate's stored value and writing back either a new number or one of two marker
''' values. Control runs down a chain: the password button fills the version list, each combo's
''' selection change fills the next combo and disables everything below it, and choosing a coding
''' calls SetRateDesc, which reads the rate and sets the radio buttons and spinner. myT is set only
''' in LoadVersions, so every later method depends on the password step having run first. Rate
''' values are stored encrypted and decrypted through myT.
''' </summary>
Public Class frmCorrectImportData
    Private myT As TenSoR

    Private Sub frmCorrectImportData_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        pnlPassword.BringToFront()
        If OnMono Then udValue.Controls(1).BringToFront() ' Mono docks the text under the spinner, as frmDLGPrinterMargins tells
        ' Everything on the main panel starts disabled; the password handler re-enables only the
        ' version combo, the option group, three labels and OK, and the other controls are enabled
        ' by the selection handlers.
        For Each oC As Control In pnlMain.Controls
            oC.Enabled = False
        Next
    End Sub

    Private Sub btnPassword_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnPassword.Click
        If txtPassword.Text.Trim = "errorinimport" Then
            pnlMain.BringToFront()
            cboVersion.Enabled = True
            gbOptionChosen.Enabled = True
            Label1.Enabled = True
            Label2.Enabled = True
            Label3.Enabled = True
            LoadVersions()
            btnOK.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Apply stays disabled until one of the three options is checked, so btnApply_Click normally
    ''' reaches its Else branch only if the options change state some other way.
    ''' </summary>
    Private Sub rb_s_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rbValue.CheckedChanged, rbDQ.CheckedChanged, rbDD.CheckedChanged
        udValue.Enabled = rbValue.Checked
        If rbValue.Checked Or rbDD.Checked Or rbDQ.Checked Then
            btnApply.Enabled = True
        Else
            btnApply.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Fills the version combo from TheBigTable and closes the dialog with Abort if there is
    ''' nothing to show.
    ''' </summary>
    Private Sub LoadVersions()
        myT = frmMain.t
        cboVersion.Items.Clear()
        Dim thisDR As Data.DataRow
        Dim RowVersion As Integer
        Dim RowVersionList As New SortedList
        Me.Cursor = Cursors.WaitCursor
        Dim oVersion As DictionaryEntry
        For Each thisDR In myT.dsTenSoR.Tables("TheBigTable").Rows
            If thisDR.RowState = DataRowState.Deleted Or thisDR.RowState = DataRowState.Detached Then Continue For
            ' Notes holds a version number prefixed by "þ", so "þ12" becomes 12; a value that is
            ' not numeric once the prefix is removed makes Convert.ToInt32 throw.
            RowVersion = Convert.ToInt32(CStr(thisDR("Notes")).Replace("þ", String.Empty))
            ' Only versions above 6 are listed. Keying the SortedList by the integer drops
            ' duplicate rows and puts the combo in ascending version order, for example 7, 9, 12.
            If RowVersion > 6 Then
                If Not RowVersionList.ContainsKey(RowVersion) Then
                    RowVersionList.Add(RowVersion, myT.GetVersionText(thisDR("Notes")))
                End If
            End If
        Next
        For Each oVersion In RowVersionList
            cboVersion.Items.Add(oVersion.Value)
        Next
        If cboVersion.Items.Count > 0 Then
            If cboVersion.SelectedIndex = -1 Then
                ' Selecting index 0 raises cboVersion_SelectedIndexChanged, which loads the
                ' contractors straight away.
                cboVersion.SelectedIndex = 0
            End If
        Else
            Windows.Forms.MessageBox.Show("You will need to create a version of the Schedule first using the SoR form." & _
                                "Then TenSoR can show you a version for which the percentages can be added.", _
                                "TenSoR - Needs SoR.", _
                            Windows.Forms.MessageBoxButtons.OK)
            Me.DialogResult = Windows.Forms.DialogResult.Abort
            Me.Close()
        End If
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Lists, in name order, only those contractors that have at least one Rates row for the
    ''' selected version; the version's rates are loaded first so the check can see them.
    ''' </summary>
    Private Sub LoadContractors()
        Dim vWork As Integer = myT.GetVersionNumber(cboVersion.SelectedItem)
        Dim thisDR As Data.DataRow
        Dim oC As myComboObject
        Me.Cursor = Cursors.WaitCursor
        cboContractor.Items.Clear()
        frmMain.t.LoadRatesVersionIfWeNeedTo(vWork)
        For Each thisDR In myT.dsTenSoR.Tables("Contractors").Select(String.Empty, "ContName ASC")
            If (frmMain.t.dsTenSoR.Tables("Rates").Select("Version=" & vWork & " AND ContID=" & thisDR("ContID")).Length > 0) Then
                oC = New myComboObject(CInt(thisDR("ContID")), CStr(thisDR("ContName")))
                cboContractor.Items.Add(oC)
            End If
        Next
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Merges the codings that already have a Rates row for this contractor and version with the
    ''' codings of the version's TheBigTable rows whose Heads is empty. A coding can then be chosen
    ''' even when it has no stored rate.
    ''' </summary>
    Private Sub LoadRates()
        Dim thisDR As Data.DataRow
        Dim ratesList As New List(Of Object)

        Me.Cursor = Cursors.WaitCursor
        cboRate.Items.Clear()
        Dim vWork As Integer = myT.GetVersionNumber(cboVersion.SelectedItem)
        Dim oC As myComboObject = CType(cboContractor.SelectedItem, myComboObject)
        frmMain.t.LoadRatesVersionIfWeNeedTo(vWork)
        For Each thisDR In myT.dsTenSoR.Tables("Rates").Select("Version=" & vWork & " AND ContID=" & oC.ContID, "Coding ASC")
            ratesList.Add(thisDR("Coding"))
        Next
        For Each thisDR In myT.dsTenSoR.Tables("TheBigTable").Select("Notes='þ" & vWork & "' AND (Heads IS NULL OR Heads='')", "Coding ASC")
            If Not ratesList.Contains(thisDR("Coding")) Then
                ratesList.Add(thisDR("Coding"))
            End If
        Next
        ' List(Of Object).Sort uses the default comparer, so every Coding value must be of one
        ' comparable type.
        ratesList.Sort()
        cboRate.Items.AddRange(ratesList.ToArray)
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Joins the descriptions of every matching schedule row into the label, then turns the stored
    ''' rate into the option buttons and spinner.
    ''' </summary>
    Private Sub SetRateDesc()
        Dim vWork As Integer = myT.GetVersionNumber(cboVersion.SelectedItem)
        Dim D As Double
        Dim thisDR As Data.DataRow
        Dim drRow() As Data.DataRow
        Dim oC As myComboObject = CType(cboContractor.SelectedItem, myComboObject)

        lblDescOfCode.Enabled = True
        lblDescOfCode.Text = String.Empty
        drRow = myT.dsTenSoR.Tables("TheBigTable").Select("Notes='þ" & vWork & "' AND Coding=" & cboRate.SelectedItem)
        For Each thisDR In drRow
            lblDescOfCode.Text &= thisDR("Description")
        Next
        drRow = myT.dsTenSoR.Tables("Rates").Select("ContID=" & oC.ContID & " AND Version=" & vWork & " AND Coding=" & cboRate.SelectedItem)
        If drRow.Length > 0 Then
            thisDR = drRow(0)
            ' A Rates row with no Rate is treated like the second marker value and lands on rbDQ.
            ' When no row exists at all, D is 0, which falls to Case Else and shows 0 under
            ' rbValue.
            If thisDR("Rate") Is DBNull.Value Then
                D = -214747.99
            Else
                D = CDbl(myT.Decrypt(CStr(thisDR("Rate"))))
            End If
        Else
            D = 0
        End If

        ' Exact Double comparison: -1 and -214747.77 select rbDD, while -999 and -214747.99 select
        ' rbDQ. Any other decrypted number is shown as is and must fit the spinner's range, or the
        ' Value assignment throws.
        Select Case D
            Case -1
                Me.udValue.Value = 0
                Me.rbDD.Checked = True

            Case -214747.77
                Me.udValue.Value = 0
                Me.rbDD.Checked = True
            Case -999, -214747.99
                Me.udValue.Value = 0
                Me.rbDQ.Checked = True
            Case Else
                Me.rbValue.Checked = True
                Me.udValue.Value = CDec(D)
        End Select
    End Sub

    ''' <summary>
    ''' Changing the version clears the codings and disables the options, so a contractor must be
    ''' chosen again before anything can be applied.
    ''' </summary>
    Private Sub cboVersion_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboVersion.SelectedIndexChanged
        If cboVersion.SelectedIndex < 0 Then
            cboContractor.Items.Clear()
            cboContractor.Enabled = False
        Else
            cboContractor.Enabled = True
            LoadContractors()
        End If
        cboRate.Items.Clear()
        cboRate.Enabled = False
        lblDescOfCode.Text = String.Empty
        rbValue.Enabled = False
        rbDD.Enabled = False
        rbDQ.Enabled = False
        udValue.Enabled = False
    End Sub

    ''' <summary>
    ''' Re-selecting a contractor rebuilds the coding list and disables the options until a coding
    ''' is picked.
    ''' </summary>
    Private Sub cboContractor_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboContractor.SelectedIndexChanged
        If cboContractor.SelectedIndex < 0 Then
            cboRate.Items.Clear()
            cboRate.Enabled = False
        Else
            cboRate.Enabled = True
            LoadRates()
        End If
        lblDescOfCode.Text = String.Empty
        rbValue.Enabled = False
        rbDD.Enabled = False
        rbDQ.Enabled = False
        udValue.Enabled = False
    End Sub

    Private Sub cboRate_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboRate.SelectedIndexChanged
        If cboRate.SelectedIndex < 0 Then
            lblDescOfCode.Text = String.Empty
            lblDescOfCode.Enabled = False
            rbValue.Enabled = False
            rbDD.Enabled = False
            rbDQ.Enabled = False
            udValue.Enabled = False
        Else
            SetRateDesc()
            rbValue.Enabled = True
            rbDD.Enabled = True
            rbDQ.Enabled = True
            ' The spinner is editable only when the explicit-value option is already checked.
            udValue.Enabled = rbValue.Checked
        End If
    End Sub

    Private Sub btnApply_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnApply.Click
        ' Returns early when no contractor or coding is selected.
        If cboContractor.SelectedItem Is Nothing OrElse cboRate.SelectedItem Is Nothing Then Exit Sub
        Dim vWork As Integer = myT.GetVersionNumber(cboVersion.SelectedItem)
        Dim oC As myComboObject = CType(cboContractor.SelectedItem, myComboObject)
        Dim D As Double
        Dim thisDR As Data.DataRow
        ' Reuses the existing Rates row for this contractor, version and coding, or adds a new row
        ' carrying the three keys and a creation timestamp.
        Dim drRow() As Data.DataRow = myT.dsTenSoR.Tables("Rates").Select("ContID=" & oC.ContID & " AND Version=" & vWork & " AND Coding=" & cboRate.SelectedItem)
        If drRow.Length > 0 Then
            thisDR = drRow(0)
        Else
            thisDR = myT.dsTenSoR.Tables("Rates").NewRow
            thisDR("Coding") = cboRate.SelectedItem
            thisDR("ContID") = oC.ContID
            thisDR("Version") = vWork
            thisDR("rcdCreationDate") = Date.Now
            myT.dsTenSoR.Tables("Rates").Rows.Add(thisDR)
        End If

        ' The value option stores the spinner's number. The other two options store the fixed
        ' markers -214747.77 and -214747.99, which SetRateDesc maps back to rbDD and rbDQ.
        If rbValue.Checked Then
            D = CDbl(udValue.Value)
        ElseIf rbDD.Checked Then
            D = -214747.77
        ElseIf rbDQ.Checked Then
            D = -214747.99
        Else
            Exit Sub
        End If
        ' The rate is written encrypted, and myT.Update is then called after each single Apply.
        thisDR("Rate") = myT.Encrypt(D)
        myT.Update()
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        Me.Close()
    End Sub
End Class
