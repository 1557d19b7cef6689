Imports System.IO
Imports System.Reflection
Imports TenSoR

''' <summary>Pricing jobs for three contractors through the job window, figures worked by hand.</summary>
Public Class CalcTests

    Friend Shared Sub AddItem(ByVal t As Global.TenSoR.TenSoR, ByVal pVersion As Integer, ByVal pCode As Double, ByVal pHeads As String, ByVal pDescr As String, ByVal pParent As Double,
                               Optional ByVal pMethod As String = "", Optional ByVal pMarkUp As Object = Nothing, Optional ByVal pMarkedUpBy As String = "", Optional ByVal pApplyTo As String = "")
        t.dsTenSoR.Tables("TheBigTable").Rows.Add(pCode, pDescr, "nr", Nothing, pDescr, pHeads, Nothing, False, "þ" & pVersion, Now, pParent, Nothing, Nothing,
                                                  pMarkUp, pMarkedUpBy, pMethod, pApplyTo)
    End Sub

    ''' <summary>Contractors with their rates (NaN: no rate) for the codes at a version; their IDs by name.</summary>
    Friend Shared Function AddContractors(ByVal t As Global.TenSoR.TenSoR, ByVal pVersion As Integer, ByVal codes() As Double, ByVal rates As Dictionary(Of String, Double())) As Dictionary(Of String, Integer)
        Dim ids As New Dictionary(Of String, Integer)
        For Each kv In rates
            Dim drC As DataRow = t.dsTenSoR.Tables("Contractors").NewRow
            drC("ContName") = kv.Key
            drC("Rankings") = If(kv.Key = "Alpha", "#15þ2", If(kv.Key = "Bravo", "#15þ1", DBNull.Value))
            t.dsTenSoR.Tables("Contractors").Rows.Add(drC)
            ids(kv.Key) = CInt(drC("ContID"))
            For i As Integer = 0 To codes.Length - 1
                If Not Double.IsNaN(kv.Value(i)) Then t.dsTenSoR.Tables("Rates").Rows.Add(codes(i), drC("ContID"), pVersion, t.Encrypt(kv.Value(i)), Now)
            Next
        Next
        t.Update()
        Return ids
    End Function

    Friend Shared Function Invoke(ByVal f As frmJobs, ByVal pName As String, ParamArray pArgs() As Object) As Object
        Return GetType(frmJobs).GetMethod(pName, BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Public).Invoke(f, pArgs)
    End Function

    ''' <summary>Opens a new job in its window with a site "High Street" (and its markup subsite) and a subsite "North"; the two subsite IDs.</summary>
    Friend Shared Function OpenJobWithSite(ByVal f As frmJobs, ByVal main As frmMain, ByVal root As String) As String()
        Assert.True(frmMain.t.CreateAccessDatabase(Path.Combine(root, "Jobs") & "\", "CALC.mdb"))
        f.MdiParent = main
        f.MenuItem1_Click(Nothing, EventArgs.Empty)
        f.dgJobSheet.Handle.ToInt64()
        Dim job As Global.TenSoR.TenSoR = f.myTenSorJobs
        Invoke(f, "CreateSite", "High Street")
        Dim siteID As String = CStr(job.dsTenSoR.Tables("Sites").Select("SiteName='High Street'")(0)("SiteID"))
        Invoke(f, "CreateSubSite", "North", siteID)
        Return {CStr(job.dsTenSoR.Tables("SubSites").Select("SSiteName='North'")(0)("SSiteID")),
                CStr(job.dsTenSoR.Tables("SubSites").Select("SSiteName='" & job.sNameOfMarkupSSite & "' AND SiteID='" & siteID & "'")(0)("SSiteID"))}
    End Function

    ''' <summary>Adds each code to its subsite as the SoR tree's Add Rate does, sets its quantity, and prices the whole job.</summary>
    Friend Shared Function PriceJob(ByVal f As frmJobs, ByVal lines As Dictionary(Of Double, Object())) As DataTable
        For Each kv In lines
            Invoke(f, "AddCodeToJobsheet", f.FindSelNode(f.TreeView1.Nodes(0), kv.Key), kv.Value(0))
        Next
        For Each dr As DataRow In f.myTenSorJobs.dsTenSoR.Tables("JobSheet").Rows
            If lines.ContainsKey(CDbl(dr("Code"))) Then dr("Quantity") = lines(CDbl(dr("Code")))(1)
        Next
        f.dv.RowFilter = String.Empty
        f.RateSumRoutine(-999)
        Return f.myTenSorJobs.dsTenSoR.Tables("JobResults")
    End Function

    <Fact>
    Public Sub Version15JobIsPricedMarkedUpAndRanked()
        OnOwnThread(AddressOf Version15JobIsPricedMarkedUpAndRankedOnItsThread)
    End Sub

    Private Sub Version15JobIsPricedMarkedUpAndRankedOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Dim t As Global.TenSoR.TenSoR = frmMain.t
        t.dsTenSoR.Tables("VersDates").Rows.Add(15, "2026/2027", New Date(2026, 9, 1))
        AddItem(t, 15, 1000000, "S", "Series 1", 0)
        AddItem(t, 15, 1000100, "", "Kerb", 1000000, "A", Nothing, "2|3|1>")
        AddItem(t, 15, 1000200, "", "Paving", 1000000, "A", Nothing, "1>2|")
        AddItem(t, 15, 1000300, "", "Lump sum", 1000000, "B")
        AddItem(t, 15, 1000400, "", "Overheads", 1000000, "E", 2, "", "U")
        AddItem(t, 15, 1000500, "", "Site markup", 1000000, "D", 1, "", "S")
        AddItem(t, 15, 3100000, "S", "Series 31", 0)
        AddItem(t, 15, 3140127, "", "Job markup range 0 - 1000", 3100000, "E", 3, "", "J")
        AddItem(t, 15, 3140128, "", "Job markup range 1000 - 100000", 3100000, "E", 3, "", "J")
        Dim ids = AddContractors(t, 15, {1000100, 1000200, 1000300, 1000400, 1000500, 3140127, 3140128}, New Dictionary(Of String, Double()) From {
            {"Alpha", {10, 20, 1, 10, 500, 5, 2}}, {"Bravo", {12, -214747.77, 1, 5, 1000, 5, 2}}, {"Charlie", {8, Double.NaN, 1, 0, 0, 0, 0}}})
        Using main As New frmMain, f As New frmJobs
            Dim ss() As String = OpenJobWithSite(f, main, root)
            Assert.Equal(15, f.myTenSorJobs.iCurrJobVersion)
            Invoke(f, "CreateSite", f.myTenSorJobs.sNameOfJobLevelMarkupSSite)
            Assert.Equal(2, f.myTenSorJobs.dsTenSoR.Tables("JobSheet").Select("Code IN (3140127, 3140128)").Length)
            Dim results As DataTable = PriceJob(f, New Dictionary(Of Double, Object()) From {
                {1000100, {ss(0), 10}}, {1000200, {ss(0), 5}}, {1000300, {ss(0), 300}}, {1000400, {ss(0), 0}}, {1000500, {ss(1), 1}}})
            Dim r As Func(Of String, DataRow) = Function(n) results.Select("ContID=" & ids(n))(0)
            ' Alpha: kerb 100 + 10% overheads 10 + 5% job range (the value before ranges, 520, is in 0-1000,
            ' not 1000-100000) 5 + site markup 500/10000 of 100 = 5, stopping there; paving 100 + site markup 5,
            ' which stops before the overheads; the lump sum 300.
            Assert.Equal(525D, CDec(r("Alpha")("Price")))
            Assert.Equal(25D, CDec(r("Alpha")("Markup")))
            Assert.Equal(520D, CDec(r("Alpha")("ValueBeforeRangeMarkup")))
            ' Bravo: kerb 120 + 6 + 6 + 12; paving doesn't-do; the lump sum 300.
            Assert.Equal({444D, 24D}, {CDec(r("Bravo")("Price")), CDec(r("Bravo")("Markup"))})
            Assert.Equal({1, 0}, {CInt(r("Bravo")("cntDoesntDo")), CInt(r("Bravo")("cntDisQual"))})
            ' Charlie: kerb 80 and the lump sum 300; no paving rate disqualifies.
            Assert.Equal(380D, CDec(r("Charlie")("Price")))
            Assert.Equal({0, 1}, {CInt(r("Charlie")("cntDoesntDo")), CInt(r("Charlie")("cntDisQual"))})
            ' From version 15 the rank for the version comes first: Bravo 1, Alpha 2, Charlie none.
            f.CalcBestContrs()
            Assert.Equal({ids("Bravo"), ids("Alpha"), ids("Charlie")}, {f.iBestContrs(0), f.iBestContrs(1), f.iBestContrs(2)})
        End Using
    End Sub

    ''' <summary>Below version 13: a Series 31 site markup of rate x qty / 10000 on the site's other lines, lump sums by quantity, DD -1 and DQ -999 before version 6.</summary>
    <Fact>
    Public Sub Series31JobIsPricedAndRankedByCoverageThenPrice()
        OnOwnThread(AddressOf Series31JobIsPricedAndRankedByCoverageThenPriceOnItsThread)
    End Sub

    Private Sub Series31JobIsPricedAndRankedByCoverageThenPriceOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Dim t As Global.TenSoR.TenSoR = frmMain.t
        AddItem(t, 5, 2000000, "S", "Series 20", 0)
        AddItem(t, 5, 2010100, "", "Excavation", 2000000)
        AddItem(t, 5, 2700000, "S", "Series 27", 0)
        AddItem(t, 5, 2710123, "", "Preliminaries", 2700000)
        AddItem(t, 5, 3100000, "S", "Series 31", 0)
        AddItem(t, 5, 3110123, "", "Site overheads", 3100000)
        Dim ids = AddContractors(t, 5, {2010100, 2710123, 3110123},
            New Dictionary(Of String, Double()) From {{"Alpha", {10, 1, 100}}, {"Bravo", {-1, 1, 200}}, {"Charlie", {Double.NaN, 1, 0}}})
        Using main As New frmMain, f As New frmJobs
            Dim ss() As String = OpenJobWithSite(f, main, root)
            Dim results As DataTable = PriceJob(f, New Dictionary(Of Double, Object()) From {{2010100, {ss(0), 10}}, {2710123, {ss(0), 250}}, {3110123, {ss(1), 1}}})
            Dim r As Func(Of String, DataRow) = Function(n) results.Select("ContID=" & ids(n))(0)
            ' Alpha: excavation 100, preliminaries 250 as a lump sum, overheads 100 x 1 / 10000 of the excavation only.
            Assert.Equal({351D, 1D}, {CDec(r("Alpha")("Price")), CDec(r("Alpha")("Markup"))})
            Assert.Equal({250D, 1, 0}, {CDec(r("Bravo")("Price")), CInt(r("Bravo")("cntDoesntDo")), CInt(r("Bravo")("cntDisQual"))})
            Assert.Equal({250D, 0, 1}, {CDec(r("Charlie")("Price")), CInt(r("Charlie")("cntDoesntDo")), CInt(r("Charlie")("cntDisQual"))})
            ' Disqualifications first, then doesn't-do, then price: the dearer Alpha covers every line.
            f.CalcBestContrs()
            Assert.Equal({ids("Alpha"), ids("Bravo"), ids("Charlie")}, {f.iBestContrs(0), f.iBestContrs(1), f.iBestContrs(2)})
        End Using
    End Sub

End Class
