' Imports tender rate spreadsheets behind a password panel, works out which schedule version each
' sheet matches, and writes the chosen version's rates into the shared Rates table. Each selected
' workbook is copied to a side file and opened through OleDb, and ReadFile turns its rows into a
' Tender whose Rates map codings to tendered values. CheckSS then compares those codings with
' TheBigTable and fills cboVers with candidate versions. btnDoImport_Click must run after that: it
' resolves the contractor, reads the form-level t that ReadFile last filled, and hands the rates
' to DoContractorRatesIntoTable before calling frmMain.t.Update. Menu handlers open related forms
' and an export of the main tables into a new Jet database file.
Imports System.IO

Public Class frmRatesChange
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "
    ''' <summary>
    ''' Settings store for the last spreadsheet folder, the job path and the provider choice, read
    ''' and written throughout the form.
    ''' </summary>
    Private mAppSettings As New AppSettings(AppSettings.Config.PrivateFile)
    ''' <summary>
    ''' Tender last built by ReadFile. By the time btnDoImport_Click and DoContractorRatesIntoTable
    ''' import from it, CheckSS has already removed the rates that need no import.
    ''' </summary>
    Private t As Tender

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

    Private Sub frmRatesChange_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Start locked: the password panel covers pnlMain, and every control on pnlMain is
        ' disabled until btnPassword_Click re-enables some of them.
        pnlPassword.BringToFront()
        Dim ctrl As Control
        For Each ctrl In pnlMain.Controls
            ctrl.Enabled = False
        Next
    End Sub

    Private Sub btnPassword_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPassword.Click
        ' Only a matching trimmed entry unlocks the form; a wrong one changes nothing and shows no
        ' message. cboVers and btnDoImport stay disabled here, because CheckSS enables them once a
        ' sheet yields candidate versions.
        If txtPassword.Text.Trim = "letmein" Then
            pnlMain.BringToFront()
            btnImportSpread.Enabled = True
            txtSS.Enabled = True
            txtSS.ScrollBars = ScrollBars.Both
            chkShowDetail.Enabled = True
            mnuMivolin.Visible = True
            mnuImport.Visible = True
            mnusExportSpreadsheet.Visible = True
        End If
    End Sub

    Private Sub mnusImportSpread_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnusImportSpread.Click
        ' Routes the menu item through the same handler as the button.
        btnImportSpread.PerformClick()
    End Sub

    Private Sub btnImportSpread_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
