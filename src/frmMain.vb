' Acts as the main MDI window of the application and runs its start-up. Load reads command-line
' switches, blocks a second running copy and shows a splash screen. It then starts
' ThreadController on a worker thread and waits for it with Join. ThreadController connects the
' audit database (tAud) and the tender database (t), adds any missing tables and columns, checks
' the audit checksums and claims a user seat. It reports back only through the shared fields that
' Load reads after Join. Every way of opening a job (new, open, import, a numbered recent-file
' item) follows the same path: it records the job in tAud's Jobs and FileLocs tables, shifts the
' recent list with t.MovePrevFileNamesDown, rebuilds the numbered File items and calls OpenJob. On
' closing, the form frees this machine's UserInfo seat and saves the window size.
Imports System.Data
Imports System.Data.Common
Imports System.Threading
Imports System.Environment
Imports Microsoft.Win32.RegistryKey
Imports System.Data.SqlClient
Imports System.Windows.Forms.Application

Public Class frmMain

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Tender database wrapper, Shared so other forms and the Shared RemovePrevFileLinks can reach
    ''' it. ThreadController replaces it with a new instance when a schema upgrade needs a reload,
    ''' so code should read t each time rather than keep its own reference.
    ''' </summary>
    Public Shared t As TenSoR = New TenSoR
    ''' <summary>
    ''' Audit database wrapper holding the Jobs, FileLocs, UserInfo and RefusedConts tables that job
    ''' tracking, checksum checks and seat counting use.
    ''' </summary>
    Public Shared tAud As TenSoR = New TenSoR

    ''' <summary>
    ''' Every path, the recent-file slots, the licence code and the window size are read and written
    ''' through this settings object, keyed by TenSoRPrefs values.
    ''' </summary>
    Private M_AppSett As AppSettings = New AppSettings(AppSettings.Config.PrivateFile)

    ''' <summary>
    ''' Worker thread that runs ThreadController. Load blocks on it with Join, and Closing aborts it
    ''' if it has not stopped.
    ''' </summary>
    Public Shared Thr As Thread
    ''' <summary>
    ''' Set to Me in Load. The Shared RemovePrevFileLinks reaches the menu through it, so that
    ''' method can only run after Load has begun.
    ''' </summary>
    Public Shared FrmMain As System.Windows.Forms.Form
    ''' <summary>
    ''' Set by the worker. Early exits for missing paths set it True so the menus unlock and Options
    ''' can be reached. At the end of a full load it holds whether TheBigTable with CodeParent is
    ''' available, and Load copies it onto the four top menus.
    ''' </summary>
    Public Shared bIsFinishedLoading As Boolean = False
    ''' <summary>
    ''' The worker leaves a message here instead of showing it, and Load shows it after Join when
    ''' the text is not empty.
    ''' </summary>
    Public Shared sMessageToShowAfterThread As String = String.Empty
    ''' <summary>
    ''' Progress text rewritten at each loading step.
    ''' </summary>
    Public Shared sSplashText As String = ""
    Public Shared SitePasteAvailable As Boolean = False
    ''' <summary>
    ''' Relative help file name passed straight to Help.ShowHelp.
    ''' </summary>
    Private helpfile As String = "TenSoR.chm"
    ''' <summary>
    ''' True when the audit or tender path is missing or not found. Load then forces Tools on (so
    ''' Options is reachable) and turns off the SoR and rates-change items. Closing skips the seat
    ''' release when it is set.
    ''' </summary>
    Public Shared bNeedsPathInfo As Boolean = False
    ''' <summary>
    ''' Start of loading, used only to print how long ThreadController took.
    ''' </summary>
    Private tStart As Date

    ' constant for default "not set" value (tShould REALLY be Localized...)
    Private Const sNOTSETYET As String = "<not set yet>"

    ''' <summary>
    ''' Recent-file items get this MergeOrder, and ThreadController finds them again by it to enable
    ''' or disable them. Other File menu items must not use the same value.
    ''' </summary>
    Private mMergeOrderForLastFilesMenuItems As Integer = 3
    ''' <summary>
    ''' Kept so the SoR window is reused. It is recreated only when it was never made or has been
    ''' closed, because a closed form is disposed and cannot be shown again.
    ''' </summary>
    Private fSOR As frmSoR
    Private fRC As frmRatesChange
    ''' <summary>
    ''' The root of the system folder, e.g. "C:\"; used as the starting folder of
    ''' the browse dialog.
    ''' </summary>
    Private RootDrive As String = IO.Path.GetPathRoot(System.Environment.GetFolderPath(Environment.SpecialFolder.System) & IO.Path.DirectorySeparatorChar)
    ''' <summary>
    ''' A double-quote character, trimmed from both ends of the /tenderpath argument value.
    ''' </summary>
    Public Shared GARRADEXSpeechMarks As String = Convert.ToChar(34)
    ''' <summary>
    ''' These four flags are set only from command-line switches in Load. They decide which menu
    ''' items are visible and whether the single-instance check is skipped.
    ''' </summary>
    Private ChangeRatesMode As Boolean = False
    Private SoRMode As Boolean = False
    Private ReloadingMode As Boolean = False
    Private EditDocumentsEnabled As Boolean = False

    ''' <summary>
    ''' A closed MDI child is disposed, so both the Nothing check and the IsDisposed check lead to a
    ''' fresh window. Otherwise the existing one is shown again.
    ''' </summary>
    Private Sub mnusSoR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnusSoR.Click
        If fSOR Is Nothing Then fSOR = New frmSoR
        If fSOR.IsDisposed Then fSOR = New frmSoR
        fSOR.MdiParent = Me
        fSOR.Show()
    End Sub

    ''' <summary>
    ''' Shown modally. The dialog is not disposed here.
    ''' </summary>
    Private Sub mnusAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnusAbout.Click
        Dim myDLG As frmAbout = New frmAbout
        myDLG.ShowDialog()
    End Sub

    Private Sub mnusExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnusExit.Click
        Close()
    End Sub

    ''' <summary>
    ''' The menu text has the form "&amp;N ...". The digits between the '&amp;' and the first space
    ''' give N, and N - 1 is used as the row index into the Jobs table. For example, "&amp;3 Bridge
    ''' St" gives "3", then 3, then row 2.
    ''' </summary>
    Private Sub OpenJob_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' gets the Job Number from the filenames list
        Dim iJN As Integer = CInt(Val(CType(sender, MenuItem).Text.Substring(1, CType(sender, MenuItem).Text.IndexOf(" ") - 1))) - 1
        ' An N larger than the number of Jobs rows makes this row lookup throw.
        Dim sFn As String = CStr(tAud.dsTenSoR.Tables("Jobs").Rows(iJN)!JobFileName)
        ' and squeeze out the name of the Jobname
        Dim sJN As String = CType(tAud.dsTenSoR.Tables("Jobs").Rows(iJN)!JobDescr, String)
        ' The description is either the placeholder or text containing a '-'. The part before the
        ' first '-' becomes the job name passed to the recent list, so a description with neither
        ' form throws at the Substring.
        If sJN.StartsWith(sNOTSETYET) Then
            sJN = sNOTSETYET
        Else
            sJN = sJN.Substring(0, sJN.IndexOf("-"))
        End If

        ' menu item cick - Get the db filename and open the Job
        If AltPathsCheck(sFn) Then
            Console.WriteLine("#" & sFn & "#" & iJN & "# filename clicked")
            t.MovePrevFileNamesDown(sFn, sJN, "", "")
            RemovePrevFileLinks()
            OpenJob()
            AddFileNamesToMenu()
        Else
            MessageBox.Show("Couldn't locate this job. Feel free to try again, and specify a different location.", "TenSoR - Job Location Error.", MessageBoxButtons.OK)
        End If
    End Sub

    ''' <summary>
    ''' Returns True when the job file exists in the JobPath folder, in any FileLocs KnownLocation,
    ''' or in a folder the user now picks. A picked folder that holds the file is added to FileLocs
    ''' so later searches find it. Only a yes or no is returned, not the folder. JobPath is joined
    ''' to the name with no separator, so that setting must already end in one.
    ''' </summary>
    Private Function AltPathsCheck(ByVal pFn As String) As Boolean
        Dim bFileExists As Boolean = False
        If System.IO.File.Exists(M_AppSett.GetSetting(TenSoRPrefs.JobPath) & pFn) Then
            bFileExists = True
            Console.WriteLine("Job Found in {default} location")
        Else
            Dim dr As DataRow
            For Each dr In tAud.dsTenSoR.Tables("FileLocs").Rows
                ' A backslash is added only when the location lacks one. For example, "D:\Jobs"
                ' and "x.mdb" become "D:\Jobs\x.mdb", while "D:\Jobs\" gets no second backslash.
                ' Every location is tested even after a match.
                If System.IO.File.Exists(dr.Item(0) & IIf(dr.Item(0).EndsWith("\"), "", "\") & pFn) Then
                    bFileExists = True
                    Console.WriteLine("Job had to be found in " & dr.Item(0) & " location - Opening Job")
                End If
            Next

            If bFileExists = False Then
                ' Reached only when no known location has the file. The browse dialog starts at
                ' the system drive root.
                Dim F As New FolderBrowserDialog
                F.RootFolder = Environment.SpecialFolder.Desktop
                F.SelectedPath = RootDrive
                F.Description = "File could not be found in known paths. Please select the appropriate folder for this job."
                If F.ShowDialog = DialogResult.OK Then
                    Dim newFN As String = F.SelectedPath
                    ' Cancelling the dialog, or choosing a folder without the file, leaves the
                    ' result False. The new FileLocs row is added only to the in-memory table
                    ' here.
                    If System.IO.File.Exists(newFN & IIf(newFN.EndsWith("\"), "", "\") & pFn) Then
                        Dim newRow As System.Data.DataRow = tAud.dsTenSoR.Tables("FileLocs").NewRow()
                        newRow!KnownLocation = newFN
                        newRow!rcdCreationDate = DateTime.Now
                        tAud.dsTenSoR.Tables("FileLocs").Rows.Add(newRow)
                        bFileExists = True
                        Console.WriteLine("Job had to be found in " & newFN & " location - added to KnownLocations, now off to Open. ")
                    Else
                        bFileExists = False
                    End If
                End If
            End If
        End If
        Return bFileExists
    End Function

    ''' <summary>
    ''' The dialog supplies a folder and a name. Names over 99 characters are refused, and names
    ''' already in Jobs are refused unless they start with "test". Otherwise a new Access file is
    ''' created, a Jobs row is set up and the job is opened.
    ''' </summary>
    Private Sub mnusNewJob_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnusNewJob.Click
        ' Option to create a New Job
        Dim fSaveDlg As New SaveFileDialog
        fSaveDlg.AddExtension = True
        fSaveDlg.Title = "TenSoR - Save"
        fSaveDlg.InitialDirectory = M_AppSett.GetSetting(TenSoRPrefs.JobPath)
        fSaveDlg.Filter = "TenSoR Job Files(*.mdb)|*.mdb"
        Dim sPath As String = String.Empty
        Dim sFN As String = String.Empty
        Select Case fSaveDlg.ShowDialog()
            Case DialogResult.OK
                ' The full path is split into a folder with a trailing backslash and a file name
                ' that always ends in ".mdb". For example, "C:\Jobs\Road" gives sPath "C:\Jobs\"
                ' and sFN "Road.mdb".
                sPath = New System.IO.FileInfo(fSaveDlg.FileName).DirectoryName & "\"
                sFN = (New System.IO.FileInfo(fSaveDlg.FileName).Name)
                If Not sFN.ToLower.EndsWith(".mdb") Then sFN &= ".mdb"
            ' Any dialog result other than OK or Cancel leaves both strings empty and carries on.
            Case DialogResult.Cancel : Exit Sub
        End Select

        ' The limit keeps names within the TEXT(100) JobFileName column that AlterAuditTable5 sets
        ' up. It is checked before RemoveCharacters changes the name.
        If sFN.Length > 99 Then
            MessageBox.Show("Sorry! TenSoR is unable to handle filenames of that length. Either retry with a shorter name, or let Sam Taylor know to tell GARRADEX Ltd of what length is needed.", "TenSoR - Cannot allow that length of File Name", MessageBoxButtons.OK)
            Exit Sub
        End If

        sFN = t.RemoveCharacters(sFN)

        ' Single quotes are doubled for the DataTable filter expression. For example, "O'Neil.mdb"
        ' is matched as 'O''Neil.mdb'.
        Dim leDr() As DataRow = tAud.dsTenSoR.Tables("Jobs").Select("JobFileName='" & sFN.Replace("'", "''") & "'")
        ' Three cases. With no matching row, a database is created and a new Jobs row added. With
        ' a match whose name starts with "test" (any case), the old file is deleted, recreated and
        ' its row reset. Any other match is refused.
        If leDr.GetLength(0) = 0 Then
            If t.CreateAccessDatabase(sPath, sFN) Then
                Dim newRow As System.Data.DataRow = tAud.dsTenSoR.Tables("Jobs").NewRow()
                ' The row takes its file name from the LastFileName setting, which is also the key
                ' OpenJob uses to find the row and choose the window to open.
                newRow!JobFileName = M_AppSett.GetSetting(TenSoRPrefs.LastFileName)
                newRow!EngName = sNOTSETYET
                newRow!JobDescr = sNOTSETYET
                newRow!Completed = False
                newRow!rcdCreationDate = DateTime.Now
                tAud.dsTenSoR.Tables("Jobs").Rows.Add(newRow)
                OpenJob()
            End If
        ElseIf sFN.ToLower.StartsWith("test") Then
            ' Deleting first lets CreateAccessDatabase write a fresh file under the same name. The
            ' Jobs row is reused rather than duplicated.
            If System.IO.File.Exists(sPath & "\" & sFN) Then System.IO.File.Delete(sPath & "\" & sFN)
            If t.CreateAccessDatabase(sPath, sFN) Then
                leDr(0)!JobFileName = M_AppSett.GetSetting(TenSoRPrefs.LastFileName)
                leDr(0)!EngName = sNOTSETYET
                leDr(0)!JobDescr = sNOTSETYET
                leDr(0)!Completed = False
                leDr(0)!rcdCreationDate = DateTime.Now
                OpenJob()
            End If
        Else
            MessageBox.Show("Sorry! TenSoR is unable to use that name as a file already exists with that name. TenSoR cannot perform its Job Tracking with duplicate filenames.", "TenSoR - Cannot allow File Name", MessageBoxButtons.OK)
        End If
    End Sub

    ''' <summary>
    ''' Shown modeless, so the main window stays usable while Options is open.
    ''' </summary>
    Private Sub mnusOptions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnusOptions.Click
        Dim myDLG As frmOptions = New frmOptions
        myDLG.Show()
    End Sub

    ''' <summary>
    ''' Two menu text forms are handled. Text ending in "MDB" (case-sensitive) carries a file name
    ''' after the first space, which goes straight into LastFileName. Otherwise the two characters
    ''' after '&amp;' give the slot number: "&amp;3 Road(J12)" gives "3 " and then slot 3, while
    ''' "&amp;10 ..." gives slot 10. That slot's FileName, JobDescr, JobDetail and FilePath settings
    ''' are copied into the Last* settings that OpenJob reads.
    ''' </summary>
    Private Sub PrevFileClicked(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim sFn As String = CType(sender, MenuItem).Text
        ' Menu Item clicked. Get the db filename and open the Job
        If sFn.EndsWith("MDB") Then
            sFn = sFn.Substring(sFn.IndexOf(" ") + 1)
            Console.WriteLine("*" + sFn + "* filename clicked")

            Me.M_AppSett.SaveSetting(TenSoRPrefs.LastFileName, sFn)
            Me.M_AppSett.SaveSetting(TenSoRPrefs.LastFileDescr, "")
            Me.M_AppSett.SaveSetting(TenSoRPrefs.LastFileDetail, "")
            Me.M_AppSett.SaveSetting(TenSoRPrefs.LastFilePath, "")
        Else
            sFn = sFn.Substring(1, 2)
            Console.WriteLine("*" + sFn + "* filenumber clicked(" & CType(sender, MenuItem).Text.Substring(3) & ")")

            Me.M_AppSett.SaveSetting(TenSoRPrefs.LastFileName, Me.M_AppSett.GetSetting(TenSoRPrefs.FileName & Val(sFn).ToString))
            Me.M_AppSett.SaveSetting(TenSoRPrefs.LastFileDescr, Me.M_AppSett.GetSetting(TenSoRPrefs.JobDescr & Val(sFn).ToString))
            Me.M_AppSett.SaveSetting(TenSoRPrefs.LastFileDetail, Me.M_AppSett.GetSetting(TenSoRPrefs.JobDetail & Val(sFn).ToString))
            Me.M_AppSett.SaveSetting(TenSoRPrefs.LastFilePath, Me.M_AppSett.GetSetting(TenSoRPrefs.FilePath & Val(sFn).ToString))
        End If
        ' Here the menu is rebuilt before the job opens. The MDB branch clears LastFilePath, so an
        ' empty path is passed on.
        t.MovePrevFileNamesDown(Me.M_AppSett.GetSetting(TenSoRPrefs.LastFileName), Me.M_AppSett.GetSetting(TenSoRPrefs.LastFilePath), "", "")
        Me.RemovePrevFileLinks()
        Me.AddFileNamesToMenu()
        OpenJob()
    End Sub

    ''' <summary>
    ''' Removes every numbered recent-file item from the top-level "&amp;File" menu, and detaches
    ''' the click handler first. Items are walked backwards so removals do not shift the indexes
    ''' still to be visited. "&amp;10" items are caught by the "&amp;1" case because only two
    ''' characters are compared.
    ''' </summary>
    Public Shared Sub RemovePrevFileLinks()
        ' Remove the Previous filenames from the File menu
        If Not (FrmMain.Menu.MenuItems.Count > 0) Then Exit Sub

        Dim MI As System.Windows.Forms.MenuItem
        Dim sFirstTwo As String
        Dim iCount As Integer
        For iCount = 0 To FrmMain.Menu.MenuItems.Count - 1
            MI = CType(FrmMain.Menu.MenuItems.Item(iCount), System.Windows.Forms.MenuItem)
            If MI.Text = "&File" Then
                For jCount As Integer = MI.MenuItems.Count - 1 To 0 Step -1
                    If MI.MenuItems.Item(jCount).Text.Length > 1 Then
                        sFirstTwo = MI.MenuItems.Item(jCount).Text.Substring(0, 2)
                        Select Case sFirstTwo
                            Case "&1", "&2", "&3", "&4", "&5", "&6", "&7", "&8", "&9", "&10"
                                RemoveHandler MI.MenuItems.Item(jCount).Click, AddressOf DirectCast(FrmMain, frmMain).PrevFileClicked
                                MI.MenuItems.Remove(MI.MenuItems.Item(jCount))
                        End Select
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' The import dialog's Tag holds the folder. retFileName gives the old file name at index 0 and
    ''' the new one at index 1. A new database is created and recorded in Jobs, then opened and
    ''' prepared through the child's MenuItem7. ConvertJob then copies the old data in. On success
    ''' the job is reopened and saved through the child's save item; on failure the new file is
    ''' deleted.
    ''' </summary>
    Private Sub mnusImportJob_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnusImportJob.Click
        Dim myDLG As frmCustomImportDialog = New frmCustomImportDialog
        myDLG.Tag = M_AppSett.GetSetting(TenSoRPrefs.JobPath)
        If myDLG.ShowDialog = DialogResult.OK Then
            Dim sFN() As String = myDLG.retFileName
            ' If standard path isn't in FileLocs table make one! Should work cos knownlocation is PK on FileLocs
            Dim bFound As Boolean = False
            For Each dr As DataRow In tAud.dsTenSoR.Tables("FileLocs").Rows
                ' Both sides get a trailing backslash before the compare, so "D:\Jobs" matches
                ' "D:\Jobs\". The compare is case-sensitive here, unlike the same check in
                ' OpenAnotherJob_Click.
                If dr("KnownLocation") & IIf(dr("KnownLocation").endswith("\"), "", "\") = myDLG.Tag & IIf(myDLG.Tag.endswith("\"), "", "\") Then bFound = True
            Next
            If Not bFound Then
                Dim newRow As DataRow = tAud.dsTenSoR.Tables("FileLocs").NewRow()
                newRow!KnownLocation = myDLG.Tag
                newRow!rcdCreationDate = Date.Now
                tAud.dsTenSoR.Tables("FileLocs").Rows.Add(newRow)
            End If
            ' The length check comes after the FileLocs row may have been added, so that row stays
            ' even when the import stops here.
            If sFN(1).Length > 99 Then
                MessageBox.Show("Sorry! TenSoR is unable to handle filenames of that length. Either retry with a shorter name, or let Sam Taylor know to tell GARRADEX Ltd of what length is needed.", "TenSoR - Cannot allow that length of File Name", MessageBoxButtons.OK)
                Exit Sub
            End If
            If t.CreateAccessDatabase(CType(myDLG.Tag, String), sFN(1)) Then
                ' Get Datarow
                Dim currentRow As DataRow
                ' The existing Jobs row for LastFileName is reused when there is one. Otherwise a
                ' new row is filled and then added at the end.
                Dim tRowset() As DataRow = tAud.dsTenSoR.Tables("Jobs").Select("JobFileName='" & _
                                                             Replace(M_AppSett.GetSetting(TenSoRPrefs.LastFileName), "'", "''") & "'")
                If tRowset.Length > 0 Then
                    currentRow = tRowset(0)
                Else
                    currentRow = tAud.dsTenSoR.Tables("Jobs").NewRow()
                End If

                ' Update Datarow
                currentRow!JobFileName = M_AppSett.GetSetting(TenSoRPrefs.LastFileName)
                currentRow!EngName = sNOTSETYET
                currentRow!JobDescr = sNOTSETYET
                currentRow!Completed = False
                currentRow!rcdCreationDate = DateTime.Now
                If tRowset.Length <= 0 Then tAud.dsTenSoR.Tables("Jobs").Rows.Add(currentRow)
                t.MovePrevFileNamesDown(currentRow!JobFileName, CType(myDLG.Tag, String), "", "")
                RemovePrevFileLinks()
                OpenJob()
                ' The last entry of MdiChildren is taken to be the window OpenJob has just
                ' created.
                If MdiChildren.Length > 0 Then
                    CType(MdiChildren(MdiChildren.Length - 1), frmJobs).MenuItem7.PerformClick()
                End If

                ' ConvertJob joins the Tag folder and the file names with no separator, so the
                ' folder must end in one. The delete on failure inserts its own backslash.
                If ConvertJob(myDLG.Tag, sFN(0), currentRow!JobFileName) Then
                    OpenJob()
                    If MdiChildren.Length > 0 Then
                        CType(MdiChildren(MdiChildren.Length - 1), frmJobs).mnusSaveJob.PerformClick()
                    End If
                    AddFileNamesToMenu()
                Else
                    System.IO.File.Delete(myDLG.Tag & "\" & sFN(1))
                End If
            End If
            ' The dialog is disposed only when it returned OK.
            myDLG.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Copies an older job database (pOldFN) into the new one (pNewFN) in the same folder, and logs
    ''' each step to the new name plus ".log". For example, "C:\Jobs\" and "Road.mdb" give
    ''' "C:\Jobs\Road.mdb.log". Writes go through the old file's connection using Jet's "IN 'path'"
    ''' clause, so each INSERT selects from the old file and lands in the new one. Each step has its
    ''' own Try, so a failure is logged and makes the result False but does not stop later steps.
    ''' </summary>
    Private Function ConvertJob(ByVal pFPath As String, ByVal pOldFN As String, ByVal pNewFN As String) As Boolean
        Dim bAllOK As Boolean = True
        Dim iJobVersion As Integer = -1
        Dim iNewVersion As Integer = -1
        Dim sr As System.IO.StreamWriter = New System.IO.StreamWriter(pFPath & pNewFN & ".log")
        sr.WriteLine("Starting conversion of " & pOldFN)
        Dim dbcD As System.Data.OleDb.OleDbConnection = New OleDb.OleDbConnection("Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:Database Locking Mode=0;Jet OLEDB:Database Password=;Data Source=""" & pFPath & pOldFN & """;Password=;Jet OLEDB:Engine Type=4;Jet OLEDB:Global Bulk Transactions=1;Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:System database=;Jet OLEDB:SFP=False;Extended Properties=;Jet OLEDB:New Database Password=;Jet OLEDB:Create System Database=False;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Compact Without Replica Repair=False;User ID=Admin;Jet OLEDB:Encrypt Database=False")
        Dim dbcD2 As OleDb.OleDbConnection = Nothing
        ' The connection opens outside the Try blocks, so a failure here reaches the caller
        ' instead of the log.
        dbcD.Open()
        Dim dsR As DataSet
        Try
            Try
                ' The current rates version, which the new file is stamped with and old version
                ' numbers are renumbered to.
                iNewVersion = t.GetVersionNumber(Now)
                dsR = New DataSet
                Dim myDA2 As OleDb.OleDbDataAdapter = New OleDb.OleDbDataAdapter("SELECT * FROM JobDetails", dbcD)
                myDA2.Fill(dsR)

                Dim dcr As DataColumn
                Dim sTxt As String = String.Empty
                Dim lstParamValues As New List(Of String)
                ' Builds a parameterised UPDATE of the new file's JobDetails from the old file's
                ' first row. For example, old columns Engineer, Description and JobVersion give
                ' "UPDATE JobDetails IN '...' SET Engineer=?, Description=?, JobVersion=13 WHERE
                ' (JobFileName=?)". The JobVersion value is only read, never copied.
                sTxt = "UPDATE JobDetails IN '" & pFPath & pNewFN & "' SET "
                For Each dcr In dsR.Tables(0).Columns
                    Select Case dcr.ColumnName
                        Case "Engineer", "RoadNames", "Description"
                            ' An old JobDetails table with no rows makes Rows(0) throw. The catch
                            ' below logs it and reports the failure.
                            Dim sVal As String = CStr(dsR.Tables(0).Rows(0).Item(dcr))
                            sTxt &= dcr.ColumnName & "=?, "
                            lstParamValues.Add(sVal)
                        Case "JobVersion"
                            iJobVersion = CType(dsR.Tables(0).Rows(0).Item(dcr), Integer)
                    End Select
                Next
                ' The SET list never gets JobVersion from the loop, so the current version is
                ' always appended. The final Substring then strips the trailing ", ".
                If sTxt.IndexOf("JobVersion") = -1 Then sTxt &= "JobVersion=" & CStr(iNewVersion) & ", "
                sTxt = sTxt.Substring(0, sTxt.Length - 2)
                sTxt &= " WHERE (JobFileName=?) "
                Dim cmdCopy As System.Data.OleDb.OleDbCommand = New System.Data.OleDb.OleDbCommand(sTxt, dbcD)
                ' OLE DB binds '?' markers by position, so parameters must be added in the same
                ' order as the SET columns, with the file name last for the WHERE.
                For Each sParamValue As String In lstParamValues
                    cmdCopy.Parameters.AddWithValue("@p" & cmdCopy.Parameters.Count.ToString, sParamValue)
                Next
                cmdCopy.Parameters.AddWithValue("@JobFileName", pNewFN)
                cmdCopy.ExecuteNonQuery()

                ' These two statements run on the old file, not the new one. They add a Converted
                ' flag if it is missing and set it on every JobDetails row, marking the source as
                ' converted.
                Dim ColHasBeenAdded As Boolean = dsR.Tables(0).Columns.Contains("Converted")
                If ColHasBeenAdded = False Then
                    sTxt = "ALTER TABLE JobDetails ADD COLUMN Converted YesNo"
                    cmdCopy = New System.Data.OleDb.OleDbCommand(sTxt, dbcD)
                    cmdCopy.ExecuteNonQuery()
                End If
                sTxt = "UPDATE JobDetails SET Converted=True"
                cmdCopy = New System.Data.OleDb.OleDbCommand(sTxt, dbcD)
                cmdCopy.ExecuteNonQuery()

                sr.WriteLine("  JobDetails done")
            Catch ex As Exception
                sr.WriteLine("  JobDetails NOT done:" & vbCrLf & ex.ToString)
                MessageBox.Show("There has been an error in this conversion. Please inform GARRADEX of error code (CJ003) for further assistance.", "TenSoR - Conversion Failure", MessageBoxButtons.OK)
                bAllOK = False
                If Debugger.IsAttached Then Debugger.Break()
            End Try

            ' An old file whose JobDetails had a JobVersion of 1 or more has the newer table
            ' layout and is copied table by table. Otherwise iJobVersion stays -1 (or 0) and the
            ' old JobSheet layout is rebuilt into Sites, SubSites and JobSheet rows.
            If iJobVersion >= 1 Then
                Dim iCount As Integer
                ' The two arrays run in parallel. Each entry of sTblList2 is used both as the
                ' INSERT column list and as the SELECT list for the table at the same index.
                Dim sTblList1() As String = New String() {"JobSheet", "Sites", "SubSites", "Signs", "TheBigTable", "Rates"}
                Dim sTblList2() As String = New String() {"Item , Code , Comments , Quantity , SSiteID , Contid , UnitRate , SignID , rcdCreationDate", _
                                                          "SiteID , SiteName , rcdCreationDate ", _
                                                          "SSiteID , SSiteName , SiteID , rcdCreationDate ", _
                                                          "SignID , SignName , DiagNo , SignW , SignH , Clearance , MtHeight , PostCentres , NoPosts , FndnD , FndnW , FndnL , rcdCreationDate", _
                                                          "Coding , Description , Unit , Rate , English , Heads , UserInfo , NotInc , Notes , rcdCreationDate, CodeParent, Mivolin, GroupAdd, MarkUp, MarkedUpBy, CalcMethod, ApplyTo", _
                                                          "Coding , ContID , Version , Rate , rcdCreationDate"}
                Dim sRmv As String
                Select Case iJobVersion
                    ' sRmv is cut out of the column lists as exact text, including its leading ",
                    ' " and spacing, so the TheBigTable entry must keep these columns last and
                    ' spelt this way. Jobs below version 7 lose Mivolin and the markup columns;
                    ' jobs below 12 lose only the markup columns.
                    Case Is < 7 : sRmv = ", Mivolin, GroupAdd, MarkUp, MarkedUpBy, CalcMethod, ApplyTo"
                    Case Is < 12 : sRmv = ", GroupAdd, MarkUp, MarkedUpBy, CalcMethod, ApplyTo"
                    ' From version 12 on, this text matches nothing, so every column in the lists
                    ' is copied.
                    Case Else : sRmv = "No possible way this text is there"
                End Select

                ' In this branch a failed table is only logged, with no message box, and the loop
                ' goes on to the next table.
                For iCount = 0 To sTblList1.GetLength(0) - 1
                    Try
                        ' In the SELECT list the literal rcdCreationDate is replaced by the
                        ' current OLE date number, so copied rows get the conversion time. For
                        ' example, Sites becomes "INSERT INTO Sites (SiteID , SiteName ,
                        ' rcdCreationDate ) IN '...' SELECT SiteID , SiteName , 45123.5 FROM
                        ' Sites".
                        Dim CmdChx As String = "INSERT INTO " & sTblList1(iCount) & " (" & sTblList2(iCount).Replace(sRmv, String.Empty) & ")  IN '" & pFPath & pNewFN & "' SELECT " & sTblList2(iCount).Replace("rcdCreationDate", Date.Now.ToOADate).Replace(sRmv, String.Empty) & " FROM " & sTblList1(iCount)
                        Dim cmdCopy As System.Data.OleDb.OleDbCommand = New System.Data.OleDb.OleDbCommand(CmdChx, dbcD)
                        cmdCopy.ExecuteNonQuery()
                        sr.WriteLine("  " & sTblList1(iCount) & " done")
                    Catch ex As Exception
                        sr.WriteLine("  " & sTblList1(iCount) & " NOT done:" & vbCrLf & ex.ToString)
                        bAllOK = False
                        If Debugger.IsAttached Then Debugger.Break()
                    End Try
                Next
                ' A second connection, opened on the new file, is used for the in-place
                ' renumbering below.
                dbcD2 = New System.Data.OleDb.OleDbConnection("Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:Database Locking Mode=0;Jet OLEDB:Database Password=;Data Source=""" & pFPath & pNewFN & """;Password=;Jet OLEDB:Engine Type=4;Jet OLEDB:Global Bulk Transactions=1;Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:System database=;Jet OLEDB:SFP=False;Extended Properties=;Jet OLEDB:New Database Password=;Jet OLEDB:Create System Database=False;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Compact Without Replica Repair=False;User ID=Admin;Jet OLEDB:Encrypt Database=False")
                dbcD2.Open()
                Try
                    ' Contractor rates carried over under the old version number move to the new
                    ' one. For example, Version=11 becomes Version=13.
                    Dim cmdCopy As System.Data.OleDb.OleDbCommand = New System.Data.OleDb.OleDbCommand("UPDATE Rates SET Version=" & CStr(iNewVersion) & " WHERE Version=" & CStr(iJobVersion), dbcD2)
                    cmdCopy.ExecuteNonQuery()
                    sr.WriteLine("  Versions updated for JSR in 'Rates'")
                Catch ex As Exception
                    sr.WriteLine("  Versions NOT updated for JSR in 'Rates'" & vbCrLf & ex.ToString)
                    bAllOK = False
                    If Debugger.IsAttached Then Debugger.Break()
                End Try

                Try
                    ' TheBigTable rows tagged with the old version in Notes are retagged with the
                    ' new version, using the same prefix that ModifyContTendersGroupAdd's tag
                    ' uses.
                    Dim cmdCopy As System.Data.OleDb.OleDbCommand = New System.Data.OleDb.OleDbCommand("UPDATE TheBigTable SET Notes='þ" & iNewVersion.ToString.Trim & "' WHERE Notes='þ" & iJobVersion.ToString.Trim & "'", dbcD2)
                    cmdCopy.ExecuteNonQuery()
                    sr.WriteLine("  Versions updated for JSR in 'TheBigTable'")
                Catch ex As Exception
                    sr.WriteLine("  Versions NOT updated for JSR in 'TheBigTable'" & vbCrLf & ex.ToString)
                    bAllOK = False
                    If Debugger.IsAttached Then Debugger.Break()
                End Try

                ' Applied only when the current version is 13 or later.
                If iNewVersion >= 13 Then
                    Try
                        Dim cmdCopy As System.Data.OleDb.OleDbCommand = New System.Data.OleDb.OleDbCommand("UPDATE SubSites SET SSiteName='Markup' WHERE SSiteName='Rate31'", dbcD2)
                        cmdCopy.ExecuteNonQuery()
                        sr.WriteLine("  MarkUp SSiteName updated in 'SubSites'")
                    Catch ex As Exception
                        sr.WriteLine("  MarkUp SSiteName NOT updated in 'SubSites'" & vbCrLf & ex.ToString)
                        bAllOK = False
                        If Debugger.IsAttached Then Debugger.Break()
                    End Try
                End If
            Else
                ' Old-layout branch: each step copies or reshapes one table and shows its own
                ' error code on failure.
                Try
                    Dim CmdChx As String = "INSERT INTO JobResults (ContID, Price, ContName, cntDisQual, cntDoesntDo, rcdCreationDate) IN '" & pFPath & pNewFN & "' SELECT ContID, Price, ContName, cntDisQual, cntDoesntDo, " & Date.Now.ToOADate & " FROM JobResults"
                    Dim cmdCopy As System.Data.OleDb.OleDbCommand = New System.Data.OleDb.OleDbCommand(CmdChx, dbcD)
                    cmdCopy.ExecuteNonQuery()
                    sr.WriteLine("  JobResults done")
                Catch ex As Exception
                    sr.WriteLine("  JobResults NOT done:" & vbCrLf & ex.ToString)
                    MessageBox.Show("There has been an error in this conversion. Please inform GARRADEX of error code (CJ001) for further assistance.", "TenSoR - Conversion Failure", MessageBoxButtons.OK)
                    bAllOK = False
                    If Debugger.IsAttached Then Debugger.Break()
                End Try

                Try
                    ' GROUP BY on all three copied columns drops duplicate rows from the old
                    ' table.
                    Dim CmdChx As String = "INSERT INTO JobErrorDetail (ContID, Code, RelatesTo, rcdCreationDate) IN '" & pFPath & pNewFN & "' SELECT ContID, Code, RelatesTo, " & Date.Now.ToOADate & " FROM JobErrorDetail GROUP BY ContID, Code, RelatesTo"
                    Dim cmdCopy As System.Data.OleDb.OleDbCommand = New System.Data.OleDb.OleDbCommand(CmdChx, dbcD)
                    cmdCopy.ExecuteNonQuery()
                    sr.WriteLine("  JobErrorDetail done")
                Catch ex As Exception
                    sr.WriteLine("  JobErrorDetail NOT done:" & vbCrLf & ex.ToString)
                    MessageBox.Show("There has been an error in this conversion. Please inform GARRADEX of error code (CJ002) for further assistance.", "TenSoR - Conversion Failure", MessageBoxButtons.OK)
                    bAllOK = False
                    If Debugger.IsAttached Then Debugger.Break()
                End Try

                Try
                    ' One Sites row is made per distinct Site among JobSheet rows with Code 10,
                    ' with the Site text used as both ID and name.
                    Dim CmdChx As String = "INSERT INTO Sites (SiteID, SiteName, rcdCreationDate) IN '" & pFPath & pNewFN & "' SELECT Site, Site, " & Date.Now.ToOADate & " FROM JobSheet  WHERE Code = 10 GROUP BY Site"
                    Dim cmdCopy As System.Data.OleDb.OleDbCommand = New System.Data.OleDb.OleDbCommand(CmdChx, dbcD)
                    cmdCopy.ExecuteNonQuery()
                    sr.WriteLine("  JobSheet Site Names passed from OLD to NEW")
                Catch ex As Exception
                    sr.WriteLine("  JobSheet Site Names NOT passed from OLD to NEW:" & vbCrLf & ex.ToString)
                    MessageBox.Show("There has been an error in this conversion. Please inform GARRADEX of error code (CJ004) for further assistance.", "TenSoR - Conversion Failure", MessageBoxButtons.OK)
                    bAllOK = False
                    If Debugger.IsAttached Then Debugger.Break()
                End Try

                Try
                    ' The sub-site ID is built from the first 12 and last 13 characters of Site
                    ' and SubSite. For example, Site "North" and SubSite "A1" give
                    ' "NorthA1NorthA1". The two JobSheet inserts below build the same expression
                    ' so rates link to these sub-sites, so all three must change together.
                    Dim CmdChx As String = "INSERT INTO SubSites (SiteID, SSiteName, SSiteID, rcdCreationDate) IN '" & pFPath & pNewFN & "' SELECT Site, SubSite, LEFT([Site],12) & LEFT([SubSite],12) & RIGHT([Site],13) & RIGHT([SubSite],13), " & Date.Now.ToOADate & " FROM JobSheet  WHERE Code = 10 GROUP BY Site, SubSite, LEFT([Site],12) & LEFT([SubSite],12) & RIGHT([Site],13) & RIGHT([SubSite],13)"
                    Dim cmdCopy As System.Data.OleDb.OleDbCommand = New System.Data.OleDb.OleDbCommand(CmdChx, dbcD)
                    cmdCopy.ExecuteNonQuery()
                    sr.WriteLine("  JobSheet SSite Names passed from OLD to NEW")
                Catch ex As Exception
                    sr.WriteLine("  JobSheet SSite Names NOT passed from OLD to NEW:" & vbCrLf & ex.ToString)
                    MessageBox.Show("There has been an error in this conversion. Please inform GARRADEX of error code (CJ005) for further assistance.", "TenSoR - Conversion Failure", MessageBoxButtons.OK)
                    bAllOK = False
                    If Debugger.IsAttached Then Debugger.Break()
                End Try

                Try
                    ' JobSheet rows with Code above 10 are split by Quantity. Rows with a quantity
                    ' get an Item prefixed 'RATE-', and rows without one get 'RATEHEAD-' in the
                    ' next step.
                    Dim CmdChx As String = "INSERT INTO JobSheet (Item, Code, Comments, Quantity, SSiteID, ContID, UnitRate, SignID, rcdCreationDate) IN '" & pFPath & pNewFN & "' SELECT 'RATE-' & Item, Code, Comments, Quantity, LEFT([Site],12) & LEFT([SubSite],12) & RIGHT([Site],13) & RIGHT([SubSite],13), ContID, UnitRate, SignID, " & Date.Now.ToOADate & " FROM JobSheet WHERE Code > 10 AND Not(Quantity Is NULL) "
                    Dim cmdCopy As System.Data.OleDb.OleDbCommand = New System.Data.OleDb.OleDbCommand(CmdChx, dbcD)
                    cmdCopy.ExecuteNonQuery()
                    sr.WriteLine("  JobSheet Rate Items (Rates) passed from OLD to NEW")
                Catch ex As Exception
                    sr.WriteLine("  JobSheet Rate Items (Rates) NOT passed from OLD to NEW:" & vbCrLf & ex.ToString)
                    MessageBox.Show("There has been an error in this conversion. Please inform GARRADEX of error code (CJ006) for further assistance.", "TenSoR - Conversion Failure", MessageBoxButtons.OK)
                    bAllOK = False
                    If Debugger.IsAttached Then Debugger.Break()
                End Try

                Try
                    Dim CmdChx As String = "INSERT INTO JobSheet (Item, Code, Comments, Quantity, SSiteID, ContID, UnitRate, SignID, rcdCreationDate) IN '" & pFPath & pNewFN & "' SELECT 'RATEHEAD-' & Item, Code, Comments, Quantity, LEFT([Site],12) & LEFT([SubSite],12) & RIGHT([Site],13) & RIGHT([SubSite],13), ContID, UnitRate, SignID, " & Date.Now.ToOADate & " FROM JobSheet WHERE Code > 10 AND Quantity Is NULL "
                    Dim cmdCopy As System.Data.OleDb.OleDbCommand = New System.Data.OleDb.OleDbCommand(CmdChx, dbcD)
                    cmdCopy.ExecuteNonQuery()
                    sr.WriteLine("  JobSheet Rate Items (Headings) passed from OLD to NEW")
                Catch ex As Exception
                    sr.WriteLine("  JobSheet Rate Items (Headings) NOT passed from OLD to NEW:" & vbCrLf & ex.ToString)
                    MessageBox.Show("There has been an error in this conversion. Please inform GARRADEX of error code (CJ007) for further assistance.", "TenSoR - Conversion Failure", MessageBoxButtons.OK)
                    bAllOK = False
                    If Debugger.IsAttached Then Debugger.Break()
                End Try

                ' Reads the old JobSheet again only to warn about the five listed codes. Nothing
                ' is copied or changed here.
                Try
                    dsR = New DataSet
                    Dim myDA2 As OleDb.OleDbDataAdapter = New OleDb.OleDbDataAdapter("SELECT * FROM JobSheet", dbcD)
                    myDA2.Fill(dsR)
                    Dim rowSeries31s() As DataRow = dsR.Tables(0).Select("Code IN (3110123,3110126,3110233,3130123,3130126)")
                    If rowSeries31s.GetLength(0) > 0 Then
                        MessageBox.Show("There are Series 31 rates within this job. Because of the differences between the way different Rate Versions calculate these, GARRADEX advise that you are responsible to delete existing Series 31, and reinstate them appropriately.", "TenSoR - Series 31 Detection", MessageBoxButtons.OK)
                        sr.WriteLine("Series 31 rates present - User warned, and pressed OK")
                    Else
                        sr.WriteLine(" NO Series 31 rates present")
                    End If
                Catch ex As Exception
                    sr.WriteLine("  JobSheet Series 31 Check error" & vbCrLf & ex.ToString)
                    MessageBox.Show("There has been an error in this conversion. Please inform GARRADEX of error code (CJ008) for further assistance.", "TenSoR - Conversion Failure", MessageBoxButtons.OK)
                    bAllOK = False
                    If Debugger.IsAttached Then Debugger.Break()
                End Try
            End If
        Catch ex As Exception
            sr.WriteLine("  ConvertJob Exception:" & vbCrLf & ex.ToString)
            bAllOK = False
            If Debugger.IsAttached Then Debugger.Break()
        End Try
        ' Tidy up
        dsR = Nothing
        If dbcD2 IsNot Nothing AndAlso dbcD2.State = ConnectionState.Open Then dbcD2.Close()
        dbcD2 = Nothing
        If dbcD.State = ConnectionState.Open Then dbcD.Close()
        dbcD = Nothing
        sr.Flush()
        sr.Close()
        Return bAllOK
    End Function

    ''' <summary>
    ''' Records the dialog's folder in FileLocs when it is not there yet, then shifts the recent
    ''' list, rebuilds the numbered items and opens the job. OpenJob finds the job by the
    ''' LastFileName setting, not by sFN.
    ''' </summary>
    Private Sub OpenAnotherJob_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnusOpenJob.Click
        Dim myDLG As frmCustomOpenDialog = New frmCustomOpenDialog
        myDLG.Tag = M_AppSett.GetSetting(TenSoRPrefs.JobPath)
        If myDLG.ShowDialog = DialogResult.OK Then
            Dim sFN As String = myDLG.retFileName
            ' If standard path isn't in FileLocs table make one! Should work cos knownlocation is PK on FileLocs
            Dim bFound As Boolean = False
            For Each dr As DataRow In tAud.dsTenSoR.Tables("FileLocs").Rows
                ' Both sides get a trailing backslash and are lower-cased, so "D:\Jobs" matches
                ' "d:\jobs\".
                If CType(dr("KnownLocation") & IIf(dr("KnownLocation").endswith("\"), "", "\"), String).ToLower = CType(myDLG.Tag & IIf(myDLG.Tag.endswith("\"), "", "\"), String).ToLower Then bFound = True
            Next
            If Not bFound Then
                Dim newRow As DataRow = tAud.dsTenSoR.Tables("FileLocs").NewRow()
                newRow!KnownLocation = myDLG.Tag
                newRow!rcdCreationDate = Date.Now
                tAud.dsTenSoR.Tables("FileLocs").Rows.Add(newRow)
            End If
            myDLG.Dispose()

            t.MovePrevFileNamesDown(sFN, CType(myDLG.Tag, String), "", "")
            RemovePrevFileLinks()
            OpenJob()
            AddFileNamesToMenu()
        End If
    End Sub

    ''' <summary>
    ''' Opens the job named by the LastFileName setting. It shows frmValuations with that row's
    ''' ContID when the Jobs row has one, and frmJobs otherwise, including when no row matches. The
    ''' new child is maximised when LoadJobsMaxd reads "True", and its MenuItem1 is clicked to load
    ''' it.
    ''' </summary>
    Private Sub OpenJob()
        Dim bExLcl As Boolean = False
        If M_AppSett.GetSetting(TenSoRPrefs.LoadJobsMaxd) IsNot Nothing Then
            If M_AppSett.GetSetting(TenSoRPrefs.LoadJobsMaxd) = True.ToString Then bExLcl = True
        End If
        ' A missing setting becomes an empty string through Replace, which matches no row and
        ' leads to frmJobs.
        Dim rfi() As DataRow = tAud.dsTenSoR.Tables("Jobs").Select("JobFileName='" & Replace(M_AppSett.GetSetting(TenSoRPrefs.LastFileName), "'", "''") & "'")
        If rfi.GetLength(0) = 0 OrElse IsDBNull(rfi(0)!ContID) Then
            Dim myfrmJobs As New frmJobs
            myfrmJobs.MdiParent = Me
            myfrmJobs.Show()
            If bExLcl Then myfrmJobs.WindowState = FormWindowState.Maximized
            myfrmJobs.MenuItem1.PerformClick()
        Else
            Dim myfrmValns As New frmValuations
            myfrmValns.iContID = CInt(rfi(0)!ContID)
            myfrmValns.MdiParent = Me
            myfrmValns.Show()
            If bExLcl Then myfrmValns.WindowState = FormWindowState.Maximized
            myfrmValns.MenuItem1.PerformClick()
        End If
        EnableDisableToolbarButtons()
    End Sub

    <STAThread()> _
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sPossibleEnvPath As String = ""
        ' GetCommandLineArgs also returns the program path, which matches no switch. Switches are
        ' compared in lower case, and unknown ones are ignored.
        For Each sCommand As String In System.Environment.GetCommandLineArgs()
            Select Case sCommand.ToLower
                Case "/diagnostic"
                    MessageBox.Show("Diagnostic", "TenSoR D", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Case "/rateschanges"
                    ChangeRatesMode = True
                Case "/sor"
                    SoRMode = True
                Case "/documents"
                    EditDocumentsEnabled = True
                Case "/reloading"
                    ReloadingMode = True
            End Select
            ' Everything after the first ':' is the path. For example,
            ' /tenderpath:"D:\Data\Tenders" gives "D:\Data\Tenders\" as the tender path, and its
            ' sibling "D:\Data\Audit\" as the audit path. Both are saved, so ThreadController
            ' picks them up.
            If sCommand.ToLower.StartsWith("/tenderpath") Then
                If sCommand.IndexOf(":") > -1 Then
                    sPossibleEnvPath = sCommand.Substring(sCommand.IndexOf(":") + 1)
                    sPossibleEnvPath = sPossibleEnvPath.Trim(GARRADEXSpeechMarks).TrimEnd("\") & "\"
                    M_AppSett.SaveSetting(TenSoRPrefs.TenderPath, sPossibleEnvPath)
                    Dim di As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(sPossibleEnvPath)
                    M_AppSett.SaveSetting(TenSoRPrefs.AuditPath, System.IO.Path.Combine(di.Parent.FullName, "Audit").TrimEnd("\") & "\")
                    ' set try code to create it if it doesn't exist
                    If Not System.IO.Directory.Exists(System.IO.Path.Combine(di.Parent.FullName, "Audit").TrimEnd("\") & "\") Then
                        Try
                            System.IO.Directory.CreateDirectory(System.IO.Path.Combine(di.Parent.FullName, "Audit").TrimEnd("\") & "\")
                        Catch ex As Exception
                            System.Diagnostics.Process.Start("explorer.exe", FolderArgument(sPossibleEnvPath))
                            MessageBox.Show("Windows says the Tender path supplied as a Shortcut Argument doesn't exist. Likely it's just waiting for the Network to connect. Please check the opened folder [TenSoR asked Windows to open '" & sPossibleEnvPath & "'], and restart TenSoR.(Error:NetworkPathErrorFML001)", "TenSoR Required path", MessageBoxButtons.OK)
                            bIsFinishedLoading = True
                        End Try
                    End If
                End If
            End If
        Next
        ' stops >1 instance of TenSoR
        Try
            ' Counts processes with this process's name. One is allowed, or two while a debugger
            ' is attached. /reloading skips the check, and any error while listing processes is
            ' ignored.
            Dim strProcessName As String = System.Diagnostics.Process.GetCurrentProcess.ProcessName
            Dim iAllowedNo As Integer = 1
            If System.Diagnostics.Debugger.IsAttached Then iAllowedNo += 1
            If System.Diagnostics.Process.GetProcessesByName(strProcessName).Length > iAllowedNo And Not ReloadingMode Then
                'More instances of the application than allowed
                MessageBox.Show("TenSoR is already running!!", "TenSoR Alert", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                ExitThread()
            End If
        Catch ex As Exception

        End Try
        tStart = Date.Now
        Dim sMsg As New frmSplash
        sMsg.Show()
        Console.WriteLine(tStart.ToLongDateString & " : version=" & Application.ProductVersion.ToString)
        sSplashText = "Version=" & Application.ProductVersion.ToString
        ' Set before the worker runs, so the Shared helpers can reach the form from then on.
        FrmMain = Me
        For Each c As Control In Controls
            ' Only on Mono does each MDI child added to the client get its Activated event wired
            ' to the toolbar refresh.
            If TypeOf c Is MdiClient AndAlso OnMono Then AddHandler c.ControlAdded, AddressOf MdiClient_ControlAdded
        Next
        ' The top menus stay disabled until the worker finishes, and are then set from
        ' bIsFinishedLoading.
        mnumFile.Enabled = False
        mnumWindow.Enabled = False
        mnumHelp.Enabled = False
        mnumTools.Enabled = False
        Me.Visible = False
        mnusRatesChange.Visible = ChangeRatesMode
        mnusSoR.Visible = SoRMode
        mnusEditContractor.Visible = SoRMode

        ' Add in file names to MRU list
        AddFileNamesToMenu()

        ' if Width of frmMain is below certain level, then change back to Default size.
        Me.Width = CInt(Val(M_AppSett.GetSetting(TenSoRPrefs.FormSizeMainWidth)))
        If Me.Width < 400 Then Me.Width = 400
        Me.Height = CInt(Val(M_AppSett.GetSetting(TenSoRPrefs.FormSizeMainHeight)))
        If Me.Height < 300 Then Me.Height = 300

        ' Centre the form on this screen
        Me.Left = (Screen.GetBounds(New Point(Me.Top, Me.Left)).Width - Me.Width) \ 2
        Me.Top = (Screen.GetBounds(New Point(Me.Top, Me.Left)).Height - Me.Height) \ 2

        Me.Visible = True

        Thr = New Thread(AddressOf ThreadController)
        Thr.Name = "frmMain.ThreadController"
        Me.Cursor = Cursors.WaitCursor
        Thr.Start()
        Dim iWinState As FormWindowState = Me.WindowState
        Me.WindowState = FormWindowState.Minimized

        ' Join blocks this UI thread until ThreadController returns, so every shared field it
        ' writes is final by the time the code below reads it.
        Thr.Join()
        ' have to do this in here as it hangs if locked inside Background thread

        If Not (sMessageToShowAfterThread Is Nothing OrElse sMessageToShowAfterThread = String.Empty) Then
            MessageBox.Show(sMessageToShowAfterThread, "TenSoR Alert", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If

        ' Restore from Minimized to original WindowState
        ProductLicensed()
        Me.WindowState = iWinState

        ' turn Menu functionality on
        mnumFile.Enabled = bIsFinishedLoading
        mnumWindow.Enabled = bIsFinishedLoading
        mnumHelp.Enabled = bIsFinishedLoading
        mnumTools.Enabled = bIsFinishedLoading

        ' Jobs menu is turned on or off according to whether there is a job in there or not...
        mnumTools.Enabled = mnusOpenJob.Enabled
        If bNeedsPathInfo Then
            mnumTools.Enabled = True
            mnusSoR.Enabled = False        ' jobs feature
            mnusRatesChange.Enabled = False        ' jobs feature
        End If
        Dim cmdDefine As String = M_AppSett.GetSetting(TenSoRPrefs.ReopenLastFile)
        ' The last job is reopened only when the option reads "True", the schedule is connected
        ' and has CodeParent, and Tools is enabled.
        If cmdDefine = True.ToString AndAlso t.IsConnected AndAlso _
            t.dsTenSoR.Tables("TheBigTable").Columns.Contains("CodeParent") AndAlso mnumTools.Enabled Then
            OpenJob()
        End If
        Me.Cursor = Cursors.Default
        EnableDisableToolbarButtons()
        ' Built after the worker, because the items come from t's Documents table.
        PopulateDocumentsMenu()

        ' The version label text comes from t.GetVersionText for the current date.
        tslblVersionInfo.Text = "Current Version is : " & t.GetVersionText(Now)
    End Sub

    ''' <summary>
    ''' For each slot from 1 up to the MaxFilesToRemember setting, one item is added. It shows
    ''' "&amp;N Descr(Detail)" when the slot has a real description, for example "&amp;2 Bridge
    ''' Rd(J123)", or "&amp;N filename" when it has only a file name. Empty slots are skipped, so
    ''' numbers can have gaps, but N always equals the settings slot that PrevFileClicked reads
    ''' back. Nothing is removed first, so callers run RemovePrevFileLinks before this. A missing
    ''' maximum gives 0 and adds nothing.
    ''' </summary>
    Private Sub AddFileNamesToMenu()
        Dim iNumbersToAdd As Integer = CInt(Val(M_AppSett.GetSetting(TenSoRPrefs.MaxFilesToRemember)))
        Dim sFileName As String = String.Empty
        Dim bAddedSeperator As Boolean = False
        Console.Write("Adding " & iNumbersToAdd & " File Name" & CStr(IIf(iNumbersToAdd = 1, "", "s")) & " to Menu....(if there are that many)...")
        For iCount As Integer = 1 To iNumbersToAdd
            sFileName = M_AppSett.GetSetting(TenSoRPrefs.FileName & iCount.ToString)
            Dim sExtendedName As String = M_AppSett.GetSetting(TenSoRPrefs.JobDescr & iCount.ToString)
            Dim sRev1 As String = M_AppSett.GetSetting(TenSoRPrefs.JobDetail & iCount.ToString)
            If sExtendedName IsNot Nothing AndAlso sExtendedName <> sNOTSETYET AndAlso sExtendedName.Length > 0 Then
                If sRev1 Is Nothing OrElse sRev1 = sNOTSETYET Then sRev1 = "" 'This shouldn'tt be allowed to happen, but that's no reason to not display a possible JobNumber in the rare case it does get stored as the string '<not set yet>'
                Dim myMI As MenuItem = New MenuItem("&" & iCount.ToString & " " & sExtendedName & "(" & sRev1 & ")", AddressOf PrevFileClicked)
                myMI.MergeOrder = mMergeOrderForLastFilesMenuItems '3
                myMI.MergeType = MenuMerge.Add
                mnumFile.MenuItems.Add(myMI)
                bAddedSeperator = True
                Console.Write(sExtendedName & " (added)")
            ElseIf sFileName IsNot Nothing AndAlso sFileName.Length > 0 Then
                Dim myMI As MenuItem = New MenuItem("&" & iCount.ToString & " " & sFileName, AddressOf PrevFileClicked)
                myMI.MergeOrder = mMergeOrderForLastFilesMenuItems '3
                myMI.MergeType = MenuMerge.Add
                mnumFile.MenuItems.Add(myMI)
                bAddedSeperator = True
                Console.Write(sFileName & " (added)")
            End If
        Next
        Console.WriteLine()
        ' The separator is shown only when at least one recent item was added.
        mnuFileSep.Visible = bAddedSeperator
    End Sub

    ''' <summary>
    ''' Runs on the worker thread. It checks the audit path, connects tAud and upgrades it, verifies
    ''' checksums and claims a seat. It then checks the tender path, connects t and applies every
    ''' missing tender upgrade, reconnects if any upgrade ran, and finally enables the job menus.
    ''' Each early exit sets bIsFinishedLoading, and most set bNeedsPathInfo and a message that Load
    ''' shows after Join.
    ''' </summary>
    Private Sub ThreadController()
        ' Central Place to put all threaded work into.
        ' This has been done as it's the only sure way of handling the Forms on the Form thread from within here
        Console.WriteLine("Starting Connect (Audit)....")
        sSplashText = "Connecting to Audit checks..."
        tAud.AuditPath = M_AppSett.GetSetting(TenSoRPrefs.AuditPath)
        ' VB string equality treats Nothing as empty, so a missing or blank audit path takes this
        ' branch. All three stored paths are then cleared so the user sets them again in Options.
        If tAud.AuditPath Is Nothing Or tAud.AuditPath = "" Then
            bIsFinishedLoading = True
            M_AppSett.SaveSetting(TenSoRPrefs.TenderPath, String.Empty)
            M_AppSett.SaveSetting(TenSoRPrefs.JobPath, String.Empty)
            M_AppSett.SaveSetting(TenSoRPrefs.AuditPath, String.Empty)
            sMessageToShowAfterThread = "There is no path information held by TenSoR. Please use the Options screen (access it through Tools / Options ) to set the paths to the relevant locations.(Error:TC001)"
            bNeedsPathInfo = True
            Exit Sub
        ElseIf Not System.IO.Directory.Exists(tAud.AuditPath) Then
            System.Diagnostics.Process.Start("explorer.exe", FolderArgument(tAud.AuditPath))
            sMessageToShowAfterThread = "Windows says the stored Audit path doesn't exist. Likely it's just waiting for the Network to connect. Please check the opened folder [TenSoR asked Windows to open '" & tAud.AuditPath & "'], and restart TenSoR.(Error:WinDidntLookProperly001)"
            bNeedsPathInfo = True
            bIsFinishedLoading = True
            Exit Sub
        End If
        ' Each audit upgrade below is followed by Disconnect and Connect, so tAud.dsTenSoR
        ' reflects the new schema before the next check reads it.
        tAud.Connect(WhichTensor.AuditFile)
        ' New for CheckSum Update
        If Not tAud.dsTenSoR.Tables.Contains("FileLocs") Then
            Try
                AlterAuditTable(tAud.dbcAudit)
                tAud.Disconnect()
                tAud.Connect(WhichTensor.AuditFile)
            Catch ex As Exception
                MessageBox.Show("Error:TC003 with Audit MDB. Please contact GARRADEX for guidance.", "TenSoR", MessageBoxButtons.OK)
                BeginInvoke(New MethodInvoker(AddressOf Close))
                Exit Sub
            End Try
        End If
        If Not tAud.dsTenSoR.Tables.Contains("UserInfo") Then
            Try
                AlterAuditTable2(tAud.dbcAudit)
                tAud.Disconnect()
                tAud.Connect(WhichTensor.AuditFile)
            Catch ex As Exception
                MessageBox.Show("Error:TC004 with Audit MDB. Please contact GARRADEX for guidance.", "TenSoR", MessageBoxButtons.OK)
                BeginInvoke(New MethodInvoker(AddressOf Close))
                Exit Sub
            End Try
        End If

        ' new 28/02/2007 - give file name text room so it can be double what it needs to be
        If tAud.dsTenSoR.Tables("Jobs").Columns("JobFileName").MaxLength < 50 Then
            Try
                AlterAuditTable4(tAud.dbcAudit)
                tAud.Disconnect()
                tAud.Connect(WhichTensor.AuditFile)
            Catch ex As Exception
                MessageBox.Show("Error:AAT070228 with Audit MDB. Please contact GARRADEX for guidance.", "TenSoR", MessageBoxButtons.OK)
                BeginInvoke(New MethodInvoker(AddressOf Close))
                Exit Sub
            End Try
        End If

        ' new 02/04/2013 - allow FN to be 100 long (as everything additional tends to break TenSoR)
        If tAud.dsTenSoR.Tables("Jobs").Columns("JobFileName").MaxLength < 100 Then
            Try
                AlterAuditTable5(tAud.dbcAudit)
                tAud.Disconnect()
                tAud.Connect(WhichTensor.AuditFile)
            Catch ex As Exception
                MessageBox.Show("Error:AAT130402 with Audit MDB. Please contact GARRADEX for guidance.", "TenSoR", MessageBoxButtons.OK)
                BeginInvoke(New MethodInvoker(AddressOf Close))
                Exit Sub
            End Try
        End If

        ' One row with a stored checksum that does not match its recomputed value stops the
        ' application.
        If Not VerifyAuditTable() Then
            bIsFinishedLoading = True
            MessageBox.Show("TenSoR cannot continue. Please contact your TenSoR Administrator immediately for guidance.(Error:TC005)", "TenSoR - Audit Check FAILED")
            Console.WriteLine("CheckSum on Audit failed.")
            Close()
            Exit Sub
        End If
        ' An empty UserInfo table gets the same seed row that AlterAuditTable2 writes. An insert
        ' error is ignored, and the reload that follows brings the row into the dataset.
        If tAud.dsTenSoR.Tables("UserInfo").Rows.Count < 1 Then
            If tAud.dbcAudit.State <> ConnectionState.Open Then tAud.dbcAudit.Open()
            Dim sIn As String = "INSERT INTO UserInfo (MName , UName , rcdCreationDate ) VALUES ( 'GARRADEX" & tAud.Encrypt(0.0) & "','Albert" & tAud.Encrypt(0.0) & "',#" & Date.Now() & "#);"
            Dim cmdCopy As System.Data.OleDb.OleDbCommand = New System.Data.OleDb.OleDbCommand(sIn, tAud.dbcAudit)
            Try
                cmdCopy.ExecuteNonQuery()
            Catch ex As Exception
            End Try
            tAud.Disconnect()
            tAud.Connect(WhichTensor.AuditFile)
        End If
        Dim newRow1 As DataRow = tAud.dsTenSoR.Tables("UserInfo").Rows(0)
        ' The first row's MName decides the seat limit applied by ProcessAndCheckPCode.
        ProcessAndCheckPCode(CStr(newRow1.Item("MName")))
        ' Rows are keyed by the string hash codes of the machine and user names. Without a match,
        ' a free row that Closing marked "-"/"-" is claimed and re-checksummed. With no free row,
        ' the encrypted counter in the first row's UName is increased by one instead.
        Dim rDr() As System.Data.DataRow = tAud.dsTenSoR.Tables("UserInfo").Select("MName='" & System.Environment.MachineName.GetHashCode.ToString & "' AND UName='" & System.Environment.UserName.GetHashCode.ToString & "'")
        If rDr.GetLength(0) <= 0 Then
            rDr = tAud.dsTenSoR.Tables("UserInfo").Select("MName='-' AND UName='-'")
            If rDr.GetLength(0) > 0 Then
                rDr(0)!MName = System.Environment.MachineName.GetHashCode.ToString
                rDr(0)!UName = System.Environment.UserName.GetHashCode.ToString
                rDr(0)!rcdCreationDate = System.DateTime.Now
                rDr(0)!rcdCheckSum = tAud.CheckSum(rDr(0))
                tAud.Update()
            Else
                Dim newRow As DataRow = tAud.dsTenSoR.Tables("UserInfo").Rows(0)
                newRow!UName = "Albert" & tAud.Encrypt(tAud.Decrypt(CStr(newRow!MName).Substring(6)) + 1)
                tAud.Update()
            End If
        End If
        Console.WriteLine("CheckSum on Audit OK.")

        Console.WriteLine("Starting Connect (Tenders)....")
        sSplashText = "Connecting to ContTenders.mde..."

        ' find the Tender file path from the Registry
        t.TenderFile = "ContTenders.mde"
        t.TenderPath = M_AppSett.GetSetting(TenSoRPrefs.TenderPath)
        ' A missing UseJETProvider setting is created as False and used as False.
        Dim vUseJETProvider As Object = M_AppSett.GetSetting(TenSoRPrefs.UseJETProvider)
        If vUseJETProvider Is Nothing Then
            ' if var doesn't exist, then create it, and set value to false
            M_AppSett.SaveSetting(TenSoRPrefs.UseJETProvider, CStr(False))
            t.UseJETProvider = False
        Else
            t.UseJETProvider = CBool(vUseJETProvider)
        End If
        ' Same handling as the audit path: a blank path clears the stored paths and exits, and a
        ' path that does not exist opens Explorer on it and exits.
        If t.TenderPath Is Nothing Or t.TenderPath = "" Then
            sSplashText = "Path error for Conttenders.mde"
            bIsFinishedLoading = True
            M_AppSett.SaveSetting(TenSoRPrefs.TenderPath, String.Empty)
            M_AppSett.SaveSetting(TenSoRPrefs.JobPath, String.Empty)
            M_AppSett.SaveSetting(TenSoRPrefs.AuditPath, String.Empty)
            M_AppSett.SaveSetting(TenSoRPrefs.NewRegKeyTimeFrom2007, True.ToString)
            mnumTools.Enabled = True
            sMessageToShowAfterThread = "There is no path information held by TenSoR. Please use the Options screen (access it through Tools / Options ) to set the paths to the relevant locations.(Error:TC006)"
            bNeedsPathInfo = True
            Exit Sub
        ElseIf Not System.IO.Directory.Exists(t.TenderPath) Then
            System.Diagnostics.Process.Start("explorer.exe", FolderArgument(t.TenderPath))
            sMessageToShowAfterThread = "Windows says the stored Tenders path doesn't exist. Likely it's just waiting for the Network to connect. Please check the opened folder [TenSoR asked Windows to open '" & t.TenderPath & "'], and restart TenSoR.(Error:WinDidntLookProperly002)"
            bNeedsPathInfo = True
            bIsFinishedLoading = True
            Exit Sub
        End If

        t.Connect(WhichTensor.TenderFile)

        Dim bReload As Boolean = False
        Dim bBigTableOK As Boolean = t.dsTenSoR.Tables.Contains("TheBigTable")

        If bBigTableOK Then
            ' New - checks for use for 2003/04
            sSplashText = "Checking the Schedule of Rates...Check 01"
            ' A missing CodeParent column triggers the full ModifyTheBigTable. A present column
            ' with any null values counts as an unfinished earlier run and triggers
            ' ModifyTheBigTableFinishOff, which drops it and starts again.
            If Not t.dsTenSoR.Tables("TheBigTable").Columns.Contains("CodeParent") Then
                ' need to alter TheBigTable in CtTenders to add a column
                bIsFinishedLoading = True
                MessageBox.Show("Checks (TBTCP01) indicate that your Schedule of Rates needs to be brought up to current specification.Please wait while TenSoR does this.", "TenSoR Update", MessageBoxButtons.OK)
                ModifyTheBigTable(t.dbcMain)
                bReload = True
            Else
                ' iRecRead on t is only increased in this file, by 100 around slow steps.
                t.iRecRead += 100
                Dim dRows() As DataRow = t.dsTenSoR.Tables("TheBigTable").Select("CodeParent is null")
                t.iRecRead += 100
                If dRows.GetLength(0) > 0 Then
                    bIsFinishedLoading = True
                    MessageBox.Show("Checks (TBTCP02) indicate that your Schedule of Rates needs to be brought up to current specification.Please wait while TenSoR does this.", "TenSoR Update", MessageBoxButtons.OK)
                    ModifyTheBigTableFinishOff(t.dbcMain)
                    bReload = True
                End If
            End If
            sSplashText = "Checking the Schedule of Rates...Check 02"
            If Not t.dsTenSoR.Tables("TheBigTable").Columns.Contains("rcdCreationDate") Then
                ' need to alter TheBigTable in CtTenders to add a column
                bIsFinishedLoading = True
                MessageBox.Show("Checks (TBTRCD01) indicate that your Schedule of Rates needs to be brought up to current specification.Please wait while TenSoR does this.", "TenSoR Update", MessageBoxButtons.OK)
                ModifyTheBigTable2(t.dbcMain)
                bReload = True
            End If
            sSplashText = "Checking the Schedule of Rates...Check 03"
            ' This check is on the audit database, not the tender one, even though it sits among
            ' the schedule checks.
            If Not tAud.dsTenSoR.Tables("RefusedConts").Columns.Contains("RefusedPrice") Then
                ' need to alter RefusedConts in Audit mdb to add a RefusedPrice column
                bIsFinishedLoading = True
                AlterAuditTable3(tAud.dbcAudit)
                bReload = True
            End If
            sSplashText = "Checking the Schedule of Rates...Check 04"
            If Not t.dsTenSoR.Tables("Rates").Columns.Contains("rcdCreationDate") Then
                ' need to alter Rates in CtTenders to add a column
                bIsFinishedLoading = True
                MessageBox.Show("Checks (RRCD01) indicate that your Contractor Rates  need to be brought up to current specification (This will not change the actual rates stored.) Please wait while TenSoR does this.", "TenSoR Update", MessageBoxButtons.OK)
                ModifyRatesTable(t.dbcMain)
                MessageBox.Show("TenSoR has now finished updating your Contractor Rates.", "TenSoR Update", MessageBoxButtons.OK)
                bReload = True
            Else
                t.iRecRead += 100
                Dim dRows() As DataRow = t.dsTenSoR.Tables("Rates").Select("rcdCreationDate is null")
                t.iRecRead += 100
                If dRows.GetLength(0) > 0 Then
                    ' need to alter Rates in CtTenders
                    bIsFinishedLoading = True
                    MessageBox.Show("Checks (RRCD02) indicate that your Contractor Rates  need to be brought up to current specification (This will not change the actual rates stored.) Please wait while TenSoR does this.", "TenSoR Update", MessageBoxButtons.OK)
                    ModifyRatesTableFinishOff(t.dbcMain)
                    bReload = True
                End If
                sSplashText = "Finished checking the Schedule of Rates."
            End If

            sSplashText = "Checking the Schedule of Rates...Check 05"
            ' A key with fewer than two columns is rebuilt as (Coding, Notes) by
            ' ModifyTheBigTable3, which also splits multi-version rows.
            If t.dsTenSoR.Tables("TheBigTable").PrimaryKey.Length < 2 Then
                ModifyTheBigTable3(t.dbcMain)
                bReload = True
            End If

            sSplashText = "Checking the Schedule of Rates...Check 06"
            If Not t.dsTenSoR.Tables.Contains("TBTChanges") Then
                ModifyTheBigTable4(t.dbcMain)
                bReload = True
            End If

            sSplashText = "Setting Version Dates"
            If Not t.dsTenSoR.Tables.Contains("VersDates") Then
                ' table doesn't exist. Create it.
                ModifyTheBigTable6(t.dbcMain)
                bReload = True
            Else
                ' Is 2007 extension now within a standard year? If so, delete it from the table..
                If t.dsTenSoR.Tables("VersDates").Select("Descr='2007 Extension'").GetLength(0) > 0 Then
                    ModifyTheBigTable7(t.dbcMain)
                    bReload = True
                End If
                If t.dsTenSoR.Tables("VersDates").Select("Vers = 6").GetLength(0) = 0 Then
                    Dim newbReload As Boolean = ModifyTheBigTable8(t.dbcMain)
                    bReload = bReload Or newbReload
                End If

                sSplashText = "New Version Handling"
                If t.dsTenSoR.Tables("VersDates").PrimaryKey.Length < 1 Then
                    ModifyTheBigTable9(t.dbcMain)
                    bReload = True
                End If
            End If

            If Not t.dsTenSoR.Tables("TheBigTable").Columns.Contains("Mivolin") Then
                ModifyTheBigTable10(t.dbcMain)
                bReload = True
            End If
            If Not t.dsTenSoR.Tables.Contains("Mivolin") Then
                ModifyContTendersMivolin(t.dbcMain)
                bReload = True
            End If
            ' ModifyContTendersDDDQ inserts the Coding 9999999 / Version -1 row tested for here,
            ' so the three rate rewrites run once per database.
            If t.dsTenSoR.Tables("Rates").Select("Coding=9999999 AND Version=-1").GetLength(0) = 0 Then
                ModifyContTendersDQ(t.dbcMain)
                ModifyContTendersDD(t.dbcMain)
                ModifyContTendersDDDQ(t.dbcMain)
                bReload = True
            End If
            If Not t.dsTenSoR.Tables.Contains("Documents") Then
                ModifyContTendersDocuments(t.dbcMain)
                bReload = True
            End If
            If Not t.dsTenSoR.Tables("Contractors").Columns.Contains("MinThreshold") Then
                ModifyContTendersContractorsMinThreshold(t.dbcMain)
                bReload = True
            End If
            If Not t.dsTenSoR.Tables("TheBigTable").Columns.Contains("GroupAdd") Then
                ' The tag argument is the Notes literal for version 13. Only rows with that exact
                ' Notes value get group numbers.
                ModifyContTendersGroupAdd(t.dbcMain, "þ13")
                bReload = True
            End If
            If Not t.dsTenSoR.Tables("TheBigTable").Columns.Contains("MarkUp") Then
                ModifyContTendersMarkUp(t.dbcMain, "þ13")
                bReload = True
            End If
            If Not t.dsTenSoR.Tables("Contractors").Columns.Contains("Rank") Then
                ModifyContTendersContractorsFixedRank(t.dbcMain)
                bReload = True
            End If
            If Not t.dsTenSoR.Tables("Contractors").Columns.Contains("Rankings") Then
                ModifyContTendersContractorsFixedRank2(t.dbcMain)
                bReload = True
            End If
            ' Every upgrade above changed the file, not the loaded dataset, so t is replaced with
            ' a freshly connected instance. Only TenderFile and TenderPath are set on it before
            ' Connect.
            If bReload Then
                sSplashText = "Reloading..."
                t.Disconnect()
                t = New TenSoR
                t.TenderFile = "ContTenders.mde"
                t.TenderPath = M_AppSett.GetSetting(TenSoRPrefs.TenderPath)
                t.Connect(WhichTensor.TenderFile)
            End If
            ' Rechecked after any reload, so a CodeParent upgrade that did not take keeps the job
            ' menus off.
            bBigTableOK = bBigTableOK And t.dsTenSoR.Tables("TheBigTable").Columns.Contains("CodeParent")
        Else
            ' There's no Big Table in this one!
            sSplashText = "Critical Error."
            bIsFinishedLoading = True
            If t.IsConnected Then
                MessageBox.Show("There is no 'TheBigTable' in your ContTenders.mde. Please contact Pat at GARRADEX with this message.(Error:TC008)")
            Else
                MessageBox.Show("For some reason TenSoR couldn't connect to ContTenders.mde. Please contact Pat at GARRADEX with this message.(Error:TC009)")
            End If
        End If
        sSplashText = "Finished loading."
        mnusOpenJob.Enabled = bBigTableOK
        mnusNewJob.Enabled = bBigTableOK
        Dim myMI As System.Windows.Forms.MenuItem
        ' Recent-file items are found by their MergeOrder, not their text.
        For Each myMI In mnumFile.MenuItems
            If myMI.MergeOrder = mMergeOrderForLastFilesMenuItems Then
                myMI.Enabled = bBigTableOK
            End If
        Next
        bIsFinishedLoading = bBigTableOK
        Dim tFinished As Date = Date.Now
        Dim tSpan As New TimeSpan(tFinished.Ticks - tStart.Ticks)
        Console.WriteLine("Time to load was : " & tSpan.TotalSeconds & " secs")
    End Sub

    ''' <summary>
    ''' Reads the licence code from settings; an empty code falls back to a fixed expiry. From 32
    ''' days before expiry a warning is shown. On or after expiry all MDI children are closed and
    ''' the job items disabled. For example, with expiry 30 days away, Now compared with expiry - 32
    ''' gives 1 and Now compared with expiry gives -1, so only the warning appears. At 40 days away
    ''' nothing is shown.
    ''' </summary>
    Private Sub ProductLicensed()
        Dim bEnabled As Boolean = True
        ' New - checks on when licence expires
        Dim pc As New ProdCode
        pc.PCode = M_AppSett.GetSetting(TenSoRPrefs.License)
        Dim dateLic As DateTime
        If pc.PCode <> "" Then
            dateLic = pc.ExpiryDate
        Else
            dateLic = #4/1/2007#
        End If
        Select Case DateTime.Now.CompareTo(dateLic.AddDays(-32))
            Case 1, 0
                Select Case DateTime.Now.CompareTo(dateLic)
                    Case 1, 0
                        MessageBox.Show("This product has passed the date for which it has been licensed. Please contact GARRADEX Ltd for a new activation code.", "TenSoR - License expired", MessageBoxButtons.OK)
                        bEnabled = False
                        For Each myForm As System.Windows.Forms.Form In MdiChildren
                            myForm.Close()
                        Next
                    Case -1
                        MessageBox.Show("This product expires on " & dateLic.ToLongDateString & ". Please contact GARRADEX Ltd for a new activation code so that you can continue to use this product.Current license fees are on our website (http://www.vendor.example/prices.htm)", "TenSoR - License is running low", MessageBoxButtons.OK)
                End Select
        End Select
        ' New :: Checks on contidrestriction 
        If pc.ContIDRestriction <> -999 Then
            If t.dsTenSoR.Tables("Contractors").Select("ContID=" & CStr(pc.ContIDRestriction)).GetLength(0) <= 0 Then
                MessageBox.Show("The license code for this product is invalid. Please contact GARRADEX Ltd for a new activation code.", "TenSoR - License error", MessageBoxButtons.OK)
                bEnabled = False
                For Each myForm As System.Windows.Forms.Form In MdiChildren
                    myForm.Close()
                Next
            End If
        End If
        ' These assignments overwrite whatever ThreadController set for the same items.
        mnusOpenJob.Enabled = bEnabled
        mnusImportJob.Enabled = bEnabled
        mnusNewJob.Enabled = bEnabled
        For Each mI As System.Windows.Forms.MenuItem In mnumFile.MenuItems
            If mI.Text.Length > 1 Then
                Select Case mI.Text.Substring(0, 2)
                    Case "&1", "&2", "&3", "&4", "&5", "&6", "&7", "&8", "&9", "&10"
                        mI.Enabled = bEnabled
                End Select
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sets the seat limit to 3 when MName begins with the seed prefix that AlterAuditTable2
    ''' writes, and to the licence UserCount otherwise. Rows beyond the limit are deleted from the
    ''' end, and the first row's encrypted counter is increased once for each deleted row still in
    ''' use (MName not "-").
    ''' </summary>
    Private Sub ProcessAndCheckPCode(ByVal pS As String)
        ' Finds out how many sig files in UserInfo, can have at a max, and reduces the number by deleteing the rest
        Dim iPossUsers As Integer = 0
        If pS.StartsWith("GARRADEX") Then
            iPossUsers = 3
        Else
            Dim pc As New ProdCode
            pc.PCode = M_AppSett.GetSetting(TenSoRPrefs.License)
            iPossUsers = pc.UserCount
        End If
        If tAud.dsTenSoR.Tables("UserInfo").Rows.Count > iPossUsers Then
            Dim dr As DataRow = tAud.dsTenSoR.Tables("UserInfo").Rows(0)
            ' For example, with 5 rows and a limit of 3, iCount runs 2 then 1, deleting rows 4
            ' then 3 and leaving rows 0 to 2. Going downward keeps the indexes still to be visited
            ' valid.
            For iCount As Integer = tAud.dsTenSoR.Tables("UserInfo").Rows.Count - iPossUsers To 1 Step -1
                If tAud.dsTenSoR.Tables("UserInfo").Rows(iCount + (iPossUsers - 1))!MName <> "-" Then
                    dr!UName = "Albert" & tAud.Encrypt(tAud.Decrypt(CStr(dr!MName).Substring(6)) + 1)
                End If
                tAud.dsTenSoR.Tables("UserInfo").Rows(iCount + (iPossUsers - 1)).Delete()
            Next
            tAud.Update()
        End If
    End Sub

    ''' <summary>
    ''' Adds CodeParent and fills it by code order. For each row, Attempt1 to Attempt4 hold the
    ''' largest Coding below its own among rows whose Heads is S, H, SH or RH. The parent is then 0
    ''' for S, the nearest S for H, the nearer of S/H for SH, the nearest of S/H/SH for RH, and the
    ''' nearest of all four for rows with no Heads. For example, S 100, H 110, SH 115 and a plain
    ''' row 117 give Attempts 100, 110, 115, 0, so CodeParent is 115.
    ''' </summary>
    Private Sub ModifyTheBigTable(ByVal pConn As OleDb.OleDbConnection)
        If pConn.State <> ConnectionState.Open Then pConn.Open()
        'rename col "Master" - can't. It's illegal.
        HelperProcessSQL("ALTER TABLE TheBigTable ADD COLUMN CodeParent DOUBLE;", pConn)
        t.iRecRead += 100
        HelperProcessSQL("ALTER TABLE TheBigTable ADD COLUMN Attempt1 DOUBLE;", pConn)
        t.iRecRead += 100
        HelperProcessSQL("ALTER TABLE TheBigTable ADD COLUMN Attempt2 DOUBLE;", pConn)
        t.iRecRead += 100
        HelperProcessSQL("ALTER TABLE TheBigTable ADD COLUMN Attempt3 DOUBLE;", pConn)
        t.iRecRead += 100
        HelperProcessSQL("ALTER TABLE TheBigTable ADD COLUMN Attempt4 DOUBLE;", pConn)
        t.iRecRead += 100

        Dim sQte As String = """"

        ' The DMax criteria string is built per row by joining the row's own [Coding]. sQte
        ' supplies the double quotes that wrap the DMax arguments.
        HelperProcessSQL("UPDATE TheBigTable SET TheBigTable.Attempt1 = (DMax(" & sQte & "Coding" & sQte & "," & sQte & "TheBigTable" & sQte & "," & sQte & "Heads = 'S' AND Coding < " & sQte & " & [Coding]));", pConn)
        t.iRecRead += 100

        HelperProcessSQL("UPDATE TheBigTable SET TheBigTable.Attempt2 = (DMax(" & sQte & "Coding" & sQte & "," & sQte & "TheBigTable" & sQte & "," & sQte & "Heads = 'H' AND Coding < " & sQte & " & [Coding]));", pConn)
        t.iRecRead += 100

        HelperProcessSQL("UPDATE TheBigTable SET TheBigTable.Attempt3 = (DMax(" & sQte & "Coding" & sQte & "," & sQte & "TheBigTable" & sQte & "," & sQte & "Heads = 'SH' AND Coding < " & sQte & " & [Coding]));", pConn)
        t.iRecRead += 100

        HelperProcessSQL("UPDATE TheBigTable SET TheBigTable.Attempt4 = (DMax(" & sQte & "Coding" & sQte & "," & sQte & "TheBigTable" & sQte & "," & sQte & "Heads = 'RH' AND Coding < " & sQte & " & [Coding]));", pConn)
        t.iRecRead += 100

        ' Problem when loading in second time
        HelperProcessSQL("UPDATE TheBigTable SET TheBigTable.Attempt1 = 0 WHERE Attempt1 IS NULL", pConn)
        t.iRecRead += 100
        HelperProcessSQL("UPDATE TheBigTable SET TheBigTable.Attempt2 = 0 WHERE Attempt2 IS NULL", pConn)
        t.iRecRead += 100
        HelperProcessSQL("UPDATE TheBigTable SET TheBigTable.Attempt3 = 0 WHERE Attempt3 IS NULL", pConn)
        t.iRecRead += 100
        HelperProcessSQL("UPDATE TheBigTable SET TheBigTable.Attempt4 = 0 WHERE Attempt4 IS NULL", pConn)
        t.iRecRead += 100
        HelperProcessSQL("UPDATE TheBigTable SET TheBigTable.CodeParent = 0 WHERE Heads='S'", pConn)
        HelperProcessSQL("UPDATE TheBigTable SET TheBigTable.CodeParent = TheBigTable.Attempt1 WHERE Heads='H'", pConn)
        t.iRecRead += 100
        HelperProcessSQL("UPDATE TheBigTable SET TheBigTable.CodeParent = TheBigTable.Attempt1 WHERE Heads='SH' AND TheBigTable.Attempt1>TheBigTable.Attempt2", pConn)
        HelperProcessSQL("UPDATE TheBigTable SET TheBigTable.CodeParent = TheBigTable.Attempt2 WHERE Heads='SH' AND TheBigTable.Attempt1<=TheBigTable.Attempt2", pConn)
        t.iRecRead += 100
        HelperProcessSQL("UPDATE TheBigTable SET TheBigTable.CodeParent = TheBigTable.Attempt1 WHERE Heads='RH' AND TheBigTable.Attempt1>TheBigTable.Attempt2 AND TheBigTable.Attempt1>TheBigTable.Attempt3", pConn)
        t.iRecRead += 100
        HelperProcessSQL("UPDATE TheBigTable SET TheBigTable.CodeParent = TheBigTable.Attempt2 WHERE Heads='RH' AND TheBigTable.Attempt2>TheBigTable.Attempt3 AND TheBigTable.Attempt2>TheBigTable.Attempt1", pConn)
        t.iRecRead += 100
        HelperProcessSQL("UPDATE TheBigTable SET TheBigTable.CodeParent = TheBigTable.Attempt3 WHERE Heads='RH' AND TheBigTable.Attempt3>TheBigTable.Attempt2 AND TheBigTable.Attempt3>TheBigTable.Attempt1", pConn)
        t.iRecRead += 100
        HelperProcessSQL("UPDATE TheBigTable SET TheBigTable.CodeParent = TheBigTable.Attempt1 WHERE Heads IS NULL AND TheBigTable.Attempt1>TheBigTable.Attempt2 AND TheBigTable.Attempt1>TheBigTable.Attempt3 AND TheBigTable.Attempt1>TheBigTable.Attempt4", pConn)
        t.iRecRead += 100
        HelperProcessSQL("UPDATE TheBigTable SET TheBigTable.CodeParent = TheBigTable.Attempt2 WHERE Heads IS NULL AND TheBigTable.Attempt2>TheBigTable.Attempt1 AND TheBigTable.Attempt2>TheBigTable.Attempt3 AND TheBigTable.Attempt2>TheBigTable.Attempt4", pConn)
        t.iRecRead += 100
        HelperProcessSQL("UPDATE TheBigTable SET TheBigTable.CodeParent = TheBigTable.Attempt3 WHERE Heads IS NULL AND TheBigTable.Attempt3>TheBigTable.Attempt1 AND TheBigTable.Attempt3>TheBigTable.Attempt2 AND TheBigTable.Attempt3>TheBigTable.Attempt4", pConn)
        t.iRecRead += 100
        HelperProcessSQL("UPDATE TheBigTable SET TheBigTable.CodeParent = TheBigTable.Attempt4 WHERE Heads IS NULL AND TheBigTable.Attempt4>TheBigTable.Attempt3 AND TheBigTable.Attempt4>TheBigTable.Attempt2 AND TheBigTable.Attempt4>TheBigTable.Attempt1", pConn)
        t.iRecRead += 100
        ' The helper columns exist only for the calculation and are dropped once CodeParent is
        ' set.
        HelperProcessSQL("ALTER TABLE TheBigTable DROP COLUMN Attempt1 ;", pConn)
        t.iRecRead += 100
        HelperProcessSQL("ALTER TABLE TheBigTable DROP COLUMN Attempt2 ;", pConn)
        t.iRecRead += 100
        HelperProcessSQL("ALTER TABLE TheBigTable DROP COLUMN Attempt3 ;", pConn)
        t.iRecRead += 100
        HelperProcessSQL("ALTER TABLE TheBigTable DROP COLUMN Attempt4 ;", pConn)
        t.iRecRead += 100
    End Sub

    ''' <summary>
    ''' The drops are chosen from the columns in the loaded dataset, which may show an unfinished
    ''' earlier run. The full rebuild then runs from scratch.
    ''' </summary>
    Private Sub ModifyTheBigTableFinishOff(ByVal pConn As OleDb.OleDbConnection)
        If pConn.State <> ConnectionState.Open Then pConn.Open()
        If t.dsTenSoR.Tables("TheBigTable").Columns.Contains("CodeParent") Then HelperProcessSQL("ALTER TABLE TheBigTable DROP COLUMN CodeParent ;", pConn)
        If t.dsTenSoR.Tables("TheBigTable").Columns.Contains("Attempt1") Then HelperProcessSQL("ALTER TABLE TheBigTable DROP COLUMN Attempt1 ;", pConn)
        If t.dsTenSoR.Tables("TheBigTable").Columns.Contains("Attempt2") Then HelperProcessSQL("ALTER TABLE TheBigTable DROP COLUMN Attempt2 ;", pConn)
        If t.dsTenSoR.Tables("TheBigTable").Columns.Contains("Attempt3") Then HelperProcessSQL("ALTER TABLE TheBigTable DROP COLUMN Attempt3 ;", pConn)
        If t.dsTenSoR.Tables("TheBigTable").Columns.Contains("Attempt4") Then HelperProcessSQL("ALTER TABLE TheBigTable DROP COLUMN Attempt4 ;", pConn)
        ' New - lets say a bit before we do the full update..
        MessageBox.Show("TenSoR has removed the incomplete changes to the Schedule of Rates.Now proceeding with update..", "TenSoR Update", MessageBoxButtons.OK)
        MessageBox.Show("Please continue to wait." & vbCrLf & vbCrLf & "(It may take a minute or two)", "TenSoR Update", MessageBoxButtons.OK)
        Me.Cursor = Cursors.WaitCursor
        ModifyTheBigTable(pConn)
        Me.Cursor = Cursors.Default
        MessageBox.Show("TenSoR has now finished updating your Schedule Of Rates.", "TenSoR Update", MessageBoxButtons.OK)
    End Sub

    ''' <summary>
    ''' Adds rcdCreationDate and fills it for rows whose Notes begin with the tags for versions 1, 2
    ''' and 3. Rows with other tags stay null.
    ''' </summary>
    Private Sub ModifyTheBigTable2(ByVal pConn As OleDb.OleDbConnection)
        If pConn.State <> ConnectionState.Open Then pConn.Open()
        HelperProcessSQL("ALTER TABLE TheBigTable ADD COLUMN rcdCreationDate DATETIME;", pConn)
        t.iRecRead += 100
        HelperProcessSQL("UPDATE TheBigTable SET TheBigTable.rcdCreationDate = #31/08/2004 12:00:00# WHERE TheBigTable.Notes LIKE 'þ3%'", pConn)
        t.iRecRead += 100
        HelperProcessSQL("UPDATE TheBigTable SET TheBigTable.rcdCreationDate = #13/08/2003 12:00:00# WHERE TheBigTable.Notes LIKE 'þ2%'", pConn)
        t.iRecRead += 100
        HelperProcessSQL("UPDATE TheBigTable SET TheBigTable.rcdCreationDate = #31/08/2002 12:00:00# WHERE TheBigTable.Notes LIKE 'þ1%'", pConn)
        t.iRecRead += 100
    End Sub

    ''' <summary>
    ''' Changes the key to (Coding, Notes) and then gives each version tag its own row. Every Notes
    ''' value first gets the version-0 tag in front. For each tag 1 to 6, the rows containing it are
    ''' copied with Notes set to that tag alone, and then every row starting with the version-0 tag
    ''' is deleted. A row tagged for versions 1 and 2 becomes two rows, and a row with none of tags
    ''' 1 to 6 is gone.
    ''' </summary>
    Private Sub ModifyTheBigTable3(ByVal pConn As OleDb.OleDbConnection)
        If pConn.State <> ConnectionState.Open Then pConn.Open()
        ' Drop current Primary Key to enable a multi-column Primary Key
        HelperProcessSQL("ALTER TABLE TheBigTable DROP CONSTRAINT  PrimaryKey", pConn)
        ' Add a Primary Key on Coding and Notes
        HelperProcessSQL("ALTER TABLE TheBigTable ADD CONSTRAINT  PrimaryKey PRIMARY KEY (Coding, Notes) ;", pConn)

        ' Rejig current data in TheBigTable so new rates can be loaded in
        sSplashText = "Updating TheBigTable..."

        HelperProcessSQL("UPDATE TheBigTable SET TheBigTable.Notes='þ0' & TheBigTable.Notes", pConn)

        HelperProcessSQL("INSERT INTO TheBigTable ( Coding, Description, Unit, Rate, English, Heads, UserInfo, NotInc, Notes, CodeParent, rcdCreationDate) SELECT TheBigTable.Coding, TheBigTable.Description, TheBigTable.Unit, TheBigTable.Rate, TheBigTable.English, TheBigTable.Heads, TheBigTable.UserInfo, TheBigTable.NotInc, 'þ1' AS Expr1, TheBigTable.CodeParent, TheBigTable.rcdCreationDate FROM TheBigTable WHERE (((TheBigTable.Notes) Like '%þ1%'));", pConn)

        HelperProcessSQL("INSERT INTO TheBigTable ( Coding, Description, Unit, Rate, English, Heads, UserInfo, NotInc, Notes, CodeParent, rcdCreationDate ) SELECT TheBigTable.Coding, TheBigTable.Description, TheBigTable.Unit, TheBigTable.Rate, TheBigTable.English, TheBigTable.Heads, TheBigTable.UserInfo, TheBigTable.NotInc, 'þ2' AS Expr1, TheBigTable.CodeParent, TheBigTable.rcdCreationDate FROM TheBigTable WHERE (((TheBigTable.Notes) Like '%þ2%'));", pConn)

        HelperProcessSQL("INSERT INTO TheBigTable ( Coding, Description, Unit, Rate, English, Heads, UserInfo, NotInc, Notes, CodeParent, rcdCreationDate ) SELECT TheBigTable.Coding, TheBigTable.Description, TheBigTable.Unit, TheBigTable.Rate, TheBigTable.English, TheBigTable.Heads, TheBigTable.UserInfo, TheBigTable.NotInc, 'þ3' AS Expr1, TheBigTable.CodeParent, TheBigTable.rcdCreationDate FROM TheBigTable WHERE (((TheBigTable.Notes) Like '%þ3%'));", pConn)

        HelperProcessSQL("INSERT INTO TheBigTable ( Coding, Description, Unit, Rate, English, Heads, UserInfo, NotInc, Notes, CodeParent, rcdCreationDate ) SELECT TheBigTable.Coding, TheBigTable.Description, TheBigTable.Unit, TheBigTable.Rate, TheBigTable.English, TheBigTable.Heads, TheBigTable.UserInfo, TheBigTable.NotInc, 'þ4' AS Expr1, TheBigTable.CodeParent, TheBigTable.rcdCreationDate FROM TheBigTable WHERE (((TheBigTable.Notes) Like '%þ4%'));", pConn)

        HelperProcessSQL("INSERT INTO TheBigTable ( Coding, Description, Unit, Rate, English, Heads, UserInfo, NotInc, Notes, CodeParent, rcdCreationDate ) SELECT TheBigTable.Coding, TheBigTable.Description, TheBigTable.Unit, TheBigTable.Rate, TheBigTable.English, TheBigTable.Heads, TheBigTable.UserInfo, TheBigTable.NotInc, 'þ5' AS Expr1, TheBigTable.CodeParent, TheBigTable.rcdCreationDate FROM TheBigTable WHERE (((TheBigTable.Notes) Like '%þ5%'));", pConn)

        HelperProcessSQL("INSERT INTO TheBigTable ( Coding, Description, Unit, Rate, English, Heads, UserInfo, NotInc, Notes, CodeParent, rcdCreationDate ) SELECT TheBigTable.Coding, TheBigTable.Description, TheBigTable.Unit, TheBigTable.Rate, TheBigTable.English, TheBigTable.Heads, TheBigTable.UserInfo, TheBigTable.NotInc, 'þ6' AS Expr1, TheBigTable.CodeParent, TheBigTable.rcdCreationDate FROM TheBigTable WHERE (((TheBigTable.Notes) Like '%þ6%'));", pConn)

        HelperProcessSQL("DELETE TheBigTable.* FROM TheBigTable WHERE ((TheBigTable.Notes) Like 'þ0%');", pConn)
    End Sub

    ''' <summary>
    ''' The key on (DD, CodeFrom) is added later by ModifyTheBigTable9.
    ''' </summary>
    Private Sub ModifyTheBigTable4(ByVal pConn As OleDb.OleDbConnection)
        If pConn.State <> ConnectionState.Open Then pConn.Open()
        ' Make a Table for Rate changes to be listed
        HelperProcessSQL("CREATE TABLE TBTChanges (DD DATETIME, CodeFrom DOUBLE ,CodeTo DOUBLE , DescFrom TEXT (255) ,DescTo TEXT (255) );", pConn)
    End Sub

    ''' <summary>
    ''' 'Like' with no wildcard matches Notes exactly equal to the version-5 tag. Those rows are
    ''' copied under the version-6 tag.
    ''' </summary>
    Private Sub ModifyTheBigTable5(ByVal pConn As OleDb.OleDbConnection)
        If pConn.State <> ConnectionState.Open Then pConn.Open()
        ' Was for 2005 extension
        HelperProcessSQL("INSERT INTO TheBigTable ( Coding, Description, Unit, Rate, English, Heads, UserInfo, NotInc, Notes, CodeParent, rcdCreationDate ) SELECT TheBigTable.Coding, TheBigTable.Description, TheBigTable.Unit, TheBigTable.Rate, TheBigTable.English, TheBigTable.Heads, TheBigTable.UserInfo, TheBigTable.NotInc, 'þ6' AS Expr1, TheBigTable.CodeParent, TheBigTable.rcdCreationDate FROM TheBigTable WHERE (((TheBigTable.Notes) Like 'þ5'));", pConn)
    End Sub

    ''' <summary>
    ''' Creates VersDates and fills versions 1 to 6 with a description and start date.
    ''' ModifyRatesTable uses these start dates when the table exists.
    ''' </summary>
    Private Sub ModifyTheBigTable6(ByVal pConn As OleDb.OleDbConnection)
        If pConn.State <> ConnectionState.Open Then pConn.Open()
        ' NEW TABLE
        ' Create VersDates table
        HelperProcessSQL("CREATE TABLE VersDates (Vers LONG , Descr TEXT (100) , DateFrom DATETIME );", pConn)
        ' INSERT ALL RELEVANT ROWS..
        HelperProcessSQL("INSERT INTO VersDates (Vers , Descr ,DateFrom ) VALUES (1,'2002/2003',#1 Sept 2002#);", pConn)
        HelperProcessSQL("INSERT INTO VersDates (Vers , Descr ,DateFrom ) VALUES (2,'2003/2004',#1 Sept 2003#);", pConn)
        HelperProcessSQL("INSERT INTO VersDates (Vers , Descr ,DateFrom ) VALUES (3,'2004/2005',#1 Sept 2004#);", pConn)
        HelperProcessSQL("INSERT INTO VersDates (Vers , Descr ,DateFrom ) VALUES (4,'2005/2006',#1 Sept 2005#);", pConn)
        HelperProcessSQL("INSERT INTO VersDates (Vers , Descr ,DateFrom ) VALUES (5,'2006/2007',#1 Sept 2006#);", pConn)
        HelperProcessSQL("INSERT INTO VersDates (Vers , Descr ,DateFrom ) VALUES (6,'2007 Extension',#1 Nov 2007#);", pConn)
    End Sub

    ''' <summary>
    ''' A row is deleted only when version, description and start date all match.
    ''' </summary>
    Private Sub ModifyTheBigTable7(ByVal pConn As OleDb.OleDbConnection)
        If pConn.State <> ConnectionState.Open Then pConn.Open()
        'Delete Extension Number..
        HelperProcessSQL("DELETE * FROM VersDates WHERE Vers = 6 AND Descr = '2007 Extension' AND DateFrom = #1 Nov 2007#;", pConn)
    End Sub

    ''' <summary>
    ''' Returns whether any version-6 rows were deleted, using the count from HelperProcessSQL, so
    ''' the caller reloads only when something changed.
    ''' </summary>
    Private Function ModifyTheBigTable8(ByVal pConn As OleDb.OleDbConnection) As Boolean
        If pConn.State <> ConnectionState.Open Then pConn.Open()
        ' Have to delete any TenSor 4.* entres before dates table can be updated (the Primary Key problem)
        If HelperProcessSQL("DELETE * FROM TheBigTable WHERE Notes = 'þ6';", pConn) = 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Runs only when VersDates has no key. It also keys TBTChanges, which must already exist by
    ''' then.
    ''' </summary>
    Private Sub ModifyTheBigTable9(ByVal pConn As OleDb.OleDbConnection)
        If pConn.State <> ConnectionState.Open Then pConn.Open()
        HelperProcessSQL("ALTER TABLE VersDates ADD CONSTRAINT  PrimaryKey PRIMARY KEY (Vers) ;", pConn)
        HelperProcessSQL("ALTER TABLE TBTChanges ADD CONSTRAINT  PrimaryKey PRIMARY KEY (DD, CodeFrom) ;", pConn)
    End Sub

    Private Sub ModifyTheBigTable10(ByVal pConn As OleDb.OleDbConnection)
        If pConn.State <> ConnectionState.Open Then pConn.Open()
        HelperProcessSQL("ALTER TABLE TheBigTable ADD COLUMN Mivolin TEXT(1);", pConn)
    End Sub

    ''' <summary>
    ''' Adds KeepOnList when it is missing, creates FileLocs keyed on KnownLocation, and seeds it
    ''' with the JobPath setting (empty when unset). The path goes in as a parameter, so quotes in
    ''' it need no escaping.
    ''' </summary>
    Private Sub AlterAuditTable(ByVal pConn As OleDb.OleDbConnection)
        If pConn.State <> ConnectionState.Open Then pConn.Open()
        If Not tAud.dsTenSoR.Tables("Jobs").Columns.Contains("KeepOnList") Then HelperProcessSQL("ALTER TABLE Jobs ADD COLUMN KeepOnList YESNO;", pConn)
        HelperProcessSQL("CREATE TABLE FileLocs (KnownLocation TEXT(255) CONSTRAINT FileLocsPK PRIMARY KEY , rcdCreationDate DATETIME  , rcdCheckSum TEXT(255));", pConn)
        Dim cmdInsert As New OleDb.OleDbCommand("INSERT INTO FileLocs (KnownLocation , rcdCreationDate ) VALUES ( ?,#" & Date.Now() & "#);", pConn)
        cmdInsert.Parameters.AddWithValue("@KnownLocation", If(M_AppSett.GetSetting(TenSoRPrefs.JobPath), String.Empty))
        cmdInsert.ExecuteNonQuery()
    End Sub

    ''' <summary>
    ''' Seeds UserInfo with the prefixed row whose MName makes ProcessAndCheckPCode allow three
    ''' seats.
    ''' </summary>
    Private Sub AlterAuditTable2(ByVal pConn As OleDb.OleDbConnection)
        If pConn.State <> ConnectionState.Open Then pConn.Open()
        HelperProcessSQL("CREATE TABLE UserInfo (MName TEXT(255) , UName TEXT(100) , rcdCreationDate DATETIME  , rcdCheckSum TEXT(255) , CONSTRAINT UserInfoPK PRIMARY KEY(MName , UName , rcdCreationDate));", pConn)
        HelperProcessSQL("INSERT INTO UserInfo (MName , UName , rcdCreationDate ) VALUES ( 'GARRADEX" & tAud.Encrypt(0.0) & "','Albert" & tAud.Encrypt(0.0) & "',#" & Date.Now() & "#);", pConn)
    End Sub

    Private Sub AlterAuditTable3(ByVal pConn As OleDb.OleDbConnection)
        If pConn.State <> ConnectionState.Open Then pConn.Open()
        If Not tAud.dsTenSoR.Tables("RefusedConts").Columns.Contains("RefusedPrice") Then HelperProcessSQL("ALTER TABLE RefusedConts ADD COLUMN RefusedPrice SINGLE;", pConn)
    End Sub

    Private Sub AlterAuditTable4(ByVal pConn As OleDb.OleDbConnection)
        If pConn.State <> ConnectionState.Open Then pConn.Open()
        HelperProcessSQL("ALTER TABLE Jobs ALTER COLUMN JobFileName TEXT(50);", pConn)
    End Sub

    ' New - needs to be there for bigger Audit Filenames (130402 new code)
    Private Sub AlterAuditTable5(ByVal pConn As OleDb.OleDbConnection)
        If pConn.State <> ConnectionState.Open Then pConn.Open()
        HelperProcessSQL("ALTER TABLE Jobs ALTER COLUMN JobFileName TEXT(100);", pConn)
    End Sub

    ''' <summary>
    ''' Every row of every table in tAud.dsTenSoR is checked. A null stored checksum counts as a
    ''' pass because it is compared with the computed value itself. 'And' is used rather than
    ''' 'AndAlso', so no row is skipped. Each loaded table must have an rcdCheckSum column, as the
    ''' late-bound read throws otherwise.
    ''' </summary>
    Private Function VerifyAuditTable() As Boolean
        ' check the CheckSum of Audit Table
        Dim bPass As Boolean = True

        Dim dt As DataTable
        Dim dr As DataRow
        For Each dt In tAud.dsTenSoR.Tables
            For Each dr In dt.Rows
                bPass = bPass And (IIf(IsDBNull(dr!rcdCheckSum), t.CheckSum(dr), dr!rcdCheckSum) = t.CheckSum(dr))
            Next
        Next
        Return bPass
    End Function

    ' New - used in reloading because of new TheBigTable data
    Private Sub ModifyRatesTableFinishOff(ByVal pConn As OleDb.OleDbConnection)
        If pConn.State <> ConnectionState.Open Then pConn.Open()
        ' New - removing broken additions to the contractor Rates
        If t.dsTenSoR.Tables("Rates").Columns.Contains("rcdCreationDate") Then HelperProcessSQL("ALTER TABLE Rates DROP COLUMN rcdCreationDate ;", pConn)
        ' New - lets say a bit before we do the full update..
        MessageBox.Show("TenSoR has removed the incomplete changes to the Contractor Rates.Now proceeding with update.Please continue to wait.", "TenSoR Update", MessageBoxButtons.OK)
        ModifyRatesTable(pConn)
        MessageBox.Show("TenSoR has now finished updating your Contractor Rates.", "TenSoR Update", MessageBoxButtons.OK)
    End Sub

    ''' <summary>
    ''' Adds rcdCreationDate to Rates. When VersDates exists, each row's DateFrom is written to the
    ''' rates of that version. Otherwise three fixed dates go to versions 1 to 3 and other versions
    ''' stay null.
    ''' </summary>
    Private Sub ModifyRatesTable(ByVal pConn As OleDb.OleDbConnection)
        If pConn.State <> ConnectionState.Open Then pConn.Open()
        HelperProcessSQL("ALTER TABLE Rates ADD COLUMN rcdCreationDate DATETIME;", pConn)
        If t.dsTenSoR.Tables.Contains("VersDates") Then
            Dim dr As DataRow
            For Each dr In t.dsTenSoR.Tables("VersDates").Rows
                t.iRecRead += 100
                ' The date is written with the month as an abbreviation, not a number.
                HelperProcessSQL("UPDATE Rates SET Rates.rcdCreationDate = #" & Format(dr!DateFrom, "dd/MMM/yyyy HH:mm:ss") & "# WHERE Version = " & dr!Vers, pConn)
            Next
        Else
            t.iRecRead += 100
            HelperProcessSQL("UPDATE Rates SET Rates.rcdCreationDate = #31/08/2004 12:00:00# WHERE Version = 3", pConn)
            t.iRecRead += 100
            HelperProcessSQL("UPDATE Rates SET Rates.rcdCreationDate = #13/08/2003 12:00:00# WHERE Version = 2", pConn)
            t.iRecRead += 100
            HelperProcessSQL("UPDATE Rates SET Rates.rcdCreationDate = #31/08/2002 12:00:00# WHERE Version = 1", pConn)
            t.iRecRead += 100
        End If
    End Sub

    ''' <summary>
    ''' Creates Mivolin keyed on (Vers, Banding) with one default row.
    ''' </summary>
    Private Sub ModifyContTendersMivolin(ByVal pDBC As OleDb.OleDbConnection)
        If pDBC.State <> ConnectionState.Open Then pDBC.Open()
        ' CREATING TABLE MIVOLIN FOR 2004/5 2nd Release
        ' Make a Table to hold Mivolin Info
        HelperProcessSQL("CREATE TABLE Mivolin (Vers LONG ,Banding TEXT(2) , PC DOUBLE , CONSTRAINT MivolinPK PRIMARY KEY(Vers , Banding));", pDBC)
        ' Add default value..
        HelperProcessSQL("INSERT INTO Mivolin (Vers ,Banding , PC ) VALUES ( 0,'Z',0);", pDBC)
    End Sub

    ''' <summary>
    ''' Rates hold encrypted text, so rows are matched by encrypting the old value. t.Encrypt must
    ''' give the same output for the same input for this to find them. Only version 6 rows change.
    ''' </summary>
    Private Sub ModifyContTendersDQ(ByVal pDBC As OleDb.OleDbConnection)
        If pDBC.State <> ConnectionState.Open Then pDBC.Open()
        ' NEW DISQUALIFY FEATURE
        ' Alter the encrypted valu stored for Disqualify to equal -214747.99
        HelperProcessSQL("UPDATE Rates SET Rate='" & t.Encrypt(-214747.99) & "' WHERE Rate='" & t.Encrypt("-999") & "' AND Version=6", pDBC)
    End Sub

    ''' <summary>
    ''' Same matching rule as ModifyContTendersDQ, for a different stored value.
    ''' </summary>
    Private Sub ModifyContTendersDD(ByVal pDBC As OleDb.OleDbConnection)
        If pDBC.State <> ConnectionState.Open Then pDBC.Open()
        ' New DD feature
        ' Alter the encrypted value stored for DD to equal -214747.77
        HelperProcessSQL("UPDATE Rates SET Rate='" & t.Encrypt(-214747.77) & "' WHERE Rate='" & t.Encrypt("-1") & "' AND Version=6", pDBC)
    End Sub

    ''' <summary>
    ''' Inserts the Coding 9999999 / Version -1 marker row that ThreadController looks for before
    ''' running these three rate steps.
    ''' </summary>
    Private Sub ModifyContTendersDDDQ(ByVal pDBC As OleDb.OleDbConnection)
        If pDBC.State <> ConnectionState.Open Then pDBC.Open()
        HelperProcessSQL("INSERT INTO Rates (Coding , ContID , Version , rcdCreationDate ) VALUES ( 9999999 , -1 , -1 , #1/1/2000 12:00:00#)", pDBC)
    End Sub

    ''' <summary>
    ''' PopulateDocumentsMenu shows DocLabel as each item's text and opens DocPath when it is
    ''' clicked.
    ''' </summary>
    Private Sub ModifyContTendersDocuments(ByVal pDBC As OleDb.OleDbConnection)
        If pDBC.State <> ConnectionState.Open Then pDBC.Open()
        HelperProcessSQL("CREATE TABLE Documents (DocLabel TEXT(100) ,DocPath TEXT(255) , DocIconName TEXT(15), CONSTRAINT DocumentsPK PRIMARY KEY (DocLabel));", pDBC)
    End Sub

    Private Sub ModifyContTendersContractorsMinThreshold(ByVal pDBC As OleDb.OleDbConnection)
        If pDBC.State <> ConnectionState.Open Then pDBC.Open()
        HelperProcessSQL("ALTER TABLE Contractors ADD COLUMN MinThreshold INTEGER;", pDBC)
    End Sub

    ''' <summary>
    ''' Friend, so it can be called with another Notes tag. Group numbers 1 to 3 are set only on
    ''' rows whose Notes equals pNotesVers exactly.
    ''' </summary>
    Friend Sub ModifyContTendersGroupAdd(ByVal pDBC As OleDb.OleDbConnection, ByVal pNotesVers As String)
        If pDBC.State <> ConnectionState.Open Then pDBC.Open()
        HelperProcessSQL("ALTER TABLE TheBigTable ADD COLUMN GroupAdd INTEGER;", pDBC)
        HelperProcessSQL("UPDATE TheBigTable SET GroupAdd=1 WHERE Coding IN (2710126,2710129) AND Notes='" & pNotesVers & "';", pDBC)
        HelperProcessSQL("UPDATE TheBigTable SET GroupAdd=2 WHERE Coding IN (2410230,2410231,2410232) AND Notes='" & pNotesVers & "';", pDBC)
        HelperProcessSQL("UPDATE TheBigTable SET GroupAdd=3 WHERE Coding IN (2420320,2420321,2420323) AND Notes='" & pNotesVers & "';", pDBC)

    End Sub

    ''' <summary>
    ''' A single ALTER adds all four columns that ConvertJob removes from the copy lists for older
    ''' jobs. pNotesVers is not used.
    ''' </summary>
    Friend Sub ModifyContTendersMarkUp(ByVal pDBC As OleDb.OleDbConnection, ByVal pNotesVers As String)
        If pDBC.State <> ConnectionState.Open Then pDBC.Open()
        HelperProcessSQL("ALTER TABLE TheBigTable ADD COLUMN MarkUp INTEGER, MarkedUpBy TEXT(20), CalcMethod TEXT(2), ApplyTo TEXT(1);", pDBC)
    End Sub

    ''' <summary>
    ''' Heads='' matches an empty string, not null, so rows with null Heads are left alone. Within a
    ''' tag, later statements overwrite earlier ones on overlapping codes.
    ''' </summary>
    Friend Sub ModifyContTendersMarkUp2(ByVal pDBC As OleDb.OleDbConnection, ByVal pNotesVers As String)
        If pDBC.State <> ConnectionState.Open Then pDBC.Open()
        HelperProcessSQL("UPDATE TheBigTable SET CalcMethod='A', MarkedUpBy='1>' WHERE Heads='' AND Notes='" & pNotesVers & "';", pDBC)
        HelperProcessSQL("UPDATE TheBigTable SET CalcMethod='A', MarkedUpBy='3|1>' WHERE Heads='' AND (Coding >=130113 AND Coding<=130341) AND Notes='" & pNotesVers & "';", pDBC)
        HelperProcessSQL("UPDATE TheBigTable SET CalcMethod='E', MarkedUpBy='', MarkUp=3, ApplyTo='U' WHERE Heads='' AND (Coding >=130400 AND Coding<=130406) AND Notes='" & pNotesVers & "';", pDBC)
        HelperProcessSQL("UPDATE TheBigTable SET CalcMethod='F', MarkedUpBy='0>' WHERE Heads='' AND Coding IN (160101) AND Notes='" & pNotesVers & "';", pDBC)
        HelperProcessSQL("UPDATE TheBigTable SET CalcMethod='A', MarkedUpBy='5>1>' WHERE Heads='' AND Coding IN (2410231) AND Notes='" & pNotesVers & "';", pDBC)
        HelperProcessSQL("UPDATE TheBigTable SET CalcMethod='E', MarkedUpBy='1>', MarkUp=5, ApplyTo='U' WHERE Heads='' AND Coding IN (2410232) AND Notes='" & pNotesVers & "';", pDBC)
        HelperProcessSQL("UPDATE TheBigTable SET CalcMethod='A', MarkedUpBy='4>1>' WHERE Heads='' AND (Coding >=2420202 AND Coding<=2420306) AND Notes='" & pNotesVers & "';", pDBC)
        HelperProcessSQL("UPDATE TheBigTable SET CalcMethod='E', MarkedUpBy='1>', MarkUp=4, ApplyTo='U' WHERE Heads='' AND Coding IN (2420311) AND Notes='" & pNotesVers & "';", pDBC)
        HelperProcessSQL("UPDATE TheBigTable SET CalcMethod='A', MarkedUpBy='6>1>' WHERE Heads='' AND Coding IN (2420321) AND Notes='" & pNotesVers & "';", pDBC)
        HelperProcessSQL("UPDATE TheBigTable SET CalcMethod='E', MarkedUpBy='1>', MarkUp=6, ApplyTo='U' WHERE Heads='' AND Coding IN (2420323) AND Notes='" & pNotesVers & "';", pDBC)
        HelperProcessSQL("UPDATE TheBigTable SET CalcMethod='B', MarkedUpBy='0>' WHERE Heads='' AND Coding IN (2710123) AND Notes='" & pNotesVers & "';", pDBC)
        HelperProcessSQL("UPDATE TheBigTable SET CalcMethod='B', MarkedUpBy='2>' WHERE Heads='' AND Coding IN (2710126) AND Notes='" & pNotesVers & "';", pDBC)
        HelperProcessSQL("UPDATE TheBigTable SET CalcMethod='E', MarkedUpBy='', MarkUp=2, ApplyTo='U' WHERE Heads='' AND Coding IN (2710129) AND Notes='" & pNotesVers & "';", pDBC)
        HelperProcessSQL("UPDATE TheBigTable SET CalcMethod='D', MarkedUpBy='', MarkUp=1, ApplyTo='S' WHERE Heads='' AND Coding IN (3110123,3110126) AND Notes='" & pNotesVers & "';", pDBC)
        HelperProcessSQL("UPDATE TheBigTable SET CalcMethod='D', MarkedUpBy='', MarkUp=1, ApplyTo='S' WHERE Heads='' AND Coding IN (3130123,3130126) AND Notes='" & pNotesVers & "';", pDBC)
        HelperProcessSQL("UPDATE TheBigTable SET CalcMethod='A', MarkedUpBy='0>' WHERE Heads='' AND Coding IN (3120123,3120126,3120129) AND Notes='" & pNotesVers & "';", pDBC)
        HelperProcessSQL("UPDATE TheBigTable SET CalcMethod='G', MarkedUpBy='' WHERE Heads='' AND Coding IN (3140124,3140126) AND Notes='" & pNotesVers & "';", pDBC)

    End Sub

    Private Sub ModifyContTendersContractorsFixedRank(ByVal pDBC As OleDb.OleDbConnection)
        If pDBC.State <> ConnectionState.Open Then pDBC.Open()
        HelperProcessSQL("ALTER TABLE Contractors ADD COLUMN Rank INTEGER;", pDBC)
    End Sub

    Private Sub ModifyContTendersContractorsFixedRank2(ByVal pDBC As OleDb.OleDbConnection)
        If pDBC.State <> ConnectionState.Open Then pDBC.Open()
        HelperProcessSQL("ALTER TABLE Contractors ADD COLUMN Rankings TEXT(255);", pDBC)
    End Sub

    ''' <summary>
    ''' Runs one non-query and returns the affected row count. Exceptions are not caught, so a
    ''' failed tender upgrade in ThreadController goes uncaught, unlike the audit upgrades wrapped
    ''' in Try.
    ''' </summary>
    Private Function HelperProcessSQL(ByVal pSQL As String, ByVal pDBC As OleDb.OleDbConnection) As Integer
        Dim sIn As String = pSQL
        Dim iAffectedRows As Integer = New OleDb.OleDbCommand(sIn, pDBC).ExecuteNonQuery()
        Return iAffectedRows
    End Function

    ''' <summary>
    ''' Frees this user's seat by marking the last matching UserInfo row "-"/"-" and checksumming it
    ''' again. Load's worker then reuses that row on the next start. Errors are ignored so closing
    ''' always goes on. The window size is saved last.
    ''' </summary>
    Private Sub frmMain_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        '  Save Settings on Application close, and remember which Job was open to get back to fast!
        If Not (bNeedsPathInfo) Then
            Try
                ' remove login flag on exit
                tAud.RefreshAudit()
                Dim rDr() As System.Data.DataRow = tAud.dsTenSoR.Tables("UserInfo").Select("MName='" & System.Environment.MachineName.GetHashCode.ToString & "' AND UName='" & System.Environment.UserName.GetHashCode.ToString & "'")
                Dim iNumfound As Integer = rDr.GetLength(0)
                If iNumfound > 0 Then
                    iNumfound -= 1
                    rDr(iNumfound)!MName = "-"
                    rDr(iNumfound)!UName = "-"
                    rDr(iNumfound)!rcdCreationDate = System.DateTime.Now
                    rDr(iNumfound)!rcdCheckSum = tAud.CheckSum(rDr(iNumfound))
                End If
                tAud.Update()
            Catch ex As Exception
                ' Do nowt really. Only call up if needed
            End Try
        End If

        ' Only a worker thread that has not stopped is aborted.
        If Not (Thr Is Nothing) AndAlso Thr.ThreadState <> System.Threading.ThreadState.Stopped Then
            Thr.Abort()
        End If

        ' Copy form dimentions to settings
        M_AppSett.SaveSetting(TenSoRPrefs.FormSizeMainWidth, CStr(Me.Width))
        M_AppSett.SaveSetting(TenSoRPrefs.FormSizeMainHeight, CStr(Me.Height))
    End Sub

    Private Sub mnusHelpIndex_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnusHelpIndex.Click
        Help.ShowHelp(Me, helpfile)
    End Sub

    ''' <summary>
    ''' ProductLicensed runs whether or not a code was entered, so the menus reflect the stored
    ''' licence straight away.
    ''' </summary>
    Private Sub mnusEnterProductCode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnusEnterProductCode.Click
        ' New - can enter ProdCode via here.
        ' There is a possibility that this could use the Registry to show stuff, but for now, this is a subdialog box
        Dim myDLG As New frmEnterProdCode
        If myDLG.ShowDialog = DialogResult.OK Then
            Dim pc As ProdCode = myDLG.PCode
            M_AppSett.SaveSetting(TenSoRPrefs.License, pc.PCode)
        End If
        myDLG.Dispose()
        ProductLicensed()
    End Sub

    Private Sub frmMain_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' The version label stretches across the whole status strip, less its padding.
        tslblVersionInfo.Width = tsVersionInformation.Width - tsVersionInformation.Padding.Left - tsVersionInformation.Padding.Right
    End Sub

    Private Sub mnusRatesChange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnusRatesChange.Click
        ' Same reuse rule as the SoR window.
        If fRC Is Nothing Then fRC = New frmRatesChange
        If fRC.IsDisposed Then fRC = New frmRatesChange
        fRC.MdiParent = Me
        fRC.Show()
    End Sub

    ''' <summary>
    ''' All toolbar buttons share this handler and route to menu items, so menu Enabled states still
    ''' apply. Reports and Compare cast the active child to frmJobs. EnableDisableToolbarButtons
    ''' enables them only when that child is a frmJobs.
    ''' </summary>
    Private Sub ToolBar_ButtonClick(ByVal sender As Object, ByVal e As EventArgs) Handles tsbbNew.Click, tsbbOpen.Click, _
                                                tsbbSave.Click, tsbbReports.Click, tsbbCompare.Click, tsbbHelp.Click, tsbbSortRate.Click, tsbbSortSiteRate.Click

        If sender Is tsbbNew Then
            If mnusNewJob.Enabled Then mnusNewJob.PerformClick()
        ElseIf sender Is tsbbOpen Then
            If mnusOpenJob.Enabled Then mnusOpenJob.PerformClick()
        ElseIf sender Is tsbbSave Then
            If TypeOf ActiveMdiChild Is frmJobs Then
                If CType(ActiveMdiChild, frmJobs).mnusSaveJob.Enabled Then CType(ActiveMdiChild, frmJobs).mnusSaveJob.PerformClick()
            ElseIf TypeOf ActiveMdiChild Is frmSoR Then
                If CType(ActiveMdiChild, frmSoR).mnusSaveSoRChanges.Enabled Then CType(ActiveMdiChild, frmSoR).mnusSaveSoRChanges.PerformClick()
            End If
        ElseIf sender Is tsbbReports Then
            CType(ActiveMdiChild, frmJobs).mnusRptTenderByRate.PerformClick()
        ElseIf sender Is tsbbCompare Then
            CType(ActiveMdiChild, frmJobs).mnusCompareRates.PerformClick()
        ElseIf sender Is tsbbHelp Then
            mnusHelpIndex.PerformClick()
        ElseIf sender Is tsbbSortRate Then
            If TypeOf ActiveMdiChild Is frmJobs Then
                ' The rate sort toggles between "Code" and "Code DESC". Any other current sort
                ' becomes "Code".
                If CType(ActiveMdiChild, frmJobs).JobSheetSort = "Code" Then
                    CType(ActiveMdiChild, frmJobs).JobSheetSort = "Code DESC"
                Else
                    CType(ActiveMdiChild, frmJobs).JobSheetSort = "Code"
                End If
            End If
        ElseIf sender Is tsbbSortSiteRate Then
            If TypeOf ActiveMdiChild Is frmJobs Then
                ' Cycles through four orders: "SSiteID DESC, Code", then "SSiteID DESC, Code
                ' DESC", then "SSiteID, Code DESC", then "SSiteID, Code", then back to the first.
                ' Any other value starts the cycle.
                Select Case CType(ActiveMdiChild, frmJobs).JobSheetSort
                    Case "SSiteID DESC, Code"
                        CType(ActiveMdiChild, frmJobs).JobSheetSort = "SSiteID DESC, Code DESC"
                    Case "SSiteID DESC, Code DESC"
                        CType(ActiveMdiChild, frmJobs).JobSheetSort = "SSiteID, Code DESC"
                    Case "SSiteID, Code DESC"
                        CType(ActiveMdiChild, frmJobs).JobSheetSort = "SSiteID, Code"
                    Case Else
                        CType(ActiveMdiChild, frmJobs).JobSheetSort = "SSiteID DESC, Code"
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' bMdiChildExists is reused to mean that the active child is a frmJobs. Save also works for
    ''' frmSoR, while New, Open and Help follow the Tools menu. The label adds the job's version
    ''' only when a frmJobs is active.
    ''' </summary>
    Private Sub EnableDisableToolbarButtons()
        Dim bMdiChildExists As Boolean = MdiChildren.GetLength(0) > 0
        Dim iAuditNo As Integer = -1
        If bMdiChildExists Then
            bMdiChildExists = TypeOf ActiveMdiChild Is frmJobs
            tsbbSave.Enabled = bMdiChildExists Or TypeOf ActiveMdiChild Is frmSoR
            tsbbReports.Enabled = bMdiChildExists
            tsbbCompare.Enabled = bMdiChildExists
            tsbbSortRate.Enabled = bMdiChildExists
            tsbbSortSiteRate.Enabled = bMdiChildExists
            If bMdiChildExists Then
                iAuditNo = CType(ActiveMdiChild, frmJobs).myTenSorJobs.iCurrJobVersion
            End If
        Else
            tsbbSave.Enabled = bMdiChildExists
            tsbbReports.Enabled = bMdiChildExists
            tsbbCompare.Enabled = bMdiChildExists
            tsbbSortRate.Enabled = bMdiChildExists
            tsbbSortSiteRate.Enabled = bMdiChildExists
        End If
        tsbbNew.Enabled = mnumTools.Enabled
        tsbbOpen.Enabled = mnumTools.Enabled
        tsbbHelp.Enabled = mnumTools.Enabled
        If iAuditNo > -1 Then
            tslblVersionInfo.Text = "Current Rates Version is : " & t.GetVersionText(Now) & "; This Job version is : " & t.GetVersionText(iAuditNo)
        Else
            tslblVersionInfo.Text = "Current Rates Version is : " & t.GetVersionText(Now)
        End If
    End Sub

    Private Sub frmMain_MdiChildActivate(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.MdiChildActivate
        EnableDisableToolbarButtons()
    End Sub

    ' Mono raises MdiChildActivate only for a child shown or activated from code, not for one that
    ' the Window list or a click brings forward; there the child's own Activated does the same.
    Private Sub MdiClient_ControlAdded(ByVal sender As Object, ByVal e As ControlEventArgs)
        AddHandler CType(e.Control, Form).Activated, AddressOf frmMain_MdiChildActivate
    End Sub

    ' Mono merges a child's menu into this one once, at its first activation, and keeps that copy,
    ' so items the child enables later stay greyed. Dropping the copy before the menu bar is used
    ' (a click on it, a shortcut or F10) and repainting the bar lets Mono merge the menus as they
    ' are now, after the child's MenuStart (which Mono doesn't raise) has updated its items.
    Private Sub ForgetMergedMenu()
        If ActiveMdiChild Is Nothing OrElse Not OnMono Then Exit Sub
        ' The names passed to reflection are internal members of Mono's Form. If one is missing,
        ' GetMethod or GetField returns Nothing and the call that follows throws.
        GetType(Form).GetMethod("OnMenuStart", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(ActiveMdiChild, New Object() {EventArgs.Empty})
        Dim wm As Object = GetType(Form).GetField("window_manager", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(ActiveMdiChild)
        For Each sCopy As String In New String() {"merged_menu", "maximized_menu"}
            wm.GetType.GetField(sCopy, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(wm, Nothing)
        Next
        ' A maximised child's copy also carries its window buttons.
        If ActiveMdiChild.WindowState = FormWindowState.Maximized Then wm.GetType.GetMethod("UpdateWindowDecorations").Invoke(wm, New Object() {FormWindowState.Maximized})
        ' The paint message goes straight to the base WndProc so the non-client area, where the
        ' menu bar is drawn, repaints.
        Dim ncPaint As Message = Message.Create(Handle, &H85, IntPtr.Zero, IntPtr.Zero) ' WM_NCPAINT
        MyBase.WndProc(ncPaint)
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        ' Any key with Control or Alt, or any key from F1 to F24 (F10 included), can open the menu
        ' bar. For example, Ctrl+S sets the Control bit, so the merged copy is dropped first.
        If (keyData And (Keys.Control Or Keys.Alt)) <> 0 OrElse (keyData And Keys.KeyCode) >= Keys.F1 AndAlso (keyData And Keys.KeyCode) <= Keys.F24 Then ForgetMergedMenu()
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Protected Overrides Sub WndProc(ByRef m As Message)
        ' The message for a left-button press outside the client area, which includes the menu
        ' bar.
        If m.Msg = &HA1 Then ForgetMergedMenu() ' WM_NCLBUTTONDOWN
        MyBase.WndProc(m)
    End Sub

    ''' <summary>
    ''' Rebuilds the Documents menu from scratch. Old items are removed backwards, and both possible
    ''' handlers are detached first. The edit item is added only when /documents was given, then one
    ''' item per Documents row with DocPath kept in Tag. Any error, including a
    ''' non-ToolStripMenuItem entry, is swallowed.
    ''' </summary>
    Private Sub PopulateDocumentsMenu()
        Try
            With Me.mnumDocuments
                Dim iCou As Integer
                For iCou = .DropDownItems.Count - 1 To 0 Step -1
                    RemoveHandler CType(.DropDownItems.Item(iCou), ToolStripMenuItem).Click, AddressOf EditDocumentsMenuItem_Click
                    RemoveHandler CType(.DropDownItems.Item(iCou), ToolStripMenuItem).Click, AddressOf DocumentsMenuItem_Click
                    .DropDownItems.RemoveAt(iCou)
                Next
                If EditDocumentsEnabled Then
                    Dim myMI As New ToolStripMenuItem("Edit Documents", Nothing, AddressOf EditDocumentsMenuItem_Click)
                    .DropDownItems.Add(myMI)
                End If
                If Not t Is Nothing AndAlso Not t.dsTenSoR Is Nothing AndAlso t.dsTenSoR.Tables.Contains("Documents") Then
                    Dim dr As DataRow
                    For Each dr In t.dsTenSoR.Tables("Documents").Rows
                        Dim myMI As New ToolStripMenuItem(dr("DocLabel").ToString, Nothing, AddressOf DocumentsMenuItem_Click)
                        myMI.Tag = dr("DocPath")
                        .DropDownItems.Add(myMI)
                    Next
                End If
            End With
        Catch ex As Exception
            If Debugger.IsAttached Then Debugger.Break()
        End Try
    End Sub

    Private Sub DocumentsMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Tag is read late-bound from the sender. A Nothing tag does nothing, and a failed start
        ' is swallowed.
        If sender.tag IsNot Nothing Then
            Dim sDoc As String = CStr(sender.tag)
            Try
                ' Mono's shell cannot open documents itself; the desktop's opener does.
                If Environment.OSVersion.Platform = PlatformID.Unix Then Process.Start("xdg-open", """" & sDoc & """") Else System.Diagnostics.Process.Start(sDoc)
            Catch ex As Exception
                If Debugger.IsAttached Then Debugger.Break()
            End Try
        End If
    End Sub

    Private Sub EditDocumentsMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim myDlg As New frmDLGEditDocumentShortcut
        If myDlg.ShowDialog() = DialogResult.OK Then
            ' The dialog's changes are written through t.Update, and the menu is rebuilt so new or
            ' renamed entries appear.
            t.Update()
            PopulateDocumentsMenu()
        End If
    End Sub

    Private Sub mnusEditContractor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnusEditContractor.Click
        Dim myDlg As New frmDLGEditContractor
        If myDlg.ShowDialog = DialogResult.OK Then
            ' After saving, t's Contractors table is merged into the dataset of each open frmJobs,
            ' so open jobs see the edited contractors without reopening.
            t.Update()
            ' update jobsdataset's contractors table
            Dim fJobs As Form
            For Each fJobs In MdiChildren()
                ' hope to save a bit through not using DataMerge constraints
                If TypeOf fJobs Is frmJobs Then CType(fJobs, frmJobs).myTenSorJobs.dsTenSoR.Merge(t.dsTenSoR.Tables("Contractors"))
            Next
        End If
    End Sub
End Class
