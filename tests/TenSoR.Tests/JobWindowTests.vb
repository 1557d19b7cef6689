Imports System.IO
Imports TenSoR

''' <summary>The jobs of the job window and the valuations window, driven through their own handlers.</summary>
Public Class JobWindowTests

    ''' <summary>A priced Series 31 job (version 5) in its window: Alpha covers every line, Bravo doesn't do one; the subsite IDs. A percentage line (2710129) can come too, with no base line (2710126) in its subsite.</summary>
    Private Shared Function PricedJob(ByVal root As String, ByVal main As frmMain, ByVal f As frmJobs, Optional ByVal withCharlie As Boolean = False, Optional ByVal withPercentage As Boolean = False) As String()
        Dim t As Global.TenSoR.TenSoR = frmMain.t
        CalcTests.AddItem(t, 5, 2000000, "S", "Series 20", 0)
        CalcTests.AddItem(t, 5, 2010100, "", "Excavation", 2000000)
        CalcTests.AddItem(t, 5, 2010200, "", "Backfill", 2000000)
        If withPercentage Then
            CalcTests.AddItem(t, 5, 2700000, "S", "Series 27", 0)
            CalcTests.AddItem(t, 5, 2710129, "", "Percentage", 2700000)
        End If
        Dim rates As New Dictionary(Of String, Double()) From {{"Alpha", {10, 4, 5}}, {"Bravo", {8, -1, 5}}}
        If withCharlie Then rates.Add("Charlie", {9, 3})
        CalcTests.AddContractors(t, 5, If(withPercentage, {2010100.0, 2010200, 2710129}, {2010100.0, 2010200}), rates)
        Dim ss() As String = CalcTests.OpenJobWithSite(f, main, root)
        Dim lines As New Dictionary(Of Double, Object()) From {{2010100, {ss(0), 10}}, {2010200, {ss(0), 5}}}
        If withPercentage Then lines.Add(2710129, {ss(0), 1})
        CalcTests.PriceJob(f, lines)
        Return ss
    End Function

    ''' <summary>Tools > Compare.. > Award Job for Alpha, with a comment: the job's valuations window.</summary>
    Private Shared Function AwardedToAlpha(ByVal main As frmMain, ByVal f As frmJobs) As frmValuations
        Dim answers As New ModalAnswers(Sub(d)
                                            Dim cmp As frmCompareRates = CType(d, frmCompareRates)
                                            Dim dv As DataView = CType(cmp.dgJobResults.DataSource, DataView)
                                            cmp.dgJobResults.CurrentRowIndex = Enumerable.Range(0, dv.Count).First(Function(i) CStr(dv(i)("ContName")) = "Alpha")
                                            ModalAnswers.Press("Award Job")(d)
                                        End Sub, ModalAnswers.Press("Yes"), ModalAnswers.Type("Kerbs laid"))
        Using answers
            f.mnusCompareRates_Click(Nothing, EventArgs.Empty)
        End Using
        Return main.MdiChildren.OfType(Of frmValuations).Single()
    End Function

    ''' <summary>Compare > Award Job starts the first valuation for the chosen contractor; a valuation is recorded under number 1, and the job opens again in its valuations window, where a job specific rate is added and the Ranked Summary prints.</summary>
    <Fact>
    Public Sub JobIsAwardedAndAValuationRecorded()
        OnOwnThread(AddressOf AwardAndValue)
    End Sub

    Private Sub AwardAndValue()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Using main As frmMain = ShownMainWithJob(root, Nothing)
            Dim f As New frmJobs
            Dim ss() As String = PricedJob(root, main, f)
            Dim v As frmValuations = AwardedToAlpha(main, f)
            Dim alpha As Integer = CInt(frmMain.t.dsTenSoR.Tables("Contractors").Select("ContName='Alpha'")(0)("ContID"))
            Assert.Equal(alpha, CInt(frmMain.tAud.dsTenSoR.Tables("Jobs").Select("JobFileName='CALC.mdb'")(0)("ContID")))
            Dim line As DataRow = v.myTenSorJobs.dsTenSoR.Tables("JobSheet").Select("Code=2010100")(0)
            line("Valuation") = 4
            ' The valuation's sums price the quantity valued: 4 at Alpha's 10.
            Assert.Equal(40D, v.myTenSorJobs.AddUpJobCalc(v.myTenSorJobs.CalcJob(alpha, String.Empty)))
            v.mnusSaveJob_Click(Nothing, EventArgs.Empty)
            Dim job As Global.TenSoR.TenSoR = SavedJob(root, "CALC.mdb")
            Assert.True(CBool(job.dsTenSoR.Tables("JobDetails").Rows(0)("Awarded")))
            Assert.Equal(alpha, CInt(job.dsTenSoR.Tables("JobDetails").Rows(0)("AwardedTo")))
            Assert.Equal(1, CInt(job.dsTenSoR.Tables("ValDetail").Rows(0)("ValuationNo")))
            Assert.Equal(4.0, CDbl(Assert.Single(job.dsTenSoR.Tables("Valuations").Select("ValuationNo=1 AND Item='" & CStr(line("Item")) & "'"))("Qty")))
            ' Opened again as the last job, the awarded job comes back in its valuations window with the valuation recorded.
            v.Close()
            Call New AppSettings(AppSettings.Config.PrivateFile).SaveSetting(TenSoRPrefs.LastFileName, "CALC.mdb")
            Using New ModalAnswers()
                main.GetType.GetMethod("OpenJob", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(main, Nothing)
            End Using
            Dim reopened As frmValuations = main.MdiChildren.OfType(Of frmValuations).Single()
            Assert.Equal(4.0, CDbl(reopened.myTenSorJobs.dsTenSoR.Tables("JobSheet").Select("Code=2010100")(0)("Valuation")))
            ' A job specific rate added there joins the job sheet.
            AddJobSpecificRate(reopened)
            CalcTests.Invoke(reopened, "AddCodeToJobsheet", reopened.CurrNode, ss(0))
            Assert.Single(reopened.myTenSorJobs.dsTenSoR.Tables("JobSheet").Select("Code=2000000.001 AND SSiteID='" & ss(0) & "'"))
            ' Its Reports > Ranked Summary is previewed and printed.
            Dim before As Date = Now
            Using New ModalAnswers(PrintAndClose(Sub(doc)
                                                 End Sub), ModalAnswers.Press("OK"))
                reopened.mnusRankedSummary_Click(reopened.mnusRankedSummary, EventArgs.Empty)
            End Using
            Assert.True(InkOnFirstPage(before, 85, 94, 10, 3))
        End Using
    End Sub

    ''' <summary>Reports > Tender By Rate in the valuations window of a version 15 job awarded to Alpha: Alpha's tender, the site mark-up priced on it; BoQ Only without values.</summary>
    <Fact>
    Public Sub AwardedTenderIsReportedFromTheValuationsWindow()
        OnOwnThread(AddressOf AwardedTenderIsReportedFromTheValuationsWindowOnItsThread)
    End Sub

    Private Sub AwardedTenderIsReportedFromTheValuationsWindowOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Dim reports As New List(Of TenSoRTenderByRateReport)
        Using main As frmMain = ShownMainWithJob(root, Nothing)
            Dim f As New frmJobs
            MarkedUpJob(root, main, f)
            Dim v As frmValuations = AwardedToAlpha(main, f)
            Dim seen As Action(Of Form) = Sub(d)
                                              reports.Add(CType(CType(d, PrintPreviewDialog).Document, TenSoRTenderByRateReport))
                                              d.Close()
                                          End Sub
            Using New ModalAnswers(seen, seen)
                v.mnusRptTenderByRate_Click(v.mnusRptTenderByRate, EventArgs.Empty)
                v.mnusRptTenderByRate_Click(v.mnusRptTenderByRateNoValues.CloneMenu, EventArgs.Empty)
            End Using
        End Using
        Assert.Equal("Alpha", reports(0).ContName.Text)
        Assert.False(reports(0).IsNoValues)
        ' The site mark-up, 500/10000 of the kerb's 100.
        Assert.Equal(5.0, CDbl(reports(0).DataTable.Select("Code=1000500")(0)("Calc")))
        Assert.True(reports(1).IsNoValues)
    End Sub

    ''' <summary>An empty job in its window, inside a main window.</summary>
    Private Shared Function EmptyJob(ByVal root As String, ByVal main As frmMain) As frmJobs
        Dim f As New frmJobs
        Assert.True(frmMain.t.CreateAccessDatabase(Path.Combine(root, "Jobs") & "\", "SITES.mdb"))
        f.MdiParent = main
        f.MenuItem1_Click(Nothing, EventArgs.Empty)
        Return f
    End Function

    Private Shared Function Node(ByVal f As frmJobs, ByVal pText As String) As TreeNode
        Return f.FindSelNode(f.tvSites.Nodes(0), pText, If(f.myTenSorJobs.dsTenSoR.Tables("Sites").Select("SiteName='" & pText & "'").Length > 0, 1, 2))
    End Function

    ''' <summary>Sites > New Site and New SubSite: the site comes with its markup subsite; a blank name adds nothing.</summary>
    <Fact>
    Public Sub SiteAndSubSiteAreAdded()
        OnOwnThread(AddressOf SiteAndSubSiteAreAddedOnItsThread)
    End Sub

    Private Sub SiteAndSubSiteAreAddedOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Using main As frmMain = NewMain()
            Dim f As frmJobs = EmptyJob(root, main)
            Using New ModalAnswers(ModalAnswers.Type("Station Road"))
                f.mnusNewSite_Click(Nothing, EventArgs.Empty)
            End Using
            Dim site As DataRow = Assert.Single(f.myTenSorJobs.dsTenSoR.Tables("Sites").Select())
            Assert.Equal({"Rate31"}, f.myTenSorJobs.dsTenSoR.Tables("SubSites").Select().Select(Function(r) CStr(r("SSiteName"))).ToArray)
            f.tvSites.SelectedNode = Node(f, "Station Road")
            Using New ModalAnswers(ModalAnswers.Type("Footway"))
                f.mnusNewSubSite_Click(Nothing, EventArgs.Empty)
            End Using
            Assert.Equal(site("SiteID"), Assert.Single(f.myTenSorJobs.dsTenSoR.Tables("SubSites").Select("SSiteName='Footway'"))("SiteID"))
            Using New ModalAnswers(ModalAnswers.Type(""))
                f.mnusNewSite_Click(Nothing, EventArgs.Empty)
            End Using
            Assert.Single(f.myTenSorJobs.dsTenSoR.Tables("Sites").Select())
        End Using
    End Sub

    ''' <summary>Sites > Rename: the new name is kept and names the site's lines on the job sheet; a name another site has is refused.</summary>
    <Fact>
    Public Sub SiteIsRenamed()
        OnOwnThread(AddressOf SiteIsRenamedOnItsThread)
    End Sub

    Private Sub SiteIsRenamedOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Using main As frmMain = NewMain()
            Dim f As New frmJobs
            PricedJob(root, main, f)
            CalcTests.Invoke(f, "CreateSite", "Mill Lane")
            f.tvSites.SelectedNode = Node(f, "High Street")
            Using New ModalAnswers(ModalAnswers.Type("Quay"))
                f.mnusRenameSite_Click(Nothing, EventArgs.Empty)
            End Using
            ' The job sheet names the site's lines by its new name.
            Assert.Contains("Quay/North", f.myTenSorJobs.dsTenSoR.Tables("JobSheet").Select().Select(Function(r) r("SiteName").ToString))
            f.tvSites.SelectedNode = Node(f, "Quay")
            Using New ModalAnswers(ModalAnswers.Type("Mill Lane"), ModalAnswers.Press("OK"))
                f.mnusRenameSite_Click(Nothing, EventArgs.Empty)
            End Using
            Assert.Equal({"Mill Lane", "Quay"}, f.myTenSorJobs.dsTenSoR.Tables("Sites").Select("", "SiteName").Select(Function(r) CStr(r("SiteName"))).ToArray)
        End Using
    End Sub

    ''' <summary>Sites > Delete: a subsite goes with its lines after the confirmation.</summary>
    <Fact>
    Public Sub SubSiteIsDeletedWithItsLines()
        OnOwnThread(AddressOf SubSiteIsDeletedWithItsLinesOnItsThread)
    End Sub

    Private Sub SubSiteIsDeletedWithItsLinesOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Using main As frmMain = NewMain()
            Dim f As New frmJobs
            Dim ss() As String = PricedJob(root, main, f)
            f.tvSites.SelectedNode = Node(f, "North")
            Using New ModalAnswers(ModalAnswers.Press("Yes"))
                f.mnusDeleteSite_Click(Nothing, EventArgs.Empty)
            End Using
            Assert.Empty(f.myTenSorJobs.dsTenSoR.Tables("SubSites").Select("SSiteID='" & ss(0) & "'"))
            Assert.Empty(f.myTenSorJobs.dsTenSoR.Tables("JobSheet").Select("SSiteID='" & ss(0) & "'"))
            Assert.Single(f.myTenSorJobs.dsTenSoR.Tables("Sites").Select())
        End Using
    End Sub

    ''' <summary>Ctrl+S in the main window saves the job after a change, though the job's Save was still greyed when Mono first merged the menus.</summary>
    <Fact>
    Public Sub CtrlSSavesTheChangedJob()
        OnOwnThread(AddressOf CtrlSSavesTheChangedJobOnItsThread)
    End Sub

    Private Sub CtrlSSavesTheChangedJobOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Using main As frmMain = ShownMainWithJob(root, "KEYS0001.mdb")
            Dim f As frmJobs = Assert.IsType(Of frmJobs)(main.ActiveMdiChild)
            CalcTests.Invoke(f, "CreateSite", "Mill Lane")
            Dim args() As Object = {Message.Create(main.Handle, &H100, New IntPtr(Keys.S), IntPtr.Zero), Keys.Control Or Keys.S}
            Assert.True(CBool(GetType(frmMain).GetMethod("ProcessCmdKey", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(main, args)))
        End Using
        Dim job As Global.TenSoR.TenSoR = SavedJob(root, "KEYS0001.mdb")
        Assert.Single(job.dsTenSoR.Tables("Sites").Select("SiteName='Mill Lane'"))
    End Sub

    ''' <summary>Whether the first page of the PDF printed since pSince has ink in the given part of the page (in hundredths of its width and height).</summary>
    Private Shared Function InkOnFirstPage(ByVal pSince As Date, ByVal pLeft As Integer, ByVal pTop As Integer, ByVal pWidth As Integer, ByVal pHeight As Integer) As Boolean
        Dim pdfs As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "PDF")
        Dim limit As Date = Now.AddSeconds(30)
        Do Until Directory.Exists(pdfs) AndAlso Directory.GetFiles(pdfs, "*.pdf").Any(Function(p) File.GetLastWriteTime(p) > pSince AndAlso File.ReadAllText(p).TrimEnd.EndsWith("%%EOF")) OrElse Now > limit
            Threading.Thread.Sleep(200)
        Loop
        Dim pdf As String = Directory.GetFiles(pdfs, "*.pdf").Single(Function(p) File.GetLastWriteTime(p) > pSince)
        ' The page as a grey picture (PGM).
        Dim pgm As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))
        Process.Start("pdftoppm", "-r 20 -gray -f 1 -l 1 -singlefile """ & pdf & """ """ & pgm & """").WaitForExit()
        Dim bytes() As Byte = File.ReadAllBytes(pgm & ".pgm")
        Dim head() As String = Text.Encoding.ASCII.GetString(bytes, 0, 20).Split({ControlChars.Lf, " "c}, 5)
        Dim w As Integer = CInt(head(1)), h As Integer = CInt(head(2)), start As Integer = bytes.Length - w * h
        Return Enumerable.Range(h * pTop \ 100, h * pHeight \ 100).Any(Function(y) Enumerable.Range(w * pLeft \ 100, w * pWidth \ 100).Any(Function(x) bytes(start + y * w + x) < 200))
    End Function

    ''' <summary>Once the preview has drawn the report (handed to pSeen), presses the preview's Print button and closes the preview.</summary>
    Private Shared Function PrintAndClose(ByVal pSeen As Action(Of TensPrintDoc)) As Action(Of Form)
        Return Sub(d)
                   Dim doc As TensPrintDoc = CType(CType(d, PrintPreviewDialog).Document, TensPrintDoc)
                   pSeen(doc)
                   Do Until doc.BeenHereOnce
                       Application.DoEvents()
                   Loop
                   Dim bar As ToolBar = d.Controls.OfType(Of ToolBar).First()
                   Dim print As ToolBarButton = bar.Buttons.Cast(Of ToolBarButton).First(Function(b) Equals(b.Tag, 0))
                   GetType(ToolBar).GetMethod("OnButtonClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(bar, {New ToolBarButtonClickEventArgs(print)})
                   d.Close()
               End Sub
    End Function

    ''' <summary>Reports > Tender By Rate, answering No and choosing Bravo: the report, with a percentage line whose base is missing, is priced at Bravo's rates, previewed, and printed to the PDF printer.</summary>
    <Fact>
    Public Sub TenderByRateReportIsPrintedForTheChosenContractor()
        OnOwnThread(AddressOf TenderByRateReportIsPrintedForTheChosenContractorOnItsThread)
    End Sub

    Private Sub TenderByRateReportIsPrintedForTheChosenContractorOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Dim before As Date = Now
        Dim report As TenSoRTenderByRateReport = Nothing
        Using main As frmMain = ShownMainWithJob(root, Nothing)
            Dim f As New frmJobs
            PricedJob(root, main, f, withPercentage:=True)
            Dim answers As New ModalAnswers(ModalAnswers.Press("No"), Sub(d)
                                                                         CType(d, frmChooseContr).cboContr.SelectedIndex = CType(d, frmChooseContr).cboContr.FindStringExact("Bravo")
                                                                         Click(d, "cboContr_SelectionChangeCommitted")
                                                                         ModalAnswers.Press("OK")(d)
                                                                     End Sub, PrintAndClose(Sub(doc) report = CType(doc, TenSoRTenderByRateReport)), ModalAnswers.Press("OK"))
            Using answers
                f.mnusRptTenderByRate_Click(f.mnusRptTenderByRate, EventArgs.Empty)
            End Using
            Assert.StartsWith("The Contractor that is to be used for this report is Alpha.", answers.Seen(0))
        End Using
        Assert.Equal("Bravo", report.ContName.Text)
        Dim line As DataRow = report.DataTable.Select("Code=2010100")(0)
        Assert.Equal({10.0, 8.0, 80.0}, {CDbl(line("Quantity")), CDbl(line("Rate")), CDbl(line("Value"))})
        ' The page number prints at the right of the footer.
        Assert.True(InkOnFirstPage(before, 85, 94, 10, 3))
    End Sub

    ''' <summary>Reports > Tender By Rate on a version 15 job with a site mark-up in each of two sites, one named with an apostrophe: the report prints, and each site's mark-up reaches the job total.</summary>
    <Fact>
    Public Sub Version15TenderByRateReportTotalsEachSitesMarkUp()
        OnOwnThread(AddressOf Version15TenderByRateReportTotalsEachSitesMarkUpOnItsThread)
    End Sub

    Private Sub Version15TenderByRateReportTotalsEachSitesMarkUpOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Dim report As TenSoRTenderByRateReport = Nothing
        Using main As frmMain = ShownMainWithJob(root, Nothing)
            Dim f As New frmJobs
            MarkedUpJob(root, main, f)
            Dim job As Global.TenSoR.TenSoR = f.myTenSorJobs
            CalcTests.Invoke(f, "CreateSite", "St John's Road")
            Dim siteID As String = CStr(job.dsTenSoR.Tables("Sites").Select("SiteName='St John''s Road'")(0)("SiteID"))
            CalcTests.Invoke(f, "CreateSubSite", "South", siteID)
            Dim south As String = CStr(job.dsTenSoR.Tables("SubSites").Select("SSiteName='South'")(0)("SSiteID"))
            Dim markup As String = CStr(job.dsTenSoR.Tables("SubSites").Select("SSiteName='" & job.sNameOfMarkupSSite & "' AND SiteID='" & siteID & "'")(0)("SSiteID"))
            CalcTests.PriceJob(f, New Dictionary(Of Double, Object()) From {{1000100, {south, 10}}, {1000500, {markup, 1}}})
            Using New ModalAnswers(ModalAnswers.Press("Yes"), PrintAndClose(Sub(doc) report = CType(doc, TenSoRTenderByRateReport)), ModalAnswers.Press("OK"))
                f.mnusRptTenderByRate_Click(f.mnusRptTenderByRate, EventArgs.Empty)
            End Using
        End Using
        ' For Bravo, ranked first: kerb 10 x 12 in each site, 240; each site's mark-up 1000/10000 of its kerb, 12 and 12.
        Assert.Equal(264.0, CDbl(GetType(TenSoRTenderByRateReport).GetField("mJobSum", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(report)))
    End Sub

    ''' <summary>Reports > Ranked Summary: the contractors in rank order with their prices and missing rates, previewed and printed to the PDF printer.</summary>
    <Fact>
    Public Sub RankedSummaryIsPrinted()
        OnOwnThread(AddressOf RankedSummaryIsPrintedOnItsThread)
    End Sub

    Private Sub RankedSummaryIsPrintedOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Dim before As Date = Now
        Dim report As TenSoRRankedSummaryReport = Nothing
        Using main As frmMain = ShownMainWithJob(root, Nothing)
            Dim f As New frmJobs
            PricedJob(root, main, f)
            Using New ModalAnswers(PrintAndClose(Sub(doc) report = CType(doc, TenSoRRankedSummaryReport)), ModalAnswers.Press("OK"))
                f.mnusRankedSummary_Click(f.mnusRankedSummary, EventArgs.Empty)
            End Using
        End Using
        Assert.Equal({"Alpha", "Bravo"}, report.DataTable.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("ContName"))).ToArray)
        Assert.Equal({120.0, 80.0}, report.DataTable.Rows.Cast(Of DataRow).Select(Function(r) CDbl(r("Price"))).ToArray)
        Assert.Equal({0, 1}, report.DataTable.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("cntDoesntDo"))).ToArray)
        ' The page number prints at the right of the footer.
        Assert.True(InkOnFirstPage(before, 85, 94, 10, 3))
    End Sub

    ''' <summary>Rates > Add Job Specific Rates under Series 20, named in its dialog; the new code is 2000000.001.</summary>
    Private Shared Sub AddJobSpecificRate(ByVal f As frmJobs)
        f.TreeView1.SelectedNode = f.FindSelNode(f.TreeView1.Nodes(0), 2000000)
        Using New ModalAnswers(Sub(d)
                                   CType(d, frmSetJSRItem).txtDescription.Text = "Traffic management"
                                   CType(d, frmSetJSRItem).txtUnit.Text = "item"
                                   ModalAnswers.Press("OK")(d)
                               End Sub)
            f.mnusAddJobRate_Click(Nothing, EventArgs.Empty)
        End Using
        ' Rates > Show the Job Specific Rates selects it.
        f.mnusShowJSRs_Click(Nothing, EventArgs.Empty)
        Assert.Equal(2000000.001, CDbl(f.CurrNode.Tag))
    End Sub

    ''' <summary>A job specific rate is added, shown, and priced for each contractor, OK waiting for three rates on a job under 75,000 (a rate of 1,234.5 keeps its thousands); its schedule rate is their mean.</summary>
    <Fact>
    Public Sub JobSpecificRateIsAddedAndPriced()
        OnOwnThread(AddressOf JobSpecificRateIsAddedAndPricedOnItsThread)
    End Sub

    Private Sub JobSpecificRateIsAddedAndPricedOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Using main As frmMain = NewMain()
            Dim f As New frmJobs
            PricedJob(root, main, f, True)
            AddJobSpecificRate(f)
            Dim t As Global.TenSoR.TenSoR = f.myTenSorJobs
            Assert.Equal("Traffic management", t.dsTenSoR.Tables("TheBigTable").Select("Coding=2000000.001")(0)("Description"))
            Dim okWithTwo As Boolean = True
            Using New ModalAnswers(Sub(d)
                                       ' Charlie (all rates, cheapest) is listed first, then Alpha, then Bravo.
                                       d.Controls.Find("txtContRate0", True)(0).Text = "1,234.5"
                                       d.Controls.Find("txtContRate1", True)(0).Text = "1500"
                                       ' A job under 75,000 needs three rates set.
                                       okWithTwo = d.Controls.Find("btnOK", True)(0).Enabled
                                       d.Controls.Find("txtContRate2", True)(0).Text = "1200"
                                       ModalAnswers.Press("OK")(d)
                                   End Sub)
                f.mnusPriceJobRate_Click(Nothing, EventArgs.Empty)
            End Using
            Assert.False(okWithTwo)
            Dim rate As Func(Of String, Double) = Function(c) CDbl(t.Decrypt(t.dsTenSoR.Tables("Rates").Select("Coding=2000000.001 AND ContID=" & t.dsTenSoR.Tables("Contractors").Select("ContName='" & c & "'")(0)("ContID"))(0)("Rate")))
            Assert.Equal({1234.5, 1500.0, 1200.0}, {rate("Charlie"), rate("Alpha"), rate("Bravo")})
            Assert.Equal(1311.5, CDbl(t.Decrypt(t.dsTenSoR.Tables("TheBigTable").Select("Coding=2000000.001")(0)("Rate"))))
            f.mnusSaveJob_Click(Nothing, EventArgs.Empty)
        End Using
        Dim job As Global.TenSoR.TenSoR = SavedJob(root, "CALC.mdb")
        Assert.Equal(3, job.dsTenSoR.Tables("Rates").Select("Coding=2000000.001").Length)
    End Sub

    ''' <summary>A job specific rate on the job sheet is edited, its line taking the new calculation; then, with the line gone, it is deleted with its prices and stays deleted once the job is saved and reopened.</summary>
    <Fact>
    Public Sub JobSpecificRateIsEditedAndDeleted()
        OnOwnThread(AddressOf JobSpecificRateIsEditedAndDeletedOnItsThread)
    End Sub

    Private Sub JobSpecificRateIsEditedAndDeletedOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Using main As frmMain = NewMain()
            Dim f As New frmJobs
            Dim ss() As String = PricedJob(root, main, f)
            AddJobSpecificRate(f)
            Dim t As Global.TenSoR.TenSoR = f.myTenSorJobs
            t.dsTenSoR.Tables("Rates").Rows.Add(2000000.001, t.dsTenSoR.Tables("Contractors").Rows(0)("ContID"), 5, t.Encrypt(99), Now)
            CalcTests.Invoke(f, "AddCodeToJobsheet", f.CurrNode, ss(0))
            f.mnusSaveJob_Click(Nothing, EventArgs.Empty)
            Using New ModalAnswers(Sub(d)
                                       CType(d, frmSetJSRItem).txtDescription.Text = "Traffic lights"
                                       CType(d, frmSetJSRItem).cboCalcMethods.SelectedIndex = 1
                                       ModalAnswers.Press("OK")(d)
                                   End Sub)
                f.mnusEditJSRItem_Click(Nothing, EventArgs.Empty)
            End Using
            Assert.Equal("Traffic lights", t.dsTenSoR.Tables("TheBigTable").Select("Coding=2000000.001")(0)("Description"))
            ' Its line on the job sheet is priced by the new calculation (B, a lump sum) at once; the line then goes.
            Dim line As DataRow = t.dsTenSoR.Tables("JobSheet").Select("Code=2000000.001")(0)
            Assert.Equal("B", line("CalcMethod"))
            line.Delete()
            Dim answers As New ModalAnswers(ModalAnswers.Press("Yes"), ModalAnswers.Press("OK"))
            Using answers
                f.mnusDelJSRItem_Click(Nothing, EventArgs.Empty)
            End Using
            Assert.Equal("Rate 'Traffic lights' deleted.", answers.Seen(1))
            f.mnusSaveJob_Click(Nothing, EventArgs.Empty)
        End Using
        Dim job As Global.TenSoR.TenSoR = SavedJob(root, "CALC.mdb")
        Assert.Empty(job.dsTenSoR.Tables("TheBigTable").Select("Coding=2000000.001"))
        Assert.Empty(job.dsTenSoR.Tables("Rates").Select("Coding=2000000.001"))
    End Sub

    ''' <summary>Tools > Job Details > Edit sets the description, road names and engineer (three letters) and names the job's tree; View shows them with the version.</summary>
    <Fact>
    Public Sub JobDetailsAreEditedAndViewed()
        OnOwnThread(AddressOf JobDetailsAreEditedAndViewedOnItsThread)
    End Sub

    Private Sub JobDetailsAreEditedAndViewedOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Using main As frmMain = NewMain()
            Dim f As frmJobs = EmptyJob(root, main)
            Using New ModalAnswers(Sub(d)
                                       CType(d, frmSetJobDetails).txtDescription.Text = "Resurfacing"
                                       CType(d, frmSetJobDetails).txtRoadNames.Text = "Mill Lane"
                                       CType(d, frmSetJobDetails).txtEngineer.Text = "ABCD"
                                       ModalAnswers.Press("OK")(d)
                                   End Sub)
                f.mnussJobDetailsEdit_Click(Nothing, EventArgs.Empty)
            End Using
            Dim details As DataRow = f.myTenSorJobs.dsTenSoR.Tables("JobDetails").Rows(0)
            Assert.Equal({"Resurfacing", "Mill Lane", "ABC"}, {details("Description"), details("RoadNames"), details("Engineer")})
            Assert.Equal("Mill Lane - Resurfacing", f.tvSites.Nodes(0).Text)
            Dim answers As New ModalAnswers(ModalAnswers.Press("OK"))
            Using answers
                f.mnussJobDetailsView_Click(Nothing, EventArgs.Empty)
            End Using
            Assert.Contains(": Mill Lane", answers.Seen(0))
            Assert.Contains(": 2006/2007(5)", answers.Seen(0))
        End Using
    End Sub

    ''' <summary>SoR right-click > Delete This Rate from > High Street/North: that line goes, the other stays.</summary>
    <Fact>
    Public Sub RateIsRemovedFromASubsite()
        OnOwnThread(AddressOf RateIsRemovedFromASubsiteOnItsThread)
    End Sub

    Private Sub RateIsRemovedFromASubsiteOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Using main As frmMain = NewMain()
            Dim f As New frmJobs
            PricedJob(root, main, f)
            f.CurrNode = f.FindSelNode(f.TreeView1.Nodes(0), 2010200)
            f.popSoR_Popup(f.popSoR, EventArgs.Empty)
            Dim item As MenuItem = Assert.Single(f.mnusDelRate.MenuItems.Cast(Of MenuItem))
            Assert.Equal("High Street/North", item.Text)
            item.PerformClick()
            Dim sheet As DataTable = f.myTenSorJobs.dsTenSoR.Tables("JobSheet")
            Assert.Empty(sheet.Select("Code=2010200"))
            Assert.Single(sheet.Select("Code=2010100"))
        End Using
    End Sub

    ''' <summary>SoR right-click > Find all 2010100's lists its lines; Nudge to 2010200 re-codes the clicked line.</summary>
    <Fact>
    Public Sub RateLinesAreFoundAndNudged()
        OnOwnThread(AddressOf RateLinesAreFoundAndNudgedOnItsThread)
    End Sub

    Private Sub RateLinesAreFoundAndNudgedOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Using main As frmMain = NewMain()
            Dim f As New frmJobs
            PricedJob(root, main, f)
            Dim line As DataRow = f.myTenSorJobs.dsTenSoR.Tables("JobSheet").Select("Code=2010100")(0)
            Dim press As Action(Of MouseButtons, Rectangle) = Sub(b, r) GetType(Control).GetMethod("OnMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f.dgJobSheet, {New MouseEventArgs(b, 1, r.X + 2, r.Y + 2, 0)})
            ' The last line is selected by its row header before Find all shows the one line, which is right-clicked.
            Dim last As Rectangle = f.dgJobSheet.GetCellBounds(f.dv.Count - 1, 0)
            press(MouseButtons.Left, New Rectangle(0, last.Y, 0, 0))
            f.CurrNode = f.FindSelNode(f.TreeView1.Nodes(0), 2010100)
            f.mnusFindAllRate_Click(Nothing, EventArgs.Empty)
            Assert.Equal(1, f.dv.Count)
            press(MouseButtons.Right, f.dgJobSheet.GetCellBounds(0, 1))
            Assert.Same(f.popFindAll, f.dgJobSheet.ContextMenu)
            Dim nudge As MenuItem = Assert.Single(f.popFindAll.MenuItems.Cast(Of MenuItem))
            Assert.Equal("Nudge to 2010200 - Backfill", nudge.Text)
            nudge.PerformClick()
            Assert.Equal(2010200.0, CDbl(line("Code")))
            Assert.True(f.mnusSaveJob.Enabled)
            ' The nudged line is priced at once at Backfill's rates: Alpha 10 x 4 + 5 x 4.
            f.dv.RowFilter = String.Empty
            f.RateSumRoutine(-999)
            Dim alpha As Object = f.myTenSorJobs.dsTenSoR.Tables("Contractors").Select("ContName='Alpha'")(0)("ContID")
            Assert.Equal(60D, CDec(f.myTenSorJobs.dsTenSoR.Tables("JobResults").Select("ContID=" & alpha)(0)("Price")))
        End Using
    End Sub

    ''' <summary>A contractor with no rate for a line is disqualified and ranked last also once the job is saved and reopened.</summary>
    <Fact>
    Public Sub MissingRateDisqualifiesOnAReopenedJob()
        OnOwnThread(AddressOf MissingRateDisqualifiesOnAReopenedJobOnItsThread)
    End Sub

    Private Sub MissingRateDisqualifiesOnAReopenedJobOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Dim t As Global.TenSoR.TenSoR = frmMain.t
        CalcTests.AddItem(t, 5, 2000000, "S", "Series 20", 0)
        CalcTests.AddItem(t, 5, 2010100, "", "Excavation", 2000000)
        CalcTests.AddItem(t, 5, 2010200, "", "Backfill", 2000000)
        Dim ids = CalcTests.AddContractors(t, 5, {2010100, 2010200}, New Dictionary(Of String, Double()) From {{"Alpha", {10, 4}}, {"Charlie", {8, Double.NaN}}})
        Using main As frmMain = NewMain()
            Dim f As New frmJobs
            Dim ss() As String = CalcTests.OpenJobWithSite(f, main, root)
            CalcTests.PriceJob(f, New Dictionary(Of Double, Object()) From {{2010100, {ss(0), 10}}, {2010200, {ss(0), 5}}})
            f.mnusSaveJob_Click(Nothing, EventArgs.Empty)
        End Using
        Using main As frmMain = NewMain()
            Dim f As New frmJobs With {.MdiParent = main}
            f.MenuItem1_Click(Nothing, EventArgs.Empty)
            f.dv.RowFilter = String.Empty
            f.RateSumRoutine(-999)
            Dim charlie As DataRow = f.myTenSorJobs.dsTenSoR.Tables("JobResults").Select("ContID=" & ids("Charlie"))(0)
            Assert.Equal({80D, 1}, {CDec(charlie("Price")), CInt(charlie("cntDisQual"))})
            f.CalcBestContrs()
            Assert.Equal({ids("Alpha"), ids("Charlie")}, {f.iBestContrs(0), f.iBestContrs(1)})
        End Using
    End Sub

    ''' <summary>SoR right-click > Total all 2010100's: the quantity across the job, valued at the contractors' average rate.</summary>
    <Fact>
    Public Sub RateIsTotalledAcrossTheJob()
        OnOwnThread(AddressOf RateIsTotalledAcrossTheJobOnItsThread)
    End Sub

    Private Sub RateIsTotalledAcrossTheJobOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Using main As frmMain = NewMain()
            Dim f As New frmJobs
            PricedJob(root, main, f)
            f.CurrNode = f.FindSelNode(f.TreeView1.Nodes(0), 2010100)
            Dim answers As New ModalAnswers(ModalAnswers.Press("OK"))
            Using answers
                f.mnusTotThisRate_Click(Nothing, EventArgs.Empty)
            End Using
            ' Alpha 10 and Bravo 8 average 9; 10 of them make 90.
            Assert.Equal("The total quantity of this rate is 10" & ControlChars.Lf & "The value of that total at the current average is 90.000", answers.Seen(0))
        End Using
    End Sub

    ''' <summary>Sites > Copy SubSite, then Paste SubSite onto the site: a "Copy(1) of North" with North's lines (its heading too); Cut takes North away.</summary>
    <Fact>
    Public Sub SubSiteIsCopiedCutAndPasted()
        OnOwnThread(AddressOf SubSiteIsCopiedCutAndPastedOnItsThread)
    End Sub

    Private Sub SubSiteIsCopiedCutAndPastedOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Using main As frmMain = NewMain()
            Dim f As New frmJobs
            Dim ss() As String = PricedJob(root, main, f)
            Dim job As DataSet = f.myTenSorJobs.dsTenSoR
            f.tvSites.SelectedNode = Node(f, "North")
            f.mnusCopySite_Click(Nothing, EventArgs.Empty)
            f.tvSites.SelectedNode = Node(f, "High Street")
            Assert.True(f.mnusPasteSite.Enabled)
            f.mnusPasteSite_Click(Nothing, EventArgs.Empty)
            Dim copy As String = CStr(job.Tables("SubSites").Select("SSiteName='Copy(1) of North'")(0)("SSiteID"))
            Assert.Equal({2000000.0, 2010100.0, 2010200.0}, job.Tables("JobSheet").Select("SSiteID='" & copy & "'", "Code").Select(Function(r) CDbl(r("Code"))).ToArray)
            Assert.Equal(6, job.Tables("JobSheet").Rows.Count)
            f.tvSites.SelectedNode = Node(f, "North")
            f.mnusCutSite_Click(Nothing, EventArgs.Empty)
            Assert.Empty(job.Tables("SubSites").Select("SSiteID='" & ss(0) & "'"))
            Assert.Empty(job.Tables("JobSheet").Select("SSiteID='" & ss(0) & "'"))
        End Using
    End Sub

    ''' <summary>A subsite copied from a version 5 job and pasted into a version 6 job is priced at once at version 6's rates.</summary>
    <Fact>
    Public Sub PastedSubSiteIsPricedAtTheJobsVersion()
        OnOwnThread(AddressOf PastedSubSiteIsPricedAtTheJobsVersionOnItsThread)
    End Sub

    Private Sub PastedSubSiteIsPricedAtTheJobsVersionOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Using main As frmMain = NewMain()
            Dim f As New frmJobs
            PricedJob(root, main, f)
            f.tvSites.SelectedNode = Node(f, "North")
            f.mnusCopySite_Click(Nothing, EventArgs.Empty)
            Dim t As Global.TenSoR.TenSoR = frmMain.t
            t.dsTenSoR.Tables("VersDates").Rows.Add(6, "2007/2008", Today)
            CalcTests.AddItem(t, 6, 2000000, "S", "Series 20", 0)
            CalcTests.AddItem(t, 6, 2010100, "", "Excavation", 2000000)
            CalcTests.AddItem(t, 6, 2010200, "", "Backfill", 2000000)
            Dim alpha As Object = t.dsTenSoR.Tables("Contractors").Select("ContName='Alpha'")(0)("ContID")
            t.dsTenSoR.Tables("Rates").Rows.Add(2010100.0, alpha, 6, t.Encrypt(20), Now)
            t.dsTenSoR.Tables("Rates").Rows.Add(2010200.0, alpha, 6, t.Encrypt(8), Now)
            t.Update()
            Dim g As frmJobs = EmptyJob(root, main)
            CalcTests.Invoke(g, "CreateSite", "Mill Lane")
            g.tvSites.SelectedNode = Node(g, "Mill Lane")
            g.mnusPasteSite_Click(Nothing, EventArgs.Empty)
            ' Alpha at version 6: 20 x 10 + 8 x 5.
            g.dv.RowFilter = String.Empty
            g.RateSumRoutine(-999)
            Assert.Equal(240D, CDec(g.myTenSorJobs.dsTenSoR.Tables("JobResults").Select("ContID=" & alpha)(0)("Price")))
        End Using
    End Sub

    ''' <summary>Sites > Tidy SubSite: after asking, the line with no quantity goes and the priced one stays with its heading.</summary>
    <Fact>
    Public Sub SubSiteIsTidied()
        OnOwnThread(AddressOf SubSiteIsTidiedOnItsThread)
    End Sub

    Private Sub SubSiteIsTidiedOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Using main As frmMain = NewMain()
            Dim f As New frmJobs
            PricedJob(root, main, f)
            Dim sheet As DataTable = f.myTenSorJobs.dsTenSoR.Tables("JobSheet")
            sheet.Select("Code=2010200")(0)("Quantity") = 0
            f.tvSites.SelectedNode = Node(f, "North")
            Dim answers As New ModalAnswers(ModalAnswers.Press("Yes"), ModalAnswers.Press("OK"))
            Using answers
                Click(f, "mnusTidySubSite_Click")
            End Using
            Assert.Equal("This will delete 1 rate(s) and 0 heading(s). It cannot be undone. Do you want to proceed?", answers.Seen(0))
            Assert.Equal({2000000.0, 2010100.0}, sheet.Select("", "Code").Select(Function(r) CDbl(r("Code"))).ToArray)
        End Using
    End Sub

    ''' <summary>Selecting a subsite, its site and the job's root shows the lines of that part of the job.</summary>
    <Fact>
    Public Sub JobIsBrowsedBySiteAndSubSite()
        OnOwnThread(AddressOf JobIsBrowsedBySiteAndSubSiteOnItsThread)
    End Sub

    Private Sub JobIsBrowsedBySiteAndSubSiteOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Using main As frmMain = NewMain()
            Dim f As New frmJobs
            Dim ss() As String = PricedJob(root, main, f)
            CalcTests.Invoke(f, "CreateSite", "Mill Lane")
            Dim mill As String = CStr(f.myTenSorJobs.dsTenSoR.Tables("Sites").Select("SiteName='Mill Lane'")(0)("SiteID"))
            CalcTests.Invoke(f, "CreateSubSite", "West", mill)
            Dim west As String = CStr(f.myTenSorJobs.dsTenSoR.Tables("SubSites").Select("SSiteName='West'")(0)("SSiteID"))
            CalcTests.Invoke(f, "AddCodeToJobsheet", f.FindSelNode(f.TreeView1.Nodes(0), 2010100), west)
            Dim shown As Func(Of TreeNode, Integer) = Function(n)
                                                         f.tvSites.SelectedNode = n
                                                         Return f.dv.Count
                                                     End Function
            Assert.Equal(3, shown(Node(f, "North")))
            Assert.Equal(2, shown(Node(f, "West")))
            Assert.Equal(3, shown(Node(f, "High Street")))
            Assert.Equal(5, shown(f.tvSites.Nodes(0)))
        End Using
    End Sub

    ''' <summary>Typing "code : text" in the rate box of a subsite and pressing Enter adds that rate; a code not in the schedule adds nothing.</summary>
    <Fact>
    Public Sub RateIsAddedByTypingItsCode()
        OnOwnThread(AddressOf RateIsAddedByTypingItsCodeOnItsThread)
    End Sub

    Private Sub RateIsAddedByTypingItsCodeOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Using main As frmMain = NewMain()
            Dim f As New frmJobs
            CalcTests.AddItem(frmMain.t, 5, 2000000, "S", "Series 20", 0)
            Dim ss() As String = CalcTests.OpenJobWithSite(f, main, root)
            f.tvSites.SelectedNode = Node(f, "North")
            Dim sheet As DataTable = f.myTenSorJobs.dsTenSoR.Tables("JobSheet")
            For Each typed As String In {"9999999 : Nothing", "2000000 : Series 20"}
                f.txtDirectCodeEntry.Text = typed
                f.GetType.GetMethod("txtDirectCodeEntry_KeyUp", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {f.txtDirectCodeEntry, New KeyEventArgs(Keys.Enter)})
            Next
            Assert.Equal(2000000.0, CDbl(Assert.Single(sheet.Select("SSiteID='" & ss(0) & "'"))("Code")))
        End Using
    End Sub

    ''' <summary>On a new job, quantities typed into the job sheet's cells after its first lines come from the schedule are taken and saved.</summary>
    <Fact>
    Public Sub QuantitiesAreTypedIntoANewJobSheet()
        OnOwnThread(AddressOf QuantitiesAreTypedIntoANewJobSheetOnItsThread)
    End Sub

    Private Sub QuantitiesAreTypedIntoANewJobSheetOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        CalcTests.AddItem(frmMain.t, 5, 2000000, "S", "Series 20", 0)
        CalcTests.AddItem(frmMain.t, 5, 2010100, "", "Excavation", 2000000)
        CalcTests.AddItem(frmMain.t, 5, 2010200, "", "Backfill", 2000000)
        Using main As frmMain = NewMain()
            Dim f As New frmJobs
            Dim ss() As String = CalcTests.OpenJobWithSite(f, main, root)
            f.tvSites.SelectedNode = Node(f, "North")
            CalcTests.Invoke(f, "AddCodeToJobsheet", f.FindSelNode(f.TreeView1.Nodes(0), 2010100), ss(0))
            CalcTests.Invoke(f, "AddCodeToJobsheet", f.FindSelNode(f.TreeView1.Nodes(0), 2010200), ss(0))
            Dim columns As GridColumnStylesCollection = f.dgJobSheet.TableStyles("JobSheet").GridColumnStyles
            Dim qty As Integer = columns.IndexOf(columns("Quantity"))
            ' As a user types: the cell is made current, a key starts the edit, and moving on commits it.
            For Each typed In {New With {.Row = 1, .Text = "7"}, New With {.Row = 2, .Text = "3"}}
                f.dgJobSheet.CurrentCell = New DataGridCell(typed.Row, qty)
                Dim box As TextBox = CType(columns(qty), DataGridTextBoxColumn).TextBox
                GetType(Control).GetMethod("OnKeyPress", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(box, {New KeyPressEventArgs(typed.Text(0))})
                box.Text = typed.Text
            Next
            f.dgJobSheet.CurrentCell = New DataGridCell(0, qty)
            f.mnusSaveJob_Click(Nothing, EventArgs.Empty)
        End Using
        Dim sheet As DataTable = SavedJob(root, "CALC.mdb").dsTenSoR.Tables("JobSheet")
        Assert.Equal({7.0, 3.0}, {CDbl(sheet.Select("Code=2010100")(0)("Quantity")), CDbl(sheet.Select("Code=2010200")(0)("Quantity"))})
    End Sub

    ''' <summary>Options applied while a quantity is being typed into the job sheet: the typed quantity is taken and saved.</summary>
    <Fact>
    Public Sub QuantityBeingTypedIsKeptWhenOptionsAreApplied()
        OnOwnThread(AddressOf QuantityBeingTypedIsKeptWhenOptionsAreAppliedOnItsThread)
    End Sub

    Private Sub QuantityBeingTypedIsKeptWhenOptionsAreAppliedOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        CalcTests.AddItem(frmMain.t, 5, 2000000, "S", "Series 20", 0)
        CalcTests.AddItem(frmMain.t, 5, 2010100, "", "Excavation", 2000000)
        ' As Options saved it before: the sites are sorted already, so this Apply doesn't reload the site tree.
        Call New AppSettings(AppSettings.Config.PrivateFile).SaveSetting(TenSoRPrefs.SortSitesOn, "True")
        Using main As frmMain = NewMain()
            Dim f As New frmJobs
            Dim ss() As String = CalcTests.OpenJobWithSite(f, main, root)
            f.tvSites.SelectedNode = Node(f, "North")
            CalcTests.Invoke(f, "AddCodeToJobsheet", f.FindSelNode(f.TreeView1.Nodes(0), 2010100), ss(0))
            Dim columns As GridColumnStylesCollection = f.dgJobSheet.TableStyles("JobSheet").GridColumnStyles
            Dim qty As Integer = columns.IndexOf(columns("Quantity"))
            f.dgJobSheet.CurrentCell = New DataGridCell(1, qty)
            Dim box As TextBox = CType(columns(qty), DataGridTextBoxColumn).TextBox
            GetType(Control).GetMethod("OnKeyPress", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(box, {New KeyPressEventArgs("7"c)})
            box.Text = "7"
            Using options As frmOptions = OptionsTests.OpenOptions(main)
                options.chkEnglish.Checked = True
                options.btnApply.PerformClick()
            End Using
            f.dgJobSheet.CurrentCell = New DataGridCell(0, qty)
            f.mnusSaveJob_Click(Nothing, EventArgs.Empty)
        End Using
        Assert.Equal(7.0, CDbl(SavedJob(root, "CALC.mdb").dsTenSoR.Tables("JobSheet").Select("Code=2010100")(0)("Quantity")))
    End Sub

    ''' <summary>Options' "Do not show Back Colours in Reports." ticked: the report's Series lines are printed without the back colour chosen for them.</summary>
    <Fact>
    Public Sub ReportBackColoursAreLeftOutWhenOptionsSaySo()
        OnOwnThread(AddressOf ReportBackColoursAreLeftOutWhenOptionsSaySoOnItsThread)
    End Sub

    Private Sub ReportBackColoursAreLeftOutWhenOptionsSaySoOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Call New AppSettings(AppSettings.Config.PrivateFile).SaveSetting(TenSoRPrefs.RptSeriesColourB, Color.Yellow.ToArgb.ToString)
        Dim report As TenSoRTenderByRateReport = Nothing
        Using main As frmMain = ShownMainWithJob(root, Nothing)
            Using options As frmOptions = OptionsTests.OpenOptions(main)
                options.cbShowBackColoursInReport.Checked = True
                options.btnApply.PerformClick()
            End Using
            Dim f As New frmJobs
            PricedJob(root, main, f)
            Using New ModalAnswers(Sub(d)
                                       report = CType(CType(d, PrintPreviewDialog).Document, TenSoRTenderByRateReport)
                                       d.Close()
                                   End Sub)
                f.mnusRptTenderByRate_Click(f.mnusRptTenderByRateNoValues, EventArgs.Empty)
            End Using
        End Using
        Assert.Equal(Color.Transparent.ToArgb, CType(report.colS.BBrush, SolidBrush).Color.ToArgb)
    End Sub

    ''' <summary>Sites > Sort Site lists the sites by name.</summary>
    <Fact>
    Public Sub SitesAreSorted()
        OnOwnThread(AddressOf SitesAreSortedOnItsThread)
    End Sub

    Private Sub SitesAreSortedOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Using main As frmMain = NewMain()
            Dim f As frmJobs = EmptyJob(root, main)
            For Each site As String In {"Zeta Road", "Acre Lane"}
                CalcTests.Invoke(f, "CreateSite", site)
            Next
            Dim sites As Func(Of String()) = Function() f.tvSites.Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray
            Assert.Equal({"Zeta Road", "Acre Lane"}, sites())
            Click(f, "mnusSortSite_Click")
            Assert.True(f.mnusSortSite.Checked)
            Assert.Equal({"Acre Lane", "Zeta Road"}, sites())
        End Using
    End Sub

    ''' <summary>SoR right-click > Find in this node: the rate whose text holds the words is expanded and selected.</summary>
    <Fact>
    Public Sub RateIsFoundInTheSchedule()
        OnOwnThread(AddressOf RateIsFoundInTheScheduleOnItsThread)
    End Sub

    Private Sub RateIsFoundInTheScheduleOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Using main As frmMain = NewMain()
            Dim f As New frmJobs
            PricedJob(root, main, f)
            f.CurrNode = f.TreeView1.Nodes(0)
            Using New ModalAnswers(ModalAnswers.Type("backfill"))
                f.mnusFindInThisNode_Click(Nothing, EventArgs.Empty)
            End Using
            Assert.Equal(2010200.0, CDbl(f.TreeView1.SelectedNode.Tag))
            Assert.True(f.TreeView1.SelectedNode.Parent.IsExpanded)
        End Using
    End Sub

    ''' <summary>Compare > Produce Spreadsheet for Alpha: the MiniBill and BoQ workbooks, with and without rates, list the job's lines; the priced BoQ carries Alpha's rates and values, and each code its own comments.</summary>
    <Fact>
    Public Sub MiniBillAndBoQSpreadsheetsAreProduced()
        OnOwnThread(AddressOf MiniBillAndBoQSpreadsheetsAreProducedOnItsThread)
    End Sub

    Private Sub MiniBillAndBoQSpreadsheetsAreProducedOnItsThread()
        Dim root As String = NewTenderFolders()
        CopyTemplates(root)
        StartUp(root)
        Using main As frmMain = NewMain()
            Dim f As New frmJobs
            PricedJob(root, main, f)
            f.myTenSorJobs.dsTenSoR.Tables("JobSheet").Select("Code=2010100")(0)("Comments") = "Trench"
            f.myTenSorJobs.dsTenSoR.Tables("JobSheet").Select("Code=2010200")(0)("Comments") = "Fill"
            Dim answers As New ModalAnswers(Sub(d)
                                                Dim cmp As frmCompareRates = CType(d, frmCompareRates)
                                                Dim dv As DataView = CType(cmp.dgJobResults.DataSource, DataView)
                                                cmp.dgJobResults.CurrentRowIndex = Enumerable.Range(0, dv.Count).First(Function(i) CStr(dv(i)("ContName")) = "Alpha")
                                                cmp.btnChooseThis.PerformClick()
                                            End Sub, ModalAnswers.Press("Yes"), ModalAnswers.Press("No"))
            Using answers
                f.mnusCompareRates_Click(Nothing, EventArgs.Empty)
            End Using
        End Using
        Dim ss As String = Path.Combine(root, "Jobs", "JobSS")
        Assert.Equal({"CALC BoQ(Rates).xls", "CALC BoQ.xls", "CALC MiniBill(Rates).xls", "CALC MiniBill.xls"}, Directory.GetFiles(ss).Select(Function(p) Path.GetFileName(p)).OrderBy(Function(n) n, StringComparer.Ordinal).ToArray)
        Using fs As New FileStream(Path.Combine(ss, "CALC BoQ(Rates).xls"), FileMode.Open)
            Dim sh = New NPOI.HSSF.UserModel.HSSFWorkbook(fs).GetSheet("BoQ")
            Dim rows = Enumerable.Range(0, sh.LastRowNum + 1).Select(Function(i) sh.GetRow(i)).Where(Function(r) r IsNot Nothing).ToList
            Dim head = rows(0).Cells.Select(Function(c) c.ToString).ToList
            Dim codeRow = Function(code As String) rows.First(Function(r) r.GetCell(head.IndexOf("Rate Code")) IsNot Nothing AndAlso r.GetCell(head.IndexOf("Rate Code")).ToString = code)
            Dim line = codeRow("2010100")
            Assert.Equal({"10", "10", "100"}, {line.GetCell(head.IndexOf("Qty")).ToString, line.GetCell(head.IndexOf("Rate")).ToString, line.GetCell(head.IndexOf("Value")).ToString})
            ' Each code's row carries its own lines' comments.
            Assert.Equal({"(1):Trench", "(1):Fill"}, {line.GetCell(head.IndexOf("Comments")).ToString, codeRow("2010200").GetCell(head.IndexOf("Comments")).ToString})
        End Using
    End Sub

    ''' <summary>Opening a job with a line whose code is not in its schedule version asks for another code; the accepted one replaces it, is priced at once and is saved.</summary>
    <Fact>
    Public Sub UnknownRateIsNudgedWhenTheJobOpens()
        OnOwnThread(AddressOf UnknownRateIsNudgedWhenTheJobOpensOnItsThread)
    End Sub

    Private Sub UnknownRateIsNudgedWhenTheJobOpensOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Dim t As Global.TenSoR.TenSoR = frmMain.t
        CalcTests.AddItem(t, 5, 2000000, "S", "Series 20", 0)
        CalcTests.AddItem(t, 5, 2010100, "", "Excavation", 2000000)
        CalcTests.AddItem(t, 5, 2010200, "", "Backfill", 2000000)
        Dim ids = CalcTests.AddContractors(t, 5, {2010100, 2010200}, New Dictionary(Of String, Double()) From {{"Alpha", {10, 4}}})
        Using main As frmMain = NewMain()
            Dim f As frmJobs = EmptyJob(root, main)
            CalcTests.Invoke(f, "CreateSite", "Mill Lane")
            CalcTests.Invoke(f, "CreateSubSite", "East", CStr(f.myTenSorJobs.dsTenSoR.Tables("Sites").Rows(0)("SiteID")))
            Dim sub1 As String = CStr(f.myTenSorJobs.dsTenSoR.Tables("SubSites").Select("SSiteName='East'")(0)("SSiteID"))
            f.myTenSorJobs.dsTenSoR.Tables("JobSheet").Rows.Add("RATE-1", 2010150.0, "", 3, sub1, DBNull.Value, DBNull.Value, DBNull.Value, Now)
            f.mnusSaveJob_Click(Nothing, EventArgs.Empty)
        End Using
        Using main As frmMain = NewMain()
            Dim answers As New ModalAnswers(Sub(d)
                                                Dim nudge As frmRateNudge = CType(d, frmRateNudge)
                                                nudge.cboAlternatives.SelectedIndex = nudge.cboAlternatives.FindString("2010200")
                                                nudge.btnAccept.PerformClick()
                                            End Sub)
            Dim f As New frmJobs With {.MdiParent = main}
            Using answers
                f.MenuItem1_Click(Nothing, EventArgs.Empty)
            End Using
            ' The open job prices the line at its new code's rate: Alpha 4 x 3.
            f.dv.RowFilter = String.Empty
            f.RateSumRoutine(-999)
            Assert.Equal(12D, CDec(f.myTenSorJobs.dsTenSoR.Tables("JobResults").Select("ContID=" & ids("Alpha"))(0)("Price")))
        End Using
        Dim job As Global.TenSoR.TenSoR = SavedJob(root, "SITES.mdb")
        Assert.Equal(2010200.0, CDbl(job.dsTenSoR.Tables("JobSheet").Rows.Find("RATE-1")("Code")))
    End Sub

    ''' <summary>Compare: the contractors come ranked; right-clicking Bravo, who doesn't do Backfill, drills into that missing rate.</summary>
    <Fact>
    Public Sub ContractorsAreComparedAndMissingRatesShown()
        OnOwnThread(AddressOf ContractorsAreComparedAndMissingRatesShownOnItsThread)
    End Sub

    Private Sub ContractorsAreComparedAndMissingRatesShownOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Dim ranked As New List(Of String), drill As New List(Of String)
        Using main As frmMain = NewMain()
            Dim f As New frmJobs
            PricedJob(root, main, f)
            Using New ModalAnswers(Sub(d)
                                       Dim cmp As frmCompareRates = CType(d, frmCompareRates)
                                       Dim dv As DataView = CType(cmp.dgJobResults.DataSource, DataView)
                                       ranked.AddRange(Enumerable.Range(0, dv.Count).Select(Function(i) CStr(dv(i)("ContName"))))
                                       Dim cell As Rectangle = cmp.dgJobResults.GetCellBounds(ranked.IndexOf("Bravo"), 1)
                                       GetType(Control).GetMethod("OnMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(cmp.dgJobResults, {New MouseEventArgs(MouseButtons.Right, 1, cell.X + 2, cell.Y + 2, 0)})
                                       Assert.Same(cmp.popDrillDown, cmp.dgJobResults.ContextMenu)
                                       Click(cmp, "popDrillDown_Popup", cmp.popDrillDown)
                                       drill.AddRange(cmp.popDrillDown.MenuItems.Cast(Of MenuItem).Select(Function(m) m.Text))
                                       cmp.btnExit.PerformClick()
                                   End Sub)
                f.mnusCompareRates_Click(Nothing, EventArgs.Empty)
            End Using
        End Using
        Assert.Equal({"Alpha", "Bravo"}, ranked.ToArray)
        Assert.Equal({"Bravo", "-", "DD - 1 of 2010200 (Backfill)", "-", "Done"}, drill.ToArray)
    End Sub

    ''' <summary>A priced version 15 job in its window: a kerb line of 10 in North, and a site mark-up line (500/10000 of the site) that Alpha (rates 10, 500) and Bravo (12, 1000) price.</summary>
    Private Shared Sub MarkedUpJob(ByVal root As String, ByVal main As frmMain, ByVal f As frmJobs)
        Dim t As Global.TenSoR.TenSoR = frmMain.t
        t.dsTenSoR.Tables("VersDates").Rows.Add(15, "2026/2027", New Date(2026, 9, 1))
        CalcTests.AddItem(t, 15, 1000000, "S", "Series 1", 0)
        CalcTests.AddItem(t, 15, 1000100, "", "Kerb", 1000000, "A", Nothing, "1>")
        CalcTests.AddItem(t, 15, 1000500, "", "Site markup", 1000000, "D", 1, "", "S")
        CalcTests.AddContractors(t, 15, {1000100, 1000500}, New Dictionary(Of String, Double()) From {{"Alpha", {10, 500}}, {"Bravo", {12, 1000}}})
        Dim ss() As String = CalcTests.OpenJobWithSite(f, main, root)
        CalcTests.PriceJob(f, New Dictionary(Of Double, Object()) From {{1000100, {ss(0), 10}}, {1000500, {ss(1), 1}}})
    End Sub

    ''' <summary>Compare > Produce Spreadsheet for a version 15 job: the priced MiniBill carries the site mark-up line and the job, site and subsite totals.</summary>
    <Fact>
    Public Sub Version15MiniBillCarriesMarkUpsAndTotals()
        OnOwnThread(AddressOf Version15MiniBillCarriesMarkUpsAndTotalsOnItsThread)
    End Sub

    Private Sub Version15MiniBillCarriesMarkUpsAndTotalsOnItsThread()
        Dim root As String = NewTenderFolders()
        CopyTemplates(root)
        StartUp(root)
        Using main As frmMain = NewMain()
            Dim f As New frmJobs
            MarkedUpJob(root, main, f)
            Dim answers As New ModalAnswers(Sub(d)
                                                Dim cmp As frmCompareRates = CType(d, frmCompareRates)
                                                Dim dv As DataView = CType(cmp.dgJobResults.DataSource, DataView)
                                                cmp.dgJobResults.CurrentRowIndex = Enumerable.Range(0, dv.Count).First(Function(i) CStr(dv(i)("ContName")) = "Alpha")
                                                cmp.btnChooseThis.PerformClick()
                                            End Sub, ModalAnswers.Press("Yes"), ModalAnswers.Press("No"))
            Using answers
                f.mnusCompareRates_Click(Nothing, EventArgs.Empty)
            End Using
        End Using
        Using fs As New FileStream(Path.Combine(root, "Jobs", "JobSS", "CALC MiniBill(Rates).xls"), FileMode.Open)
            Dim sh = New NPOI.HSSF.UserModel.HSSFWorkbook(fs).GetSheet("MiniBill")
            Dim rows As List(Of String) = Enumerable.Range(1, sh.LastRowNum).Select(Function(i) String.Join("|", sh.GetRow(i).Cells.Select(Function(c) c.ToString))).ToList
            ' Kerb 10 x 10 = 100 in North; the site mark-up 500/10000 of it, 5; 105 for the site and the job.
            Assert.Contains("||1000500|Site markup|Site markup|1|nr||500|5.00", rows)
            Assert.Contains("||1000100|Kerb|Kerb|10|nr||10|100", rows)
            Assert.EndsWith("105.00", rows.First(Function(r) r.StartsWith("High Street|")).TrimEnd("|"c))
            Assert.EndsWith("100.00", rows.First(Function(r) r.StartsWith("|North|")).TrimEnd("|"c))
        End Using
    End Sub

    ''' <summary>File > Close Job on a new job with a site and no lines, before any contractor has tendered: the window closes.</summary>
    <Fact>
    Public Sub NewJobClosesBeforeAnyContractorHasTendered()
        OnOwnThread(AddressOf NewJobClosesBeforeAnyContractorHasTenderedOnItsThread)
    End Sub

    Private Sub NewJobClosesBeforeAnyContractorHasTenderedOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Using main As frmMain = NewMain()
            Dim f As frmJobs = EmptyJob(root, main)
            CalcTests.Invoke(f, "CreateSite", "Mill Lane")
            f.mnusSaveJob_Click(Nothing, EventArgs.Empty)
            Dim closed As Boolean = False
            AddHandler f.FormClosed, Sub() closed = True
            Click(f, "MenuItem7_Click")
            Assert.True(closed)
        End Using
    End Sub

    ''' <summary>Reports > BoQ Only: the report comes without values for the best contractor, without asking which.</summary>
    <Fact>
    Public Sub BoQOnlyReportIsShownWithoutValues()
        OnOwnThread(AddressOf BoQOnlyReportIsShownWithoutValuesOnItsThread)
    End Sub

    Private Sub BoQOnlyReportIsShownWithoutValuesOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Dim report As TenSoRTenderByRateReport = Nothing
        Using main As frmMain = ShownMainWithJob(root, Nothing)
            Dim f As New frmJobs
            PricedJob(root, main, f)
            Dim answers As New ModalAnswers(Sub(d)
                                                report = CType(CType(d, PrintPreviewDialog).Document, TenSoRTenderByRateReport)
                                                d.Close()
                                            End Sub)
            Using answers
                ' As Mono's merged menu bar passes it: a copy of the item.
                f.mnusRptTenderByRate_Click(f.mnusRptTenderByRateNoValues.CloneMenu, EventArgs.Empty)
            End Using
            Assert.Equal(1, answers.Seen.Count)
        End Using
        Assert.True(report.IsNoValues)
        Assert.Equal("Alpha", report.ContName.Text)
    End Sub

End Class
