Imports System.IO
Imports TenSoR

''' <summary>The pages of Tools > Options, driven through the dialog's own controls.</summary>
Public Class OptionsTests

    ''' <summary>
    ''' Runs the main form's private Options menu handler by reflection, passing a null sender and
    ''' empty event args. It then takes the last frmOptions in the open-forms list. The tests go on
    ''' to drive this form and dispose it with Using.
    ''' </summary>
    Friend Shared Function OpenOptions(ByVal main As frmMain) As frmOptions
        main.GetType.GetMethod("mnusOptions_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(main, New Object() {Nothing, EventArgs.Empty})
        Return Application.OpenForms.OfType(Of frmOptions).Last()
    End Function

    ''' <summary>
    ''' A new AppSettings is built on each call, so every assertion reads the private config file as
    ''' it stands at that moment rather than through an instance kept by the test.
    ''' </summary>
    Private Shared Function Setting(ByVal pKey As TenSoRPrefs) As String
        Return New AppSettings(AppSettings.Config.PrivateFile).GetSetting(pKey)
    End Function

    ''' <summary>The Tenders and Jobs folders are chosen; the Audit folder beside Tenders is made; all three are kept for the restart.</summary>
    <Fact>
    Public Sub FoldersAreSetAndTheAuditFolderMade()
        ' The test body is passed to OnOwnThread as a delegate; the steps themselves are in the
        ' matching OnItsThread method below.
        OnOwnThread(AddressOf FoldersAreSetAndTheAuditFolderMadeOnItsThread)
    End Sub

    Private Sub FoldersAreSetAndTheAuditFolderMadeOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Dim other As String = Path.Combine(root, "Elsewhere")
        ' Only Tenders and Jobs are created under Elsewhere, so the Audit folder checked at the
        ' end can only have come from the Options dialog.
        Directory.CreateDirectory(Path.Combine(other, "Tenders"))
        Directory.CreateDirectory(Path.Combine(other, "Jobs"))
        Using main As frmMain = NewMain(), f As frmOptions = OpenOptions(main)
            ' The folder dialog opened by the button is answered with this path. Dispose at End
            ' Using asserts that exactly the one answer was used and one dialog seen, and rethrows
            ' anything the answer threw.
            Using New ModalAnswers(ModalAnswers.Folder(Path.Combine(other, "Tenders")))
                f.btnTendersFolder.PerformClick()
            End Using
            Using New ModalAnswers(ModalAnswers.Folder(Path.Combine(other, "Jobs")))
                f.btnJobsFolder.PerformClick()
            End Using
            ' Kept in a variable outside the Using so Seen can still be read after Dispose. Cancel
            ' declines the restart prompt that OK raises.
            Dim answers As New ModalAnswers(ModalAnswers.Press("Cancel"))
            Using answers
                f.btnOK.PerformClick()
            End Using
            Assert.StartsWith("TenSoR will now re-start", answers.Seen(0))
        End Using
        ' Audit is expected beside the new Tenders folder, and all three saved paths end in a
        ' backslash.
        Assert.True(Directory.Exists(Path.Combine(other, "Audit")))
        Assert.Equal(Path.Combine(other, "Tenders") & "\", Setting(TenSoRPrefs.TenderPath))
        Assert.Equal(Path.Combine(other, "Audit") & "\", Setting(TenSoRPrefs.AuditPath))
        Assert.Equal(Path.Combine(other, "Jobs") & "\", Setting(TenSoRPrefs.JobPath))
    End Sub

    ''' <summary>A folder that doesn't exist is refused with the dialog's message, and the setting kept, also when OK saves a new Tenders folder with it.</summary>
    <Fact>
    Public Sub MissingFolderIsRefused()
        OnOwnThread(AddressOf MissingFolderIsRefusedOnItsThread)
    End Sub

    Private Sub MissingFolderIsRefusedOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Using main As frmMain = NewMain(), f As frmOptions = OpenOptions(main)
            ' Nowhere is never created, so Jobs now names a missing folder.
            f.txtJobs.Text = Path.Combine(root, "Nowhere")
            ' The single OK dismisses the refusal message. Assert.Single then shows that Apply
            ' raised no other modal, and the form is still visible afterwards.
            Dim answers As New ModalAnswers(ModalAnswers.Press("OK"))
            Using answers
                f.btnApply.PerformClick()
            End Using
            Assert.Single(answers.Seen)
            Assert.True(f.Visible)
            ' A new Tenders folder as well: OK, the restart declined, leaves the dialog open on the missing Jobs folder.
            Dim tenders As String = Path.Combine(root, "Elsewhere", "Tenders")
            Directory.CreateDirectory(tenders)
            Using New ModalAnswers(ModalAnswers.Folder(tenders))
                f.btnTendersFolder.PerformClick()
            End Using
            answers = New ModalAnswers(ModalAnswers.Press("OK"), ModalAnswers.Press("Cancel"))
            Using answers
                f.btnOK.PerformClick()
            End Using
            Assert.StartsWith("TenSoR will now re-start", answers.Seen(1))
            Assert.True(f.Visible)
        End Using
        ' The Jobs setting is the one StartUp left, ending in a forward slash. The missing folder
        ' was never saved.
        Assert.Equal(Path.Combine(root, "Jobs") & "/", Setting(TenSoRPrefs.JobPath))
    End Sub

    ''' <summary>Job history: the number of jobs kept is saved, and Clear Job History empties the list and the File menu.</summary>
    <Fact>
    Public Sub JobHistoryIsSizedAndCleared()
        OnOwnThread(AddressOf JobHistoryIsSizedAndClearedOnItsThread)
    End Sub

    Private Sub JobHistoryIsSizedAndClearedOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Dim aps As New AppSettings(AppSettings.Config.PrivateFile)
        ' The limit is set to 5 before anything is remembered, so lowering it to 3 later is a real
        ' change.
        aps.SaveSetting(TenSoRPrefs.MaxFilesToRemember, "5")
        ' Puts A.mdb into the remembered-jobs history, so there is something for Clear Job History
        ' to remove.
        frmMain.t.MovePrevFileNamesDown("A.mdb", Path.Combine(root, "Jobs"), "", "")
        Using main As frmMain = NewMain(), f As frmOptions = OpenOptions(main)
            ' Fills the File menu from the history first. Without this there would be no numbered
            ' entry, and the check at the end would pass trivially.
            main.GetType.GetMethod("AddFileNamesToMenu", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(main, Nothing)
            f.udMaxFilesToRemember.Value = 3
            f.btnApply.PerformClick()
            Assert.Equal("3", Setting(TenSoRPrefs.MaxFilesToRemember))
            Assert.Equal("", aps.GetSetting("9993"))
            f.btnClearRememberedJobs.PerformClick()
            Assert.Equal("", aps.GetSetting("9991"))
            ' Remembered jobs show in the File menu with text starting "&1", "&2" and so on, and
            ' after clearing none starting "&1" is left.
            Assert.DoesNotContain(main.mnumFile.MenuItems.Cast(Of MenuItem), Function(m) m.Text.StartsWith("&1"))
        End Using
    End Sub

    ''' <summary>Schedule colours: a colour chosen for a level is saved where the job sheet's columns and the next Options read it.</summary>
    <Fact>
    Public Sub ScheduleColourIsSavedAndReadBack()
        OnOwnThread(AddressOf ScheduleColourIsSavedAndReadBackOnItsThread)
    End Sub

    Private Sub ScheduleColourIsSavedAndReadBackOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Using main As frmMain = NewMain()
            Using f As frmOptions = OpenOptions(main)
                ' The first child of the first root node stands for one schedule level, and the
                ' colour applies to the selected node.
                f.TreeView1.SelectedNode = f.TreeView1.Nodes(0).FirstNode
                ' Choice sets Color on the dialog's owner object, which is reached through its
                ' private owner field, then presses OK.
                Using New ModalAnswers(ModalAnswers.Choice("Color", Color.FromArgb(255, 10, 20, 30)))
                    f.btnChangeColour.PerformClick()
                End Using
                f.chkEnglish.Checked = True
                f.btnApply.PerformClick()
            End Using
            ' The colour is saved as the string of its ARGB integer. Here 0xFF0A141E gives
            ' "-16116706".
            Assert.Equal(Color.FromArgb(255, 10, 20, 30).ToArgb.ToString, Setting(TenSoRPrefs.ColourSeries))
            Assert.Equal("True", Setting(TenSoRPrefs.EnglishDescriptions))
            ' A second Options form opened on the same main form must read the saved colour back
            ' into the node's ForeColor.
            Using f As frmOptions = OpenOptions(main)
                Assert.Equal(Color.FromArgb(255, 10, 20, 30).ToArgb, f.TreeView1.Nodes(0).FirstNode.ForeColor.ToArgb)
            End Using
        End Using
    End Sub

    ''' <summary>AutoSave, job-sheet display and running totals are saved, and an open job window's auto-save follows.</summary>
    <Fact>
    Public Sub AutoSaveDisplayAndRunningTotalsAreSaved()
        OnOwnThread(AddressOf AutoSaveDisplayAndRunningTotalsAreSavedOnItsThread)
    End Sub

    Private Sub AutoSaveDisplayAndRunningTotalsAreSavedOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Using main As frmMain = NewMain()
            ' The new-job file dialog gets this path typed into its editable combo box, then Open
            ' or Save is pressed.
            Using New ModalAnswers(ModalAnswers.Choose(Path.Combine(root, "Jobs", "AUTO0001.mdb")))
                main.GetType.GetMethod("mnusNewJob_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(main, New Object() {Nothing, EventArgs.Empty})
            End Using
            ' The new job window is the main form's first MDI child.
            Dim job As frmJobs = CType(main.MdiChildren(0), frmJobs)
            Using f As frmOptions = OpenOptions(main)
                ' Both check boxes are toggled rather than set, so the saved value differs from
                ' the starting one whatever that was.
                f.cbAutoSave.Checked = Not f.cbAutoSave.Checked
                f.udSaveInterval.Value = 7
                f.cbSubSiteNameShow.Checked = Not f.cbSubSiteNameShow.Checked
                f.cbSortSites.Checked = True
                f.udNoOfRunningTots.Value = 4
                f.btnApply.PerformClick()
                Assert.Equal(f.cbAutoSave.Checked.ToString, Setting(TenSoRPrefs.AutoSaveOn))
                ' Apply must also reach the already open job window's auto-save timer.
                Assert.Equal(f.cbAutoSave.Checked, job.tmrAutoSave.Enabled)
                Assert.Equal(f.cbSubSiteNameShow.Checked.ToString, Setting(TenSoRPrefs.SubSiteNameShow))
            End Using
            Assert.Equal("7", Setting(TenSoRPrefs.AutoSaveInterval))
            ' The interval is saved in minutes and used in milliseconds: 7 × 60 × 1000 = 420000.
            Assert.Equal(7 * 60 * 1000, job.tmrAutoSave.Interval)
            Assert.Equal("True", Setting(TenSoRPrefs.SortSitesOn))
            ' Sorting must show both in the job window's menu check and in its site tree.
            Assert.Equal({True, True}, {job.mnusSortSite.Checked, job.tvSites.Sorted})
            Assert.Equal("4", Setting(TenSoRPrefs.RunningTotNumber))
        End Using
    End Sub

    ''' <summary>Report fonts: a font chosen for a report level is saved under that level's keys.</summary>
    <Fact>
    Public Sub ReportFontIsSaved()
        OnOwnThread(AddressOf ReportFontIsSavedOnItsThread)
    End Sub

    Private Sub ReportFontIsSavedOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Using main As frmMain = NewMain(), f As frmOptions = OpenOptions(main)
            f.tvReportColours.SelectedNode = f.tvReportColours.Nodes(0).FirstNode
            ' The font is set through the dialog's owner as the colour was. Only the selected
            ' report level's keys are checked.
            Using New ModalAnswers(ModalAnswers.Choice("Font", New Font("DejaVu Serif", 14, FontStyle.Bold)))
                f.btnRptFont.PerformClick()
            End Using
            f.btnApply.PerformClick()
        End Using
        Assert.Equal("DejaVu Serif", Setting(TenSoRPrefs.RptSeriesFontName))
        Assert.Equal("14", Setting(TenSoRPrefs.RptSeriesFontSize))
        ' In Visual Basic, CStr of an enum gives its number, so Bold is expected as "1".
        Assert.Equal(CStr(FontStyle.Bold), Setting(TenSoRPrefs.RptSeriesFontStyle))
    End Sub

    ''' <summary>Printer margins: the margins entered are saved where the report page reads them.</summary>
    <Fact>
    Public Sub PrinterMarginsAreSavedForTheReports()
        OnOwnThread(AddressOf PrinterMarginsAreSavedForTheReportsOnItsThread)
    End Sub

    Private Sub PrinterMarginsAreSavedForTheReportsOnItsThread()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Using main As frmMain = NewMain(), f As frmOptions = OpenOptions(main)
            ' The margins dialog is answered by this inline action, which casts the form to
            ' frmDLGPrinterMargins, fills two fields and presses OK. No Apply follows, so the
            ' dialog's OK must save on its own.
            Using New ModalAnswers(Sub(d)
                                       CType(d, frmDLGPrinterMargins).udLeft.Value = 30
                                       CType(d, frmDLGPrinterMargins).udTop.Value = 12
                                       ModalAnswers.Press("OK")(d)
                                   End Sub)
                f.btnRptMargins.PerformClick()
            End Using
        End Using
        Assert.Equal("30", Setting(TenSoRPrefs.RptMarginsLeft))
        Dim doc As New TensPrintDoc
        ' Page margins are in hundredths of an inch. A metric region reads the saved value as
        ' millimetres (3.937 per mm), so 30 gives CInt(118.11) = 118. Otherwise it reads inches,
        ' so 30 gives 3000.
        Dim perUnit As Single = If(Globalization.RegionInfo.CurrentRegion.IsMetric, 3.937F, 100)
        Assert.Equal(CInt(30 * perUnit), doc.DefaultPageSettings.Margins.Left)
        Assert.Equal(CInt(12 * perUnit), doc.DefaultPageSettings.Margins.Top)
    End Sub

    ''' <summary>With no margins saved, the first report saves its margins in the unit they are read in, so the reports after it keep them.</summary>
    <Fact>
    Public Sub ReportsAfterTheFirstKeepItsMargins()
        ' No StartUp or own thread here; only the fresh folders are needed before the first
        ' document is made.
        NewTenderFolders()
        Dim first As New TensPrintDoc
        ' The second document is made after the first, so equal Margins, compared by their four
        ' values, show it picked up what the first saved.
        Assert.Equal(first.DefaultPageSettings.Margins, New TensPrintDoc().DefaultPageSettings.Margins)
    End Sub

End Class
