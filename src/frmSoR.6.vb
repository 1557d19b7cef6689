' Manages schedule-of-rates versions from the form's menu: removing one, creating one by copying
' an existing version's items, importing one from spreadsheet files, and editing a version's
' description and start date. A version is a VersDates row keyed by Vers. Its items are
' TheBigTable rows whose Notes hold "þ" followed by that number, and its rates are Rates rows with
' a matching Version. Creation and import take the next number as the highest Vers plus one and
' build the items first. The VersDates row is added only afterwards, then Mivolin indices,
' bindings and combos are refreshed. Import reads each chosen file through OleDb; ReadFile finds
' column positions from a header row, turns numbered rows into items and links each to a parent
' through GetParent and GetParentCode.
Imports TenSoR.GARRADEX

Partial Public Class frmSoR
    Inherits System.Windows.Forms.Form
    
    ' the following are used when importing a spreadsheet version of SoR
    
#Region "Top Bit: Menu bar and Version selector"
    
    ''' <summary>
    ''' The removal dialog gets the combo's descriptions. On OK the chosen version's VersDates row,
    ''' all its tagged items and its Rates rows are deleted; if no VersDates row matches the
    ''' description, nothing is changed.
    ''' </summary>
    Private Sub mnusRemoveVersion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnusRemoveVersion.Click
        Dim iCountVersions As Integer
        ' With an empty combo the upper bound is -1, which gives a zero-length array rather than
        ' an error.
        Dim aVersions(cboVersions.Items.Count - 1) As String
        
        For iCountVersions = 0 To cboVersions.Items.Count - 1
            aVersions(iCountVersions) = CType(cboVersions.Items.Item(iCountVersions), String)
        Next
        
        Try
            Dim dlgRemoveV As New frmDLGRemoveVersion(aVersions)
            
            Select Case dlgRemoveV.ShowDialog()
                Case DialogResult.OK
                    Dim aDR() As DataRow
                    ' The match on Descr is exact, and only the first matching row is acted on.
                    aDR = myT.dsTenSoR.Tables("VersDates").Select("Descr='" & dlgRemoveV.VersionToRemove & "'", String.Empty, DataViewRowState.CurrentRows)
                    If aDR.GetLength(0) > 0 Then
                        
                        ' Versions whose DateFrom lies before the computed moment need a second
                        ' confirmation; answering No returns before anything is deleted.
                        If aDR(0)("DateFrom") < DateTime.Now.AddHours(-DateTime.Now.Hour).AddMinutes(DateTime.Now.Minute).AddSeconds(DateTime.Now.Second) Then
                            ' we are removing an version that has already started to be future.
                            ' Check if the user really wants to do this!
                            If MessageBox.Show("This Version has already started to be effective. Are you sure you want to remove it? " & _
                                            "This would cause any jobs related to this version to be unloadable. " & _
                                            "If you are about to recreate the version, then you may be able to go ahead. " & _
                                            "We would recommend that you have a verified backup of ContTenders before proceeding. " & _
                                            "Do you want to continue with the removal?", _
                                        "TenSoR - WARNING Version May Be In Use", _
                                        MessageBoxButtons.YesNo, _
                                        MessageBoxIcon.Warning) = DialogResult.No Then
                                
                                Exit Sub
                            End If
                        End If
                        Me.Cursor = Cursors.WaitCursor
                        Dim iThisVersNo As Integer
                        ' The number must be read before Delete, because a deleted row's current
                        ' values can no longer be read.
                        iThisVersNo = aDR(0)("Vers")
                        ' Version 7, for example, gives the tag "þ7", which is what every item of
                        ' that version carries in Notes.
                        Dim sNotes As String = "þ" & iThisVersNo
                        aDR(0).Delete()
                        aDR = Me.myT.dsTenSoR.Tables("TheBigTable").Select("Notes='" & sNotes & "'", String.Empty, DataViewRowState.CurrentRows)
                        ' Select returns a fixed array, so deleting while walking it skips
                        ' nothing; rows still in the Added state leave the table outright when
                        ' deleted.
                        For iCountVersions = aDR.GetLength(0) - 1 To 0 Step -1
                            aDR(iCountVersions).Delete()
                        Next
                        Dim aBaxDR() As DataRow
                        ' AnotherRatesVersion is called on frmMain.t with this number, and that
                        ' form's Rates table is then merged into myT's dataset so the Select below
                        ' can find this version's rate rows here.
                        frmMain.t.AnotherRatesVersion(iThisVersNo)
                        myT.dsTenSoR.Merge(frmMain.t.dsTenSoR.Tables("Rates"))
                        
                        aBaxDR = myT.dsTenSoR.Tables("Rates").Select("Version=" & iThisVersNo, String.Empty, DataViewRowState.CurrentRows)
                        For iCountVersions = aBaxDR.GetLength(0) - 1 To 0 Step -1
                            aBaxDR(iCountVersions).Delete()
                        Next
                        ' SetCombos rebuilds the list from the remaining versions. The first item
                        ' is selected only when more than one is left, so a single remaining
                        ' version is also left unselected.
                        Me.SetCombos()
                        If cboVersions.Items.Count > 1 Then
                            cboVersions.SelectedIndex = 0
                        Else
                            ' there is a problem in this situation. The solution might be to force TenSoR to close at this point
                            cboVersions.SelectedIndex = -1
                        End If
                        Me.Cursor = Cursors.Default
                        MessageBox.Show("Removal of '" & dlgRemoveV.VersionToRemove & "' done.", "TenSoR", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                    
                Case DialogResult.Cancel
            End Select
        Catch ex As Exception
            ' Any exception breaks into an attached debugger and is written to the log; the user
            ' is shown no message.
            If Debugger.IsAttached Then
                Debugger.Break()
            End If
            Logging.WriteLog(EventLogEntryType.Error, System.Reflection.MethodBase.GetCurrentMethod, ex.Message, False)
        End Try
    End Sub
    
    ''' <summary>
    ''' The first dialog's Choice picks between copying an existing version (CreateNew) and
    ''' importing spreadsheets (Import); any other choice ends the handler without changes.
    ''' </summary>
    Private Sub mnusCreateNewVersion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnusCreateNewVersion.Click

        Dim dlgCreatenew As New frmDLGChooseNewSoR
        If OnMono Then dlgCreatenew.btnCreateNew.Height = 23 ' Mono leaves out a button's text when it doesn't fit, as at 20 pixels
        dlgCreatenew.ShowDialog()
        Select Case dlgCreatenew.Choice
            Case frmDLGChooseNewSoR.myChoice.CreateNew
                Dim dlgNewS As frmDLGNewSoRVersion
                Dim iCountVersions As Integer
                Dim aVersions(cboVersions.Items.Count - 1) As String
                For iCountVersions = 0 To cboVersions.Items.Count - 1
                    aVersions(iCountVersions) = CType(cboVersions.Items.Item(iCountVersions), String)
                Next
                dlgNewS = New frmDLGNewSoRVersion(aVersions)
                With dlgNewS
                    ' For current year Y the proposed description is "Y/Y+1", and the proposed
                    ' start is today with no time part.
                    .VersionDescription = CStr(Now.Year) & "/" & CStr(Now.Year + 1)
                    .VersionDate = Now.Date
                End With
                Dim result2 As DialogResult
                result2 = dlgNewS.ShowDialog
                ' Cancelling here leaves VersDates and TheBigTable untouched.
                If result2 <> DialogResult.OK Then Exit Sub
                
                ' OK so we have a new SoR version now.
                ' Ensure that the df.TheBigTable has the Version added to the Combobox. NB. A simple refresh will not do this
                Dim aDR() = myT.dsTenSoR.Tables("VersDates").Select(String.Empty _
                                                , "Vers DESC" _
                                                , DataViewRowState.CurrentRows)
                ' The rows are sorted by Vers descending, so aDR(0) holds the highest version;
                ' this needs at least one current row in VersDates.
                Dim drNewSoRVer As DataRow
                ' NewRow gives a detached row. It joins VersDates only after the items are built,
                ' so a failed copy adds no version.
                drNewSoRVer = myT.dsTenSoR.Tables("VersDates").NewRow
                ' If the highest Vers is 7, the new row gets 8.
                drNewSoRVer("Vers") = aDR(0)("Vers") + 1
                drNewSoRVer("Descr") = dlgNewS.VersionDescription
                drNewSoRVer("DateFrom") = dlgNewS.VersionDate
                
                ' The item tag built inside this call is the highest Vers plus one, as
                ' drNewSoRVer's number is.
                If PerformCreateNew(dlgNewS.VersionLevel, dlgNewS.VersionToBaseOn) Then
                    ' the New Version has been successfully created
                    myT.dsTenSoR.Tables("VersDates").Rows.Add(drNewSoRVer)
                Else
                    ' ForceClose is set before Close is requested; the code still carries on
                    ' through the index, binding and combo refresh below.
                    ForceClose = True
                    Me.Close()
                End If
                ' UpdateMivolinIndices is given the new number and this form's data object before
                ' bindings and combos are rebuilt.
                Me.UpdateMivolinIndices(drNewSoRVer("Vers"), myT)
                SetBindings()
                SetCombos()
                ' FindString selects the first item whose text starts with the given description.
                ' If no item does, it returns -1 and the selection is cleared.
                cboVersions.SelectedIndex = cboVersions.FindString(dlgNewS.VersionDescription)
                
            Case frmDLGChooseNewSoR.myChoice.Import
                
                ' This dialog only supplies the description and start date; the items come from
                ' the files that PerformImport reads.
                Dim dlgImportSoR As New frmDLGEditSoRVersion
                With dlgImportSoR
                    .VersionDescription = CStr(Now.Year) & "/" & CStr(Now.Year + 1)
                    .VersionDate = Now.Date
                End With
                Dim result2 As DialogResult
                result2 = dlgImportSoR.ShowDialog
                If result2 <> DialogResult.OK Then Exit Sub
                
                ' OK so we have a new SoR version now.
                ' Ensure that the df.TheBigTable has the Version added to the Combobox. NB. A simple refresh will not do this
                Dim aDR() = myT.dsTenSoR.Tables("VersDates").Select(String.Empty _
                                                , "Vers DESC" _
                                                , DataViewRowState.CurrentRows)
                Dim drNewSoRVer As DataRow
                drNewSoRVer = myT.dsTenSoR.Tables("VersDates").NewRow
                ' This is the same number ReadFile uses for its tag: if the highest Vers is 7,
                ' imported items get "þ8".
                drNewSoRVer("Vers") = aDR(0)("Vers") + 1
                drNewSoRVer("Descr") = dlgImportSoR.VersionDescription
                drNewSoRVer("DateFrom") = dlgImportSoR.VersionDate
                
                ' PerformImport also returns True when the file dialog is cancelled or no file
                ' could be opened. The version row is therefore added only if current rows with
                ' the new tag exist, so an import that read no items adds no version.
                If PerformImport() Then
                    ' the New Version has been successfully created, unless no file was chosen
                    If myT.dsTenSoR.Tables("TheBigTable").Select("Notes='þ" & drNewSoRVer("Vers") & "'").Length > 0 Then myT.dsTenSoR.Tables("VersDates").Rows.Add(drNewSoRVer)
                Else
                    ' Only a read failure reaches here; rows read from earlier files stay in
                    ' TheBigTable.
                    ForceClose = True
                    Me.Close()
                End If
                
                ' The refresh runs whether or not the version row was added.
                Call Me.UpdateMivolinIndices(drNewSoRVer("Vers"), myT)
                SetBindings()
                SetCombos()
                cboVersions.SelectedIndex = cboVersions.FindString(dlgImportSoR.VersionDescription)
        End Select
    End Sub
    
    ''' <summary>
    ''' The dialog is filled from the selected description and its start date, then the VersDates
    ''' row with the old description gets the new description and date.
    ''' </summary>
    Private Sub mnusEditVersion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnusEditVersion.Click
        Dim myEditPaymentsFromDLG As New frmDLGEditSoRVersion
        myEditPaymentsFromDLG.VersionDescription = cboVersions.SelectedItem
        Dim dVersDate As Date
        If IsDate(Me.ConvertVersDescToDatesFrom(cboVersions.SelectedItem)) Then
            dVersDate = Me.ConvertVersDescToDatesFrom(cboVersions.SelectedItem)
        Else
            ' just in case we have hit an error, make a guess based on the moment.
            dVersDate = Now.AddYears(5)
        End If
        myEditPaymentsFromDLG.VersionDate = dVersDate
        Dim result2 As DialogResult
        result2 = myEditPaymentsFromDLG.ShowDialog
        If result2 <> DialogResult.OK Then Exit Sub
        
        '~ Update the current record with the amended values in the dialogue box.
        Dim drVersDates() As DataRow
        ' The lookup uses the combo's selected item, which still holds the old description because
        ' SetCombos has not yet rebuilt the list.
        drVersDates = myT.dsTenSoR.Tables("VersDates").Select("Descr='" & cboVersions.SelectedItem & "'", String.Empty, DataViewRowState.CurrentRows)
        If drVersDates.GetLength(0) > 0 Then
            drVersDates(0)("Descr") = myEditPaymentsFromDLG.VersionDescription
            drVersDates(0)("DateFrom") = myEditPaymentsFromDLG.VersionDate
            ' The combo is rebuilt only after the row changes, so it shows the new description,
            ' which is then reselected by prefix match.
            SetCombos()
            cboVersions.SelectedIndex = cboVersions.FindString(myEditPaymentsFromDLG.VersionDescription)
        Else
            MessageBox.Show("Could not pass change back to database", "TenSoR - Failure to Save", MessageBoxButtons.OK)
        End If
    End Sub
    
    ''' <summary>
    ''' Copies the base version's items, limited to the chosen head levels, into new TheBigTable
    ''' rows tagged with the next version number. Returns True when every copy was added. On the
    ''' first exception it reports the error and returns False; rows already added stay in the
    ''' table.
    ''' </summary>
    Private Function PerformCreateNew(ByVal pVersLevel As Versions, ByVal pVersToBaseOn As String) As Boolean
        Dim aRows() As DataRow
        Dim sLE As String
        Dim aNewRow As DataRow
        Dim aOldRow As DataRow
        Dim sNotes As String
        Dim sSoRFilt As String
        Dim bIsRollOver As Boolean
        
        ' If the highest version left in VersDates is 7, the copied items are tagged "þ8".
        sNotes = "þ" & (Val(Me.myT.dsTenSoR.Tables("VersDates").Compute("Max(Vers)", String.Empty)) + 1).ToString.Trim
        ' Any "þ" returned by ConvertVersDescToNotes is stripped and then put back once, so a
        ' result of "7" or "þ7" both give the filter "NOTES = 'þ7'".
        sSoRFilt = "NOTES = 'þ" & Me.ConvertVersDescToNotes(pVersToBaseOn).Replace("þ", String.Empty).Trim & "'"
        
        ' The base version counts as a rollover when its start date is later than the fixed
        ' cutoff; only then are the five markup and calculation columns copied, and otherwise they
        ' keep whatever NewRow gives them.
        bIsRollOver = CDate(Me.ConvertVersDescToDatesFrom(pVersToBaseOn)) > New Date(2015, 1, 1)
        
        
        ' Each level adds one more head type to the filter. For example, SHSHOnly with base tag
        ' "þ7" selects "NOTES = 'þ7' AND (Heads='S' OR Heads='H' OR Heads='SH')". Any other level
        ' adds no condition and copies every item of the base version.
        Select Case pVersLevel
            Case Versions.SOnly
                sLE = " AND Heads='S'"
            Case Versions.SHOnly
                sLE = " AND (Heads='S' OR Heads='H')"
            Case Versions.SHSHOnly
                sLE = " AND (Heads='S' OR Heads='H' OR Heads='SH')"
            Case Versions.SHSHRHOnly
                sLE = " AND (Heads='S' OR Heads='H' OR Heads='SH' OR Heads='RH')"
            Case Else
                sLE = String.Empty
        End Select
        
        ' CurrentRows leaves out rows already marked deleted.
        aRows = Me.myT.dsTenSoR.Tables("TheBigTable").Select(sSoRFilt & sLE, String.Empty, DataViewRowState.CurrentRows)
        Try
            For Each aOldRow In aRows
                aNewRow = Me.myT.dsTenSoR.Tables("TheBigTable").NewRow
                With aNewRow
                    .Item("Coding") = aOldRow("Coding")
                    
                    .Item("Description") = aOldRow("Description")
                    .Item("Unit") = aOldRow("Unit")
                    .Item("Rate") = aOldRow("Rate")
                    .Item("English") = aOldRow("English")
                    .Item("Heads") = aOldRow("Heads")
                    
                    .Item("UserInfo") = aOldRow("UserInfo")
                    .Item("NotInc") = aOldRow("NotInc")
                    ' CodeParent is copied unchanged; it holds a Coding (see GetParentCode), and
                    ' codings are copied as they are.
                    .Item("Notes") = sNotes
                    .Item("CodeParent") = aOldRow("CodeParent")
                    .Item("Mivolin") = aOldRow("Mivolin")
                    
                    .Item("rcdCreationDate") = Now
                    If bIsRollOver Then
                        .Item("GroupAdd") = aOldRow("GroupAdd")
                        .Item("MarkUp") = aOldRow("MarkUp")
                        .Item("MarkedUpBy") = aOldRow("MarkedUpBy")
                        .Item("CalcMethod") = aOldRow("CalcMethod")
                        .Item("ApplyTo") = aOldRow("ApplyTo")
                    End If
                End With
                Me.myT.dsTenSoR.Tables("TheBigTable").Rows.Add(aNewRow)
            Next
        Catch ex As Exception
            MessageBox.Show("Failure to create New Version." & _
                            "Please give this reason to Alex Morgan or GARRADEX Ltd." & vbCrLf & _
                            ex.Message, "TenSoR - Error", MessageBoxButtons.OK)
            Logging.WriteLog(EventLogEntryType.Error, System.Reflection.MethodBase.GetCurrentMethod, "Failure to create New Version." & _
                            "Please give this reason to Alex Morgan or GARRADEX Ltd." & vbCrLf & _
                            ex.Message, False)
            Return False
        End Try
        Return True
    End Function
    
    ''' <summary>
    ''' Lets the user pick one or more spreadsheet files. For each file it copies it to a working
    ''' file, opens that through OleDb with GiveMeAConnectionString, hands a reader over Sheet1 to
    ''' ReadFile, and then deletes the working copy.
    ''' </summary>
    Private Function PerformImport() As Boolean
        
        Dim dlgOpen As New OpenFileDialog
        Dim sFileToRead As String
        Dim sFileCreated As String
        Dim olecon As OleDb.OleDbConnection
        Dim olereader As OleDb.OleDbDataReader = Nothing
        Dim sErr As String
        Dim oleCmd As OleDb.OleDbCommand
        
        ' Cancelling the file dialog or failing to open a file leaves this True; the caller adds
        ' the version row only if items were read. Only a read failure returns False.
        PerformImport = True
        
        With dlgOpen
            .Filter = "Spreadsheet Files(*.xls)|*.xls|All Files (*.*)|*.*"
            ' The last folder used is remembered in the settings; when none is stored, the dialog
            ' opens at the application's startup folder.
            If M_AppSett.GetSetting(TenSoRPrefs.LastSSPath) Is Nothing Then
                .InitialDirectory = Application.StartupPath()
            Else
                .InitialDirectory = M_AppSett.GetSetting(TenSoRPrefs.LastSSPath)
            End If
            .Multiselect = True
            .Title = "TenSoR - Spreadsheet to Import"
            If .ShowDialog() = DialogResult.OK Then
                ' FileName is the first selected file; its folder, up to the last directory
                ' separator, is saved for next time.
                M_AppSett.SaveSetting(TenSoRPrefs.LastSSPath, dlgOpen.FileName.Substring(0, dlgOpen.FileName.LastIndexOf(IO.Path.DirectorySeparatorChar)))
                Dim aFilesPicked() As String
                aFilesPicked = dlgOpen.FileNames

                If aFilesPicked.GetLength(0) > 0 Then
                    ' Now copy the file(s) to the appropriate Database
                    Me.Cursor = Cursors.WaitCursor
                    For Each sFileToRead In aFilesPicked
                        
                        ' The working copy sits beside the original, named after it with "(", ")"
                        ' and "-" removed plus ".tensor". For example, "Rates (2)-A.xls" becomes
                        ' "Rates 2A.xls.tensor". An existing copy of that name is overwritten.
                        sFileCreated = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(sFileToRead), System.IO.Path.GetFileName(sFileToRead).Replace("(", "").Replace(")", "").Replace("-", "")) & ".tensor"
                        System.IO.File.Copy(sFileToRead, sFileCreated, True)
                        Do
                        Loop Until System.IO.File.Exists(sFileCreated) = True
                        ' File.Copy carries over the source's attributes, so they are reset to
                        ' Normal, which clears read-only, before the copy is opened.
                        System.IO.File.SetAttributes(sFileCreated, System.IO.FileAttributes.Normal)
                        olecon = New OleDb.OleDbConnection(Me.myT.GiveMeAConnectionString(sFileCreated, True))
                        Try
                            olecon.Open()
                        Catch ex As OleDb.OleDbException
                            ' The provider's message is compared as exact text to choose the extra
                            ' advice.
                            If ex.Message = "Could not decrypt file." Then
                                sErr = "Sorry. The following error occurred: " & ex.Message & vbNewLine & _
                                                "TenSoR advice : trying copying all the spreadsheet data into a blank spreadsheet, and retry the import with the new file."
                                MessageBox.Show(sErr, "TenSoR - Error reading Spreadsheet", MessageBoxButtons.OK)
                            Else
                                MessageBox.Show("Sorry. The following error occurred: " & ex.Message, "TenSoR - Error reading Spreadsheet", MessageBoxButtons.OK)
                            End If
                            
                            
                            ' A file that cannot be opened stops the whole loop, so later picked
                            ' files are not read. PerformImport stays True, and the caller adds
                            ' the version only if earlier files produced items.
                            olecon.Close()
                            olecon = Nothing
                            System.IO.File.Delete(sFileCreated)
                            Exit For
                        Catch ex As Exception
                            MessageBox.Show("Sorry. The following error occurred: " & ex.Message, "TenSoR - Error reading Spreadsheet", MessageBoxButtons.OK)
                            Logging.WriteLog(EventLogEntryType.Error, System.Reflection.MethodBase.GetCurrentMethod, "Sorry. The following error occurred: " & ex.Message, False)
                            olecon.Close()
                            olecon = Nothing
                            System.IO.File.Delete(sFileCreated)
                            Exit For
                        End Try
                        
                        Try
                            ' Only the sheet named Sheet1 is read, with all of its columns; the
                            ' provider decides which row, if any, becomes the field names.
                            oleCmd = New OleDb.OleDbCommand("SELECT *  FROM [Sheet1$]", olecon)
                            olereader = oleCmd.ExecuteReader()
                            ReadFile(olereader)
                        Catch ex As Exception
                            ' A read failure is reported and sets the result to False, but the
                            ' loop still goes on to the next picked file.
                            If ex.Message.StartsWith("Too many fields defined") Then
                                Logging.WriteLog(EventLogEntryType.Error, System.Reflection.MethodBase.GetCurrentMethod, "Failure to Import Version. " & _
                                                                                                                        "The solution here is to open the Spreadsheet, select all the " & _
                                                                                                                        "empty columns, and then delete them. Sounds weird, but it works!", False)
                                MessageBox.Show("Failure to Import Version. " & _
                                                "The solution here is to open the Spreadsheet, select all the " & _
                                                "empty columns, and then delete them. Sounds weird, but it works!", "TenSoR - Error", MessageBoxButtons.OK)
                            Else
                                If Debugger.IsAttached Then
                                    Debugger.Break()
                                End If
                                Logging.WriteLog(EventLogEntryType.Error, System.Reflection.MethodBase.GetCurrentMethod, "Failure to Import Version." & _
                                                "Please give this reason to Alex Morgan or GARRADEX Ltd." & vbCrLf & _
                                                ex.Message, False)
                                MessageBox.Show("Failure to Import Version." & _
                                                "Please give this reason to Alex Morgan or GARRADEX Ltd." & vbCrLf & _
                                                ex.Message, "TenSoR - Error", MessageBoxButtons.OK)
                            End If
                            PerformImport = False
                        End Try
                        ' This cleanup runs after a successful read and after a read failure
                        ' alike, closing the reader and connection and deleting the working copy.
                        If Not olereader Is Nothing Then
                            If Not olereader.IsClosed Then olereader.Close()
                        End If
                        olereader = Nothing
                        ' State is a ConnectionState value; Closed is zero, so any other state
                        ' closes the connection.
                        If olecon.State Then olecon.Close()
                        olecon = Nothing
                        System.IO.File.Delete(sFileCreated)
                        
                    Next
                    Me.Cursor = Cursors.Default
                End If
            End If
        End With
        Return PerformImport
        
    End Function
    
    ''' <summary>
    ''' Turns spreadsheet rows into TheBigTable items for the next version. A row with a positive
    ''' numeric Coding becomes an item. Any other row with a non-null Coding is scanned as a
    ''' possible header row to set the class-level column positions (iCoding, iDescr and the rest).
    ''' Those positions persist between calls, so later files of the same import start with the
    ''' positions found earlier.
    ''' </summary>
    Private Sub ReadFile(ByVal r As OleDb.OleDbDataReader)
        Dim drTBT As DataRow
        Dim i As Integer
        Dim sHeads As String = String.Empty
        
        ' Both tags come from the highest version left in VersDates. If that is 7, new items get
        ' "þ8" and the previous version's rows are those tagged "þ7".
        Dim sNotes As String = "þ" & (Val(Me.myT.dsTenSoR.Tables("VersDates").Compute("Max(Vers)", String.Empty)) + 1).ToString.Trim
        Dim sPrevNotes As String = "þ" & (Val(Me.myT.dsTenSoR.Tables("VersDates").Compute("Max(Vers)", String.Empty))).ToString.Trim
        Dim aNewDR() As DataRow = myT.dsTenSoR.Tables("TheBigTable").Select("Notes='" & sNotes & "'", String.Empty, DataViewRowState.Unchanged Or DataViewRowState.ModifiedCurrent)
        ' The previous version's rows supply markup values for columns the sheet does not have.
        Dim aPrevDR() As DataRow = myT.dsTenSoR.Tables("TheBigTable").Select("Notes='" & sPrevNotes & "'")
        Dim lParent As Long
        
        ' Every call first marks for deletion any saved rows already carrying the new version's
        ' tag. Rows added by an earlier file of the same import stay, so picked files add up.
        For i = aNewDR.GetLength(0) - 1 To 0 Step -1
            aNewDR(i).Delete()
        Next
        
        While r.Read
            ' Val reads the leading number: "1020" gives 1020 and becomes an item, while a header
            ' cell "Coding" gives 0 and sends the row to the header scan.
            If Not IsDBNull(r(iCoding)) Then
                If Val(r(iCoding)) > 0 Then
                    
                    Try
                        ' An iHeads of -1 means no Heading column has been found, so the item gets
                        ' an empty head.
                        If iHeads = -1 OrElse IsDBNull(r(iHeads)) Then
                            sHeads = String.Empty
                        Else
                            sHeads = r(iHeads)
                        End If
                        ' The parent is looked up before this row is added, so only items already
                        ' read with the new tag, from this file or an earlier one, can be chosen.
                        lParent = GetParent(r(iCoding), sHeads, sNotes)
                        drTBT = myT.dsTenSoR.Tables("TheBigTable").NewRow
                        drTBT("Coding") = r(iCoding)
                        ' A column is used only if the reader has that many fields. For example,
                        ' iUnit 3 needs at least four fields; otherwise an empty string is stored.
                        If r.FieldCount >= iDescr + 1 Then
                            drTBT("Description") = r(iDescr)
                        Else
                            drTBT("Description") = String.Empty
                        End If
                        If r.FieldCount >= iUnit + 1 Then
                            drTBT("Unit") = r(iUnit)
                        Else
                            drTBT("Unit") = String.Empty
                        End If
                        ' Imported items always start with a zero Rate, a zero NotInc and empty
                        ' UserInfo.
                        drTBT("Rate") = 0
                        
                        
                        If r.FieldCount >= iEnglish + 1 Then
                            ' iEnglish is set both by a "description" header and by an "english"
                            ' header. Whichever of the two lies further right in the header row
                            ' wins, so without an English column this copies the description.
                            drTBT("English") = r(iEnglish)
                        Else
                            drTBT("English") = String.Empty
                        End If
                        drTBT("Heads") = sHeads
                        drTBT("UserInfo") = String.Empty
                        drTBT("NotInc") = 0
                        drTBT("Notes") = sNotes
                        drTBT("CodeParent") = lParent
                        
                        drTBT("rcdCreationDate") = Now
                        
                        If r.FieldCount >= iMivolin + 1 Then
                            drTBT("Mivolin") = r(iMivolin)
                        Else
                            drTBT("Mivolin") = String.Empty
                        End If
                        
                        ' Each of the five markup columns comes from the sheet when present.
                        ' Otherwise the value is taken from the previous version's row with the
                        ' same coding via FindPreviousCalcMarkups.
                        If r.FieldCount >= (iGroupAdd + 1) Then
                            drTBT("GroupAdd") = r(iGroupAdd)
                        Else
                            drTBT("GroupAdd") = FindPreviousCalcMarkups(CLng(r(iCoding)), "GroupAdd", aPrevDR)
                        End If
                        
                        If r.FieldCount >= (iMarkUp + 1) Then
                            drTBT("MarkUp") = r(iMarkUp)
                        Else
                            drTBT("MarkUp") = FindPreviousCalcMarkups(CLng(r(iCoding)), "MarkUp", aPrevDR)
                        End If
                        
                        If r.FieldCount >= (iMarkedUpBy + 1) Then
                            drTBT("MarkedUpBy") = r(iMarkedUpBy)
                        Else
                            drTBT("MarkedUpBy") = FindPreviousCalcMarkups(CLng(r(iCoding)), "MarkedUpBy", aPrevDR)
                        End If
                        
                        If r.FieldCount >= (iCalcMethod + 1) Then
                            drTBT("CalcMethod") = r(iCalcMethod)
                        Else
                            drTBT("CalcMethod") = FindPreviousCalcMarkups(CLng(r(iCoding)), "CalcMethod", aPrevDR)
                        End If
                        
                        If r.FieldCount >= (iApplyTo + 1) Then
                            drTBT("ApplyTo") = r(iApplyTo)
                        Else
                            drTBT("ApplyTo") = FindPreviousCalcMarkups(CLng(r(iCoding)), "ApplyTo", aPrevDR)
                        End If
                        
                        myT.dsTenSoR.Tables("TheBigTable").Rows.Add(drTBT)
                    Catch ex As Exception
                        ' A failure on one row skips only that row: it is logged and reading
                        ' carries on with the next row.
                        If Debugger.IsAttached Then
                            Debugger.Break()
                        End If
                        Logging.WriteLog(EventLogEntryType.Error, System.Reflection.MethodBase.GetCurrentMethod, ex.Message, False)
                        ' keep going.
                    End Try
                    
                Else
                    ' if we have been skimming down the top until a number appears
                    ' then we don't need to scan another column.
                    ' look at each column and assign the column IDs to the appropriate value.
                    Console.WriteLine("Called at set of iCoding etc.")
                    ' Headers match whole words ignoring case, except the work-type one. A data
                    ' row with a non-numeric coding also passes through here and changes nothing
                    ' unless one of its cells matches a header word.
                    For i = 0 To r.FieldCount - 1
                        If Not IsDBNull(r(i)) Then
                            If r(i).ToString.ToLower.Equals("coding") Then iCoding = i
                            If r(i).ToString.ToLower.Equals("description") Then
                                iDescr = i
                                iEnglish = i
                            End If
                            If r(i).ToString.ToLower.Equals("unit") Then iUnit = i
                            ' This is a substring match, so any header containing "work type" sets
                            ' iMivolin. The other headers must match whole words, ignoring case.
                            If r(i).ToString.ToLower.IndexOf("work type") > -1 Then
                                iMivolin = i
                            End If
                            If r(i).ToString.ToLower.Equals("heading") Then iHeads = i
                            If r(i).ToString.ToLower.Equals("english") Then iEnglish = i
                            
                            If r(i).ToString.ToLower.Equals("groupadd") Then iGroupAdd = i
                            If r(i).ToString.ToLower.Equals("markup") Then iMarkUp = i
                            If r(i).ToString.ToLower.Equals("markedupby") Then iMarkedUpBy = i
                            If r(i).ToString.ToLower.Equals("calcmethod") Then iCalcMethod = i
                            If r(i).ToString.ToLower.Equals("applyto") Then iApplyTo = i
                        End If
                    Next
                End If
            End If
        End While
    End Sub
    
    ''' <summary>
    ''' Works out the parent coding from the item's head level: an H item's parent is an S item,
    ''' SH's is H, and RH's is SH or H. Any other or empty head takes any item with a non-empty
    ''' head. An S item is top level and gets 0. The search runs only over rows tagged pVers.
    ''' </summary>
    Private Function GetParent(ByVal pCode As Long, ByVal pHeads As String, ByVal pVers As String) As Long
        GetParent = 0
        Dim sFilt As String
        Select Case pHeads
            Case "S"
                '''''We have a big problem here as no Code params are available as yet.
                '''''Perhaps a 'dummy' entry like 10-99-12901-122 could be added
                '''''to the df.TheBigTable
                GetParent = GetParent
                Exit Function
            Case "H"
                sFilt = "Heads='S' AND"
            Case "SH"
                sFilt = "Heads='H' AND"
            Case "RH"
                sFilt = "(Heads='SH' OR Heads='H') AND"
            Case Else
                sFilt = "Heads>'' AND"
        End Select
        GetParent = GetParentCode(sFilt, pVers)
        
    End Function
    
    ''' <summary>
    ''' Appends the Notes condition to pFilt, for example "Heads='S' AND Notes='þ8'", and returns
    ''' the largest Coding among current matching rows, or 0 when none match.
    ''' </summary>
    Private Function GetParentCode(ByVal pFilt As String, ByVal pVers As String) As Long
        GetParentCode = 0
        Dim aDR() As DataRow
        'sort the array of datarows DESC so the first row in aDR will always be the best fitting value.
        aDR = myT.dsTenSoR.Tables("TheBigTable").Select(pFilt & " Notes='" & pVers & "'", "Coding DESC", DataViewRowState.CurrentRows)
        If aDR.GetLength(0) > 0 Then
            GetParentCode = aDR(0)("Coding")
        End If
    End Function
    
#End Region
    
End Class