btnImportSpread.Click
        ' A new import invalidates any version choice from an earlier sheet, so importing is
        ' blocked until CheckSS offers fresh candidates.
        cboVers.Enabled = False
        btnDoImport.Enabled = False

        Dim fd As OpenFileDialog = New OpenFileDialog()
        With fd
            .Filter = "Spreadsheet Files(*.xls/xlsx)|*.xls;*.xlsx|All Files (*.*)|*.*"
            ' With no stored folder, the dialog opens in the program's own folder.
            If mAppSettings.GetSetting(TenSoRPrefs.LastSSPath) Is Nothing Then
                .InitialDirectory = Application.StartupPath
            Else
                .InitialDirectory = mAppSettings.GetSetting(TenSoRPrefs.LastSSPath)
            End If

            .Multiselect = True
            .Title = "TenSoR - Spreadsheet to Import"

            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' Remembers the folder of the first selected file for the next dialog.
                mAppSettings.SaveSetting(TenSoRPrefs.LastSSPath, fd.FileName.Substring(0, fd.FileName.LastIndexOf(IO.Path.DirectorySeparatorChar)))
                Dim szFileN As String() = fd.FileNames()
                If szFileN.GetLength(0) > 0 Then
                    Dim sBackupName, sSheetName As String
                    Dim dbcImport As OleDb.OleDbConnection
                    Dim dbcCommand As OleDb.OleDbCommand
                    Dim dr As OleDb.OleDbDataReader

                    ' This local shadows the form field, but ReadFile assigns and returns the
                    ' field itself, so both refer to the same Tender after a read.
                    Dim t As Tender = Nothing
                    Dim dsSheetNames As DataTable
                    txtSS.Text = ""
                    txtSS.Refresh()
                    Me.Cursor = Cursors.WaitCursor
                    For Each sBackupName In szFileN
                        Dim sOriginalName As String = sBackupName
                        ' Works on a copy named with an extra .tensor suffix beside the original,
                        ' overwriting any existing copy, so the original workbook is never opened;
                        ' the copy is deleted after a read or a failed open.
                        sBackupName = sOriginalName & ".tensor"
                        File.Copy(sOriginalName, sBackupName, True)
                        Do
                        Loop Until File.Exists(sBackupName)
                        ' Setting Normal clears attributes such as read-only that the copy
                        ' inherits from the original.
                        File.SetAttributes(sBackupName, FileAttributes.Normal)
                        ' EndsWith is case-sensitive; any other ending, including an upper-case
                        ' one, leaves the handler for this and all remaining files.
                        If sOriginalName.EndsWith(".xls") Then
                            dbcImport = New OleDb.OleDbConnection(frmMain.t.GiveMeAConnectionString(sBackupName, True))
                        ElseIf sOriginalName.EndsWith(".xlsx") Then
                            dbcImport = New OleDb.OleDbConnection(frmMain.t.GiveMeAConnectionString(sBackupName, False))
                        Else
                            Exit Sub
                        End If
                        Try
                            dbcImport.Open()
                            'did we luckily get a good old new XL file?
                        Catch oeX As System.Data.OleDb.OleDbException
                            ' This message gets extra advice to paste the data into a blank
                            ' workbook; either way, the file loop stops at the first file that
                            ' will not open.
                            If oeX.Message = "Could not decrypt file." Then
                                MessageBox.Show("Sorry. The following error occurred: " & oeX.Message & vbNewLine & "TenSoR advice : try copying all the spreadsheet data into a blank spreadsheet, and retry the import with the new file.", "TenSoR - Error reading Spreadsheet", MessageBoxButtons.OK)
                            Else
                                MessageBox.Show("Sorry. The following error occurred: " & oeX.Message, "TenSoR - Error reading Spreadsheet", MessageBoxButtons.OK)
                            End If
                            dbcImport.Close()
                            dbcImport = Nothing
                            ' Lets a missing-provider failure switch the provider for later
                            ' attempts.
                            CheckErrorInProvider(oeX)
                            File.Delete(sBackupName)
                            Exit For
                        Catch oeX As System.Exception
                            MessageBox.Show("Sorry. The following error occurred: " & oeX.Message, "TenSoR - Error reading Spreadsheet", MessageBoxButtons.OK)
                            dbcImport.Close()
                            dbcImport = Nothing
                            CheckErrorInProvider(oeX)
                            File.Delete(sBackupName)
                            Exit For
                        End Try

                        Try    'Ok, Open Office Saved XL files don even need a pw to fool you....but they do seem to have a first Sheet name of Sheet1$
                            ' The first table the schema lists is read; if none is listed, the
                            ' name defaults to Sheet1$, which ReadFile treats specially.
                            dsSheetNames = dbcImport.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Tables, New [Object]() {Nothing, Nothing, Nothing, Nothing})
                            Dim cwashere As New OleDb.OleDbCommand
                            cwashere.Connection = dbcImport
                            If dsSheetNames.Rows.Count > 0 Then
                                sSheetName = "[" & dsSheetNames.Rows(0)("TABLE_NAME").ToString & "]"
                            Else
                                sSheetName = "[Sheet1$]"
                            End If
                            dbcCommand = New OleDb.OleDbCommand("SELECT * FROM " & sSheetName, dbcImport)
                            dr = dbcCommand.ExecuteReader
                            t = ReadFile(dr, sSheetName)
                            dr.Close()
                        Catch oeX As System.Exception
                            If Debugger.IsAttached Then
                                Debugger.Break()
                            End If
                            ' A failure here leaves t as it was, so CheckSS below may still run on
                            ' the Tender of an earlier file.
                            Me.txtSS.Text &= "Error reading:" & sOriginalName & vbNewLine
                            Me.txtSS.AppendText("Message:" & oeX.Message & vbCr)
                            Me.txtSS.Refresh()
                        End Try
                        dr = Nothing
                        If Not dbcImport Is Nothing Then
                            dbcImport.Close()
                        End If
                        dbcImport = Nothing
                        File.Delete(sBackupName)
                        ' t stays Nothing only until the first successful read. CheckSS runs once
                        ' per file and refills cboVers each time, so with several files the
                        ' version list reflects the last one.
                        If Not t Is Nothing Then
                            CheckSS(t)
                        End If
                    Next

                End If
            End If
        End With
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Switches to the Jet provider and saves that as a preference when the message reports the ACE
    ''' provider missing; any other message changes nothing.
    ''' </summary>
    Private Sub CheckErrorInProvider(ByVal pEX As System.Exception)
        Try
            If pEX.Message.Contains("The 'Microsoft.ACE.OLEDB.12.0' provider is not registered") Then
                frmMain.t.UseJETProvider = True
                mAppSettings.SaveSetting(TenSoRPrefs.UseJETProvider, True)
            End If
        Catch ex As Exception
            If Debugger.IsAttached Then Debugger.Break()
        End Try
    End Sub

    ''' <summary>
    ''' Reads a sheet into a fresh Tender stored in the form field t, taking column 0 as the coding
    ''' and column 3 as the tendered value. Any exception ends the reading and is reported in txtSS,
    ''' and the partly filled Tender is still returned.
    ''' </summary>
    Private Function ReadFile(ByVal r As OleDb.OleDbDataReader, ByVal pSheetName As String) As Tender
        'Ok lets give this a whirl.
        Dim sJustDigits As String, sANums As String, iLoop As Integer
        Dim bIsNum As Boolean
        Dim tr As TendRate

        Try
            t = New Tender

            ' Only a sheet named Sheet1$ takes the contractor name from the "Contractor" row.
            ' Every other sheet uses its own name without brackets, quotes or Jet's trailing "$".
            If pSheetName <> "[Sheet1$]" Then
                ' For example, ['North Works$'] becomes North Works.
                t.Name = pSheetName.TrimStart(New Char() {"["c}).TrimEnd(New Char() {"]"c}).Trim("'"c).TrimEnd("$"c)
            Else
                ' Skips rows until column 1 starts with Contractor; that row supplies the name and
                ' the rows after it are rates. With no such row, the reader ends past its last row
                ' and the read of r(1) fails into the outer Catch.
                Do While r.Read
                    If r.GetValue(1).ToString.StartsWith("Contractor") Then
                        Exit Do
                    End If
                Loop
                t.Name = r(1).ToString.Replace("Contractor's Name:", "").Trim
            End If
            txtSS.Text = "Examining Rates for " & t.Name & vbNewLine
            txtSS.Refresh()
            Do While r.Read
                ' Console trace for each row: the coding, the raw value, then the branch number
                ' and the stored value.
                Console.Write(r(0) & "-" & r(3) & "-")
                ' Val reads leading digits, so heading rows and codings of 0 or plain text are
                ' skipped; for example, Val("12a") is 12.
                If Not IsDBNull(r(0)) AndAlso Val(r(0)) > 0 Then 'coding is not null and is bigger than 0.
                    tr = New TendRate
                    tr.Coding = r(0)
                    ' bIsNum is True exactly when column 3 holds a String, so the first two tests
                    ' apply only to text cells.
                    bIsNum = TypeOf (r(3)) Is String
                    If bIsNum AndAlso (r(3).tolower = "xxx.xx" Or r(3).IndexOf("xxx") > -1) Then
                        ' Text containing xxx, a blank cell and empty text all get -214747.77,
                        ' while a cell reading no gets -214747.99.
                        tr.TenderedValue = -214747.77
                        Console.Write("(1)")
                    ElseIf bIsNum AndAlso r(3).tolower.trim = "no" Then
                        tr.TenderedValue = -214747.99
                        Console.Write("(2)")
                    ElseIf IsDBNull(r(3)) Then
                        tr.TenderedValue = -214747.77
                        Console.Write("(3)")
                    Else
                        ' Commas and pound signs are stripped, then digits, dots and minus signs
                        ' are removed from a copy. If nothing is left, the text is a plain number:
                        ' "£1,234.50" becomes "1234.50" and is stored as 1234.5. If a % remains,
                        ' as in "12.5%", the 12.5 before it is stored; anything else, such as
                        ' "N/A", gets -214747.77.
                        sANums = r(3).ToString.Replace(",", String.Empty).Replace("£", String.Empty)
                        If String.IsNullOrEmpty(sANums.TrimEnd()) Then
                            tr.TenderedValue = -214747.77
                            Console.Write("(4)")
                        Else
                            sJustDigits = sANums
                            For iLoop = 0 To 9
                                sJustDigits = sJustDigits.Replace(iLoop.ToString.Trim, String.Empty)
                            Next
                            sJustDigits = sJustDigits.Replace(".", String.Empty)
                            sJustDigits = sJustDigits.Replace("-", String.Empty)
                            If sJustDigits.Length = 0 And sANums.Length <> 0 Then
                                tr.TenderedValue = CType(Val(sANums), Decimal)
                                Console.Write("(5)")
                            ElseIf sJustDigits.Contains("%") Then
                                tr.TenderedValue = CType(Val(sANums.Replace("%", String.Empty)), Decimal)
                                Console.Write("(5%)")
                            Else
                                tr.TenderedValue = -214747.77
                                Console.Write("(6)")
                            End If
                        End If
                    End If
                    Console.WriteLine(tr.TenderedValue)
                    Try
                        ' An ArgumentException from Add is reported as a duplicated coding, and
                        ' the first value read for that coding is kept. ArgumentNullException, a
                        ' subclass, is caught ahead of it.
                        t.Rates.Add(tr.Coding, tr.TenderedValue)
                    Catch oanX As System.ArgumentNullException
                        Console.WriteLine("ex1")
                    Catch aeX As System.ArgumentException
                        Me.txtSS.Text &= "Error with " & tr.Coding & " - DUPLICATED" & vbNewLine
                        Console.WriteLine("Error with " & tr.Coding & " - DUPLICATED")
                    Catch noeX As System.NotSupportedException
                        Console.WriteLine("ex2")
                    Catch ioX As System.InvalidOperationException
                        Console.WriteLine("ex3")
                    Catch oX As System.Exception
                        Console.WriteLine("ex4")
                    End Try
                Else
                    Console.WriteLine()
                End If
            Loop
            ' The count is of codings added, not of rows read.
            Me.txtSS.Text &= "Completed reading of rates - " & t.Rates.Count & " rates processed" & vbNewLine
        Catch eX As System.Exception
            If Debugger.IsAttached Then Debugger.Break()
            Me.txtSS.Text &= "Error - " & eX.Message & vbNewLine
        End Try
        Me.txtSS.Refresh()
        Return t
    End Function

    ''' <summary>
    ''' Guesses which schedule version the sheet was priced against. sl maps each version number in
    ''' VersDates, plus every gap up to the highest, to the number of matched SoR rows whose Notes
    ''' carries a þ marker naming that version. Rates whose TheBigTable row has Heads text are
    ''' removed from t.Rates, and both missing codings and matched rows without a marker add to
    ''' iCount. A version whose tally equals the remaining rate count minus iCount is a candidate.
    ''' </summary>
    Private Sub CheckSS(ByRef t As Tender)
        Dim alRateCoding As IList, sl As SortedList
        alRateCoding = t.Rates.GetKeyList
        t.Rates.GetValueList()
        sl = New SortedList
        Dim iMaxVers As Integer = 0
        Dim r As DataRow
        For Each r In frmMain.t.dsTenSoR.Tables("VersDates").Rows
            sl.Add(r.Item("Vers"), 0)
            iMaxVers = System.Math.Max(iMaxVers, r.Item("Vers"))
        Next
        ' Fills the gaps so every version from 1 to the highest has a zero tally.
        For iLoop As Integer = 1 To iMaxVers
            If Not sl.ContainsKey(iLoop) Then
                sl.Add(iLoop, 0)
            End If
        Next

        Dim bShowDetail As Boolean = chkShowDetail.Checked
        Dim dr() As DataRow
        Dim iCount As Integer = 0 'calculated rates.
        Dim iChecked As Integer = 0

        ' Walks backwards so that removing a rate only shifts entries already visited.
        For iLoop As Integer = t.Rates.Count - 1 To 0 Step -1
            ' Rows for a coding come back ordered by Notes, so dr(0) holds the lowest Notes, and
            ' only its Heads decides whether the rate is dropped.
            dr = frmMain.t.dsTenSoR.Tables("TheBigTable").Select("Coding=" & alRateCoding(iLoop), "Notes ASC")
            If dr.GetLength(0) > 0 Then 'Found Rate
                If Not IsDBNull(dr(0).Item("Heads")) AndAlso _
                    Not dr(0).Item("Heads").ToString.Trim = String.Empty Then
                    t.Rates.Remove(alRateCoding(iLoop))
                    iChecked += 1
                Else
                    ' Each matching row counts separately, so one coding with several rows can add
                    ' several to iCount or to several version tallies.
                    For Each r In dr
                        If IsDBNull(r.Item("Notes")) Then
                            iCount += 1
                            If bShowDetail Then Me.txtSS.Text &= (alRateCoding(iLoop) & " = Notes is NULL") & vbNewLine
                        ElseIf CStr(r.Item("Notes")).IndexOf("þ") = -1 Then
                            iCount += 1
                            If bShowDetail Then Me.txtSS.Text &= (alRateCoding(iLoop) & " = no version type coding(in Notes)") & vbNewLine
                        Else
                            ' Notes such as þ7 add one to version 7's tally.
                            Dim iVersTemp As Integer = Val(CStr(r.Item("Notes")).Replace("þ", String.Empty))
                            sl(iVersTemp) += 1
                            If bShowDetail Then Me.txtSS.Text &= (alRateCoding(iLoop) & " = v" & iVersTemp.ToString.Trim) & vbNewLine
                        End If
                    Next
                End If
            Else
                Me.txtSS.Text &= (t.Name & " had rate code " & alRateCoding(iLoop) & " in the spreadsheet, but it wasn't in the SoR.") & vbNewLine
                iCount += 1
            End If
        Next
        Me.txtSS.Refresh()
        Dim bFoundVers As Boolean = False
        Dim iVersForUpdate As Integer = 0
        ' A version whose tally equals the rates left minus the counted errors is an exact match;
        ' for example, 20 rates with 2 errors match a tally of 18.
        For iLoop As Integer = 0 To sl.Count
            If sl(iLoop + 1) = t.Rates.Count - iCount Then
                bFoundVers = True
                iVersForUpdate += 1
            End If
        Next
        ' Smallest shortfall between the expected count and any version's tally.
        Dim iMinErrors As Integer = 9999999
        For iLoop As Integer = 0 To sl.Count
            If (t.Rates.Count - iCount) - sl(iLoop + 1) < iMinErrors Then 'rates - count - possible vers = 5 howevs 12 - 7 = 5
                iMinErrors = t.Rates.Count - iCount - sl(iLoop + 1)
            End If
        Next
        If Not bFoundVers Then
            Me.txtSS.Text &= "There was an error in the spreadsheet where the version of at least " & iMinErrors & " rate" & _
                                IIf(iMinErrors > 1, "s", "") & " is incompatible with the version of the most likely rate(s)." & vbNewLine
            ' Below five mismatches, the versions whose tally equals the expected count less that
            ' shortfall are offered; expected 18 with a best tally of 15 gives 3 and offers every
            ' version tallying 15.
            If iMinErrors < 5 Then 'i.e successs
                Me.txtSS.Text &= "As there " & IIf(iMinErrors = 1, "is only ", "are only ") & iMinErrors & _
                                  IIf(iMinErrors = 1, " error", "errors") & ", we will try to import the rest of the rates." & vbNewLine
                For iLoop As Integer = 0 To sl.Count
                    If sl(iLoop + 1) = t.Rates.Count - iCount - iMinErrors Then
                        iVersForUpdate += 1
                    End If
                Next
                If iVersForUpdate > 1 Then
                    Me.txtSS.Text &= "There is more than one possible version;please choose a version (in the drop-down below ) and press 'Next >>'" & vbNewLine
                Else
                    Me.txtSS.Text &= "The likely version of this spreadsheet is listed below in the drop down. Press 'Next >>' to continue." & vbNewLine
                End If
                Me.txtSS.Refresh()
                Me.cboVers.Enabled = True
                Me.btnDoImport.Enabled = True
                Me.cboVers.Items.Clear()
                For iLoop As Integer = 0 To sl.Count
                    If sl(iLoop + 1) = t.Rates.Count - iCount - iMinErrors Then
                        ' GetVersionText turns the version number into the text shown, and
                        ' btnDoImport_Click maps it back with GetVersionNumber.
                        Me.cboVers.Items.Add(frmMain.t.GetVersionText(iLoop + 1))
                    End If
                Next
                If Me.cboVers.Items.Count > 0 Then
                    Me.cboVers.SelectedIndex = 0
                Else
                    Me.cboVers.Enabled = False
                    Me.btnDoImport.Enabled = False
                    Me.txtSS.Text &= "Sorry, TenSoR was unable to put any likely versions into the drop-down box.Please report this error." & vbNewLine
                End If
            Else

                ' Five or more mismatches leave cboVers and btnDoImport disabled, so this sheet
                ' cannot be imported.
                Me.txtSS.Text &= "There were too many for TenSoR to risk importing this spreadsheet." & vbNewLine
            End If
        Else
            If iVersForUpdate > 1 Then
                Me.txtSS.Text &= "There is more than one possible version;please choose a version (in the drop-down below ) and press 'Next >>'" & vbNewLine
            Else
                Me.txtSS.Text &= "The likely version of this spreadsheet is listed below in the drop down. Press 'Next >>' to continue." & vbNewLine
            End If
            Me.txtSS.Refresh()
            Me.cboVers.Enabled = True
            Me.btnDoImport.Enabled = True
            Me.cboVers.Items.Clear()
            For iLoop As Integer = 0 To sl.Count
                If sl(iLoop + 1) = t.Rates.Count - iCount Then
                    Me.cboVers.Items.Add(frmMain.t.GetVersionText(iLoop + 1))
                End If
            Next
            If Me.cboVers.Items.Count > 0 Then
                Me.cboVers.SelectedIndex = 0
            Else
                Me.cboVers.Enabled = False
                Me.btnDoImport.Enabled = False
                Me.txtSS.Text &= "Sorry, TenSoR was unable to put any likely versions into the drop-down box.Please report this error." & vbNewLine
            End If
        End If

        Me.txtSS.Refresh()
        alRateCoding = Nothing
    End Sub

    ''' <summary>
    ''' Imports the rates of the form field t under the version picked in cboVers. The contractor is
    ''' found by exact name in Contractors; if absent, Yes adds a row with that name, No lets the
    ''' user pick one in frmChooseContr, and Cancel stops. Existing rows for that contractor and
    ''' version make the import update rows instead of adding them.
    ''' </summary>
    Private Sub btnDoImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDoImport.Click
        Dim bUpdate As Boolean, iVers As Integer = -1
        Dim iContID As Integer = -1
        ' SelectedItem is set here because CheckSS selects index 0 whenever it enables this
        ' button.
        Console.WriteLine("At DoImport_Click; Selected Version=" & Me.cboVers.SelectedItem.ToString)
        Me.txtSS.Text &= "Importing rates for " & Me.cboVers.SelectedItem & " for " & t.Name & " ..." & vbNewLine
        Me.txtSS.Refresh()

        iVers = frmMain.t.GetVersionNumber(Me.cboVers.SelectedItem.ToString.Trim)
        Console.WriteLine("This is " & iVers & " as far as TenSoR is concerned")

        ' Single quotes are doubled so a name containing an apostrophe stays a valid filter
        ' literal.
        Dim PickerDR() As DataRow = frmMain.t.dsTenSoR.Tables("Contractors").Select("ContName='" & t.Name.Replace("'", "''") & "'")
        If PickerDR.GetLength(0) > 0 Then
            Console.WriteLine("Found Contr:" & PickerDR(0)("ContID") & " - " & PickerDR(0)("ContName"))
            iContID = PickerDR(0)("ContID")
        Else
            Console.WriteLine("Didn't find Contr:" & t.Name & ". Length of Contractors table was:" & frmMain.t.dsTenSoR.Tables("Contractors").Rows.Count)
            Select Case MessageBox.Show("Couldn't find the contractor '" & t.Name & "'. Is this a new contractor (press 'YES')?" & vbCrLf & "If it is a previously entered contractor then press 'NO'; if you just want to stop importing this spreadsheet or want to change the version year then press 'CANCEL'.", "TenSoR - Getting Contractor Name", MessageBoxButtons.YesNoCancel)
                Case DialogResult.Yes
                    Dim dr As DataRow = frmMain.t.dsTenSoR.Tables("Contractors").NewRow()
                    dr("ContName") = t.Name
                    frmMain.t.dsTenSoR.Tables("Contractors").Rows.Add(dr)
                    ' ContID is read straight from the new row, so it relies on the Contractors
                    ' table filling that column when the row is added.
                    iContID = dr("ContID")
                Case DialogResult.No
                    Dim f As New frmChooseContr
                    f.ShowDialog()
                    If f.DialogResult = Windows.Forms.DialogResult.Cancel Then
                        Exit Sub
                    Else
                        iContID = f.Contr.ID
                    End If
                Case DialogResult.Cancel
                    Me.txtSS.Text &= "Cancelled importing rates for " & Me.cboVers.SelectedItem & " for " & t.Name & vbNewLine
                    Exit Sub
            End Select
        End If

        Me.Cursor = Cursors.WaitCursor
        Dim o As Object
        ' Every version offered in cboVers is loaded if needed, not only the chosen one, because
        ' DoContractorRatesIntoTable looks back through as many earlier versions as cboVers holds.
        For Each o In Me.cboVers.Items
            'o is a string representing version AND year e.g. '04/05'
            frmMain.t.LoadRatesVersionIfWeNeedTo(frmMain.t.GetVersionNumber(o.ToString.Trim))
        Next
        Dim r() As DataRow = frmMain.t.dsTenSoR.Tables("Rates").Select("Version=" & iVers & " AND ContID=" & iContID)
        ' Any existing Rates row for this version and contractor switches the import to update
        ' mode.
        bUpdate = r.Length > 0
        If DoContractorRatesIntoTable(bUpdate, iContID, iVers) Then
            Console.WriteLine("finished DoImport_Click; Selected Version=" & Me.cboVers.SelectedItem.ToString)
            ' Only a complete pass is saved; a cancelled pass skips Update, though rows it already
            ' added stay in the in-memory table.
            frmMain.t.Update()
            Me.txtSS.Text &= "Finished importing rates for " & Me.cboVers.SelectedItem & " for " & t.Name & vbNewLine
        Else
            Me.txtSS.Text &= "Cancelled importing rates for " & Me.cboVers.SelectedItem & " for " & t.Name & vbNewLine
        End If
        Me.cboVers.Enabled = False
        Me.btnDoImport.Enabled = False
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Writes each rate of t into the Rates table for the given contractor and version, encrypting
    ''' the value with frmMain.t.Encrypt. In update mode, an existing row for the coding is
    ''' overwritten; otherwise a new row is added. Returns False as soon as the user cancels a rate
    ''' dialog, leaving the later rates unwritten.
    ''' </summary>
    Private Function DoContractorRatesIntoTable(ByVal bUPDATE As Boolean, ByVal iContID As Integer, ByVal iVers As Integer) As Boolean
        Dim ry As Boolean = True, r As DataRow, rr() As DataRow = Nothing, rrr(Me.cboVers.Items.Count - 1)() As DataRow
        Dim TRLocal As New TendRate
        Console.WriteLine("Beginning the data coding of the rates for " & t.Name)
        For iTR As Integer = 0 To t.Rates.Count - 1
            ' Keys and values are paired by index, so both lists must come from the same Rates.
            TRLocal.Coding = 0
            TRLocal.TenderedValue = -99999
            TRLocal.Coding = t.Rates.GetKey(iTR)
            TRLocal.TenderedValue = t.Rates.GetValueList()(iTR)
            If bUPDATE Then
                rr = frmMain.t.dsTenSoR.Tables("Rates").Select("Version=" & iVers & " AND Coding=" & TRLocal.Coding & " AND ContID=" & iContID)
                If rr.Length > 0 Then
                    r = rr(0)
                Else    'this is the case if there is an error in the spreadsheet.
                    r = frmMain.t.dsTenSoR.Tables("Rates").NewRow
                    r("Version") = iVers : r("Coding") = TRLocal.Coding : r("ContID") = iContID
                End If
            Else
                r = frmMain.t.dsTenSoR.Tables("Rates").NewRow
                r("Version") = iVers : r("Coding") = TRLocal.Coding : r("ContID") = iContID
            End If
            ' Only a stored value of exactly -99999 takes this path; the ReadFile placeholders go
            ' through the mapping below.
            If TRLocal.TenderedValue = -99999 Then
                Dim iInVersThatNonBlank As Integer = -1
                ' For version 6, a row holding the encrypted -214747.77 is built in memory as
                ' rrr(0) and is never added to the table.
                If iVers = 6 Then 'special case for 11 is the 6
                    Dim rNewVers As DataRow = frmMain.t.dsTenSoR.Tables("Rates").NewRow
                    rNewVers("Coding") = TRLocal.Coding
                    rNewVers("ContID") = iContID
                    rNewVers("Version") = iVers
                    rNewVers("Rate") = frmMain.t.Encrypt(-214747.77)
                    rNewVers("rcdCreationDate") = Now

                    rrr(0) = New DataRow() {frmMain.t.dsTenSoR.Tables("Rates").Rows(0)}
                    rrr(0)(0) = rNewVers
                ElseIf iVers <= 6 Then
                    ' Looks back one version at a time, up to as many versions as cboVers holds,
                    ' and stops at the first row whose decrypted Rate is not DBNull;
                    ' iInVersThatNonBlank records how far back that row was.
                    For iLocal As Integer = 1 To Me.cboVers.Items.Count
                        rrr(iLocal - 1) = frmMain.t.dsTenSoR.Tables("Rates").Select("Version=" & (iVers - iLocal) & " AND Coding=" & _
                        TRLocal.Coding & " AND ContID=" & iContID)
                        If rrr(iLocal - 1).Length > 0 Then
                            If frmMain.t.Decrypt(rrr(iLocal - 1)(0).Item("Rate")) IsNot System.DBNull.Value Then
                                iInVersThatNonBlank = iLocal
                                Exit For
                            End If
                        End If
                    Next
                End If
                If iInVersThatNonBlank = -1 And (rrr(0) Is Nothing OrElse rrr(0).Length = 0) Then
                    ' frmDLGEditNewRate edits r, and Cancel in any of these dialogs abandons the
                    ' whole pass.
                    Dim f As New frmDLGEditNewRate(r, "This rate is blank in the current spreadsheet. Press OK to use the value in the box, or press the appropriate button.", "TenSoR - Couldn't Find A Rate To Use")
                    If f.ShowDialog = Windows.Forms.DialogResult.OK Then
                    Else
                        Return False
                    End If
                ElseIf iInVersThatNonBlank = -1 And rrr(0).Length > 0 Then
                    ''here the rate in this spreadsheet is blank and so we look at the previous spreadsheet being 
                    ''imported in case this rate was absent in this spreadsheet. This happens quite a bit with rates that are new that year
                    ''and Contractors that entered them in the wrong spreadsheets!
                    If frmMain.t.Decrypt(rrr(0)(0).Item("Rate")) IsNot System.DBNull.Value Then
                        ' Copies the earlier version's Rate as stored, already encrypted, so it is
                        ' not encrypted again.
                        r("Rate") = rrr(0)(0).Item("Rate")
                    Else
                        Dim f As New frmDLGEditNewRate(r, "This rate is blank in the current spreadsheet.  Press OK to use the value in the box, or press the appropriate button.", "TenSoR - Couldn't Find A Rate To Use")
                        If f.ShowDialog = Windows.Forms.DialogResult.OK Then
                        Else
                            Return False
                        End If
                    End If
                Else
                    Dim f As New frmDLGEditNewRate(r, "TenSoR found a previously tendered rate. Press OK to use the value in the box, or press the appropriate button.", "TenSoR - Couldn't Find A Rate To Use")
                    If f.ShowDialog = Windows.Forms.DialogResult.OK Then
                    Else
                        Return False
                    End If
                End If
            Else
                ' Versions above 5 store the -214747.77 and -214747.99 placeholders, with -1 and
                ' -999 mapped onto them. Versions 5 and below store -1 and -999 instead, so either
                ' spelling in the sheet lands in the form its version uses.
                If iVers > 5 Then
                    Select Case TRLocal.TenderedValue
                        Case -1.0 : TRLocal.TenderedValue = -214747.77
                        Case -999 : TRLocal.TenderedValue = -214747.99
                    End Select
                Else
                    Select Case TRLocal.TenderedValue
                        Case -214747.77 : TRLocal.TenderedValue = -1.0
                        Case -214747.99 : TRLocal.TenderedValue = -999
                    End Select
                End If
                r("Rate") = frmMain.t.Encrypt(TRLocal.TenderedValue)
            End If
            r("rcdCreationDate") = Now
            ' A row found by Select already belongs to the table, so only new rows are added.
            If bUPDATE Then
                If rr.Length <= 0 Then
                    frmMain.t.dsTenSoR.Tables("Rates").Rows.Add(r)
                End If
            Else
                frmMain.t.dsTenSoR.Tables("Rates").Rows.Add(r)
            End If
        Next
        Console.WriteLine("Added rates for " & t.Name & " , being version " & iVers)
        Return ry
    End Function

    Private Sub mnusExportSpreadsheet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
        mnusExportSpreadsheet.Click

        ' The export form always opens; the database extract below runs only when Ctrl and Alt are
        ' held and the Windows user name matches a fixed value.
        Dim fExp As New Global.ZaldeTec.frmMivolinExport
        fExp.Show()
        If (Control.ModifierKeys And Keys.Alt) <> 0 And (Control.ModifierKeys And Keys.Control) <> 0 And Environment.UserName = "Sam Sample" Then
            ExportMDEToMDB()
        End If

    End Sub

    ''' <summary>
    ''' Copies the listed tables from the main connection into a new Jet file,
    ''' ExtractedContTenders.mdb, in the job folder, replacing any earlier file. Engine Type 5
    ''' selects the Jet 4 format. A table that fails to copy is logged and skipped, and the closing
    ''' message lists only the tables copied.
    ''' </summary>
    Private Sub ExportMDEToMDB()
        Dim TableExportArray() As String = { _
        "Rates", "Contractors", "TheBigTable", "TBTChanges", "VersDates", "Mivolin", "Documents"}

        Dim asTableToExport As String
        Dim sNewDBName As String = mAppSettings.GetSetting(TenSoRPrefs.JobPath) & "\ExtractedContTenders.mdb"
        Dim sTableArrayEntries As String = String.Empty
        If IO.File.Exists(sNewDBName) Then
            IO.File.Delete(sNewDBName)
        End If
        Dim bCreated As Boolean
        Dim cat As New ADOX.Catalog()

        Try
            cat.Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _
                        sNewDBName & ";" & _
                        "Jet OLEDB:Engine Type=5")
            Console.WriteLine("Database Created Successfully:" & sNewDBName)
            bCreated = True
        Catch ex As Exception
            Console.WriteLine("Didnt manage to create:" & sNewDBName)
            bCreated = False
        Finally
            ' The catalog's connection is closed before SELECT INTO opens the new file.
            If cat.ActiveConnection IsNot Nothing Then CType(cat.ActiveConnection, ADODB.Connection).Close()
            cat.ActiveConnection = Nothing
            cat = Nothing
            Console.WriteLine("cat disposed")
        End Try

        If bCreated Then
            If frmMain.t.dbcMain.State <> ConnectionState.Open Then
                frmMain.t.dbcMain.Open()
            End If
            Dim cwashere As Data.OleDb.OleDbCommand
            For Each asTableToExport In TableExportArray
                Try
                    ' SELECT INTO with IN creates each table in the new file and copies its rows
                    ' in one statement.
                    cwashere = New Data.OleDb.OleDbCommand("SELECT * INTO [" & asTableToExport & "] IN '" & sNewDBName & _
                                            "' FROM [" & asTableToExport & "]", frmMain.t.dbcMain)
                    cwashere.ExecuteNonQuery()
                    sTableArrayEntries &= asTableToExport & ", "
                Catch ex As Exception
                    Console.WriteLine("ExportMDEToMDB: " & ex.Message)
                Finally
                End Try
            Next
            ' The main connection is closed afterwards, even if it was already open before.
            frmMain.t.dbcMain.Close()
            MessageBox.Show("Tables exported:" & sTableArrayEntries.TrimEnd(" "c).TrimEnd(","c))
        End If
    End Sub

    Private Sub mnusCheckPercentages_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
                    mnusCheckPercentages.Click
        Dim f As frmMivolin
        Dim dr As System.Windows.Forms.DialogResult

        f = New frmMivolin
        ' frmMivolin works on the version after the one for today's date.
        f.Version = frmMain.t.GetVersionNumber(Now) + 1
        dr = f.ShowDialog
        If dr = Windows.Forms.DialogResult.OK Then
        End If
    End Sub

    Private Sub mnusDoMivolinUplift_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
                    mnusDoMivolinUplift.Click
        Dim f As frmMivolinUplift
        Dim dr As System.Windows.Forms.DialogResult

        f = New frmMivolinUplift
        dr = f.ShowDialog
        If dr = Windows.Forms.DialogResult.OK Then
        End If
    End Sub

    Private Sub mnusCorrectImportData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
        mnusCorrectImportData.Click
        Dim fCorr As New frmCorrectImportData
        fCorr.ShowDialog()
    End Sub
End Class
