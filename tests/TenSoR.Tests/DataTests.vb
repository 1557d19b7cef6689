Imports System.IO
Imports System.Reflection
Imports TenSoR

Public Class DataTests

    ''' <summary>The loader thread of frmMain_Load, on the shipped files: tender and audit databases with keys and sizes, no upgrade; a schedule lacking a table is upgraded and read again; a broken settings file is made afresh.</summary>
    <Fact>
    Public Sub StartUpLoadsTheShippedTenderAndAuditDatabases()
        OnOwnThread(AddressOf StartUpLoadsTheShippedTenderAndAuditDatabasesOnItsThread)
    End Sub

    Private Sub StartUpLoadsTheShippedTenderAndAuditDatabasesOnItsThread()
        Dim root As String = NewTenderFolders()
        Dim before As Date = File.GetLastWriteTime(Path.Combine(root, "Tenders", "ContTenders.mde"))
        ' A settings file cut short is made afresh when read, not read again for ever.
        Dim aps As New AppSettings(AppSettings.Config.PrivateFile)
        File.WriteAllText(CStr(GetType(AppSettings).GetField("_configFileName", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(aps)), "<configuration><appSettings>")
        Dim read As Threading.Tasks.Task(Of String) = Threading.Tasks.Task.Run(Function() aps.GetSetting(TenSoRPrefs.TenderPath))
        Assert.True(read.Wait(10000))
        Assert.Null(read.Result)
        StartUp(root)
        Assert.True(frmMain.bIsFinishedLoading)
        Dim ds As DataSet = frmMain.t.dsTenSoR
        For Each s As String In New String() {"TheBigTable", "Rates", "Contractors", "VersDates", "TBTChanges", "Mivolin", "Documents"}
            Assert.True(ds.Tables.Contains(s), s)
        Next
        Assert.Equal(2, ds.Tables("TheBigTable").PrimaryKey.Length)
        Assert.True(ds.Tables("Contractors").Columns("ContID").AutoIncrement)
        Assert.Single(ds.Tables("Rates").Select("Coding=9999999 AND Version=-1"))
        Assert.Equal(100, frmMain.tAud.dsTenSoR.Tables("Jobs").Columns("JobFileName").MaxLength)
        Assert.True(frmMain.tAud.dsTenSoR.Tables("UserInfo").Rows.Count > 0)
        Assert.Equal("2006/2007", frmMain.t.GetVersionText(Now))
        Assert.Equal(before, File.GetLastWriteTime(Path.Combine(root, "Tenders", "ContTenders.mde")))
        ' A schedule from before TBTChanges: the table is made, and the schedule read again with it.
        If frmMain.t.dbcMain.State <> ConnectionState.Open Then frmMain.t.dbcMain.Open()
        With frmMain.t.dbcMain.CreateCommand()
            .CommandText = "DROP TABLE TBTChanges"
            .ExecuteNonQuery()
        End With
        frmMain.t.dbcMain.Close()
        StartUp(root)
        Assert.True(frmMain.t.dsTenSoR.Tables.Contains("TBTChanges"))
    End Sub

    ''' <summary>A new job file is created, opened in a job window, changed and saved there, and reopened with the change.</summary>
    <Fact>
    Public Sub NewJobIsOpenedInAJobWindowSavedAndReopened()
        OnOwnThread(AddressOf NewJobIsOpenedInAJobWindowSavedAndReopenedOnItsThread)
    End Sub

    Private Sub NewJobIsOpenedInAJobWindowSavedAndReopenedOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Dim jobs As String = Path.Combine(root, "Jobs") & "\"
        Assert.True(frmMain.t.CreateAccessDatabase(jobs, "TST00001.mdb"))
        Assert.False(frmMain.t.CreateAccessDatabase(jobs, "TST00001.mdb"))
        Using main As New frmMain, f As New frmJobs
            f.MdiParent = main
            f.MenuItem1_Click(Nothing, EventArgs.Empty)
            f.dgJobSheet.Handle.ToInt64()
            Assert.Equal(5, f.myTenSorJobs.iCurrJobVersion)
            Assert.Equal(75, f.myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns("SSiteID").MaxLength)
            GetType(frmJobs).GetMethod("CreateSite", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, New Object() {"High Street"})
            f.mnusSaveJob_Click(Nothing, EventArgs.Empty)
        End Using
        Dim again As New Global.TenSoR.TenSoR With {.DataPath = jobs, .JobFile = "TST00001.mdb"}
        again.Connect(WhichTensor.JobFile)
        Assert.Single(again.dsTenSoR.Tables("Sites").Select("SiteName='high street'"))
        Assert.False(again.dsTenSoR.Tables.Contains("VersDates"))
    End Sub

    ''' <summary>A version's rates that reached the file after the load are loaded on demand, once.</summary>
    <Fact>
    Public Sub RatesOfAVersionAreLoadedOnDemand()
        OnOwnThread(AddressOf RatesOfAVersionAreLoadedOnDemandOnItsThread)
    End Sub

    Private Sub RatesOfAVersionAreLoadedOnDemandOnItsThread()
        Dim root As String = NewTenderFolders()
        Dim t As New Global.TenSoR.TenSoR With {.TenderPath = Path.Combine(root, "Tenders") & "\", .TenderFile = "ContTenders.mde"}
        t.Connect(WhichTensor.TenderFile)
        t.dbcMain.Open()
        Dim cmd As Common.DbCommand = t.dbcMain.CreateCommand()
        cmd.CommandText = "INSERT INTO Rates (Coding, ContID, Version, Rate, rcdCreationDate) VALUES (?, ?, ?, ?, ?)"
        For Each v As Object In New Object() {2710123.0, 1, 7, t.Encrypt(10), Now}
            Dim p As Common.DbParameter = cmd.CreateParameter()
            p.Value = v
            cmd.Parameters.Add(p)
        Next
        cmd.ExecuteNonQuery()
        t.dbcMain.Close()
        Assert.Empty(t.dsTenSoR.Tables("Rates").Select("Version=7"))
        t.LoadRatesVersionIfWeNeedTo(7)
        t.LoadRatesVersionIfWeNeedTo(7)
        Assert.Equal(10.0, CDbl(t.Decrypt(Assert.Single(t.dsTenSoR.Tables("Rates").Select("Version=7"))("Rate"))))
        Assert.Equal(7, t.GetMaxVersionForContractor(1))
    End Sub

    ''' <summary>Rates and the DD/DQ markers come back from Encrypt and Decrypt exactly, and never hold a quote.</summary>
    <Fact>
    Public Sub EncryptAndDecryptRoundTripRatesAndMarkers()
        OnOwnThread(AddressOf EncryptAndDecryptRoundTripRatesAndMarkersOnItsThread)
    End Sub

    Private Sub EncryptAndDecryptRoundTripRatesAndMarkersOnItsThread()
        Dim t As New Global.TenSoR.TenSoR
        For Each v As Double In New Double() {12.5, 0, -1, -999, -214747.77, -214747.99, 1234567.891}
            Dim s As String = t.Encrypt(v)
            Assert.DoesNotContain("'", s)
            Assert.Equal(v, CDbl(t.Decrypt(s)))
        Next
        Assert.Equal(t.Encrypt(-999.0), t.Encrypt("-999"))
        Assert.Equal(0.0, CDbl(t.Decrypt(("GARRADEX" & t.Encrypt(0.0)).Substring(6))))
        Assert.True(IsDBNull(t.Decrypt(DBNull.Value)))
    End Sub

    ''' <summary>Reopening a job moves it to the top of the recent-jobs list without listing it twice.</summary>
    <Fact>
    Public Sub RecentJobsListMovesAReopenedJobToTheTop()
        OnOwnThread(AddressOf RecentJobsListMovesAReopenedJobToTheTopOnItsThread)
    End Sub

    Private Sub RecentJobsListMovesAReopenedJobToTheTopOnItsThread()
        Dim aps As New AppSettings(AppSettings.Config.PrivateFile)
        aps.SaveSetting(TenSoRPrefs.MaxFilesToRemember, "3")
        Dim t As New Global.TenSoR.TenSoR
        t.MovePrevFileNamesDown("A.mdb", "/a/", "", "")
        t.MovePrevFileNamesDown("B.mdb", "/b/", "", "")
        t.MovePrevFileNamesDown("C.mdb", "/c/", "", "")
        t.MovePrevFileNamesDown("A.mdb", "/a/", "", "")
        Assert.Equal({"A.mdb", "C.mdb", "B.mdb"}, {aps.GetSetting("9991"), aps.GetSetting("9992"), aps.GetSetting("9993")})
        Assert.Equal("/a/", aps.GetSetting(TenSoRPrefs.LastFilePath))
        Assert.Equal("A.mdb", aps.GetSetting(TenSoRPrefs.LastFileName))
    End Sub

End Class
