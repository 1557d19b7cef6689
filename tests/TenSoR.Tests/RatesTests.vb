Imports System.IO
Imports NPOI.HSSF.UserModel
Imports TenSoR

''' <summary>The jobs of the schedule and rates windows, on workbooks and data the tests make.</summary>
Public Class RatesTests

    ''' <summary>A workbook laid out as contractors return their rates: one sheet, a contractor row, then code in A and rate in D.</summary>
    Private Shared Function RatesWorkbook(ByVal pFile As String, ByVal pSheet As String, ByVal rows()() As Object) As String
        Dim wb As New HSSFWorkbook
        Dim sh = wb.CreateSheet(pSheet)
        For i As Integer = 0 To rows.Length - 1
            Dim r = sh.CreateRow(i)
            For j As Integer = 0 To rows(i).Length - 1
                If rows(i)(j) Is Nothing Then Continue For
                If TypeOf rows(i)(j) Is String Then r.CreateCell(j).SetCellValue(CStr(rows(i)(j))) Else r.CreateCell(j).SetCellValue(CDbl(rows(i)(j)))
            Next
        Next
        Using fs As New FileStream(pFile, FileMode.Create)
            wb.Write(fs)
        End Using
        Return pFile
    End Function

    Private Shared Function OpenRatesChange() As frmRatesChange
        Dim f As New frmRatesChange
        f.Show()
        f.txtPassword.Text = "letmein"
        f.btnPassword.PerformClick()
        Return f
    End Function

    ''' <summary>Rates Changes > Import: a contractor's workbook is read, its version found, the new contractor added and its rates saved.</summary>
    <Fact>
    Public Sub ContractorsRatesAreImportedFromAWorkbook()
        OnOwnThread(AddressOf ContractorsRatesAreImportedFromAWorkbookOnItsThread)
    End Sub

    Private Sub ContractorsRatesAreImportedFromAWorkbookOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Dim t As Global.TenSoR.TenSoR = frmMain.t
        t.dsTenSoR.Tables("TheBigTable").Rows.Add(2000000.0, "Series 20", "", Nothing, "Series 20", "S", Nothing, False, "þ5", Now, 0)
        t.dsTenSoR.Tables("TheBigTable").Rows.Add(2010100.0, "Excavation", "m3", Nothing, "Excavation", "", Nothing, False, "þ5", Now, 2000000)
        t.dsTenSoR.Tables("TheBigTable").Rows.Add(2010200.0, "Backfill", "m3", Nothing, "Backfill", "", Nothing, False, "þ5", Now, 2000000)
        t.dsTenSoR.Tables("TheBigTable").Rows.Add(2010300.0, "Disposal", "m3", Nothing, "Disposal", "", Nothing, False, "þ5", Now, 2000000)
        t.Update()
        Dim sFile As String = RatesWorkbook(Path.Combine(root, "Acme.xls"), "Sheet1", New Object()() {
            New Object() {"Schedule of Rates"}, New Object() {Nothing, "Contractor's Name: Acme Roads"},
            New Object() {"Code", "Description", "Unit", "Rate"}, New Object() {2000000.0, "Series 20"},
            New Object() {2010100.0, "Excavation", "m3", 12.5}, New Object() {2010200.0, "Backfill", "m3", "£1,234.50"},
            New Object() {2010300.0, "Disposal", "m3", "no"}})
        Using f As frmRatesChange = OpenRatesChange()
            Using New ModalAnswers(ModalAnswers.Choose(sFile))
                f.btnImportSpread.PerformClick()
            End Using
            Assert.Equal("2006/2007", f.cboVers.SelectedItem)
            Dim answers As New ModalAnswers(ModalAnswers.Press("Yes"))
            Using answers
                f.btnDoImport.PerformClick()
            End Using
            Assert.StartsWith("Couldn't find the contractor 'Acme Roads'", answers.Seen(0))
        End Using
        Dim tender As New Global.TenSoR.TenSoR With {.TenderPath = Path.Combine(root, "Tenders") & "/", .TenderFile = "ContTenders.mde"}
        tender.Connect(WhichTensor.TenderFile)
        Dim id As Object = Assert.Single(tender.dsTenSoR.Tables("Contractors").Select("ContName='Acme Roads'"))("ContID")
        Dim rate As Func(Of Double, Double) = Function(c) CDbl(tender.Decrypt(tender.dsTenSoR.Tables("Rates").Select("Version=5 AND ContID=" & id & " AND Coding=" & c)(0)("Rate")))
        Assert.Equal({12.5, 1234.5, -999.0}, {rate(2010100), rate(2010200), rate(2010300)})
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
        frmMain.t.dsTenSoR.Tables("Contractors").Rows.Add(Nothing, "Bravo Civils")
        frmMain.t.Update()
        Dim sFile As String = RatesWorkbook(Path.Combine(root, "Bravo.xls"), "Bravo Civils", New Object()() {
            New Object() {"Code", "Description", "Unit", "Rate"}, New Object() {2010100.0, "Excavation", "m3", 9.75}})
        Using f As frmRatesChange = OpenRatesChange()
            Using New ModalAnswers(ModalAnswers.Choose(sFile))
                f.btnImportSpread.PerformClick()
            End Using
            f.btnDoImport.PerformClick()
            Assert.Contains("Finished importing rates for 2006/2007 for Bravo Civils", f.txtSS.Text)
        End Using
        Assert.Equal(9.75, CDbl(frmMain.t.Decrypt(frmMain.t.dsTenSoR.Tables("Rates").Select("Version=5 AND Coding=2010100")(0)("Rate"))))
    End Sub

    Private Shared Function OpenSoR(ByVal main As frmMain) As frmSoR
        main.GetType.GetMethod("mnusSoR_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(main, New Object() {Nothing, EventArgs.Empty})
        Dim f As frmSoR = main.MdiChildren.OfType(Of frmSoR).Single()
        f.txtPassword.Text = "letmein"
        Click(f, "btnPassword_Click")
        Return f
    End Function

    ''' <summary>Tools > SoR > Produce Spreadsheet: the chosen version's schedule is written to a new workbook with a blank Rate column.</summary>
    <Fact>
    Public Sub ScheduleSpreadsheetIsProduced()
        OnOwnThread(AddressOf ScheduleSpreadsheetIsProducedOnItsThread)
    End Sub

    Private Sub ScheduleSpreadsheetIsProducedOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Dim t As Global.TenSoR.TenSoR = frmMain.t
        t.dsTenSoR.Tables("TheBigTable").Rows.Add(2000000.0, "Series 20", Nothing, Nothing, "Series 20", "S", Nothing, False, "þ5", Now, 0)
        t.dsTenSoR.Tables("TheBigTable").Rows.Add(2010100.0, "Excavation", "m3", Nothing, "Dig", "", Nothing, False, "þ5", Now, 2000000)
        t.Update()
        Using main As frmMain = NewMain()
            Dim f As frmSoR = OpenSoR(main)
            f.cboVersions.SelectedItem = "2006/2007"
            Using New ModalAnswers(ModalAnswers.Press("Yes"), ModalAnswers.Press("No"))
                Click(f, "mnusProduceSpreadsheet_Click")
            End Using
        End Using
        Dim sFile As String = Directory.GetFiles(Path.Combine(root, "Jobs", "JobSS"), "SoRon*.xls").Single()
        Using fs As New FileStream(sFile, FileMode.Open)
            Dim sh = New HSSFWorkbook(fs).GetSheet("Schedule")
            Assert.Equal({"Code", "Description", "English", "Unit", "Rate", "Heads"}, Enumerable.Range(0, 6).Select(Function(i) sh.GetRow(0).GetCell(i).StringCellValue).ToArray)
            Assert.Equal(2, sh.LastRowNum)
            Assert.Equal({"2010100", "Excavation", "Dig", "m3", ""}, {sh.GetRow(2).GetCell(0).ToString, sh.GetRow(2).GetCell(1).ToString, sh.GetRow(2).GetCell(2).ToString, sh.GetRow(2).GetCell(3).ToString, sh.GetRow(2).GetCell(4).ToString})
            Assert.Equal("-", sh.GetRow(1).GetCell(3).ToString)
        End Using
    End Sub

End Class
