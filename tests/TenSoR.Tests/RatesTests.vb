Imports System.IO
Imports NPOI.HSSF.UserModel
Imports TenSoR

''' <summary>The jobs of the schedule and rates windows, on workbooks and data the tests make.</summary>
Public Class RatesTests

    ''' <summary>A workbook laid out as contractors return their rates: one sheet, a contractor row, then code in A and rate in D.</summary>
    Private Shared Function RatesWorkbook(ByVal pFile As String, ByVal pSheet As String, ByVal rows()() As Object) As String
        ' Builds a one-sheet HSSF (.xls) workbook from a jagged array: each inner array becomes
        ' one row and each element one cell, at the row and column of its index.
        Dim wb As New HSSFWorkbook
        Dim sh = wb.CreateSheet(pSheet)
        For i As Integer = 0 To rows.Length - 1
            Dim r = sh.CreateRow(i)
            For j As Integer = 0 To rows(i).Length - 1
                ' A Nothing element leaves its cell uncreated, so the cell reads as missing rather
                ' than empty. The rates layout uses this to leave column A blank on the contractor
                ' row.
                If rows(i)(j) Is Nothing Then Continue For
                ' Strings are written as text cells. Every other value goes through CDbl, so an
                ' element must be a String or a number. A rate given as text, such as "£1,234.50",
                ' stays text for the importer to parse.
                If TypeOf rows(i)(j) Is String Then r.CreateCell(j).SetCellValue(CStr(rows(i)(j))) Else r.CreateCell(j).SetCellValue(CDbl(rows(i)(j)))
            Next
        Next
        ' FileMode.Create replaces a file of the same name, so a test can rebuild its workbook at
        ' a fixed path.
        Using fs As New FileStream(pFile, FileMode.Create)
            wb.Write(fs)
        End Using
        ' Returning the path lets a caller build the workbook and keep the file name in one
        ' statement.
        Return pFile
    End Function

    ''' <summary>
    ''' Opens the rates changes window and gets past its password prompt. The tests do this before
    ''' clicking any of its jobs.
    ''' </summary>
    Private Shared Function OpenRatesChange() As frmRatesChange
        Dim f As New frmRatesChange
        f.Show()
        ' The text box is filled before the button is clicked, because the click handler is what
        ' checks it.
        f.txtPassword.Text = "letmein"
        f.btnPassword.PerformClick()
        Return f
    End Function

    ''' <summary>Rates Changes > Import: a contractor's workbook is read, its version found, the new contractor added and its rates saved.</summary>
    <Fact>
    Public Sub ContractorsRatesAreImportedFromAWorkbook()
        ' The test body runs through OnOwnThread, as every test in this class does.
        OnOwnThread(AddressOf ContractorsRatesAreImportedFromAWorkbookOnItsThread)
    End Sub

    Private Sub ContractorsRatesAreImportedFromAWorkbookOnItsThread()
        ' Each test starts from a new tender folder, so its saved tender holds only the rows it
        ' adds.
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Dim t As Global.TenSoR.TenSoR = frmMain.t
        ' Rows are added by position, so the values must follow the table's column order. Judging
        ' by the other tests' selects, the last value is the CodeParent (0 for a series, 2000000
        ' for its items), and "þ5" in Notes ties the row to version 5.
        t.dsTenSoR.Tables("TheBigTable").Rows.Add(2000000.0, "Series 20", "", Nothing, "Series 20", "S", Nothing, False, "þ5", Now, 0)
        t.dsTenSoR.Tables("TheBigTable").Rows.Add(2010100.0, "Excavation", "m3", Nothing, "Excavation", "", Nothing, False, "þ5", Now, 2000000)
        t.dsTenSoR.Tables("TheBigTable").Rows.Add(2010200.0, "Backfill", "m3", Nothing, "Backfill", "", Nothing, False, "þ5", Now, 2000000)
        t.dsTenSoR.Tables("TheBigTable").Rows.Add(2010300.0, "Disposal", "m3", Nothing, "Disposal", "", Nothing, False, "þ5", Now, 2000000)
        ' Update is called after the schedule rows are added and before the rates window opens.
        t.Update()
        ' Row 2 carries the contractor name in column B after a blank A, and row 3 is the header.
        ' Then come a series row with no rate and three rates: a number (12.5), a currency text
        ' ("£1,234.50") and a word ("no").
        Dim sFile As String = RatesWorkbook(Path.Combine(root, "Acme.xls"), "Sheet1", New Object()() {
            New Object() {"Schedule of Rates"}, New Object() {Nothing, "Contractor's Name: Acme Roads"},
            New Object() {"Code", "Description", "Unit", "Rate"}, New Object() {2000000.0, "Series 20"},
            New Object() {2010100.0, "Excavation", "m3", 12.5}, New Object() {2010200.0, "Backfill", "m3", "£1,234.50"},
            New Object() {2010300.0, "Disposal", "m3", "no"}})
        Using f As frmRatesChange = OpenRatesChange()
            ' The answer picks the workbook in the file choice that Import Spread raises. Leaving
            ' the Using ends the answering before the next click.
            Using New ModalAnswers(ModalAnswers.Choose(sFile))
                f.btnImportSpread.PerformClick()
            End Using
            ' The version is read from the workbook, not chosen here. The asserts below then look
            ' for the rates under Version 5.
            Assert.Equal("2006/2007", f.cboVers.SelectedItem)
            ' The answers are made outside the Using so that Seen, the texts of the dialogs
            ' answered, can still be read once they are disposed.
            Dim answers As New ModalAnswers(ModalAnswers.Press("Yes"))
            Using answers
                ' "Acme Roads" is not in Contractors yet, so the import asks whether to add it,
                ' and the answer is Yes.
                f.btnDoImport.PerformClick()
            End Using
            ' Seen(0) is the first dialog's text, the question about the unknown contractor.
            Assert.StartsWith("Couldn't find the contractor 'Acme Roads'", answers.Seen(0))
        End Using
        ' SavedTender reads the tender back from root, so these asserts check what was saved, not
        ' what is held in memory.
        Dim tender As Global.TenSoR.TenSoR = SavedTender(root)
        ' Assert.Single fails if the contractor was added twice or not at all. Its ContID keys the
        ' rate lookups below.
        Dim id As Object = Assert.Single(tender.dsTenSoR.Tables("Contractors").Select("ContName='Acme Roads'"))("ContID")
        ' Rates are stored encrypted, so each one is selected by version, contractor and code and
        ' then decrypted before it is compared.
        Dim rate As Func(Of Double, Double) = Function(c) CDbl(tender.Decrypt(tender.dsTenSoR.Tables("Rates").Select("Version=5 AND ContID=" & id & " AND Coding=" & c)(0)("Rate")))
        ' Worked through: 12.5 stays 12.5, "£1,234.50" is read as 1234.5, and "no", which is no
        ' number, is stored as -999.
        Assert.Equal({12.5, 1234.5, -999.0}, {rate(2010100), rate(2010200), rate(2010300)})
        ' The series row had no rate in column D, and no rate row is stored for it.
        Assert.Empty(tender.dsTenSoR.Tables("Rates").Select("Coding=2000000"))
    End Sub

    ''' <summary>A workbook whose sheet is named after the contractor: the name is the sheet's, without Jet's "$".</summary>
    <Fact>
    Public Sub ContractorIsNamedAfterTheSheet()
        OnOwnThread(AddressOf ContractorIsNamedAfterTheSheetOnItsThread)
    End Sub

    Private Sub ContractorIsNamedAfterTheSheetOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        frmMain.t.dsTenSoR.Tables("TheBigTable").Rows.Add(2010100.0, "Excavation", "m3", Nothing, "Excavation", "", Nothing, False, "þ5", Now, 0)
        ' The contractor already exists under the sheet's name. So no "Couldn't find" question
        ' follows, and Do Import is clicked below without any answers.
        frmMain.t.dsTenSoR.Tables("Contractors").Rows.Add(Nothing, "Bravo Civils")
        frmMain.t.Update()
        ' The sheet is named "Bravo Civils" and has no contractor row, so the name can only come
        ' from the sheet.
        Dim sFile As String = RatesWorkbook(Path.Combine(root, "Bravo.xls"), "Bravo Civils", New Object()() {
            New Object() {"Code", "Description", "Unit", "Rate"}, New Object() {2010100.0, "Excavation", "m3", 9.75}})
        Using f As frmRatesChange = OpenRatesChange()
            Using New ModalAnswers(ModalAnswers.Choose(sFile))
                f.btnImportSpread.PerformClick()
            End Using
            f.btnDoImport.PerformClick()
            ' The window reports completion in txtSS. The message names the version and the
            ' contractor that were found.
            Assert.Contains("Finished importing rates for 2006/2007 for Bravo Civils", f.txtSS.Text)
        End Using
        ' This reads the in-memory tender frmMain.t, not a saved copy, and the rate is decrypted
        ' as in the import test above.
        Assert.Equal(9.75, CDbl(frmMain.t.Decrypt(frmMain.t.dsTenSoR.Tables("Rates").Select("Version=5 AND Coding=2010100")(0)("Rate"))))
    End Sub

    ''' <summary>
    ''' The Tools &gt; SoR menu handler is private, so it is invoked by reflection with a null
    ''' sender. The schedule window it opens is then found among the MDI children.
    ''' </summary>
    Private Shared Function OpenSoR(ByVal main As frmMain) As frmSoR
        main.GetType.GetMethod("mnusSoR_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(main, New Object() {Nothing, EventArgs.Empty})
        ' Single fails if the menu opened no schedule window or more than one.
        Dim f As frmSoR = main.MdiChildren.OfType(Of frmSoR).Single()
        f.txtPassword.Text = "letmein"
        ' Click calls the form's named private handler, here the password check, as a button click
        ' would.
        Click(f, "btnPassword_Click")
        Return f
    End Function

    ''' <summary>Makes the schedule row of this code the current one in the upper grid, as a click on it does.</summary>
    Private Shared Sub SelectScheduleRow(ByVal f As frmSoR, ByVal pCode As Double)
        ' The upper grid's rows are read through its DataView, so indexes follow the view's sort
        ' and filter, not the table's order.
        Dim rows As DataView = CType(f.DataGrid1.DataSource, DataView)
        ' First throws if the code is not in the view. Setting CurrentRowIndex is what moves the
        ' lower grid to that row's children.
        f.DataGrid1.CurrentRowIndex = Enumerable.Range(0, rows.Count).First(Function(i) CDbl(rows(i)("Coding")) = pCode)
    End Sub

    ''' <summary>Tools > SoR > Produce Spreadsheet: the chosen version's schedule is written to a new workbook with a blank Rate column.</summary>
    <Fact>
    Public Sub ScheduleSpreadsheetIsProduced()
        OnOwnThread(AddressOf ScheduleSpreadsheetIsProducedOnItsThread)
    End Sub

    Private Sub ScheduleSpreadsheetIsProducedOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Dim t As Global.TenSoR.TenSoR = frmMain.t
        ' Series 20 has no Unit. The produced sheet shows "-" in its place, as the last assert
        ' checks.
        t.dsTenSoR.Tables("TheBigTable").Rows.Add(2000000.0, "Series 20", Nothing, Nothing, "Series 20", "S", Nothing, False, "þ5", Now, 0)
        t.dsTenSoR.Tables("TheBigTable").Rows.Add(2010100.0, "Excavation", "m3", Nothing, "Dig", "", Nothing, False, "þ5", Now, 2000000)
        t.Update()
        Using main As frmMain = NewMain()
            Dim f As frmSoR = OpenSoR(main)
            ' The version is set by its description. Version 5's items carry "þ5" and are listed
            ' under 2006/2007.
            f.cboVersions.SelectedItem = "2006/2007"
            ' Two dialogs follow the Produce Spreadsheet click: the first is answered Yes and the
            ' second No.
            Using New ModalAnswers(ModalAnswers.Press("Yes"), ModalAnswers.Press("No"))
                Click(f, "mnusProduceSpreadsheet_Click")
            End Using
        End Using
        ' The workbook is written to Jobs\JobSS under a name starting "SoRon". Single fails if the
        ' job wrote none or more than one.
        Dim sFile As String = Directory.GetFiles(Path.Combine(root, "Jobs", "JobSS"), "SoRon*.xls").Single()
        Using fs As New FileStream(sFile, FileMode.Open)
            Dim sh = New HSSFWorkbook(fs).GetSheet("Schedule")
            ' The header has six columns, with English between Description and Unit and Heads
            ' last.
            Assert.Equal({"Code", "Description", "English", "Unit", "Rate", "Heads"}, Enumerable.Range(0, 6).Select(Function(i) sh.GetRow(0).GetCell(i).StringCellValue).ToArray)
            ' LastRowNum is zero-based, so 2 means three rows: the header, Series 20 and
            ' Excavation.
            Assert.Equal(2, sh.LastRowNum)
            ' Row 2 is Excavation. Its code is written without decimals, its English text "Dig" is
            ' from the row's fifth value, and its Rate cell is left blank for a contractor to fill
            ' in.
            Assert.Equal({"2010100", "Excavation", "Dig", "m3", ""}, {sh.GetRow(2).GetCell(0).ToString, sh.GetRow(2).GetCell(1).ToString, sh.GetRow(2).GetCell(2).ToString, sh.GetRow(2).GetCell(3).ToString, sh.GetRow(2).GetCell(4).ToString})
            Assert.Equal("-", sh.GetRow(1).GetCell(3).ToString)
        End Using
    End Sub

    ''' <summary>Schedule Actions > Create New Version, copying the version pBase under the description pDescr.</summary>
    Private Shared Sub CreateNewVersion(ByVal f As frmSoR, ByVal pDescr As String, ByVal pBase As String)
        ' Two answers are given in turn. The first picks "Create New Version" on the dialog that
        ' the menu raises first. The second fills in the new-version dialog.
        Using New ModalAnswers(ModalAnswers.Press("Create New Version"), Sub(d)
                                                                              Dim nv As frmDLGNewSoRVersion = CType(d, frmDLGNewSoRVersion)
                                                                              nv.txtVersionDescr.Text = pDescr
                                                                              ' FindStringExact gives -1 when no base version has
                                                                              ' exactly that text, which leaves no version chosen
                                                                              ' to copy from.
                                                                              nv.cboPrevVersions.SelectedIndex = nv.cboPrevVersions.FindStringExact(pBase)
                                                                              ModalAnswers.Press("OK")(d)
                                                                          End Sub)
            Click(f, "mnusCreateNewVersion_Click")
        End Using
    End Sub

    ''' <summary>SoR > Create New Version by copying 2006/2007, then Save: the new version and its copied items are in the tender database.</summary>
    <Fact>
    Public Sub NewVersionIsCopiedAndSaved()
        OnOwnThread(AddressOf NewVersionIsCopiedAndSavedOnItsThread)
    End Sub

    Private Sub NewVersionIsCopiedAndSavedOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Dim t As Global.TenSoR.TenSoR = frmMain.t
        t.dsTenSoR.Tables("TheBigTable").Rows.Add(2000000.0, "Series 20", Nothing, Nothing, "Series 20", "S", Nothing, False, "þ5", Now, 0)
        t.dsTenSoR.Tables("TheBigTable").Rows.Add(2010100.0, "Excavation", "m3", Nothing, "Dig", "", Nothing, False, "þ5", Now, 2000000)
        t.Update()
        Using main As frmMain = NewMain()
            Dim f As frmSoR = OpenSoR(main)
            ' The new version copies every item of 2006/2007, and Save writes it to the tender.
            CreateNewVersion(f, "2027/2028", "2006/2007")
            Click(f, "mnusSaveSoRChanges_Click")
        End Using
        Dim tender As Global.TenSoR.TenSoR = SavedTender(root)
        ' The new version's number is looked up by its description, so the test does not depend on
        ' which number the window gives it.
        Dim vers As Integer = CInt(Assert.Single(tender.dsTenSoR.Tables("VersDates").Select("Descr='2027/2028'"))("Vers"))
        ' A version's items are those whose Notes is "þ" followed by its number. Ordered by
        ' Coding, these are the two copied items, Series 20 then Excavation.
        Assert.Equal({"Series 20", "Excavation"}, tender.dsTenSoR.Tables("TheBigTable").Select("Notes='þ" & vers & "'", "Coding").Select(Function(r) CStr(r("Description"))).ToArray)
    End Sub

    ''' <summary>SoR > Remove Version of a future version, Create New Version copying 2006/2007, then Save: the removed version and its items leave the tender database, the new one takes the freed number with its own items; 2006/2007 stays.</summary>
    <Fact>
    Public Sub VersionIsRemovedAndSaved()
        OnOwnThread(AddressOf VersionIsRemovedAndSavedOnItsThread)
    End Sub

    Private Sub VersionIsRemovedAndSavedOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Dim t As Global.TenSoR.TenSoR = frmMain.t
        ' Version 6 is dated three years ahead, making it a future version that the remove dialog
        ' can offer.
        t.dsTenSoR.Tables("VersDates").Rows.Add(6, "2030/2031", Now.AddYears(3))
        t.dsTenSoR.Tables("TheBigTable").Rows.Add(2010100.0, "Excavation", "m3", Nothing, "Dig", "", Nothing, False, "þ5", Now, 0)
        ' This item belongs only to version 6, so it should leave the tender along with its
        ' version.
        t.dsTenSoR.Tables("TheBigTable").Rows.Add(2010100.0, "Old excavation", "m3", Nothing, "Dig", "", Nothing, False, "þ6", Now, 0)
        t.Update()
        ' The first answer picks 2030/2031 in the remove dialog and confirms it. The second
        ' dismisses the message that follows, which is kept as Seen(1).
        Dim answers As New ModalAnswers(Sub(d)
                                            CType(d, frmDLGRemoveVersion).cboPrevVersions.SelectedItem = "2030/2031"
                                            ModalAnswers.Press("OK")(d)
                                        End Sub, ModalAnswers.Press("OK"))
        Using main As frmMain = NewMain()
            Dim f As frmSoR = OpenSoR(main)
            Using answers
                Click(f, "mnusRemoveVersion_Click")
            End Using
            ' The version is created after the removal, which is how it comes to take the freed
            ' number 6.
            CreateNewVersion(f, "2031/2032", "2006/2007")
            Click(f, "mnusSaveSoRChanges_Click")
        End Using
        Assert.Equal("Removal of '2030/2031' done.", answers.Seen(1))
        Dim tender As Global.TenSoR.TenSoR = SavedTender(root)
        ' Exactly one VersDates row has Vers 6, and it is the new version, so the removed one did
        ' not stay beside it.
        Assert.Equal("2031/2032", Assert.Single(tender.dsTenSoR.Tables("VersDates").Select("Vers=6"))("Descr"))
        ' Sorted by Notes, the two rows are version 5's and version 6's copy of Excavation, and
        ' "Old excavation" is gone with its version.
        Assert.Equal({"Excavation", "Excavation"}, tender.dsTenSoR.Tables("TheBigTable").Select("Coding=2010100", "Notes").Select(Function(r) CStr(r("Description"))).ToArray)
    End Sub

    ''' <summary>SoR > Create New Version > Import Spreadsheet: no version when the file choice is cancelled; the items of two schedule workbooks picked together (a header row, then codes) become one new version, saved to the tender database.</summary>
    <Fact>
    Public Sub NewVersionIsImportedFromAWorkbook()
        OnOwnThread(AddressOf NewVersionIsImportedFromAWorkbookOnItsThread)
    End Sub

    Private Sub NewVersionIsImportedFromAWorkbookOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        ' This workbook has a title row before its header, while the second starts straight at its
        ' header. The importer is expected to handle both.
        Dim sFile As String = RatesWorkbook(Path.Combine(root, "SoR 2031.xls"), "Sheet1", New Object()() {
            New Object() {"Schedule of Rates 2031"}, New Object() {"Coding", "Description", "Unit", "Heading"},
            New Object() {2000000.0, "Series 20", Nothing, "S"}, New Object() {2010100.0, "Excavation", "m3"}})
        Dim sFile2 As String = RatesWorkbook(Path.Combine(root, "SoR 2031 drains.xls"), "Sheet1", New Object()() {
            New Object() {"Coding", "Description", "Unit", "Heading"}, New Object() {2100000.0, "Series 21", Nothing, "S"}})
        Using main As frmMain = NewMain()
            Dim f As frmSoR = OpenSoR(main)
            ' The first attempt confirms the version dialog but cancels the file choice, so no
            ' version may be made from it.
            Using New ModalAnswers(ModalAnswers.Press("Import Spreadsheet"), ModalAnswers.Press("OK"), ModalAnswers.Press("Cancel"))
                Click(f, "mnusCreateNewVersion_Click")
            End Using
            Using New ModalAnswers(ModalAnswers.Press("Import Spreadsheet"), Sub(d)
                                                                                  CType(d, frmDLGEditSoRVersion).txtVersionDescr.Text = "2031/2032"
                                                                                  ModalAnswers.Press("OK")(d)
                                                                              End Sub, ModalAnswers.Choose("""" & sFile & """ """ & sFile2 & """"))
                Click(f, "mnusCreateNewVersion_Click")
            End Using
            Click(f, "mnusSaveSoRChanges_Click")
        End Using
        Dim tender As Global.TenSoR.TenSoR = SavedTender(root)
        ' Only one version more than the tender started with is expected. This shows the cancelled
        ' attempt added nothing.
        Assert.Equal(6, tender.dsTenSoR.Tables("VersDates").Rows.Count)
        Dim vers As Integer = CInt(Assert.Single(tender.dsTenSoR.Tables("VersDates").Select("Descr='2031/2032'"))("Vers"))
        Dim items() As DataRow = tender.dsTenSoR.Tables("TheBigTable").Select("Notes='þ" & vers & "'", "Coding")
        ' Items from both workbooks land in the one version, ordered by Coding: 2000000, 2010100,
        ' 2100000.
        Assert.Equal({"Series 20", "Excavation", "Series 21"}, items.Select(Function(r) CStr(r("Description"))).ToArray)
        ' The series rows get CodeParent 0, and Excavation gets the series above it in its own
        ' workbook, 2000000.
        Assert.Equal({0.0, 2000000.0, 0.0}, items.Select(Function(r) CDbl(r("CodeParent"))).ToArray)
    End Sub

    ''' <summary>Rates Changes > Correct Import Data: a contractor's rate for a code of version 7 is set to a new value, then marked Disqualified, and saved each time.</summary>
    <Fact>
    Public Sub TenderedRateIsCorrected()
        OnOwnThread(AddressOf TenderedRateIsCorrectedOnItsThread)
    End Sub

    Private Sub TenderedRateIsCorrectedOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Dim t As Global.TenSoR.TenSoR = frmMain.t
        ' Versions 6 and 7 are added, so that 2008/2009 names version 7 in the correction dialog's
        ' list.
        t.dsTenSoR.Tables("VersDates").Rows.Add(6, "2007/2008", New Date(2007, 9, 1))
        t.dsTenSoR.Tables("VersDates").Rows.Add(7, "2008/2009", New Date(2008, 9, 1))
        CalcTests.AddItem(t, 7, 2010100, "", "Excavation", 0)
        Dim ids As Dictionary(Of String, Integer) = CalcTests.AddContractors(t, 7, {2010100}, New Dictionary(Of String, Double()) From {{"Acme", {10}}})
        ' Each call reads the tender back from disk and loads version 7's rates before the select.
        ' So each value checked is the one saved by the Apply just before it.
        Dim stored As Func(Of Double) = Function()
                                           Dim tender As Global.TenSoR.TenSoR = SavedTender(root)
                                           tender.LoadRatesVersionIfWeNeedTo(7)
                                           Return CDbl(tender.Decrypt(tender.dsTenSoR.Tables("Rates").Select("Version=7 AND ContID=" & ids("Acme"))(0)("Rate")))
                                       End Function
        Dim values As New List(Of Double)
        Using f As frmRatesChange = OpenRatesChange()
            Using New ModalAnswers(Sub(d)
                                       Dim c As frmCorrectImportData = CType(d, frmCorrectImportData)
                                       ' The correction dialog has a password of its own, checked
                                       ' before any other control is set.
                                       c.txtPassword.Text = "errorinimport"
                                       c.btnPassword.PerformClick()
                                       c.cboVersion.SelectedItem = "2008/2009"
                                       c.cboContractor.SelectedIndex = 0
                                       ' Index 0 is Acme's only rate, the one for 2010100 set up
                                       ' above.
                                       c.cboRate.SelectedIndex = 0
                                       c.rbValue.Checked = True
                                       c.udValue.Value = 12.75D
                                       c.btnApply.PerformClick()
                                       ' The value is read after each Apply, so both the numeric
                                       ' change and the disqualification are shown to be saved,
                                       ' not just the last one.
                                       values.Add(stored())
                                       ' rbDQ marks the rate Disqualified in place of a numeric
                                       ' value.
                                       c.rbDQ.Checked = True
                                       c.btnApply.PerformClick()
                                       values.Add(stored())
                                       c.btnOK.PerformClick()
                                   End Sub)
                Click(f, "mnusCorrectImportData_Click")
            End Using
        End Using
        ' After the first Apply the rate is 12.75. After the second, the disqualified rate reads
        ' -214747.99.
        Assert.Equal({12.75, -214747.99}, values.ToArray)
    End Sub

    ''' <summary>Rates Changes > Export Spreadsheet: a contractor's rates of version 7 go to a workbook in schedule order, a blank line before the series, the disqualified rate flagged.</summary>
    <Fact>
    Public Sub ContractorsRatesAreExportedToAWorkbook()
        OnOwnThread(AddressOf ContractorsRatesAreExportedToAWorkbookOnItsThread)
    End Sub

    Private Sub ContractorsRatesAreExportedToAWorkbookOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Dim t As Global.TenSoR.TenSoR = frmMain.t
        t.dsTenSoR.Tables("VersDates").Rows.Add(6, "2007/2008", New Date(2007, 9, 1))
        t.dsTenSoR.Tables("VersDates").Rows.Add(7, "2008/2009", New Date(2008, 9, 1))
        CalcTests.AddItem(t, 7, 2000000, "S", "Series 20", 0)
        CalcTests.AddItem(t, 7, 2010100, "", "Excavation", 2000000)
        CalcTests.AddItem(t, 7, 2010200, "", "Backfill", 2000000)
        ' Backfill's rate is given as -214747.99, the stored disqualified value. The export leaves
        ' its Rate blank and puts "NULL" in Flagged.
        CalcTests.AddContractors(t, 7, {2010100, 2010200}, New Dictionary(Of String, Double()) From {{"Acme", {10.5, -214747.99}}})
        Using f As frmRatesChange = OpenRatesChange()
            ' The export window opens without blocking, so it is taken from the open forms rather
            ' than from a dialog answer.
            Click(f, "mnusExportSpreadsheet_Click")
            Using export As ZaldeTec.frmMivolinExport = Application.OpenForms.OfType(Of ZaldeTec.frmMivolinExport).Single()
                export.cboVersions.SelectedItem = "2008/2009"
                export.cboContractors.SelectedIndex = 0
                ' The one dialog raised by Export is answered No.
                Using New ModalAnswers(ModalAnswers.Press("No"))
                    export.btnExport.PerformClick()
                End Using
            End Using
        End Using
        ' The workbook's name is built from the contractor and the version number. The file is
        ' written to Jobs, and its sheet is named after the contractor.
        Using fs As New FileStream(Path.Combine(root, "Jobs", "Tender for Acme Version 7.xls"), FileMode.Open)
            Dim sh = New HSSFWorkbook(fs).GetSheet("Acme")
            ' Each row becomes its cells' text joined with "|", and a row that was never created
            ' becomes "". This keeps blank rows in the comparison.
            Dim rows As List(Of String) = Enumerable.Range(0, sh.LastRowNum + 1).Select(Function(i) If(sh.GetRow(i) Is Nothing, "", String.Join("|", sh.GetRow(i).Cells.Select(Function(c) c.ToString)))).ToList
            ' Rows 1 and 2 hold five empty cells each. The series row has an empty Rate and
            ' Flagged, and only Backfill is flagged.
            Assert.Equal({"Code|Description|Unit|Rate|Flagged", "||||", "||||", "2000000|Series 20|nr||", "2010100|Excavation|nr|10.5|", "2010200|Backfill|nr||NULL"}, rows.ToArray)
        End Using
    End Sub

    ''' <summary>Version 7 items of work types A and B, and Acme's rates for them; versions 6 to 8 exist.</summary>
    Private Shared Sub MivolinVersions(ByVal t As Global.TenSoR.TenSoR)
        ' Worked through, v = 6 gives "2007/2008" dated 1 September 2007, 7 gives "2008/2009", and
        ' 8 gives "2009/2010".
        For v As Integer = 6 To 8
            t.dsTenSoR.Tables("VersDates").Rows.Add(v, (2001 + v) & "/" & (2002 + v), New Date(2001 + v, 9, 1))
        Next
        For Each v As Integer In {7, 8}
            ' The twelfth value is the item's work type, A or B. The same two items exist in
            ' versions 7 and 8.
            t.dsTenSoR.Tables("TheBigTable").Rows.Add(2010100.0, "Excavation", "m3", Nothing, "Dig", "", Nothing, False, "þ" & v, Now, 0, "A")
            t.dsTenSoR.Tables("TheBigTable").Rows.Add(2010200.0, "Backfill", "m3", Nothing, "Fill", "", Nothing, False, "þ" & v, Now, 0, "B")
        Next
        ' Acme has rates only in version 7: 10 for the type A item and 20 for the type B one.
        CalcTests.AddContractors(t, 7, {2010100, 2010200}, New Dictionary(Of String, Double()) From {{"Acme", {10, 20}}})
    End Sub

    ''' <summary>Rates Changes > Mivolin > Check Current Percentages: version 6, with no items, lists none; version 7 lists its work types A and B; the percentage set for A is saved.</summary>
    <Fact>
    Public Sub MivolinPercentagesAreSet()
        OnOwnThread(AddressOf MivolinPercentagesAreSetOnItsThread)
    End Sub

    Private Sub MivolinPercentagesAreSetOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        MivolinVersions(frmMain.t)
        Using f As frmRatesChange = OpenRatesChange()
            Using New ModalAnswers(Sub(d)
                                       Dim m As frmMivolin = CType(d, frmMivolin)
                                       ' Version 6 has no items, so none of the rows shown before stay.
                                       m.cboVersions.SelectedItem = "2007/2008"
                                       ' Version 6 is chosen first. Since it has no items, no rows
                                       ' from an earlier listing may be left in the panel.
                                       Assert.Empty(m.pnlItems.Controls)
                                       m.cboVersions.SelectedItem = "2008/2009"
                                       Dim items As List(Of cMivolinItem) = m.pnlItems.Controls.OfType(Of cMivolinItem).ToList
                                       ' The rows are sorted before comparing, as the panel's
                                       ' order is not checked.
                                       Assert.Equal({"A", "B"}, items.Select(Function(i) i.Band).OrderBy(Function(b) b).ToArray)
                                       items.Single(Function(i) i.Band = "A").Percentage = 5
                                       m.btnOK.PerformClick()
                                   End Sub)
                Click(f, "mnusCheckPercentages_Click")
            End Using
        End Using
        Dim tender As Global.TenSoR.TenSoR = SavedTender(root)
        ' Ordered by Banding, version 7's stored percentages are A then B. A was set to 5 and B,
        ' untouched, is stored as 0.
        Assert.Equal({5.0, 0.0}, tender.dsTenSoR.Tables("Mivolin").Select("Vers=7", "Banding").Select(Function(r) CDbl(r("PC"))).ToArray)
    End Sub

    ''' <summary>Rates Changes > Mivolin > Do Mivolin Uplift from 2008/2009 for Acme: each rate goes up by its work type's percentage for the next version, and a rate for an item new to that version is asked for.</summary>
    <Fact>
    Public Sub RatesAreUpliftedIntoTheNextVersion()
        OnOwnThread(AddressOf RatesAreUpliftedIntoTheNextVersionOnItsThread)
    End Sub

    Private Sub RatesAreUpliftedIntoTheNextVersionOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Dim t As Global.TenSoR.TenSoR = frmMain.t
        MivolinVersions(t)
        ' Disposal is only in version 8, so Acme has no rate to uplift for it and the uplift asks
        ' for one.
        t.dsTenSoR.Tables("TheBigTable").Rows.Add(2010300.0, "Disposal", "m3", Nothing, "Tip", "", Nothing, False, "þ8", Now, 0, "A")
        ' Version 8 has these percentages: 10 for type A and 0 for type B.
        t.dsTenSoR.Tables("Mivolin").Rows.Add(8, "A", 10)
        t.dsTenSoR.Tables("Mivolin").Rows.Add(8, "B", 0)
        t.Update()
        ' The answers come in turn. The uplift form uplifts Acme from 2008/2009, an OK dismisses
        ' the next dialog, and the new-rate dialog takes 7.5 for Disposal. The final OK dismisses
        ' the message kept as Seen(3).
        Dim answers As New ModalAnswers(Sub(d)
                                            Dim u As frmMivolinUplift = CType(d, frmMivolinUplift)
                                            u.cboVersOLD.SelectedItem = "2008/2009"
                                            u.tvWhichContr.Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = "Acme").Checked = True
                                            u.btnUplift.PerformClick()
                                        End Sub, ModalAnswers.Press("OK"), Sub(d)
                                                                               CType(d, frmDLGEditNewRate).udRate.Value = 7.5D
                                                                               ModalAnswers.Press("OK")(d)
                                                                           End Sub, ModalAnswers.Press("OK"))
        Using f As frmRatesChange = OpenRatesChange()
            Using answers
                Click(f, "mnusDoMivolinUplift_Click")
            End Using
        End Using
        Assert.StartsWith("Uplift done.", answers.Seen(3))
        Dim tender As Global.TenSoR.TenSoR = SavedTender(root)
        tender.LoadRatesVersionIfWeNeedTo(8)
        ' Worked through, by Coding: Excavation 10 plus 10% gives 11, Backfill 20 plus 0% stays
        ' 20, and Disposal has the 7.5 entered.
        Assert.Equal({11.0, 20.0, 7.5}, tender.dsTenSoR.Tables("Rates").Select("Version=8", "Coding").Select(Function(r) CDbl(tender.Decrypt(r("Rate")))).ToArray)
    End Sub

    ''' <summary>Tools > SoR: an item edited in the child rows is saved, and saved again after a second edit, its re-coding logged; the version's description is edited and saved.</summary>
    <Fact>
    Public Sub ScheduleItemsAndVersionAreEditedAndSaved()
        OnOwnThread(AddressOf ScheduleItemsAndVersionAreEditedAndSavedOnItsThread)
    End Sub

    Private Sub ScheduleItemsAndVersionAreEditedAndSavedOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Dim t As Global.TenSoR.TenSoR = frmMain.t
        t.dsTenSoR.Tables("TheBigTable").Rows.Add(2000000.0, "Series 20", Nothing, Nothing, "Series 20", "S", Nothing, False, "þ5", Now, 0)
        t.dsTenSoR.Tables("TheBigTable").Rows.Add(2010100.0, "Excavation", "m3", Nothing, "Dig", "", Nothing, False, "þ5", Now, 2000000)
        t.Update()
        ' Takes "table:filter:column" and returns that column of the first matching row in the
        ' saved tender. A filter containing a colon would be split wrongly.
        Dim stored As Func(Of String, Object) = Function(pSelect)
                                                   Dim tender As Global.TenSoR.TenSoR = SavedTender(root)
                                                   Return tender.dsTenSoR.Tables(pSelect.Split(":"c)(0)).Select(pSelect.Split(":"c)(1))(0)(pSelect.Split(":"c)(2))
                                               End Function
        Using main As frmMain = ShownMainWithJob(root, Nothing)
            Dim f As frmSoR = OpenSoR(main)
            f.cboVersions.SelectedItem = "2006/2007"
            ' The child view is taken once. With the series selected, its only child row is
            ' Excavation, so child(0) is the item being edited.
            Dim child As DataView = CType(f.DataGrid2.DataSource, DataView)
            SelectScheduleRow(f, 2000000)
            For Each text As String In {"Excavate", "Excavate by hand"}
                ' The edit goes straight into the child view's row and is saved each time round,
                ' so a second save after the first one is also checked.
                child(0)("Description") = text
                Click(f, "mnusSaveSoRChanges_Click")
                Assert.Equal(text, stored("TheBigTable:Coding=2010100:Description"))
            Next
            ' An item re-coded twice in the window is saved both times.
            For Each code As Double In {2010150, 2010160}
                ' The second pass looks the item up by its new code, so each save must carry the
                ' code that was just set.
                child(0)("Coding") = code
                Click(f, "mnusSaveSoRChanges_Click")
                Assert.Equal("Excavate by hand", stored("TheBigTable:Coding=" & code & ":Description"))
            Next
            ' Each re-coding is logged in the schedule's changes.
            Assert.Equal(2010160.0, CDbl(stored("TBTChanges:CodeFrom=2010150:CodeTo")))
            Using New ModalAnswers(Sub(d)
                                       CType(d, frmDLGEditSoRVersion).txtVersionDescr.Text = "2006/07"
                                       ModalAnswers.Press("OK")(d)
                                   End Sub)
                Click(f, "mnusEditVersion_Click")
            End Using
            ' Ctrl+S through the menu bar saves the edited version.
            Dim args() As Object = {Message.Create(main.Handle, &H100, New IntPtr(Keys.S), IntPtr.Zero), Keys.Control Or Keys.S}
            ' ProcessCmdKey returns True when it handles the keys. The assert shows Ctrl+S was
            ' taken as a command and not passed on.
            Assert.True(CBool(GetType(frmMain).GetMethod("ProcessCmdKey", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(main, args)))
        End Using
        Assert.Equal("2006/07", stored("VersDates:Vers=5:Descr"))
    End Sub

    ''' <summary>Tools > SoR, mark-up group 7: it affects the rate marked up by 7, not the one marked up by 17; moved to "affects", that rate gains 7 beside its 17.</summary>
    <Fact>
    Public Sub MarkUpGroupAffectsItsOwnRates()
        OnOwnThread(AddressOf MarkUpGroupAffectsItsOwnRatesOnItsThread)
    End Sub

    Private Sub MarkUpGroupAffectsItsOwnRatesOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Dim t As Global.TenSoR.TenSoR = frmMain.t
        CalcTests.AddItem(t, 5, 2000000, "S", "Series 20", 0)
        ' Traffic is mark-up group 7. Excavation is marked up by "7>" and Backfill by "17>".
        CalcTests.AddItem(t, 5, 2010100, "", "Traffic", 2000000, "A", 7)
        CalcTests.AddItem(t, 5, 2010200, "", "Excavation", 2000000, "A", Nothing, "7>")
        CalcTests.AddItem(t, 5, 2010300, "", "Backfill", 2000000, "A", Nothing, "17>")
        t.Update()
        Using main As frmMain = NewMain()
            Dim f As frmSoR = OpenSoR(main)
            f.cboVersions.SelectedItem = "2006/2007"
            Dim parent As DataView = CType(f.DataGrid1.DataSource, DataView)
            SelectScheduleRow(f, 2010100)
            f.ShowMarkUp(f.DataGrid1)
            ' Only Excavation is listed. Backfill's "17>" contains "7>" as text, yet it is not
            ' counted as marked up by group 7.
            Assert.Equal({"2010200"}, f.lbMarkUps_Affects.Items.Cast(Of Object).Select(Function(o) o.ToString).ToArray)
            f.lbMarkUps_NotAffects.SelectedItem = f.lbMarkUps_NotAffects.Items.Cast(Of Object).Single(Function(o) o.ToString = "2010300")
            Click(f, "btnMarkUps_MoveToAffects_Click")
            ' Moving Backfill to "affects" appends group 7 after its 17, giving "17>7>".
            Assert.Equal("17>7>", CStr(parent.Table.Select("Coding=2010300")(0)("MarkedUpBy")))
        End Using
    End Sub

    ''' <summary>Tools > SoR, right-click a rate: Make it a Heading (under its series), then Promote the rate below it to a rate heading under that heading.</summary>
    <Fact>
    Public Sub ScheduleRowsChangeHeadingLevel()
        OnOwnThread(AddressOf ScheduleRowsChangeHeadingLevelOnItsThread)
    End Sub

    Private Sub ScheduleRowsChangeHeadingLevelOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Dim t As Global.TenSoR.TenSoR = frmMain.t
        CalcTests.AddItem(t, 5, 2000000, "S", "Series 20", 0)
        CalcTests.AddItem(t, 5, 2010000, "", "Earthworks", 2000000)
        CalcTests.AddItem(t, 5, 2010100, "", "Excavation", 2000000)
        t.Update()
        Using main As frmMain = NewMain()
            Dim f As frmSoR = OpenSoR(main)
            f.cboVersions.SelectedItem = "2006/2007"
            Dim parent As DataView = CType(f.DataGrid1.DataSource, DataView)
            ' The select is limited to version 5 with Notes='þ5', so the row returned is the one
            ' the window edits.
            Dim row As Func(Of Double, DataRow) = Function(c) parent.Table.Select("Coding=" & c & " AND Notes='þ5'")(0)
            SelectScheduleRow(f, 2010000)
            Click(f, "mnuMakeMeAHeading_Click")
            ' Made a heading, Earthworks gets Heads "H" and keeps Series 20 as its parent.
            Assert.Equal({"H", "2000000"}, {CStr(row(2010000)("Heads")), CStr(row(2010000)("CodeParent"))})
            SelectScheduleRow(f, 2010100)
            Click(f, "mnuPromote_Click")
            ' Promoted, Excavation becomes a rate heading "RH", and its parent moves to the
            ' heading above it, 2010000.
            Assert.Equal({"RH", "2010000"}, {CStr(row(2010100)("Heads")), CStr(row(2010100)("CodeParent"))})
        End Using
    End Sub

    ''' <summary>Tools > SoR, a rate's mark-up settings: made a new mark-up group (1 when its version has none yet), given calculation method C and "applies to" Site; the next rate copies them with Copy Calculation/Markup from previous Row.</summary>
    <Fact>
    Public Sub RateMarkUpSettingsAreSetAndCopied()
        OnOwnThread(AddressOf RateMarkUpSettingsAreSetAndCopiedOnItsThread)
    End Sub

    Private Sub RateMarkUpSettingsAreSetAndCopiedOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Dim t As Global.TenSoR.TenSoR = frmMain.t
        CalcTests.AddItem(t, 5, 2000000, "S", "Series 20", 0)
        CalcTests.AddItem(t, 5, 2010100, "", "Traffic", 2000000, "A", 4)
        CalcTests.AddItem(t, 5, 2010200, "", "Lights", 2000000, "A")
        CalcTests.AddItem(t, 5, 2010300, "", "Signs", 2000000, "A")
        ' Cones is version 4's only item, and it has no mark-up group.
        CalcTests.AddItem(t, 4, 2010400, "", "Cones", 0, "A")
        t.Update()
        Using main As frmMain = NewMain()
            Dim f As frmSoR = OpenSoR(main)
            f.cboVersions.SelectedItem = "2006/2007"
            Dim parent As DataView = CType(f.DataGrid1.DataSource, DataView)
            Dim row As Func(Of Double, DataRow) = Function(c) parent.Table.Select("Coding=" & c & " AND Notes='þ5'")(0)
            Dim pick As Action(Of Double) = Sub(c)
                                                SelectScheduleRow(f, c)
                                                f.ShowMarkUp(f.DataGrid1)
                                            End Sub
            ' The first group of a version whose rates have none yet is 1.
            f.cboVersions.SelectedItem = "2005/2006"
            ' Setting SelectedItem from code does not raise SelectionChangeCommitted, so the
            ' handler is called to load the chosen version.
            Click(f, "cboVersions_SelectionChangeCommitted")
            pick(2010400)
            f.cboMarkUps_MarkUpGroup.SelectedItem = "Make into New Mark Up item"
            ' Version 4 has no mark-up group yet, so the new group is numbered 1.
            Assert.Equal("1", parent.Table.Select("Coding=2010400")(0)("MarkUp").ToString)
            f.cboVersions.SelectedItem = "2006/2007"
            Click(f, "cboVersions_SelectionChangeCommitted")
            pick(2010200)
            f.cboMarkUps_MarkUpGroup.SelectedItem = "Make into New Mark Up item"
            ' The calculation method is found by the text at the start of its entry rather than by
            ' index, as the list's order is not relied on.
            f.cboMarkUps_CalcMethod.SelectedIndex = f.cboMarkUps_CalcMethod.Items.Cast(Of Object).ToList.FindIndex(Function(o) o.ToString.StartsWith("C -"))
            f.cboMarkUps_ApplyTo.SelectedItem = "S - Site"
            ' In version 5, where Traffic already has group 4, the new group is 5, one above it.
            Assert.Equal({"5", "C", "S"}, {CStr(row(2010200)("MarkUp")), CStr(row(2010200)("CalcMethod")), CStr(row(2010200)("ApplyTo"))})
            pick(2010300)
            ' Copy takes Lights' group, method and "applies to" onto Signs, the row made current
            ' just before.
            Click(f, "mnuCopyCalcMarkupFromPrevRow_Click")
            Assert.Equal({"5", "C", "S"}, {CStr(row(2010300)("MarkUp")), CStr(row(2010300)("CalcMethod")), CStr(row(2010300)("ApplyTo"))})
        End Using
    End Sub

    ''' <summary>Tools > SoR: choosing the version titles the window and lists its rows; typing a parent code and Enter filters to that parent's rows, and one matching no parent leaves the filter.</summary>
    <Fact>
    Public Sub ScheduleIsBrowsedAndFiltered()
        OnOwnThread(AddressOf ScheduleIsBrowsedAndFilteredOnItsThread)
    End Sub

    Private Sub ScheduleIsBrowsedAndFilteredOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Dim t As Global.TenSoR.TenSoR = frmMain.t
        ' Version 4 has its own 2000000 row, which must not be listed under 2006/2007.
        CalcTests.AddItem(t, 4, 2000000, "S", "Old series", 0)
        CalcTests.AddItem(t, 5, 2000000, "S", "Series 20", 0)
        CalcTests.AddItem(t, 5, 2010100, "", "Excavation", 2000000)
        CalcTests.AddItem(t, 5, 3000000, "S", "Series 30", 0)
        t.Update()
        Using main As frmMain = NewMain()
            Dim f As frmSoR = OpenSoR(main)
            f.cboVersions.SelectedItem = "2006/2007"
            ' The handler is invoked because the programmatic selection above does not raise it.
            ' The window's title depends on it.
            Click(f, "cboVersions_SelectionChangeCommitted")
            Assert.StartsWith("Schedule : 2006/2007", f.Text)
            Dim parent As DataView = CType(f.DataGrid1.DataSource, DataView)
            ' The codes are sorted before comparing, so the view's own sort does not matter.
            Dim codes As Func(Of Double()) = Function() Enumerable.Range(0, parent.Count).Select(Function(i) CDbl(parent(i)("Coding"))).OrderBy(Function(c) c).ToArray
            ' All three version 5 rows are listed, and the version 4 series is not.
            Assert.Equal({2000000.0, 2010100.0, 3000000.0}, codes())
            ' A row made current in the upper grid shows its children below.
            SelectScheduleRow(f, 3000000)
            Assert.Equal("ChildRows of 3000000 - Series 30", f.DataGrid2.CaptionText)
            SelectScheduleRow(f, 2000000)
            ' Series 20 has one child, Excavation.
            Assert.Equal(1, CType(f.DataGrid2.DataSource, DataView).Count)
            f.cboParent.Text = "2000000"
            ' The private KeyUp handler is invoked with Enter, as if the key were released in the
            ' parent box.
            f.GetType.GetMethod("cboParent_KeyUp", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {f.cboParent, New KeyEventArgs(Keys.Enter)})
            ' Filtered to parent 2000000, only its child Excavation is left in the upper grid.
            Assert.Equal({2010100.0}, codes())
            ' A code matching no parent keeps the filter as it was.
            f.cboParent.Text = "9999999"
            f.GetType.GetMethod("cboParent_KeyUp", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {f.cboParent, New KeyEventArgs(Keys.Enter)})
            ' Since 9999999 is no parent, the filter still shows only 2010100.
            Assert.Equal({2010100.0}, codes())
        End Using
    End Sub

    ''' <summary>Tools > SoR, a rate marked up by 17: group 1 is added to what affects it and listed on its own, then toggled from stopping to letting further mark-ups on; 17 is left as it was.</summary>
    <Fact>
    Public Sub MarkUpsAffectingARateAreChosen()
        OnOwnThread(AddressOf MarkUpsAffectingARateAreChosenOnItsThread)
    End Sub

    Private Sub MarkUpsAffectingARateAreChosenOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Dim t As Global.TenSoR.TenSoR = frmMain.t
        CalcTests.AddItem(t, 5, 2000000, "S", "Series 20", 0)
        CalcTests.AddItem(t, 5, 2010100, "", "Traffic", 2000000, "A", 1)
        CalcTests.AddItem(t, 5, 2010200, "", "Lights", 2000000, "A", 17)
        ' The rate starts marked up by group 17 only, with Lights as group 17 and Traffic as group
        ' 1.
        CalcTests.AddItem(t, 5, 2010300, "", "Excavation", 2000000, "A", Nothing, "17>")
        t.Update()
        Using main As frmMain = NewMain()
            Dim f As frmSoR = OpenSoR(main)
            f.cboVersions.SelectedItem = "2006/2007"
            Dim parent As DataView = CType(f.DataGrid1.DataSource, DataView)
            SelectScheduleRow(f, 2010300)
            f.ShowMarkUp(f.DataGrid1)
            ' Group 1 is found by its "(1)" prefix among the groups not yet affecting the rate.
            f.lbMarkUps_NotAffectedBy.SelectedItem = f.lbMarkUps_NotAffectedBy.Items.Cast(Of Object).Single(Function(o) o.ToString.StartsWith("(1)"))
            Click(f, "btnMarkUps_MoveToAffectedBy_Click")
            Dim rate As DataRow = parent.Table.Select("Coding=2010300 AND Notes='þ5'")(0)
            ' Group 1 is appended after 17 with the same ">" separator.
            Assert.Equal("17>1>", rate("MarkedUpBy"))
            f.ShowMarkUp(f.DataGrid1)
            ' ShowMarkUp is run again to refresh the list. Both groups show "& stop", listed in
            ' MarkedUpBy order.
            Assert.Equal({"(17 & stop) - 2010200 - ", "(1 & stop) - 2010100 - "}, f.lbMarkUps_AffectedBy.Items.Cast(Of Object).Select(Function(o) o.ToString).ToArray)
            f.lbMarkUps_AffectedBy.SelectedIndex = 1
            ' Only the selected group 1 is toggled: its ">" becomes "|", and 17's entry is left as
            ' it was.
            Click(f, "btnMarkUps_MakeExclusive_Click")
            Assert.Equal("17>1|", rate("MarkedUpBy"))
        End Using
    End Sub

    ''' <summary>Rates Changes > Import: a file named .xls that is not a workbook is refused with the window's own message.</summary>
    <Fact>
    Public Sub FileThatIsNotAWorkbookIsRefused()
        OnOwnThread(AddressOf FileThatIsNotAWorkbookIsRefusedOnItsThread)
    End Sub

    Private Sub FileThatIsNotAWorkbookIsRefusedOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Dim sFile As String = Path.Combine(root, "notes.xls")
        ' The file has an .xls name but holds plain text, so it cannot be read as a workbook.
        File.WriteAllText(sFile, "Rates to follow")
        ' Seen(0) is the file choice, and Seen(1) is the error message dismissed with OK.
        Dim answers As New ModalAnswers(ModalAnswers.Choose(sFile), ModalAnswers.Press("OK"))
        Using f As frmRatesChange = OpenRatesChange()
            Using answers
                f.btnImportSpread.PerformClick()
            End Using
        End Using
        ' The refusal uses the window's own error wording, not an unhandled exception.
        Assert.StartsWith("Sorry. The following error occurred: ", answers.Seen(1))
    End Sub

End Class
