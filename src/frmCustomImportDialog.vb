Imports System.IO
Imports System.Data.OleDb
Imports System.Threading
Imports Microsoft.VisualBasic
Partial Public Class frmCustomImportDialog

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Index 0 is the chosen source file and index 1 is the new file name. {"", ""} means nothing
    ''' was chosen.
    ''' </summary>
    Public retFileName() As String = {"", ""} 'Used for returning dialog results to a parent form
    Private M_AppSett As New AppSettings(AppSettings.Config.PrivateFile)

    Private thr As Thread
    Private thrAbort As Boolean = False

    Private Sub frmCustomImportDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Decides the initial path to be shown:
        If Me.Tag Is Nothing OrElse Me.Tag = "" Then 'No Tag could mean it was not given the data
            ' An empty Tag closes the dialog as Cancel. btnCancel_Click still runs and saves the
            ' settings.
            btnCancel.PerformClick()
            Exit Sub
        End If

        ' On first use the designer defaults are stored as the settings.
        If M_AppSett.GetSetting(TenSoRPrefs.OpenImportFontSize) Is Nothing Then
            M_AppSett.SaveSetting(TenSoRPrefs.OpenImportFontSize, vFontSize.Value)
        Else
            ' The stored value must lie between 0 and 18, or the assignment throws.
            vFontSize.Value = M_AppSett.GetSetting(TenSoRPrefs.OpenImportFontSize)
        End If

        If M_AppSett.GetSetting(TenSoRPrefs.ImportFileColumnSizes) Is Nothing Then
            M_AppSett.SaveSetting(TenSoRPrefs.ImportFileColumnSizes, GetColumnWidthStringForSettings)
        Else
            SetColumnWidthsFromSetting(M_AppSett.GetSetting(TenSoRPrefs.ImportFileColumnSizes))
        End If


        'Use threading to display files and checks
        Dim [TO] As New ThreadObject
        [TO].lv = Me.lvFiles
        ' The first scan uses the saved import path, or the Tag until a folder has been chosen.
        [TO].SelPath = If(M_AppSett.GetSetting(TenSoRPrefs.ImportPath), CStr(Me.Tag))

        thr = New Thread(AddressOf ShowFiles)
        thr.Name = "ShowingFiles"
        thr.Start([TO])
    End Sub

    Private Function GetColumnWidthStringForSettings() As String
        ' This default is used when the list is missing or the joined widths do not give one entry
        ' per column.
        Dim colString As String = "35,60,135,170,80,54,120"
        Try
            If Me.lvFiles IsNot Nothing Then
                colString = String.Empty
                Dim ch As ColumnHeader
                For Each ch In Me.lvFiles.Columns
                    colString &= ch.Width & ","
                Next
                colString = colString.TrimEnd(",")
                If colString.Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries).Length <> Me.lvFiles.Columns.Count Then colString = "35,60,135,170,80,54,120"
            End If
        Catch ex As Exception
            If Debugger.IsAttached Then Debugger.Break()
        End Try
        Return colString
    End Function
    Private Sub SetColumnWidthsFromSetting(ByVal pSettingString As String)
        Try
            Dim col() As String = pSettingString.Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries)
            Dim ch As ColumnHeader
            ' Columns with no stored width get 120. A non-numeric entry throws and leaves the rest
            ' of the columns unchanged.
            For i As Integer = 0 To Me.lvFiles.Columns.Count - 1
                ch = Me.lvFiles.Columns(i)
                If col.Length > i Then
                    ch.Width = CInt(col(i))
                Else
                    ch.Width = 120
                End If
            Next
        Catch ex As Exception
            If Debugger.IsAttached Then Debugger.Break()
        End Try
    End Sub

    Private Sub btnChangeFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChangeFolder.Click

        ' The running scan is stopped before a new folder is picked, so two threads never fill the
        ' same list at once. Messages are handled while waiting, so a row the scan is adding
        ' through Invoke can finish.
        If Not thr Is Nothing Then
            thrAbort = True
            Do While thr.IsAlive : Application.DoEvents() : Loop
            ' The flag is cleared so the next scan is not aborted as soon as it starts.
            thrAbort = False
        End If
        With FolderBrowserDialog1
            .RootFolder = Environment.SpecialFolder.Desktop
            .SelectedPath = Me.Tag
            .ShowNewFolderButton = False
            'Do what ever when the OK button on the dialog box is clicked

            If .ShowDialog = Windows.Forms.DialogResult.OK Then

                Me.Tag = .SelectedPath
                M_AppSett.SaveSetting(TenSoRPrefs.ImportPath, .SelectedPath)
                Dim [TO] As New ThreadObject
                [TO].lv = Me.lvFiles
                [TO].SelPath = .SelectedPath

                Me.lblCurrFolder.Text = [TO].SelPath
                If Me.lvFiles.Items.Count > 0 Then Me.lvFiles.Items.Clear()

                thr = New Thread(AddressOf ShowFiles)
                thr.Name = "ShowingFiles"
                thr.Start([TO])

            End If
        End With

    End Sub
    ''' <summary>
    ''' This carries the list and the folder into the worker thread.
    ''' </summary>
    Public Class ThreadObject
        Friend lv As ListView
        Friend SelPath As String
    End Class
    Private Sub ShowFiles(ByVal pOb As Object)

        Dim [TO] As ThreadObject = CType(pOb, ThreadObject)
        Dim selPath As String = [TO].SelPath
        Dim dirInfo As New DirectoryInfo(selPath)
        Dim findFn As FileInfo
        Dim dOrC As FileInfo
        Dim lv As ListView = [TO].lv


        ' File paths are built by joining strings, so the folder must end in a separator.
        If Not selPath.EndsWith("\") And Not selPath.EndsWith("/") Then selPath = selPath & "\"
        'Sets up the directory path to be searched for mdb files
        Me.Tag = selPath

        Dim OLI As ObjectListItem

        ' One connection is reused for every file. The Finally block closes it after each one.
        Dim cn As New OleDbConnection 'Means there is only one connection object for this whole function
        'attempt to reduce locking issues on slow access connections:
        Dim OK As Boolean = False
        Dim cnt As Integer = 0
        Dim StartTime As Date = DateTime.Now
        Dim tsTimeTaken As TimeSpan
        For Each findFn In dirInfo.GetFiles("*.mdb")

            ' The thread aborts itself here, which ends the scan. The UI thread waits for it to
            ' end.
            If thrAbort Then thr.Abort()
            cn.ConnectionString = "Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:Database Locking Mode=0;" & _
                "Jet OLEDB:Database Password=;Data Source=""" & selPath & findFn.Name & _
                """;Password=;Jet OLEDB:Engine Type=4;Jet OLEDB:Global Bulk Transactions=1;Provider=""Microsoft.Jet.OLEDB.4.0"";" & _
                "Jet OLEDB:System database=;Jet OLEDB:SFP=False;Extended Properties=;Jet OLEDB:New Database Password=;" & _
                "Jet OLEDB:Create System Database=False;Jet OLEDB:Don't Copy Locale on Compact=False;" & _
                "Jet OLEDB:Compact Without Replica Repair=False;User ID=Admin;Jet OLEDB:Encrypt Database=False"
            If cn.State <> ConnectionState.Open Then
                Try
                    cn.Open()
                Catch oleEx As OleDbException
                    OK = False
                    cnt = 0
                    StartTime = DateTime.Now
                    ' The open is retried up to 100 times. The abort flag, or a file that still
                    ' cannot be opened, ends the loop without a connection; a file whose read
                    ' below then fails is left out of the list.
                    Do Until OK Or cnt = 100
                        Cursor.Current = Cursors.WaitCursor
                        cnt += 1
                        Try
                            cn.Open()
                            OK = True
                        Catch ex As Exception
                            If thrAbort Then
                                OK = True
                            Else
                                OK = False
                            End If
                        End Try
                        If thrAbort Then thr.Abort()
                    Loop
                    tsTimeTaken = DateTime.Now.Subtract(StartTime)
                    Console.WriteLine("It took a count of " & cnt.ToString & " to connect on:(" & tsTimeTaken.TotalSeconds & " seconds")

                Catch ex As Exception

                    MessageBox.Show(ex.ToString)
                    Console.WriteLine(ex.ToString)
                End Try
            End If
            If thr.ThreadState = System.Threading.ThreadState.AbortRequested Then thr.Abort()

            Dim ad As New OleDbDataAdapter("SELECT * FROM JobDetails", cn)

            Dim ds As New DataSet 'Holds the data found in this file
            'Loads the data
            Try
                ad.Fill(ds)
                'Gets the data from the loaded table and puts the info for the 5 col into an array to be shown:
                Dim LI As New ListViewItem(findFn.Name)
                ' Row 0 must exist. A file with an empty JobDetails table throws here and is only
                ' logged below.
                LI.SubItems.Add(ds.Tables(0).Rows(0).Item("Engineer").ToString)
                LI.SubItems.Add(ds.Tables(0).Rows(0).Item("RoadNames").ToString)
                LI.SubItems.Add(ds.Tables(0).Rows(0).Item("Description").ToString)
                If ds.Tables(0).Columns.Contains("JobVersion") Then
                    ' Single quotes are doubled so a version text holding a quote still forms a
                    ' valid Select filter.
                    Dim rows() As DataRow = frmMain.t.dsTenSoR.Tables("VersDates").Select("Vers='" & ds.Tables(0).Rows(0).Item("JobVersion").ToString.Replace("'", "''") & "'", String.Empty, DataViewRowState.CurrentRows)
                    If rows.GetLength(0) > 0 Then
                        LI.SubItems.Add(rows(0).Item("Descr"))
                    Else
                        LI.SubItems.Add("?")
                    End If
                Else
                    LI.SubItems.Add("?")
                End If
                ' This builds the name of the converted copy by putting "convert" after the first
                ' eight characters. For example "abcdefgh1.mdb" becomes "abcdefghconvert1.mdb". A
                ' name shorter than eight characters throws here, so that file is left out of the
                ' list.
                dOrC = New FileInfo(selPath & findFn.Name.Substring(0, 8) & "convert" & findFn.Name.Substring(8))
                If dOrC.Exists Or ds.Tables(0).Columns.Contains("Converted") Then
                    LI.SubItems.Add("Yes")
                Else
                    LI.SubItems.Add("N/A")
                End If
                dOrC = New FileInfo(selPath & findFn.Name)
                LI.SubItems.Add(dOrC.CreationTime.ToString("dd/MM/yyyy HH:mm"))
                LI.SubItems.Add(dOrC.LastWriteTime.ToString("dd/MM/yyyy HH:mm"))
                'Lists the files which are not for the current version, those too old to hold one included:
                If Not ds.Tables(0).Columns.Contains("JobVersion") OrElse ds.Tables(0).Rows(0).Item("JobVersion") <> frmMain.t.GetVersionNumber(Now) Then
                    OLI = New ObjectListItem
                    OLI.LI = LI
                    ReportDoneWorking_CrossThread(OLI)
                End If

            Catch ex As Exception
                Console.WriteLine("=========")
                Console.WriteLine(findFn.Name)
                Console.WriteLine(ex.ToString)

            Finally

                ds.Clear()
                ds.Dispose()
                ad.Dispose()
                cn.Close()

            End Try
            If thr.ThreadState = System.Threading.ThreadState.AbortRequested Then thr.Abort()
        Next
        ' The placeholder text "None Present" is what the selection and import handlers check for.
        If lv.Items.Count = 0 Then
            Dim LI As New ListViewItem("None Present")
            LI.SubItems.Add("No Job")
            LI.SubItems.Add("files found here")
            LI.SubItems.Add("...")
            OLI = New ObjectListItem
            OLI.LI = LI
            ReportDoneWorking_CrossThread(OLI)
        End If
    End Sub
    ''' <summary>
    ''' This wraps a row so it can be passed through Invoke as an object.
    ''' </summary>
    Public Class ObjectListItem
        Friend LI As ListViewItem
    End Class
    Private Delegate Sub ReportDoneWorking_Delegate(ByVal oLI As Object)
    Private dRDW As [Delegate] = New ReportDoneWorking_Delegate(AddressOf RefreshLV)
    Private Sub ReportDoneWorking_CrossThread(ByVal oLI As ObjectListItem)
        Try
            ' Invoke runs RefreshLV on the UI thread and blocks this thread until the row has been
            ' added.
            Me.Invoke(dRDW, New Object() {oLI})
        Catch ex As Exception
            If Debugger.IsAttached Then Debugger.Break()
        End Try
    End Sub

    Private Sub RefreshLV(ByVal o As Object)
        Dim oLI As ObjectListItem = CType(o, ObjectListItem)
        Me.lvFiles.Items.Add(oLI.LI)
        Me.lvFiles.Invalidate()
    End Sub

    Private Function CheckFileName(ByVal pS As String) As Boolean
        Dim OK As Boolean = False

        ' ? matches any one character and # matches one digit. So the name is one to three
        ' characters, then ten digits, for example "AB1234567890.mdb".
        If pS Like "???##########.mdb" Or pS Like "??##########.mdb" Or pS Like "?##########.mdb" Then
            Console.WriteLine(pS & " checked OK")
            OK = True
        Else
            Console.WriteLine(pS & " check bad:no pattern match")
            OK = False
        End If
        Return OK
    End Function


    Private Sub btnImportAndOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImportAndOpen.Click

        ' The scan is stopped before the selection is read, so the list no longer changes.
        If Not thr Is Nothing Then
            thrAbort = True
            Do While thr.IsAlive : Application.DoEvents() : Loop
        End If
        If Me.lvFiles.SelectedItems.Count > 0 Then
            If Me.lvFiles.SelectedItems(0).Text = "None Present" Then
                'No files to be selected, no file to be imported.:
                Me.retFileName = New String() {"", ""}
            Else
                'First get a file name:
                Dim ofn As String = ""
                ofn = InputBox("Please enter a name for the new file.", "TenSoR - New File name request.", "Copy of " & lvFiles.SelectedItems.Item(0).Text)
                ' The extension is added before characters are removed, so a name given always ends
                ' in ".mdb".
                If ofn <> String.Empty AndAlso Not ofn.ToLower.EndsWith(".mdb") Then ofn &= ".mdb"
                ofn = frmMain.t.RemoveCharacters(ofn)
                'Second, check if this file is a converted file, and if so make sure that the user really wants to do what they are attempting:
                If ofn = String.Empty Then
                    ' A cancelled prompt gives no name, and nothing is imported.
                ElseIf Me.lvFiles.SelectedItems(0).SubItems.Item(5).Text = "Yes" Then
                    If MessageBox.Show("This file has already been converted.Are you sure you want to do this, as it will overwrite the " & _
                                        "converted file, and delete any changes done within the new file (the old version of the file remains unaffected)?", _
                                        "TenSoR - File Overwrite?", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                        Me.retFileName = New String() {Me.lvFiles.SelectedItems(0).Text, ofn}
                    End If
                Else
                    Me.retFileName = New String() {Me.lvFiles.SelectedItems(0).Text, ofn}
                End If
            End If
        Else
            Me.retFileName = New String() {"", ""}
        End If
        M_AppSett.SaveSetting(TenSoRPrefs.OpenImportFontSize, vFontSize.Value)
        M_AppSett.SaveSetting(TenSoRPrefs.ImportFileColumnSizes, GetColumnWidthStringForSettings)
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        If Not thr Is Nothing Then
            thrAbort = True
            Do While thr.IsAlive : Application.DoEvents() : Loop
        End If
        M_AppSett.SaveSetting(TenSoRPrefs.OpenImportFontSize, vFontSize.Value)
        M_AppSett.SaveSetting(TenSoRPrefs.ImportFileColumnSizes, GetColumnWidthStringForSettings)
    End Sub

    Private Sub lvFiles_ColumnClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvFiles.ColumnClick
        'When a column header is clicked on:
        'check the direction of sort:
        If lvFiles.Sorting = SortOrder.Ascending Then
            ' Each click flips the direction, whichever column was clicked.
            lvFiles.Sorting = SortOrder.Descending
        Else
            lvFiles.Sorting = SortOrder.Ascending
        End If
        'set the sorter
        lvFiles.ListViewItemSorter = New ListViewItemComparer(e.Column, lvFiles.Sorting)

        lvFiles.Sort()
    End Sub
    Private Sub vFontSize_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles vFontSize.Scroll
        ' The font size runs opposite to the bar, so moving the bar up enlarges the text. With the
        ' default Value of 17 this gives 8 pt, and Maximum 18 gives 7 pt. A user can only scroll
        ' to Maximum - LargeChange + 1 = 16, which is 9 pt.
        lvFiles.Font = New Font(lvFiles.Font.FontFamily, 25 - vFontSize.Value, lvFiles.Font.Style)
    End Sub

    Private Sub lvFiles_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvFiles.SelectedIndexChanged
        Dim DoEnable As Boolean = True
        DoEnable = DoEnable And lvFiles.SelectedItems.Count > 0
        ' The placeholder row cannot be imported.
        If DoEnable Then DoEnable = DoEnable And Not lvFiles.SelectedItems.Item(0).SubItems.Item(0).Text = "None Present"
        Me.btnImportAndOpen.Enabled = DoEnable
    End Sub

End Class
