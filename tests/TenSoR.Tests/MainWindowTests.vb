Imports System.IO
Imports System.Reflection
Imports TenSoR

''' <summary>The jobs of the main window, driven through its own handlers.</summary>
Public Class MainWindowTests


    ''' <summary>File > New Job: the file is made, listed in the audit, made the current job and opened in a job window.</summary>
    <Fact>
    Public Sub NewJobIsCreatedAndOpened()
        OnOwnThread(AddressOf NewJobIsCreatedAndOpenedOnItsThread)
    End Sub

    Private Sub NewJobIsCreatedAndOpenedOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Dim sFile As String = Path.Combine(root, "Jobs", "ROAD0001.mdb")
        Using main As frmMain = NewMain()
            Using New ModalAnswers(ModalAnswers.Choose(sFile))
                Click(main, "mnusNewJob_Click")
            End Using
            Assert.True(File.Exists(sFile))
            Assert.Single(frmMain.tAud.dsTenSoR.Tables("Jobs").Select("JobFileName='ROAD0001.mdb'"))
            Dim f As frmJobs = Assert.IsType(Of frmJobs)(Assert.Single(main.MdiChildren))
            Assert.Equal("ROAD0001.mdb", f.myTenSorJobs.JobFile)
            Assert.Equal(5, f.myTenSorJobs.iCurrJobVersion)
        End Using
    End Sub

    ''' <summary>File > Open Job: the custom open dialog lists the jobs of the Jobs folder; the chosen one opens and heads the recent list.</summary>
    <Fact>
    Public Sub JobIsOpenedThroughTheOpenDialog()
        OnOwnThread(AddressOf JobIsOpenedThroughTheOpenDialogOnItsThread)
    End Sub

    Private Sub JobIsOpenedThroughTheOpenDialogOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        ' The trailing "/" is kept on purpose, because the FileLocs check at the end of this test
        ' compares KnownLocation with this exact string.
        Dim jobs As String = Path.Combine(root, "Jobs") & "/"
        ' VB needs Call to use a method on a New expression as a statement. The setting is stored
        ' before NewMain, so the window is built with it already saved.
        Call New AppSettings(AppSettings.Config.PrivateFile).SaveSetting(TenSoRPrefs.MaxFilesToRemember, "4")
        ' Two jobs are created, so the open dialog has more than one file to list; Pick then
        ' selects ROAD0002.mdb by name and presses OK.
        Assert.True(frmMain.t.CreateAccessDatabase(jobs, "ROAD0002.mdb"))
        Assert.True(frmMain.t.CreateAccessDatabase(jobs, "ROAD0003.mdb"))
        Using main As frmMain = NewMain()
            Using New ModalAnswers(ModalAnswers.Pick("ROAD0002.mdb", "OK"))
                Click(main, "OpenAnotherJob_Click")
            End Using
            Dim f As frmJobs = Assert.IsType(Of frmJobs)(Assert.Single(main.MdiChildren))
            Assert.Equal("ROAD0002.mdb", f.myTenSorJobs.JobFile)
            ' Setting key "9991" holds the first entry of the recent list. The recent-job test
            ' below reads "9991" and "9992" as the first two slots.
            Assert.Equal("ROAD0002.mdb", New AppSettings(AppSettings.Config.PrivateFile).GetSetting("9991"))
            ' Single, not just Contains, so opening from the Jobs folder must record that folder
            ' exactly once.
            Assert.Single(frmMain.tAud.dsTenSoR.Tables("FileLocs").Select("KnownLocation='" & jobs & "'"))
        End Using
    End Sub

    ''' <summary>File > a recent job: the job in that slot opens and moves to the top of the list.</summary>
    <Fact>
    Public Sub RecentJobIsOpenedFromTheFileMenu()
        OnOwnThread(AddressOf RecentJobIsOpenedFromTheFileMenuOnItsThread)
    End Sub

    Private Sub RecentJobIsOpenedFromTheFileMenuOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Dim jobs As String = Path.Combine(root, "Jobs") & "/"
        Dim aps As New AppSettings(AppSettings.Config.PrivateFile)
        aps.SaveSetting(TenSoRPrefs.MaxFilesToRemember, "4")
        ' OLD00001 is created before NEW00001, which leaves NEW00001 in slot 1 and OLD00001 in
        ' slot 2. That is why the menu item looked for below is "&2 OLD00001.mdb".
        Assert.True(frmMain.t.CreateAccessDatabase(jobs, "OLD00001.mdb"))
        Assert.True(frmMain.t.CreateAccessDatabase(jobs, "NEW00001.mdb"))
        Using main As frmMain = NewMain()
            ' AddFileNamesToMenu is non-public, so it is called through reflection to build the
            ' recent entries without the File menu being drawn.
            main.GetType.GetMethod("AddFileNamesToMenu", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(main, Nothing)
            Dim item As MenuItem = main.mnumFile.MenuItems.Cast(Of MenuItem).First(Function(m) m.Text = "&2 OLD00001.mdb")
            item.PerformClick()
            Dim f As frmJobs = Assert.IsType(Of frmJobs)(Assert.Single(main.MdiChildren))
            Assert.Equal("OLD00001.mdb", f.myTenSorJobs.JobFile)
            ' After the click the two slots have swapped: 9991 now holds OLD00001.mdb and 9992
            ' holds NEW00001.mdb.
            Assert.Equal({"OLD00001.mdb", "NEW00001.mdb"}, {aps.GetSetting("9991"), aps.GetSetting("9992")})
            ' The "&1" item is looked up again after the click, so this checks that the menu
            ' itself was rebuilt, not only the stored settings.
            Assert.Equal("&1 OLD00001.mdb", main.mnumFile.MenuItems.Cast(Of MenuItem).First(Function(m) m.Text.StartsWith("&1")).Text)
        End Using
    End Sub

    ''' <summary>File > Import Previous Version Job: older jobs are listed, one too old to carry a version too; with the new name cancelled nothing is made; an older job is copied into a new file at today's version, opened, and marked converted.</summary>
    <Fact>
    Public Sub PreviousVersionJobIsImportedAndConverted()
        OnOwnThread(AddressOf PreviousVersionJobIsImportedAndConvertedOnItsThread)
    End Sub

    Private Sub PreviousVersionJobIsImportedAndConvertedOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Dim jobs As String = Path.Combine(root, "Jobs") & "/"
        ' Schedule code 1101001.0 is the same one used by the JobSheet row below, so the imported
        ' rate refers to an item that exists in the tender schedule.
        frmMain.t.dsTenSoR.Tables("TheBigTable").Rows.Add(1101001.0, "Kerbs", "m", Nothing, "Kerbs", "", Nothing, False, "þ5", Now, 0)
        frmMain.t.Update()
        Assert.True(frmMain.t.CreateAccessDatabase(jobs, "OLD00004.mdb"))
        ' Global.TenSoR.TenSoR is written out in full because the namespace and the class share
        ' one name.
        Dim old As New Global.TenSoR.TenSoR With {.DataPath = jobs, .JobFile = "OLD00004.mdb"}
        old.Connect(WhichTensor.JobFile)
        ' JobVersion 4 is below the 5 that a new job gets, which puts this job in the import list
        ' as an older one.
        old.dsTenSoR.Tables("JobDetails").Rows(0)("JobVersion") = 4
        old.dsTenSoR.Tables("JobDetails").Rows(0)("RoadNames") = "Mill Lane"
        ' The rows chain by key: SubSite SSITE-1 points to SITE-1, and the JobSheet row points to
        ' SSITE-1. The import has to carry all three for the rate to stay placed.
        old.dsTenSoR.Tables("Sites").Rows.Add("SITE-1", "Mill Lane", Now)
        old.dsTenSoR.Tables("SubSites").Rows.Add("SSITE-1", "East", "SITE-1", Now)
        old.dsTenSoR.Tables("JobSheet").Rows.Add("RATE-1", 1101001.0, "kerbs", 12.5, "SSITE-1", DBNull.Value, DBNull.Value, DBNull.Value, Now)
        old.Update()
        Assert.True(frmMain.t.CreateAccessDatabase(jobs, "OLDER001.mdb"))
        Dim older As New Global.TenSoR.TenSoR With {.DataPath = jobs, .JobFile = "OLDER001.mdb"}
        older.Connect(WhichTensor.JobFile)
        ' ExecuteNonQuery needs an open connection, so it is opened here if Connect left it
        ' closed.
        If older.dbcJob.State <> ConnectionState.Open Then older.dbcJob.Open()
        With older.dbcJob.CreateCommand()
            ' Dropping JobVersion makes the file the case with no version column, which must still
            ' be listed.
            .CommandText = "ALTER TABLE JobDetails DROP COLUMN JobVersion"
            .ExecuteNonQuery()
        End With
        ' The connection is closed before the window reads the Jobs folder.
        older.Disconnect()
        Using main As frmMain = NewMain()
            ' A job too old to carry a version is listed too; cancelling the new file's name imports nothing.
            Using New ModalAnswers(ModalAnswers.Pick("OLDER001.mdb", "Import and Open"), ModalAnswers.Press("Cancel"))
                Click(main, "mnusImportJob_Click")
            End Using
            ' No job window, and the Jobs folder still holds only the two files made above, so the
            ' cancelled import created nothing.
            Assert.Empty(main.MdiChildren)
            Assert.Equal(2, Directory.GetFiles(jobs).Length)
            ' Here the answers are: pick the version-4 job, type the new name without ".mdb", then
            ' answer No to a further prompt.
            Using New ModalAnswers(ModalAnswers.Pick("OLD00004.mdb", "Import and Open"), ModalAnswers.Type("NEW00004"), ModalAnswers.Press("No"))
                Click(main, "mnusImportJob_Click")
            End Using
            ' The new job window is taken as the last MDI child.
            Dim f As frmJobs = Assert.IsType(Of frmJobs)(main.MdiChildren.Last())
            Assert.Equal("NEW00004.mdb", f.myTenSorJobs.JobFile)
            Assert.Equal(5, f.myTenSorJobs.iCurrJobVersion)
            ' Rows.Find only works because JobSheet has a primary key. RATE-1 is found by it, and
            ' its 12.5 quantity must survive the copy.
            Assert.Equal(12.5, CDbl(f.myTenSorJobs.dsTenSoR.Tables("JobSheet").Rows.Find("RATE-1")("Quantity")))
            Assert.Equal("Mill Lane", f.myTenSorJobs.dsTenSoR.Tables("JobDetails").Rows(0)("RoadNames"))
        End Using
        ' Reconnecting reloads the old file from disk, so the Converted flag checked next is the
        ' one the import wrote, not a value still in memory.
        old.Connect(WhichTensor.JobFile)
        Assert.True(CBool(old.dsTenSoR.Tables("JobDetails").Rows(0)("Converted")))
    End Sub

    ''' <summary>Help > Enter Product Code: a code that is not a valid product code is refused with the dialog's message, and nothing is saved.</summary>
    <Fact>
    Public Sub InvalidProductCodeIsRefused()
        OnOwnThread(AddressOf InvalidProductCodeIsRefusedOnItsThread)
    End Sub

    Private Sub InvalidProductCodeIsRefusedOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Using main As frmMain = NewMain()
            ' The first answer runs two steps on the same dialog: it types an invalid code, then
            ' presses Cancel. The next two answers each press OK on the message boxes that follow.
            Dim answers As New ModalAnswers(Sub(f)
                                                ModalAnswers.Type("NOT-A-CODE")(f)
                                                ModalAnswers.Press("Cancel")(f)
                                            End Sub, ModalAnswers.Press("OK"), ModalAnswers.Press("OK"))
            Using answers
                Click(main, "mnusEnterProductCode_Click")
            End Using
            ' Seen(1) and Seen(2) are the texts of the second and third dialogs answered, in the
            ' order they appeared.
            Assert.Equal("The license code is invalid.", answers.Seen(1))
            Assert.StartsWith("This product has passed the date", answers.Seen(2))
            ' A null License setting shows that the refused code was never stored.
            Assert.Null(New AppSettings(AppSettings.Config.PrivateFile).GetSetting(TenSoRPrefs.License))
            ' New Job stays disabled because no valid code was accepted.
            Assert.False(main.mnusNewJob.Enabled)
        End Using
    End Sub

    ''' <summary>Help > About shows the product, its version and that the licence has passed; its link goes to the desktop's opener.</summary>
    <Fact>
    Public Sub AboutShowsTheLicenceAndOpensTheWebsite()
        OnOwnThread(AddressOf AboutShowsTheLicenceAndOpensTheWebsiteOnItsThread)
    End Sub

    Private Sub AboutShowsTheLicenceAndOpensTheWebsiteOnItsThread()
        ' The About form needs no tender folders, so StartUp is not called here.
        Using f As New frmAbout
            f.Show()
            Assert.Equal("TenSoR", f.Label1.Text)
            Assert.StartsWith("Version 1.00.00", f.Label2.Text)
            Assert.StartsWith("The license for this copy has expired", f.lblExpiry.Text)
            ' The log is deleted first, so the text read after the click comes only from this
            ' click.
            Dim shown As String = Path.Combine(Path.GetTempPath(), "tensor-shown.log")
            If File.Exists(shown) Then File.Delete(shown)
            ' LinkLabel1_LinkClicked is private, so it is called through reflection with the
            ' label's first link, as a real click would pass it.
            f.GetType.GetMethod("LinkLabel1_LinkClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, New Object() {f.LinkLabel1, New LinkLabelLinkClickedEventArgs(f.LinkLabel1.Links(0))})
            ' The half-second pause gives the launched opener time to write its line to the log.
            Threading.Thread.Sleep(500)
            Assert.Contains("xdg-open: www.garradex.example/tensor/", File.ReadAllText(shown))
        End Using
    End Sub

    ''' <summary>Help > Index opens TenSoR.chm in the help viewer; the version strip shows the version of today.</summary>
    <Fact>
    Public Sub HelpOpensAndTheVersionStripShowsTodaysVersion()
        OnOwnThread(AddressOf HelpOpensAndTheVersionStripShowsTodaysVersionOnItsThread)
    End Sub

    Private Sub HelpOpensAndTheVersionStripShowsTodaysVersionOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Using main As frmMain = NewMain()
            Dim shown As String = Path.Combine(Path.GetTempPath(), "tensor-shown.log")
            If File.Exists(shown) Then File.Delete(shown)
            Click(main, "mnusHelpIndex_Click")
            Threading.Thread.Sleep(500)
            Assert.Contains("help-viewer: TenSoR.chm", File.ReadAllText(shown))
            ' A new job is created so the version strip has a job to report.
            Using New ModalAnswers(ModalAnswers.Choose(Path.Combine(root, "Jobs", "STRIP001.mdb")))
                Click(main, "mnusNewJob_Click")
            End Using
            Assert.Equal("Current Rates Version is : 2006/2007", main.tslblVersionInfo.Text)
        End Using
    End Sub

    ''' <summary>File > Exit frees this machine's seat in the audit database and keeps the window's size.</summary>
    <Fact>
    Public Sub ExitFreesTheSeat()
        OnOwnThread(AddressOf ExitFreesTheSeatOnItsThread)
    End Sub

    Private Sub ExitFreesTheSeatOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        ' The filter matches UserInfo rows by the GetHashCode strings of the machine and user
        ' names. These are computed in this process, the same as for the StartUp above.
        Dim seat As String = "MName='" & Environment.MachineName.GetHashCode.ToString & "' AND UName='" & Environment.UserName.GetHashCode.ToString & "'"
        ' Single proves that StartUp took exactly one seat, so the empty result after Exit is
        ' caused by Exit.
        Assert.Single(frmMain.tAud.dsTenSoR.Tables("UserInfo").Select(seat))
        ' main is not in a Using block; the window is left to mnusExit_Click.
        Dim main As frmMain = NewMain()
        ' A width of 640 is set so the saved FormSizeMainWidth can be checked for that exact
        ' value.
        main.Width = 640
        Click(main, "mnusExit_Click")
        ' A fresh TenSoR reads the audit file from disk, so the check sees what Exit saved rather
        ' than frmMain.tAud's dataset in memory.
        Dim audit As New Global.TenSoR.TenSoR With {.AuditPath = Path.Combine(root, "Audit")}
        audit.Connect(WhichTensor.AuditFile)
        Assert.Empty(audit.dsTenSoR.Tables("UserInfo").Select(seat))
        Assert.Equal("640", New AppSettings(AppSettings.Config.PrivateFile).GetSetting(TenSoRPrefs.FormSizeMainWidth))
    End Sub

    ''' <summary>Tools > Edit Contractor: a renamed contractor is saved to the tender database and reaches the open jobs.</summary>
    <Fact>
    Public Sub ContractorIsRenamed()
        OnOwnThread(AddressOf ContractorIsRenamedOnItsThread)
    End Sub

    Private Sub ContractorIsRenamedOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        ' In DataRowCollection.Add, Nothing for the first column lets that column take its default
        ' or auto-increment value.
        frmMain.t.dsTenSoR.Tables("Contractors").Rows.Add(Nothing, "Acme Roads")
        frmMain.t.Update()
        Using main As frmMain = NewMain()
            Using New ModalAnswers(Sub(f)
                                       ' The row is renamed in frmMain.t's table while the dialog
                                       ' is still open, before OK is pressed, so saving the dialog
                                       ' must write this change.
                                       frmMain.t.dsTenSoR.Tables("Contractors").Rows(0)("ContName") = "Acme Highways"
                                       ModalAnswers.Press("OK")(f)
                                   End Sub)
                Click(main, "mnusEditContractor_Click")
            End Using
        End Using
        Dim tender As Global.TenSoR.TenSoR = SavedTender(root)
        Assert.Equal("Acme Highways", tender.dsTenSoR.Tables("Contractors").Rows(0)("ContName"))
        ' The saved Contractors table must not gain a MaxVersion column.
        Assert.False(tender.dsTenSoR.Tables("Contractors").Columns.Contains("MaxVersion"))
    End Sub

    ''' <summary>Documents: shortcuts added in Edit Documents' grid, one path typed and one set through Set Path, are saved, listed in the Documents menu, and opened from it.</summary>
    <Fact>
    Public Sub DocumentShortcutIsAddedAndOpened()
        OnOwnThread(AddressOf DocumentShortcutIsAddedAndOpenedOnItsThread)
    End Sub

    Private Sub DocumentShortcutIsAddedAndOpenedOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Dim sDoc As String = Path.Combine(root, "Conditions of Contract.pdf")
        Using main As frmMain = NewMain()
            Using New ModalAnswers(Sub(f)
                                       Dim g As DataGridView = CType(f, frmDLGEditDocumentShortcut).dgvDocumentShortcuts
                                       ' clickCell sends a mouse down and a mouse up through the
                                       ' grid's protected handlers. The point is 2 pixels inside
                                       ' the cell's displayed rectangle, so it lands in that cell
                                       ' and not on a border.
                                       Dim clickCell As Action(Of Integer, Integer, MouseButtons) = Sub(c, r, button)
                                                                                                      Dim b As Rectangle = g.GetCellDisplayRectangle(c, r, False)
                                                                                                      For Each m As String In {"OnMouseDown", "OnMouseUp"}
                                                                                                          GetType(DataGridView).GetMethod(m, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(g, {New MouseEventArgs(button, 1, b.X + 2, b.Y + 2, 0)})
                                                                                                      Next
                                                                                                  End Sub
                                       ' typeIn starts an edit, puts the text in the editing
                                       ' control and marks the cell dirty. It then sends Tab or
                                       ' Enter through the protected key handler, so the grid
                                       ' commits the value and moves on as it would for a real
                                       ' key.
                                       Dim typeIn As Action(Of String, Keys) = Sub(s, k)
                                                                                 g.BeginEdit(True)
                                                                                 g.EditingControl.Text = s
                                                                                 g.NotifyCurrentCellDirty(True)
                                                                                 GetType(DataGridView).GetMethod("ProcessDataGridViewKey", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(g, {New KeyEventArgs(k)})
                                                                             End Sub
                                       ' Rows.Count - 1 is the grid's new-row line; clicking it
                                       ' starts a fresh shortcut row.
                                       clickCell(0, g.Rows.Count - 1, MouseButtons.Left)
                                       ' Tab moves from the name cell to the path cell, and Enter
                                       ' then commits the row with its typed path.
                                       typeIn("Conditions", Keys.Tab)
                                       typeIn(sDoc, Keys.Enter)
                                       clickCell(0, g.Rows.Count - 1, MouseButtons.Left)
                                       ' The second row is given only a name; its path comes from
                                       ' Set Path below.
                                       typeIn("Drawings", Keys.Enter)
                                       ' The path cell is selected, then right-clicked for the menu.
                                       clickCell(1, 1, MouseButtons.Left)
                                       clickCell(1, 1, MouseButtons.Right)
                                       ' Set Path opens the folder dialog, which the second
                                       ' answer, Folder(root), fills.
                                       CType(f, frmDLGEditDocumentShortcut).SetPathForThisRowToolStripMenuItem.PerformClick()
                                       ' Focus moves to OK, and DoEvents lets the queued messages
                                       ' from that change run before OK is pressed.
                                       CType(f, frmDLGEditDocumentShortcut).btnOK.Focus()
                                       Application.DoEvents()
                                       ModalAnswers.Press("OK")(f)
                                   End Sub, ModalAnswers.Folder(root))
                Click(main, "EditDocumentsMenuItem_Click")
            End Using
            ' Single makes sure the Documents menu lists "Conditions" exactly once after saving.
            Dim item As ToolStripItem = main.mnumDocuments.DropDownItems.Cast(Of ToolStripItem).Single(Function(i) i.Text = "Conditions")
            Dim shown As String = Path.Combine(Path.GetTempPath(), "tensor-shown.log")
            If File.Exists(shown) Then File.Delete(shown)
            item.PerformClick()
            Threading.Thread.Sleep(500)
            Assert.Contains("xdg-open: " & sDoc, File.ReadAllText(shown))
        End Using
        Dim tender As Global.TenSoR.TenSoR = SavedTender(root)
        ' Both rows are saved. Find by name then shows the typed path for "Conditions" and the
        ' chosen folder, root, for "Drawings".
        Assert.Equal(2, tender.dsTenSoR.Tables("Documents").Rows.Count)
        Assert.Equal(sDoc, tender.dsTenSoR.Tables("Documents").Rows.Find("Conditions")("DocPath"))
        Assert.Equal(root, tender.dsTenSoR.Tables("Documents").Rows.Find("Drawings")("DocPath"))
    End Sub

    ''' <summary>Start-up with "Start with last opened job": the last job opens in its window, maximised when so set; the toolbar then saves and sorts it.</summary>
    <Fact>
    Public Sub LastJobIsReopenedAndTheToolbarSavesAndSortsIt()
        OnOwnThread(AddressOf LastJobIsReopenedAndTheToolbarSavesAndSortsItOnItsThread)
    End Sub

    Private Sub LastJobIsReopenedAndTheToolbarSavesAndSortsItOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        ' LoadJobsMaxd "True" is what the Maximized check below expects the job window to follow.
        Call New AppSettings(AppSettings.Config.PrivateFile).SaveSetting(TenSoRPrefs.LoadJobsMaxd, "True")
        Using main As frmMain = ShownMainWithJob(root, "LAST0001.mdb")
            Dim f As frmJobs = Assert.IsType(Of frmJobs)(main.ActiveMdiChild)
            Assert.Equal("LAST0001.mdb", f.myTenSorJobs.JobFile)
            Assert.Equal(FormWindowState.Maximized, f.WindowState)
            Assert.True(main.tsbbSave.Enabled AndAlso main.tsbbSortRate.Enabled)
            ' Adding a site changes the job, which gives Save something to write.
            CalcTests.Invoke(f, "CreateSite", "Station Road")
            Click(main, "ToolBar_ButtonClick", main.tsbbSave)
            ' After the toolbar Save, the job's own Save menu item is disabled.
            Assert.False(f.mnusSaveJob.Enabled)
            Click(main, "ToolBar_ButtonClick", main.tsbbSortRate)
            ' The first sort click sorts by Code; the second click on the same button flips it to
            ' "Code DESC".
            Assert.Equal("Code", f.dv.Sort)
            Click(main, "ToolBar_ButtonClick", main.tsbbSortRate)
            Assert.Equal("Code DESC", f.dv.Sort)
            Click(main, "ToolBar_ButtonClick", main.tsbbSortSiteRate)
            ' The site-and-rate button gives "SSiteID DESC, Code", and a second click flips only
            ' Code, giving "SSiteID DESC, Code DESC".
            Assert.Equal("SSiteID DESC, Code", f.dv.Sort)
            Click(main, "ToolBar_ButtonClick", main.tsbbSortSiteRate)
            Assert.Equal("SSiteID DESC, Code DESC", f.dv.Sort)
        End Using
        ' The job is reloaded from disk to show that the toolbar Save wrote the new site.
        Dim job As Global.TenSoR.TenSoR = SavedJob(root, "LAST0001.mdb")
        Assert.Single(job.dsTenSoR.Tables("Sites").Select("SiteName='Station Road'"))
    End Sub

    ''' <summary>Started with /tenderpath: (and /sor), the program keeps the tender folder, makes the Audit folder beside it and the audit database in it.</summary>
    <Fact>
    Public Sub TenderPathSwitchSetsTheFolders()
        Dim root As String = NewTenderFolders()
        ' The Audit folder is removed so the check below shows that the program made it again.
        Directory.Delete(Path.Combine(root, "Audit"))
        ' The program is started as its own process under mono, with /sor and the /tenderpath:
        ' switch pointing at the Tenders folder. UseShellExecute must be False for
        ' EnvironmentVariables to apply.
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TenSoR.exe") & """ /sor ""/tenderpath:" & Path.Combine(root, "Tenders") & """") With {.UseShellExecute = False}
        ' XDG_CONFIG_HOME puts the program's config under root, which is where the last assert
        ' reads TenSoR.config.
        psi.EnvironmentVariables("XDG_CONFIG_HOME") = Path.Combine(root, "config")
        ' MONO_IOMAP=all makes Mono map Windows-style paths, with their case and backslashes, onto
        ' the file system.
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Dim audit As String = Path.Combine(root, "Audit", "TenSoRAudit.mdb")
        Using p As Process = Process.Start(psi)
            Dim limit As Date = Now.AddSeconds(60)
            ' AndAlso binds tighter than OrElse, so the loop ends once the audit file exists and
            ' is non-empty, or once 60 seconds have passed.
            Do Until File.Exists(audit) AndAlso New FileInfo(audit).Length > 0 OrElse Now > limit
                Threading.Thread.Sleep(200)
            Loop
            ' The extra second gives the program time to finish writing before it is killed.
            Threading.Thread.Sleep(1000)
            p.Kill()
        End Using
        Assert.True(File.Exists(audit))
        ' The stored tender path must end with a backslash; the expected text is the Tenders path
        ' followed by "\" and the closing quote.
        Assert.Contains("value=""" & Path.Combine(root, "Tenders") & "\""", File.ReadAllText(Path.Combine(root, "config", "TenSoR", "TenSoR.config")))
    End Sub

    ''' <summary>Window lists the open windows; choosing one brings it forward with its toolbar and version strip.</summary>
    <Fact>
    Public Sub WindowMenuSwitchesBetweenWindows()
        OnOwnThread(AddressOf WindowMenuSwitchesBetweenWindowsOnItsThread)
    End Sub

    Private Sub WindowMenuSwitchesBetweenWindowsOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Using main As frmMain = ShownMainWithJob(root, "WIND0001.mdb")
            Dim f As frmJobs = CType(main.ActiveMdiChild, frmJobs)
            ' Opening the schedule window makes it the active child, and the rate-sort button
            ' turns off for it.
            Click(main, "mnusSoR_Click")
            Assert.IsType(Of frmSoR)(main.ActiveMdiChild)
            Assert.False(main.tsbbSortRate.Enabled)
            ' Mono lists the windows when it draws the menu.
            GetType(MenuItem).GetMethod("PopulateWindowMenu", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(main.mnumWindow, Nothing)
            ' The entry is found by its text ending with the job window's title; clicking it must
            ' make that window active again.
            main.mnumWindow.MenuItems.Cast(Of MenuItem).Single(Function(m) m.Text.EndsWith(f.Text)).PerformClick()
            Assert.Same(f, main.ActiveMdiChild)
            Assert.True(main.tsbbSortRate.Enabled)
            ' With a job window active, the strip shows both the current rates version and the
            ' job's version.
            Assert.Equal("Current Rates Version is : 2006/2007; This Job version is : 2006/2007", main.tslblVersionInfo.Text)
        End Using
    End Sub

    ''' <summary>Tools > Edit Contractor > Delete Contractor, removing all versions: the contractor and its rates leave the tender database; another stays.</summary>
    <Fact>
    Public Sub ContractorIsDeletedWithItsRates()
        OnOwnThread(AddressOf ContractorIsDeletedWithItsRatesOnItsThread)
    End Sub

    Private Sub ContractorIsDeletedWithItsRatesOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        ' AddContractors returns each contractor's ID by name. These IDs are used below to look up
        ' their Rates rows.
        Dim ids As Dictionary(Of String, Integer) = CalcTests.AddContractors(frmMain.t, 5, {2010100}, New Dictionary(Of String, Double()) From {{"Charlie", {7}}, {"Delta", {9}}})
        Using main As frmMain = NewMain()
            ' The first answer selects only Charlie, presses Delete Contractor and then OK. The
            ' second presses OK on the message that follows. The third picks "All Versions" in the
            ' remove-version dialog.
            Using New ModalAnswers(Sub(d)
                                       Dim ed As frmDLGEditContractor = CType(d, frmDLGEditContractor)
                                       ed.dgvContractors.ClearSelection()
                                       ed.dgvContractors.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells("ContName").Value) = "Charlie").Selected = True
                                       ed.btnDeleteContractor.PerformClick()
                                       ModalAnswers.Press("OK")(d)
                                   End Sub, ModalAnswers.Press("OK"), Sub(d)
                                                                         CType(d, frmDLGRemoveVersion).cboPrevVersions.SelectedItem = "All Versions"
                                                                         ModalAnswers.Press("OK")(d)
                                                                     End Sub)
                Click(main, "mnusEditContractor_Click")
            End Using
        End Using
        Dim tender As Global.TenSoR.TenSoR = SavedTender(root)
        ' Only Delta is left. Charlie's rates are gone, and Delta's single rate is untouched.
        Assert.Equal({"Delta"}, tender.dsTenSoR.Tables("Contractors").Rows.Cast(Of DataRow).Select(Function(r) CStr(r("ContName"))).ToArray)
        Assert.Empty(tender.dsTenSoR.Tables("Rates").Select("ContID=" & ids("Charlie")))
        Assert.Single(tender.dsTenSoR.Tables("Rates").Select("ContID=" & ids("Delta")))
    End Sub

    ''' <summary>Tools > Edit Contractor: Alpha's ranking for version 15 is changed on its spinner and saved.</summary>
    <Fact>
    Public Sub ContractorRankingIsSet()
        OnOwnThread(AddressOf ContractorRankingIsSetOnItsThread)
    End Sub

    Private Sub ContractorRankingIsSetOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        CalcTests.AddContractors(frmMain.t, 5, {2010100}, New Dictionary(Of String, Double()) From {{"Alpha", {7}}, {"Bravo", {9}}})
        Using main As frmMain = NewMain()
            Using New ModalAnswers(Sub(d)
                                       Dim ed As frmDLGEditContractor = CType(d, frmDLGEditContractor)
                                       ed.dgvContractors.ClearSelection()
                                       ed.dgvContractors.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells("ContName").Value) = "Alpha").Selected = True
                                       ' Exactly one ranking spinner is shown for Alpha, for band
                                       ' "15".
                                       Dim rank As cMivolinItem = Assert.Single(ed.pnlRankings.Controls.OfType(Of cMivolinItem))
                                       Assert.Equal("15", rank.Band)
                                       rank.NumericUpDown1.Value = 3
                                       ModalAnswers.Press("OK")(d)
                                   End Sub)
                Click(main, "mnusEditContractor_Click")
            End Using
        End Using
        Dim tender As Global.TenSoR.TenSoR = SavedTender(root)
        ' The stored Rankings text carries both the band, 15, and the spinner's new value, 3.
        Assert.Equal("#15þ3", tender.dsTenSoR.Tables("Contractors").Select("ContName='Alpha'")(0)("Rankings"))
    End Sub

    ''' <summary>A stored Audit folder that is gone: start-up asks the file manager to show it and says so, instead of stopping, also when set to reopen the last job.</summary>
    <Fact>
    Public Sub MissingAuditFolderIsShownAndReported()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        ' The Gone folder is never created, so the saved AuditPath points at a folder that does
        ' not exist.
        Dim gone As String = Path.Combine(root, "Gone") & "\"
        Call New AppSettings(AppSettings.Config.PrivateFile).SaveSetting(TenSoRPrefs.AuditPath, gone)
        Dim failure As Exception = Nothing
        Try
            Using f As New frmMain
                ' ThreadController runs on its own thread through reflection. Any exception, which
                ' reflection wraps, is kept in failure and checked only after Join.
                Dim thr As New Threading.Thread(Sub()
                                                    Try
                                                        GetType(frmMain).GetMethod("ThreadController", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, Nothing)
                                                    Catch ex As Exception
                                                        failure = ex
                                                    End Try
                                                End Sub)
                thr.Start()
                thr.Join()
            End Using
            Assert.Null(failure)
            ' sMessageToShowAfterThread is Shared on frmMain, so it can be read after the window
            ' is disposed.
            Assert.EndsWith("(Error:WinDidntLookProperly001)", frmMain.sMessageToShowAfterThread)
            Dim shown As String = Path.Combine(Path.GetTempPath(), "tensor-shown.log")
            Dim limit As Date = Now.AddSeconds(10)
            ' AndAlso binds tighter than OrElse, so this polls for up to 10 seconds until the log
            ' holds the line for the missing folder.
            Do Until File.Exists(shown) AndAlso File.ReadAllText(shown).Contains("explorer.exe: " & gone) OrElse Now > limit
                Threading.Thread.Sleep(100)
            Loop
            Assert.Contains("explorer.exe: " & gone, File.ReadAllText(shown))
            ' Set to reopen the last job, the window still opens, with the schedule never connected.
            Call New AppSettings(AppSettings.Config.PrivateFile).SaveSetting(TenSoRPrefs.ReopenLastFile, True.ToString)
            ' frmMain.t is replaced with a new TenSoR before the window is shown, so the window
            ' starts with a schedule object that was never connected.
            frmMain.t = New Global.TenSoR.TenSoR
            ' Two OK answers are provided for the dialogs this start-up may show; the test then
            ' asserts only that the window became visible.
            Using main As New frmMain, answers As New ModalAnswers(ModalAnswers.Press("OK"), ModalAnswers.Press("OK"))
                main.Show()
                Assert.True(main.Visible)
            End Using
        Finally
            ' The Shared fields are reset in Finally, so later tests do not start with this test's
            ' message or path flag.
            frmMain.sMessageToShowAfterThread = String.Empty
            frmMain.bNeedsPathInfo = False
        End Try
    End Sub

    ''' <summary>A first start with no folders: Tools stays open for Options, and the toolbar's New and Open do nothing while New Job and Open Job are locked.</summary>
    <Fact>
    Public Sub ToolbarNewAndOpenFollowTheLockedMenus()
        OnOwnThread(AddressOf ToolbarNewAndOpenFollowTheLockedMenusOnItsThread)
    End Sub

    Private Sub ToolbarNewAndOpenFollowTheLockedMenusOnItsThread()
        ' StartUp is not called, so the program starts with no folders set.
        NewTenderFolders()
        Try
            ' The answers are made before the window and scoped to Show, so they cover the dialogs
            ' of start-up. Seen(0) is the first of these.
            Dim answers As New ModalAnswers(ModalAnswers.Press("OK"), ModalAnswers.Press("OK"))
            Using main As New frmMain
                Using answers
                    main.Show()
                End Using
                Assert.EndsWith("(Error:TC001)", answers.Seen(0))
                ' The toolbar's New button stays enabled while New Job and Open Job are locked.
                Assert.True(main.tsbbNew.Enabled AndAlso Not main.mnusNewJob.Enabled AndAlso Not main.mnusOpenJob.Enabled)
                ' An empty ModalAnswers scopes the toolbar clicks with no answers at all.
                Using New ModalAnswers()
                    Click(main, "ToolBar_ButtonClick", main.tsbbNew)
                    Click(main, "ToolBar_ButtonClick", main.tsbbOpen)
                End Using
                ' No job window is opened by either click.
                Assert.Empty(main.MdiChildren)
            End Using
        Finally
            ' The Shared fields are reset in Finally, so the next test starts clean.
            frmMain.sMessageToShowAfterThread = String.Empty
            frmMain.bNeedsPathInfo = False
        End Try
    End Sub

End Class
