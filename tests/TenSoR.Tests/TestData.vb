Imports System.IO

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Folders for a test: a copy of the shipped tender database and a sibling Audit folder.</summary>
Friend Module TestData
    Friend Function NewTenderFolders() As String
        Dim root As String = Path.Combine(Path.GetTempPath(), "tensor-" & Guid.NewGuid.ToString("N"))
        Dim tenders As String = Path.Combine(root, "Tenders")
        Directory.CreateDirectory(tenders)
        Directory.CreateDirectory(Path.Combine(root, "Audit"))
        Directory.CreateDirectory(Path.Combine(root, "Jobs"))
        ' Each test keeps its settings file in its own folder.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(root, "config"))
        File.Copy(Path.Combine(ShippedTenders, "ContTenders.mde"), Path.Combine(tenders, "ContTenders.mde"))
        Return root
    End Function

    ''' <summary>The repository's tender folder, with the built database and the spreadsheet templates.</summary>
    Friend ReadOnly ShippedTenders As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "data", "Tenders")

    ''' <summary>Copies the spreadsheet templates that Compare Rates fills into the test's tender folder.</summary>
    Friend Sub CopyTemplates(ByVal root As String)
        For Each template As String In Directory.GetFiles(ShippedTenders, "Template*.xls")
            File.Copy(template, Path.Combine(root, "Tenders", Path.GetFileName(template)))
        Next
    End Sub

    ''' <summary>Points the settings at the folders and runs frmMain's loader thread as frmMain_Load does.</summary>
    Friend Sub StartUp(ByVal root As String)
        Dim aps As New Global.TenSoR.AppSettings(Global.TenSoR.AppSettings.Config.PrivateFile)
        aps.SaveSetting(Global.TenSoR.TenSoRPrefs.TenderPath, Path.Combine(root, "Tenders") & "/")
        aps.SaveSetting(Global.TenSoR.TenSoRPrefs.AuditPath, Path.Combine(root, "Audit") & "/")
        aps.SaveSetting(Global.TenSoR.TenSoRPrefs.JobPath, Path.Combine(root, "Jobs") & "/")
        Using f As New Global.TenSoR.frmMain
            Dim thr As New Threading.Thread(Sub() GetType(Global.TenSoR.frmMain).GetMethod("ThreadController", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, Nothing))
            thr.Start()
            thr.Join()
        End Using
    End Sub

    ''' <summary>A main window as frmMain_Load leaves it for the menus (the Shared FrmMain points at it), with a window for its job windows.</summary>
    Friend Function NewMain() As Global.TenSoR.frmMain
        Dim main As New Global.TenSoR.frmMain
        Global.TenSoR.frmMain.FrmMain = main
        main.Handle.ToInt64()
        ' The main window is not shown, so its job windows get their windows when they are added, as on screen.
        AddHandler main.Controls.OfType(Of MdiClient).First().ControlAdded, Sub(s, e) CreateHandles(e.Control)
        Return main
    End Function

    ''' <summary>A main window shown as the start command shows it (its load, then the licence message), with the job in pJob, if any, opened as start-up reopens the last job.</summary>
    Friend Function ShownMainWithJob(ByVal root As String, ByVal pJob As String) As Global.TenSoR.frmMain
        Dim main As New Global.TenSoR.frmMain
        Using New ModalAnswers(ModalAnswers.Press("OK"))
            main.Show()
        End Using
        If pJob Is Nothing Then Return main
        Assert.True(Global.TenSoR.frmMain.t.CreateAccessDatabase(Path.Combine(root, "Jobs") & "/", pJob))
        Call New Global.TenSoR.AppSettings(Global.TenSoR.AppSettings.Config.PrivateFile).SaveSetting(Global.TenSoR.TenSoRPrefs.LastFileName, pJob)
        main.GetType.GetMethod("OpenJob", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(main, Nothing)
        Return main
    End Function

    ''' <summary>The tender database as saved in the test's folders.</summary>
    Friend Function SavedTender(ByVal root As String) As Global.TenSoR.TenSoR
        Dim tender As New Global.TenSoR.TenSoR With {.TenderPath = Path.Combine(root, "Tenders") & "/", .TenderFile = "ContTenders.mde"}
        tender.Connect(Global.TenSoR.WhichTensor.TenderFile)
        Return tender
    End Function

    ''' <summary>A job file as saved in the test's Jobs folder.</summary>
    Friend Function SavedJob(ByVal root As String, ByVal pJobFile As String) As Global.TenSoR.TenSoR
        Dim job As New Global.TenSoR.TenSoR With {.DataPath = Path.Combine(root, "Jobs") & "/", .JobFile = pJobFile}
        job.Connect(Global.TenSoR.WhichTensor.JobFile)
        Return job
    End Function

    Friend Sub CreateHandles(ByVal c As Control)
        c.Handle.ToInt64()
        For Each child As Control In c.Controls
            CreateHandles(child)
        Next
    End Sub

    ''' <summary>Runs a test on a thread of its own, so that the windows it leaves behind can't disturb later tests.</summary>
    Friend Sub OnOwnThread(ByVal action As Action)
        Dim failure As Exception = Nothing
        Dim thr As New Threading.Thread(Sub()
                                            Try
                                                action()
                                            Catch ex As Exception
                                                failure = ex
                                            End Try
                                        End Sub)
        thr.SetApartmentState(Threading.ApartmentState.STA)
        thr.Start()
        thr.Join()
        If failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    ''' <summary>Runs a form's event handler as its control does (a hidden window's buttons can't be clicked).</summary>
    Friend Sub Click(ByVal f As Object, ByVal pHandler As String, Optional ByVal sender As Object = Nothing)
        f.GetType.GetMethod(pHandler, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance).Invoke(f, New Object() {sender, EventArgs.Empty})
    End Sub

End Module
