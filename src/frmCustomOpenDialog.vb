' Lists the Access .mdb job files in one folder, reads the first JobDetails record of each, and
' returns the file name the user picks through retFileName. The folder arrives in the form's Tag,
' which the caller must set before showing the dialog. Load restores the saved font size and
' column widths, paints the form, then fills the list through ShowFiles; changing folder refills
' it. OK and Cancel set thrAbort and save the font size and column widths. Enter and double-click
' go through btnOK_Click. Selection changes keep retFileName in step with the highlighted row.
Imports System.IO
Imports System.Data.SqlClient
Imports System.Threading
Imports System.Data.OleDb

Public Class frmCustomOpenDialog
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Read by the caller after the dialog closes; btnOK_Click leaves it empty when nothing is
    ''' selected or when the "None Present" placeholder row is chosen.
    ''' </summary>
    Public retFileName As String = ""
    ''' <summary>
    ''' Settings store read in Load for font size and column widths, and written back by both OK and
    ''' Cancel.
    ''' </summary>
    Dim M_AppSett As New AppSettings(AppSettings.Config.PrivateFile)
    ''' <summary>
    ''' Cleared when a new folder is picked and set by OK and Cancel; ShowFiles checks it before
    ''' each file and inside its connection retry loop, so it can stop early.
    ''' </summary>
    Dim thrAbort As Boolean = False

    Private Sub btnChangeFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChangeFolder.Click
        '##################################################################
        'Purpose: Call the Folder change form
        '##################################################################
        thrAbort = False
        ' The browser opens at the folder currently held in Tag.
        With FolderBrowserDialog1
            .RootFolder = Environment.SpecialFolder.Desktop
            .SelectedPath = Me.Tag
            .ShowNewFolderButton = False
            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                Me.Tag = .SelectedPath
                ' ShowFiles builds each path as Tag & file name, so without a trailing separator
                ' "C:\Jobs" and "a.mdb" would give "C:\Jobsa.mdb".
                If Not Me.Tag.EndsWith("\") And Not Me.Tag.EndsWith("/") Then
                    Me.Tag &= "\"
                End If
                lblCurrFolder.Text = Me.Tag 'Set label to current folder

                ShowFiles(lvFiles) 'display the files from the current tag (from db)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Opens every .mdb in the Tag folder in turn on one reused connection, reads row 0 of
    ''' JobDetails and adds an eight-column row: the name plus seven subitems. Files that cannot be
    ''' opened get an error row of the same width, and an empty result gets a placeholder row.
    ''' </summary>
    Private Sub ShowFiles(ByVal plv As Object)
        '##################################################################
        'Purpose: Display the files from the current tag (from db)
        '##################################################################
        Dim DirName As String = Me.Tag
        ' Tag is used as given; Load adds no separator, so a Tag set by the caller must already
        ' end with one.
        Dim dirInfo As New DirectoryInfo(DirName)
        Dim Fil As FileInfo

        With CType(plv, ListView) 'get listview from paramters
            ' Layout is suspended until after the loop, so adding many rows does not redraw the
            ' list each time.
            If .Items.Count > 0 Then .Items.Clear() 'If some items, clear
            .SuspendLayout()

            'Database Access
            Dim cnnDB As New OleDbConnection
            ' Retry state for the loop below, reset on each first failure.
            Dim blnConnAttempt As Boolean = False
            Dim iConnAttempt As Integer = 0
            Dim dtStartAttempt As DateTime = DateTime.Now
            Dim tsDuration As TimeSpan
            Dim strConSQL As String
            Dim strError As String

            For Each Fil In dirInfo.GetFiles("*.mdb")
                ' An empty strError after the open step is the sole signal that the file may be
                ' read.
                strError = String.Empty
                'Check Abort
                If thrAbort Then Exit For

                'Build string
                cnnDB.ConnectionString = "Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:Database Locking Mode=0;Jet OLEDB:Database Password=;Data Source=""" & DirName & Fil.Name & _
                """;Password=;Jet OLEDB:Engine Type=4;Jet OLEDB:Global Bulk Transactions=1;Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:System database=;Jet OLEDB:SFP=False;Extended Properties=;Jet OLEDB:New D" & _
                "atabase Password=;Jet OLEDB:Create System Database=False;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Compact Without Replica Repair=False;User ID=Admin;Jet OLEDB:Encrypt Database=False"

                ' The connection string, rebuilt for each file, points Data Source at DirName &
                ' Fil.Name with the Jet 4.0 provider. The Finally block closes the connection
                ' after every file, so this test normally finds it closed. Changing
                ' ConnectionString on an open connection would throw.
                If cnnDB.State <> ConnectionState.Open Then
                    Try
                        cnnDB.Open()
                    Catch excDB As OleDbException
                        ' A first OleDbException starts the retry loop. It ends when an open
                        ' succeeds, when thrAbort is set, or once iConnAttempt passes 50. That
                        ' means at most 51 retries with no pause between them. If all fail,
                        ' strError keeps the last message and the file gets an error row.
                        strError = excDB.Message
                        'When there is an error

                        blnConnAttempt = False
                        iConnAttempt = 0
                        dtStartAttempt = DateTime.Now
                        While Not blnConnAttempt
                            ' The wait cursor shows during the retries and is reset once the loop
                            ' ends.
                            Cursor.Current = Cursors.WaitCursor
                            iConnAttempt += 1
                            Try
                                cnnDB.Open()
                                blnConnAttempt = True
                                strError = String.Empty
                            Catch exc As Exception
                                strError = exc.Message
                                'If the thread has to abort, just dont connect as usual
                                If thrAbort Then
                                    blnConnAttempt = True
                                Else
                                    blnConnAttempt = False
                                End If
                            End Try
                            'Connection Attempt timeout
                            If iConnAttempt > 50 Then
                                blnConnAttempt = True
                            End If
                        End While
                        Cursor.Current = Cursors.Default
                        ' The attempt count and elapsed seconds go only to the console.
                        tsDuration = DateTime.Now.Subtract(dtStartAttempt)
                        Console.WriteLine("It took a count of " & iConnAttempt.ToString & " to connect on:(" & _
                        tsDuration.TotalSeconds & " seconds")
                    Catch exc As Exception
                        ' Any other failure is shown to the user, and strError makes the file an
                        ' error row.
                        strError = exc.Message
                        MessageBox.Show(exc.ToString)
                        Console.WriteLine(exc.ToString)
                    End Try
                End If

                ' Starts as Nothing so Finally disposes the adapter only when one was created.
                Dim sqa As OleDbDataAdapter = Nothing
                Dim sds As New DataSet
                Dim dtb As DataTable
                Dim dr As DataRow

                Try
                    If strError = String.Empty Then
                        'Retrieve database records
                        sqa = New OleDbDataAdapter("SELECT * FROM JobDetails", cnnDB)
                        ' Fill loads all of JobDetails, but only row 0 of the first table is used.
                        ' An empty table or a missing column throws in this block, and the empty
                        ' Catch below drops that file without adding any row.
                        sqa.Fill(sds)
                        'Add to listview
                        Dim lviFile As New ListViewItem(Fil.Name)
                        With lviFile
                            dtb = sds.Tables(0)
                            dr = dtb.Rows(0)
                            .SubItems.Add(dr("Engineer").ToString)
                            .SubItems.Add(dr("RoadNames").ToString)
                            .SubItems.Add(dr("Description").ToString)
                            ' Files without a JobVersion column show "n/k" for the version
                            ' description.
                            If dtb.Columns.Contains("JobVersion") Then
                                'We need to determine the job description from the Description.mdb
                                Dim arrDR() As DataRow = frmMain.t.dsTenSoR.Tables("VersDates").Select("Vers=" & dr("JobVersion"), String.Empty, DataViewRowState.CurrentRows) 'joint datatable

                                ' The filter is built as "Vers=" & JobVersion, so a JobVersion of
                                ' 3 selects rows where Vers=3. The first match supplies Descr, and
                                ' no match gives "n/k".
                                If arrDR.GetLength(0) > 0 Then
                                    .SubItems.Add(arrDR(0).Item("Descr"))
                                Else
                                    .SubItems.Add("n/k")
                                End If
                            Else
                                .SubItems.Add("n/k")
                            End If

                            ' Files without an Awarded column show "N/Known" instead of
                            ' True/False.
                            If dtb.Columns.Contains("Awarded") Then
                                .SubItems.Add(CBool(dr("Awarded")).ToString())
                            Else
                                .SubItems.Add("N/Known") 'for yr0-4 files
                            End If
                            ' The creation date comes from the record inside the database, and the
                            ' modified date from the file system.
                            .SubItems.Add(Format(dr("rcdCreationDate"), "dd/MM/yyyy HH:mm")) 'file creation date
                            .SubItems.Add(Format(Fil.LastWriteTime, "dd/MM/yyyy HH:mm")) 'file modified date
                        End With
                        'Add item to listview
                        CType(plv, ListView).Items.Add(lviFile)
                    Else
                        ' The error row keeps the same eight columns as a normal row, so sorting
                        ' and widths still line up.
                        Dim lviError As New ListViewItem(Fil.Name)
                        With lviError
                            .SubItems.Add("Error in File:")
                            .SubItems.Add(strError)
                            .SubItems.Add(String.Empty)
                            .SubItems.Add(String.Empty)
                            .SubItems.Add(String.Empty)
                            .SubItems.Add(String.Empty)
                            .SubItems.Add(String.Empty)
                        End With
                        CType(plv, ListView).Items.Add(lviError)
                    End If

                Catch
                Finally
                    ' Cleanup runs for every file, including on failure. Closing the connection
                    ' lets the next file's ConnectionString be assigned.
                    sds.Clear()
                    sds.Dispose()
                    If Not sqa Is Nothing Then
                        sqa.Dispose()
                    End If
                    cnnDB.Close()
                End Try
            Next
            .ResumeLayout()
            ' The placeholder text "None Present" is what btnOK_Click compares against to return
            ' an empty name.
            If .Items.Count = 0 Then
                Dim lviNone As New ListViewItem("None Present")
                With lviNone
                    .SubItems.Add("No Job")
                    .SubItems.Add("files found here")
                    .SubItems.Add("...")
                End With
                CType(plv, ListView).Items.Add(lviNone)
            End If
        End With
    End Sub

    ''' <summary>
    ''' In Like, ? matches any one character, # any one digit and * any remainder. For example,
    ''' three letters followed by sixteen digits and ".mdb" pass the first pattern. The three
    ''' "convert" patterns need ten digits in total around the word.
    ''' </summary>
    Private Function CheckFileName(ByVal pS As String) As Boolean
        Dim RetVal As Boolean = False
        If pS Like "???################*" Or _
            pS Like "???#####convert#####*" Or _
            pS Like "??######convert####*" Or _
            pS Like "?#######convert###*" Then
            RetVal = True
        Else
            RetVal = False
        End If
        Return RetVal
    End Function

    Private Sub frmCustomOpenDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '##################################################################
        'Purpose: Tag has to be present
        'Takes time in from import/export to show many files
        '##################################################################

        If Me.Tag Is Nothing OrElse Me.Tag = "" Then
            ' A missing folder runs the Cancel logic, which saves settings and sets thrAbort.
            ' Setting DialogResult then closes the form when it is shown modally, before any file
            ' scan.
            btnCancel_Click(btnCancel, EventArgs.Empty)
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Exit Sub
        End If

        '#############################################################################################################################################
        'To read the vfontsize...
        '#############################################################################################################################################
        If M_AppSett.GetSetting(TenSoRPrefs.OpenImportFontSize) Is Nothing Then
            ' On first use the designer's current scroll value becomes the stored default.
            M_AppSett.SaveSetting(TenSoRPrefs.OpenImportFontSize, CStr(vFontSize.Value)) '44
        Else
            vFontSize.Value = CInt(M_AppSett.GetSetting(TenSoRPrefs.OpenImportFontSize)) '44
            ' Setting Value in code does not raise Scroll, so the handler is called directly to
            ' apply the restored font size.
            vFontSize_Scroll(vFontSize, Nothing)
        End If

        '#############################################################################################################################################
        'To read the Column widths...
        '#############################################################################################################################################
        If M_AppSett.GetSetting(TenSoRPrefs.OpenFileColumnSizes) Is Nothing Then
            ' On first use the current widths are stored, so later loads take the other branch.
            M_AppSett.SaveSetting(TenSoRPrefs.OpenFileColumnSizes, GetColumnWidthStringForSettings()) '206
        Else
            SetColumnWidthsFromSetting(M_AppSett.GetSetting(TenSoRPrefs.OpenFileColumnSizes)) '206
        End If
        'Bring to front
        Me.Show()
        ' Showing and refreshing first lets the form appear before the scan, which can be slow
        ' with many files or connection retries.
        Me.Refresh()

        ShowFiles(lvFiles)
    End Sub

    ''' <summary>
    ''' Joins the list's column widths in column order, for example widths 35 and 60 give "35,60".
    ''' The built-in default is returned instead when there are no columns to read or the joined
    ''' list does not have exactly eight entries.
    ''' </summary>
    Private Function GetColumnWidthStringForSettings() As String
        '#################################################################################
        'Purpose: returns the column widths as a settings string
        '#################################################################################
        Dim RetVal As String = "35,60,135,170,80,54,120" '23/02/2006 added modifieddate col
        Try
            If Not lvFiles Is Nothing Then
                RetVal = String.Empty
                For Each hd As ColumnHeader In lvFiles.Columns
                    RetVal &= hd.Width & ","
                Next
                ' Removes the comma left after the last width.
                RetVal = RetVal.TrimEnd(CChar(","))
                If RetVal.Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries).Length <> 8 Then
                    RetVal = "35,60,135,170,80,54,120" '23/02/2006 added modif date
                End If
            End If
        Catch exc As Exception
            If Debugger.IsAttached Then Debugger.Break()
        End Try
        Return RetVal
    End Function

    Private Sub SetColumnWidthsFromSetting(ByVal pSettingString As String)
        '#################################################################################
        'Purpose: Reset column widths
        '#################################################################################
        Try
            ' Entries are taken by position, so "35,60" on eight columns gives 35 and 60, then 120
            ' for the remaining six. A non-numeric entry makes CInt throw, and the catch leaves
            ' that column and later ones unchanged.
            Dim prts() As String = pSettingString.Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries)
            Dim cHead As ColumnHeader
            For iC As Integer = 0 To lvFiles.Columns.Count - 1
                cHead = lvFiles.Columns(iC)
                If iC < prts.Length Then
                    cHead.Width = CInt(prts(iC))
                Else
                    cHead.Width = 120
                End If
            Next
        Catch exc As Exception
            If Debugger.IsAttached Then Debugger.Break()
        End Try
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        '##################################################################
        'Purpose: Save current settings
        '##################################################################
        thrAbort = True
        If lvFiles.SelectedItems.Count > 0 Then
            ' The placeholder row is not a file, so choosing it returns an empty name.
            If lvFiles.SelectedItems(0).Text = "None Present" Then
                retFileName = ""
            Else
                retFileName = lvFiles.SelectedItems(0).Text
            End If
        Else
            retFileName = ""
        End If
        M_AppSett.SaveSetting(TenSoRPrefs.OpenImportFontSize, CStr(vFontSize.Value)) '44
        M_AppSett.SaveSetting(TenSoRPrefs.OpenFileColumnSizes, GetColumnWidthStringForSettings()) '206

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        '##################################################################
        'Purpose: Save settings and set flag
        '##################################################################
        thrAbort = True
        M_AppSett.SaveSetting(TenSoRPrefs.OpenImportFontSize, CStr(vFontSize.Value)) '44
        M_AppSett.SaveSetting(TenSoRPrefs.OpenFileColumnSizes, GetColumnWidthStringForSettings()) '206
    End Sub

    Private Sub lvFiles_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvFiles.ColumnClick
        '##################################################################
        'Purpose: Allow user to sort items in lv
        '##################################################################
        If lvFiles.Sorting = SortOrder.Ascending Then
            lvFiles.Sorting = SortOrder.Descending
        Else
            lvFiles.Sorting = SortOrder.Ascending
        End If

        lvFiles.ListViewItemSorter = New ListViewItemComparer(e.Column, lvFiles.Sorting)
        lvFiles.Sort()
    End Sub

    Private Sub vFontSize_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles vFontSize.Scroll
        ' Font size runs opposite to the bar: size = 25 - Value. Value 0 gives 25pt, and Value 16
        ' gives 9pt, the highest a user can scroll to with Maximum 18 and LargeChange 3. The
        ' stored Value and its font size are restored on Load, and later changes apply when Scroll fires.
        lvFiles.Font = New System.Drawing.Font(lvFiles.Font.FontFamily, 25 - vFontSize.Value, lvFiles.Font.Style)

    End Sub

    Private Sub lvFiles_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lvFiles.KeyDown
        '##################################################################
        'Purpose: Pressing enter/return will use current listview selected item
        '     as the file to open
        '##################################################################
        If e.KeyCode = Keys.Return Then
            ' PerformClick runs btnOK_Click, which reads the selection again and maps the
            ' placeholder row to an empty name.
            SetRetFileName()
            btnOK.PerformClick()
        End If
    End Sub

    Private Sub lvFiles_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvFiles.MouseDoubleClick
        '##################################################################
        'Purpose: Current Selected is used in return
        '##################################################################
        SetRetFileName()
        ' A double-click takes the same path as Enter: set the name, then run the OK logic.
        btnOK.PerformClick()

    End Sub

    Private Sub lvFiles_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvFiles.SelectedIndexChanged
        '##################################################################
        'Purpose: Set RetFileName with the selected index
        '##################################################################
        SetRetFileName()
    End Sub

    ''' <summary>
    ''' Copies the first selected row's text, including the placeholder text, and gives an empty
    ''' string when nothing is selected. The placeholder is filtered only by btnOK_Click.
    ''' </summary>
    Private Sub SetRetFileName()
        '##################################################################
        'Purpose: Set the RetFileName with the selected item
        '##################################################################
        If lvFiles.SelectedItems.Count > 0 Then
            retFileName = lvFiles.SelectedItems(0).Text
        Else
            retFileName = String.Empty
        End If

    End Sub

End Class
