' Opens a job database file, brings its schema up to date, and fills the job form from it.
' ThreadController checks the dataset loaded at connect time for missing columns, tables and keys,
' and sends DDL straight to the file over the job connection. If anything changed, it reconnects
' so the dataset shows the new schema. It then registers the job, picks the markup sub-site name
' for the job's rates version, merges the matching rates into the job dataset, and builds the
' trees and sheets. AltPathsCheck resolves where the job file lives, and ModifyJobErrorDetail
' rebuilds one primary key.
Imports System.IO
Imports System.Data.OleDb

Partial Public Class frmJobs
    Inherits System.Windows.Forms.Form

#Region "ThreadController Sub"
    ''' <summary>
    ''' Returns False when the job cannot be opened: the rates version is unknown, the user declines
    ''' old rates, rates for the version fail to load, or no relationships exist. Otherwise it
    ''' returns True. Each schema check reads the dataset filled by Connect, so the order matters:
    ''' DDL runs against the file first, and only a later reconnect makes the changes visible in
    ''' memory.
    ''' </summary>
    Friend Function ThreadController() As Boolean

        ' Only the final Return uses this, and every failure path returns False directly instead
        ' of clearing it.
        Dim bRet As Boolean = True

        ' The increments here and in the merge loop assume Maximum is large enough, because
        ' ProgressBar throws if Value goes past Maximum.
        ProgressBar1.Value += 1
        ToolTip1.SetToolTip(Me.ProgressBar1, "Connecting")

        'open tensor (get JobDetails)
        myTenSorJobs.Connect(WhichTensor.JobFile)

        ' Set by any schema or data change below, and decides whether the job is disconnected and
        ' loaded again before use.
        Dim bNeedToUpdateJetFiles As Boolean = False
        Dim bCheckPassed As Boolean = False
        Dim bOpenUpdateConn As Boolean = False
        Dim sSQLstring As String
        Dim cmdAltTable As System.Data.OleDb.OleDbCommand
        Dim dtCreationOnDiskForJobFile As Date

        '################ JobErrDetail table Alter Table sql - cannot remember why! #################
        ToolTip1.SetToolTip(Me.ProgressBar1, "Checking")
        ' The check passes when any primary-key column is named "code", whatever its case. Any
        ' other key shape leads to a rebuild.
        For Each Col As System.Data.DataColumn In myTenSorJobs.dsTenSoR.Tables("JobErrorDetail").PrimaryKey
            If Col.ColumnName.ToLower = "code" Then bCheckPassed = True
        Next
        Console.WriteLine("Checked PrimaryKey for JobErrorDetail:" & CStr(bCheckPassed))
        If Not bCheckPassed Then
            ' The file's key is changed first; the in-memory key is then set to the same two
            ' columns so the dataset and the file agree before Update.
            ModifyJobErrorDetail(myTenSorJobs.dbcJob)
            'now reinstate the pk
            Dim myColumn(1) As DataColumn
            myColumn(0) = myTenSorJobs.dsTenSoR.Tables("JobErrorDetail").Columns("ContID")
            myColumn(1) = myTenSorJobs.dsTenSoR.Tables("JobErrorDetail").Columns("code")
            myTenSorJobs.dsTenSoR.Tables("JobErrorDetail").PrimaryKey = myColumn
            myTenSorJobs.Update()
        End If

        ' ##################  Check for new Completed field in JobDetails ##################
        bCheckPassed = myTenSorJobs.dsTenSoR.Tables("JobDetails").Columns.Contains("Completed")
        ' Each block below follows the same pattern: test the dataset, open the connection only if
        ' it is not already open, run the DDL, and flag a reload. Columns added this way get no
        ' value in memory until the reload.
        Console.WriteLine("Checking 'Completed' field in JobDetails:" & CStr(bCheckPassed))
        If Not bCheckPassed Then
            If myTenSorJobs.dbcJob.State <> System.Data.ConnectionState.Open Then myTenSorJobs.dbcJob.Open()
            sSQLstring = "ALTER TABLE JobDetails ADD COLUMN Completed YesNo;"
            cmdAltTable = New OleDbCommand(sSQLstring, myTenSorJobs.dbcJob)
            cmdAltTable.ExecuteNonQuery()
            ' Existing rows would otherwise hold Null in the new YesNo column, so every row is set
            ' explicitly to False.
            sSQLstring = "UPDATE JobDetails SET Completed = False;"
            cmdAltTable = New OleDbCommand(sSQLstring, myTenSorJobs.dbcJob)
            cmdAltTable.ExecuteNonQuery()
            bNeedToUpdateJetFiles = True
        End If

        ' ################## Check for new OrderNo field in JobDetails ##################
        bCheckPassed = myTenSorJobs.dsTenSoR.Tables("JobDetails").Columns.Contains("OrderNo")
        Console.WriteLine("Checking 'OrderNo' field in JobDetails:" & CStr(bCheckPassed))
        If Not bCheckPassed Then
            If myTenSorJobs.dbcJob.State <> System.Data.ConnectionState.Open Then myTenSorJobs.dbcJob.Open()
            sSQLstring = "ALTER TABLE JobDetails ADD COLUMN OrderNo TEXT(15);"
            cmdAltTable = New OleDbCommand(sSQLstring, myTenSorJobs.dbcJob)
            cmdAltTable.ExecuteNonQuery()
            bNeedToUpdateJetFiles = True
        End If

        ' ##################  Check for new Awarded field in JobDetails ##################
        bCheckPassed = myTenSorJobs.dsTenSoR.Tables("JobDetails").Columns.Contains("Awarded")
        Console.WriteLine("Checking 'Awarded' field in JobDetails:" & CStr(bCheckPassed))
        ' Awarded and AwardedTo are always added together, so only Awarded is tested. Existing
        ' rows become False and -1.
        If Not bCheckPassed Then
            If myTenSorJobs.dbcJob.State <> System.Data.ConnectionState.Open Then myTenSorJobs.dbcJob.Open()
            sSQLstring = "ALTER TABLE JobDetails ADD COLUMN Awarded YesNo;"
            cmdAltTable = New OleDbCommand(sSQLstring, myTenSorJobs.dbcJob)
            cmdAltTable.ExecuteNonQuery()
            sSQLstring = "ALTER TABLE JobDetails ADD COLUMN AwardedTo LONG;"
            cmdAltTable = New OleDbCommand(sSQLstring, myTenSorJobs.dbcJob)
            cmdAltTable.ExecuteNonQuery()
            sSQLstring = "UPDATE JobDetails SET Awarded = False;"
            cmdAltTable = New OleDbCommand(sSQLstring, myTenSorJobs.dbcJob)
            cmdAltTable.ExecuteNonQuery()
            sSQLstring = "UPDATE JobDetails SET AwardedTo = -1;"
            cmdAltTable = New OleDbCommand(sSQLstring, myTenSorJobs.dbcJob)
            cmdAltTable.ExecuteNonQuery()
            bNeedToUpdateJetFiles = True
        End If

        'Alter SSiteID to be 75chars long in JobSheet and Sites and SubSites and Signs + Item 75 in Valuation 

        ' ##################  Check for change to Id fields being 75Chars long - from the upgrade in mid-2009 ##################
        bCheckPassed = (myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns("SSiteID").MaxLength = 75) And (myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns("SignID").MaxLength = 75)
        ' Only the JobSheet columns are tested, but when the test fails every listed ID and Item
        ' column in the other tables is widened as well. ALTER COLUMN on a column that is already
        ' TEXT(75) leaves it unchanged.
        Console.WriteLine("Checking 'Id' fields in tables are 75Chars long:" & CStr(bCheckPassed))
        If Not bCheckPassed Then
            If myTenSorJobs.dbcJob.State <> System.Data.ConnectionState.Open Then myTenSorJobs.dbcJob.Open()
            sSQLstring = "ALTER TABLE JobSheet ALTER COLUMN Item TEXT (75);"
            cmdAltTable = New OleDbCommand(sSQLstring, myTenSorJobs.dbcJob)
            cmdAltTable.ExecuteNonQuery()
            sSQLstring = "ALTER TABLE JobSheet ALTER COLUMN SSiteID TEXT (75);"
            cmdAltTable = New OleDbCommand(sSQLstring, myTenSorJobs.dbcJob)
            cmdAltTable.ExecuteNonQuery()
            sSQLstring = "ALTER TABLE JobSheet ALTER COLUMN SignID TEXT (75);"
            cmdAltTable = New OleDbCommand(sSQLstring, myTenSorJobs.dbcJob)
            cmdAltTable.ExecuteNonQuery()
            sSQLstring = "ALTER TABLE Sites ALTER COLUMN SiteID TEXT (75);"
            cmdAltTable = New OleDbCommand(sSQLstring, myTenSorJobs.dbcJob)
            cmdAltTable.ExecuteNonQuery()
            sSQLstring = "ALTER TABLE SubSites ALTER COLUMN SSiteID TEXT (75);"
            cmdAltTable = New OleDbCommand(sSQLstring, myTenSorJobs.dbcJob)
            cmdAltTable.ExecuteNonQuery()
            sSQLstring = "ALTER TABLE SubSites ALTER COLUMN SiteID TEXT (75);"
            cmdAltTable = New OleDbCommand(sSQLstring, myTenSorJobs.dbcJob)
            cmdAltTable.ExecuteNonQuery()
            sSQLstring = "ALTER TABLE Signs ALTER COLUMN SignID TEXT (75);"
            cmdAltTable = New OleDbCommand(sSQLstring, myTenSorJobs.dbcJob)
            cmdAltTable.ExecuteNonQuery()
            sSQLstring = "ALTER TABLE Valuations ALTER COLUMN Item TEXT (75);"
            cmdAltTable = New OleDbCommand(sSQLstring, myTenSorJobs.dbcJob)
            cmdAltTable.ExecuteNonQuery()
            bNeedToUpdateJetFiles = True
        End If

        'The ValDetail table in the Job file, and the ValuationCompleted Bit field within it
        bCheckPassed = myTenSorJobs.dsTenSoR.Tables.Contains("ValDetail")
        Console.WriteLine("Checking New ValDetails Table exists:" & CStr(bCheckPassed))
        ' A missing table is created complete with its ValuationCompleted column. That is why the
        ' column test in the Else branch only runs for tables that already exist.
        If Not bCheckPassed Then
            If myTenSorJobs.dbcJob.State <> System.Data.ConnectionState.Open Then myTenSorJobs.dbcJob.Open()

            ' The primary key on Item and ValuationNo allows one detail row per item per valuation
            ' number.
            sSQLstring = "CREATE TABLE ValDetail (" & _
                         "Item TEXT (75) , " & _
                         "ValuationNo LONG , " & _
                         "Comment TEXT (255) , " & _
                         "ValuationCompleted YesNo , " & _
                         "rcdCreationDate DATETIME , " & _
                         "CONSTRAINT ValDetailPK PRIMARY KEY (Item , ValuationNo) );"
            cmdAltTable = New OleDbCommand(sSQLstring, myTenSorJobs.dbcJob)
            cmdAltTable.ExecuteNonQuery()
            bNeedToUpdateJetFiles = True

        Else
            bCheckPassed = myTenSorJobs.dsTenSoR.Tables("ValDetail").Columns.Contains("ValuationCompleted")
            Console.WriteLine("Checking 'ValuationCompleted' field in ValDetail:" & CStr(bCheckPassed))
            If Not bCheckPassed Then
                If myTenSorJobs.dbcJob.State <> System.Data.ConnectionState.Open Then myTenSorJobs.dbcJob.Open()
                sSQLstring = "ALTER TABLE ValDetail ADD COLUMN ValuationCompleted YesNo;"
                cmdAltTable = New OleDbCommand(sSQLstring, myTenSorJobs.dbcJob)
                cmdAltTable.ExecuteNonQuery()
                bNeedToUpdateJetFiles = True
            End If
        End If


        ' ##################  Alter PK clause in JTBT to include possible Relationship ##################
        bCheckPassed = myTenSorJobs.dsTenSoR.Tables("TheBigTable").PrimaryKey.Length = 2
        ' The check passes whenever the key has exactly two columns, whichever columns they are.
        Console.WriteLine("Checking New PrimaryKey in TheBigTable in Job File:" & CStr(bCheckPassed))
        If Not bCheckPassed Then
            If myTenSorJobs.dbcJob.State <> System.Data.ConnectionState.Open Then myTenSorJobs.dbcJob.Open()
            ' The old constraint is dropped before the new one is added, because a Jet table holds
            ' only one primary key.
            sSQLstring = "ALTER TABLE TheBigTable DROP CONSTRAINT  TheBigTablePK"
            cmdAltTable = New OleDbCommand(sSQLstring, myTenSorJobs.dbcJob)
            cmdAltTable.ExecuteNonQuery()
            sSQLstring = "ALTER TABLE TheBigTable ADD CONSTRAINT  PrimaryKey PRIMARY KEY (Coding, Notes) ;"
            cmdAltTable = New OleDbCommand(sSQLstring, myTenSorJobs.dbcJob)
            cmdAltTable.ExecuteNonQuery()
            bNeedToUpdateJetFiles = True

            'now reinstate the pk
            Dim myColumn(1) As DataColumn

            myColumn(0) = myTenSorJobs.dsTenSoR.Tables("TheBigTable").Columns("Coding")
            myColumn(1) = myTenSorJobs.dsTenSoR.Tables("TheBigTable").Columns("Notes")

            ' The dataset key is replaced to match the file's new key (Coding, Notes) before
            ' Update is called, so rows are matched on the same columns in both.
            myTenSorJobs.dsTenSoR.Tables("TheBigTable").PrimaryKey = myColumn

            myTenSorJobs.Update()
        End If


        ' ##################  Check for change to rcdCreationDate data being populated incorrectly (month and day swapped) ##################
        dtCreationOnDiskForJobFile = (New FileInfo(myTenSorJobs.DataPath & myTenSorJobs.JobFile)).CreationTime()
        'this assumes that all rows will have been written on the same day (should have been anyway)
        bCheckPassed = _
            (CDate(myTenSorJobs.dsTenSoR.Tables("JobDetails").Rows(0)("rcdCreationDate")).Month = dtCreationOnDiskForJobFile.Month) And _
            (CDate(myTenSorJobs.dsTenSoR.Tables("JobDetails").Rows(0)("rcdCreationDate")).Date = dtCreationOnDiskForJobFile.Date)
        ' The check uses only the first JobDetails row, read against the file's creation time on
        ' disk. If the month or the calendar date differs, the fix writes the file's creation time
        ' into every row. For example, a stored value whose day and month are swapped gives the
        ' wrong month and fails the test. An empty JobDetails table makes Rows(0) throw here.
        Console.WriteLine("Checking rcdCreationDate hasnt swapped dd and mm:" & CStr(bCheckPassed))
        If Not bCheckPassed Then
            If myTenSorJobs.dbcJob.State <> System.Data.ConnectionState.Open Then myTenSorJobs.dbcJob.Open()
            ' The invariant "yyyy/MM/dd" format inside # delimiters gives Jet a date literal that
            ' cannot be read with day and month reversed, whatever the machine's locale.
            sSQLstring = "UPDATE JobDetails SET rcdCreationDate=#" & _
                         dtCreationOnDiskForJobFile.ToString("yyyy/MM/dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & _
                         "#"
            cmdAltTable = New OleDbCommand(sSQLstring, myTenSorJobs.dbcJob)
            cmdAltTable.ExecuteNonQuery()
            bNeedToUpdateJetFiles = True
        End If

        ' ##################  Check for new Mivolin field in Job file's theBigTable ##################
        bCheckPassed = myTenSorJobs.dsTenSoR.Tables("TheBigTable").Columns.Contains("Mivolin")
        Console.WriteLine("Checking Mivolin column exists in Job file's TheBgiTable:" & CStr(bCheckPassed))
        If Not bCheckPassed Then
            If myTenSorJobs.dbcJob.State <> System.Data.ConnectionState.Open Then myTenSorJobs.dbcJob.Open()
            sSQLstring = "ALTER TABLE TheBigTable ADD COLUMN Mivolin TEXT(1);"
            cmdAltTable = New OleDbCommand(sSQLstring, myTenSorJobs.dbcJob)
            cmdAltTable.ExecuteNonQuery()
            bNeedToUpdateJetFiles = True
        End If

        'Interested field in JobResults table in JobFile
        bCheckPassed = myTenSorJobs.dsTenSoR.Tables("JobResults").Columns.Contains("Interested")
        Console.WriteLine("Checking 'Interested' field in JobResults:" & CStr(bCheckPassed))
        If Not bCheckPassed Then
            If myTenSorJobs.dbcJob.State <> System.Data.ConnectionState.Open Then myTenSorJobs.dbcJob.Open()
            sSQLstring = "ALTER TABLE JobResults ADD COLUMN Interested TEXT(14);"
            cmdAltTable = New OleDbCommand(sSQLstring, myTenSorJobs.dbcJob)
            cmdAltTable.ExecuteNonQuery()
            bNeedToUpdateJetFiles = True
        End If

        ' The version is read from the first JobDetails row, before any reload, to choose the
        ' sub-site renames below.
        myTenSorJobs.iCurrJobVersion = CInt(myTenSorJobs.dsTenSoR.Tables("JobDetails").Rows(0)("JobVersion"))

        ' Below 13 nothing is renamed. For 13 and 14, Rate31 becomes Markup. Above 14, both older
        ' names end up as SiteMarkup: for example, a version 15 job with a "Markup" sub-site goes
        ' Markup, then Rate31, then SiteMarkup. Both renaming branches set the reload flag even
        ' when no rows change, so jobs of version 13 or higher always reload.
        Select Case myTenSorJobs.iCurrJobVersion
            Case 13, 14
                If myTenSorJobs.dbcJob.State <> System.Data.ConnectionState.Open Then myTenSorJobs.dbcJob.Open()
                Try
                    cmdAltTable = New OleDbCommand("UPDATE SubSites SET SSiteName='Markup' WHERE SSiteName='Rate31'", myTenSorJobs.dbcJob)
                    Console.WriteLine("Rate31>MarkUp=" & cmdAltTable.ExecuteNonQuery())
                Catch anyex As Exception
                    ' Rename failures are swallowed, and the debugger breaks only when one is
                    ' attached, so opening continues without the rename.
                    If Debugger.IsAttached Then Debugger.Break()
                End Try
                bNeedToUpdateJetFiles = True

            Case Is > 14
                '2013OCT: Noticed some files have been trapping on the Open of the JobFile because the changes below
                'have already been made, but for some reason there re now no Rate31 Subsites! 
                '2024Jul: Jobs from Aug12 back to retain their 'Rate31' SSite. Markup is checked
                'for all updated Jobs should users want to rebuild or what-if the Job on an older version.
                If myTenSorJobs.dbcJob.State <> System.Data.ConnectionState.Open Then myTenSorJobs.dbcJob.Open()
                Try
                    cmdAltTable = New OleDbCommand("UPDATE SubSites SET SSiteName='Rate31' WHERE SSiteName='Markup'", myTenSorJobs.dbcJob)
                    Console.WriteLine("MarkUp>Rate31=" & cmdAltTable.ExecuteNonQuery())
                    cmdAltTable = New OleDbCommand("UPDATE SubSites SET SSiteName='SiteMarkup' WHERE SSiteName='Rate31'", myTenSorJobs.dbcJob)
                    Console.WriteLine("Rate31>SiteMarkup=" & cmdAltTable.ExecuteNonQuery())
                Catch anyex As Exception
                    If Debugger.IsAttached Then Debugger.Break()
                End Try
                bNeedToUpdateJetFiles = True

        End Select


        ' Closed here so the connection is not left open through the reload or the rest of the
        ' form load.
        If myTenSorJobs.dbcJob.State <> System.Data.ConnectionState.Closed Then
            myTenSorJobs.dbcJob.Close()
        End If

        Console.WriteLine("need to reLoad? " & CStr(bNeedToUpdateJetFiles))

        ' A new object is built from the last path and file name in settings instead of being
        ' refreshed, so every table is filled again with the altered schema. AltPathsCheck may
        ' move DataPath to another known location before connecting.
        If bNeedToUpdateJetFiles Then
            myTenSorJobs.Disconnect()
            myTenSorJobs = New TenSoR
            myTenSorJobs.DataPath = M_AppSett.GetSetting(TenSoRPrefs.LastFilePath)
            myTenSorJobs.JobFile = M_AppSett.GetSetting(TenSoRPrefs.LastFileName)
            AltPathsCheck()
            myTenSorJobs.Connect(WhichTensor.JobFile)
        End If


        'load/save some values to the AppSettings object and the Jobs table
        Dim drJobRow As DataRow

        ' Single quotes in the file name are doubled for the filter expression. For example,
        ' a'b.job becomes JobFileName='a''b.job'. A row is added only when no row matches.
        If frmMain.tAud.dsTenSoR.Tables("Jobs").Select("JobFileName='" & _
                myTenSorJobs.JobFile.Replace("'", "''") & "'").GetLength(0) = 0 Then

            drJobRow = frmMain.tAud.dsTenSoR.Tables("Jobs").NewRow
            drJobRow("JobFileName") = myTenSorJobs.JobFile
            drJobRow("EngName") = sNOTSETYET
            ' The description combines the first JobDetails row's road names and description with
            ' a hyphen between them.
            drJobRow("JobDescr") = myTenSorJobs.dsTenSoR.Tables("JobDetails").Rows(0)("RoadNames") & "-" & _
                myTenSorJobs.dsTenSoR.Tables("JobDetails").Rows(0)("Description")
            drJobRow("Completed") = myTenSorJobs.dsTenSoR.Tables("JobDetails").Rows(0)("Completed")
            drJobRow("rcdCreationDate") = DateTime.Now
            frmMain.tAud.dsTenSoR.Tables("Jobs").Rows.Add(drJobRow)
        End If

        ProgressBar1.Value += 1

        ' Read again because myTenSorJobs may now be a newly connected object after the reload.
        myTenSorJobs.iCurrJobVersion = CInt(myTenSorJobs.dsTenSoR.Tables("JobDetails").Rows(0)("JobVersion"))

        ' Matches the rename rules above. For example, version 12 keeps "Rate31", version 13 or 14
        ' uses "Markup", and 15 or higher uses "SiteMarkup".
        Select Case myTenSorJobs.iCurrJobVersion
            Case Is < 13
                myTenSorJobs.sNameOfMarkupSSite = "Rate31"
            Case 13, 14
                myTenSorJobs.sNameOfMarkupSSite = "Markup"
            Case Else
                myTenSorJobs.sNameOfMarkupSSite = "SiteMarkup"
        End Select

        Dim textVersion As String = frmMain.t.GetVersionText(myTenSorJobs.iCurrJobVersion)
        Me.Text = Me.Text & textVersion & " prices."

        ' The literal text is the only signal that the job's version has no rates in the current
        ' lot, so it must match what GetVersionText returns.
        If textVersion = "Version Number Invalid" Then
            MessageBox.Show("This job was created using rates that are not present in this Lot. You likely need to restart using a different Lot of rates.", "TenSoR - Wrong Lot", MessageBoxButtons.OK)
            Return False
        End If

        ' A job is treated as old when its version text differs from the text for the current
        ' date. Answering No stops the load before any rates are merged.
        If textVersion <> frmMain.t.GetVersionText(Now()) Then
            If MessageBox.Show("This job was created using old rates. Do you want to continue to use these old rates? Press Yes to continue opening this job, or No to close.", _
                "TenSoR - Old rates alert", MessageBoxButtons.YesNo) <> DialogResult.Yes Then Return False
        End If

        Console.Write("Merging dsTenSoR into myTensorJobs at " & CStr(Now))

        ToolTip1.SetToolTip(Me.ProgressBar1, "Merging Data")

        Dim tName As String = Me.Text
        Dim drCurr As DataRow()

        Me.Text = "Loading Rates for this Job Version"

        ' Every table of the shared rates dataset is merged into the job dataset. Only Rates and
        ' TheBigTable are filtered to the job's version, and all other tables are copied whole.
        For Each dt As DataTable In frmMain.t.dsTenSoR.Tables
            Select Case dt.TableName

                Case "Rates"
                    'get the Rates results for the Version of this Job
                    drCurr = dt.Select("Version=" & myTenSorJobs.iCurrJobVersion & _
                            " AND Coding=2710123")

                    ' The single Coding value serves as a probe: with no row for this version, the
                    ' version's rates are loaded into the shared dataset before the full select
                    ' below.
                    If drCurr.Length <= 0 Then
                        'No results in the Rates table for this Version AND Coding - probably bacause a 
                        'dataload has been done after the user has chosen their version? 
                        Me.Text = "Loading Rates for this Job Version - please be patient..."
                        If Not frmMain.t.AnotherRatesVersion(myTenSorJobs.iCurrJobVersion) Then
                            'there was an error loading these - direct them to call
                            System.Windows.Forms.MessageBox.Show( _
                            "There was an error getting the rates for this Job Version." & _
                            "Please close this Job and contact GARRADEX for advice. Please quote error number ThC325.", _
                            "TenSoR - Job Version error", MessageBoxButtons.OK)
                            Me.ProgressBar1.Value = 0
                            ToolTip1.SetToolTip(Me.ProgressBar1, String.Empty)
                            Return False
                        End If
                    End If
                    ' Selected again after any load, so the merge takes every Rates row for the
                    ' version, not only the probe row.
                    drCurr = dt.Select("Version=" & myTenSorJobs.iCurrJobVersion)

                    myTenSorJobs.dsTenSoR.Merge(drCurr)
                    Console.Write("#" & CStr(myTenSorJobs.iCurrJobVersion) & "#")

                Case "TheBigTable"
                    'get the special extra row on with the correct Job Version
                    drCurr = dt.Select("Notes='" & "þ" & myTenSorJobs.iCurrJobVersion & "'")
                    myTenSorJobs.dsTenSoR.Merge(drCurr)
                    Console.Write("#" & CStr(myTenSorJobs.iCurrJobVersion) & "TBT#")

                Case Else
                    myTenSorJobs.dsTenSoR.Merge(dt)
                    Console.Write(".")

            End Select
            ' Advances once per table, so a rates dataset with many tables needs a correspondingly
            ' large Maximum.
            Me.ProgressBar1.Value += 1
        Next

        Me.Text = tName
        Console.WriteLine()

        Me.iCountOfContr = myTenSorJobs.dsTenSoR.Tables("Contractors").Rows.Count
        ' ReDim with the count gives count+1 slots (0 to count) and keeps existing entries. Slot 1
        ' is there even with no contractors, as the sum boxes read it to say nothing is priced.
        ReDim Preserve aryContrs(Math.Max(Me.iCountOfContr, 1))
        Me.ProgressBar1.Value += 1
        ToolTip1.SetToolTip(Me.ProgressBar1, "Loading Schedule of Rates")

        ' The schedule of rates tree is built from the merged dataset, so it must come after the
        ' merge loop.
        LoadUpSoRTree()

        ProgressBar1.Value = 0
        ' Assigning a Double to Value converts it to an integer. With Maximum 100, the stages show
        ' 25, 50, 75 and then 100.
        ProgressBar1.Value = Me.ProgressBar1.Maximum / 4

        ToolTip1.SetToolTip(Me.ProgressBar1, "Loading Relationships")
        ' A job with no relationships cannot be shown, so loading stops here and the progress bar
        ' and tooltip are cleared.
        If Not LoadUpRelationships() Then
            'There are no relationships. Not a single one. 
            ProgressBar1.Value = 0
            ToolTip1.SetToolTip(Me.ProgressBar1, String.Empty)
            Return False
        End If

        ProgressBar1.Value = Me.ProgressBar1.Maximum / 4 * 2

        ToolTip1.SetToolTip(Me.ProgressBar1, "Loading Jobsheet")
        LoadUpJobSheet()


        ProgressBar1.Value = Me.ProgressBar1.Maximum / 4 * 3
        ToolTip1.SetToolTip(Me.ProgressBar1, "Loading Sites")
        LoadUpSitesTree("", "")

        ProgressBar1.Value = Me.ProgressBar1.Maximum

        'save some values to the AppSettings file
        Dim tRoadnames As String
        Dim tDescr As String

        ' Guards against an empty JobDetails table, which the earlier Rows(0) reads do not.
        If myTenSorJobs.dsTenSoR.Tables("JobDetails").Rows.Count >= 1 Then
            tRoadnames = myTenSorJobs.dsTenSoR.Tables("JobDetails").Rows(0)("RoadNames")
            tDescr = myTenSorJobs.dsTenSoR.Tables("JobDetails").Rows(0)("Description")
        Else
            tRoadnames = sNOTSETYET
            tDescr = sNOTSETYET
        End If

        ' Only the road names are saved as the last file description, not the description text.
        M_AppSett.SaveSetting(TenSoRPrefs.LastFileDescr, tRoadnames)

        'update the roads and desc of this job where it is already in the list of saved jobs
        Dim iLocCheck As Integer = CInt(Val(M_AppSett.GetSetting(TenSoRPrefs.MaxFilesToRemember)))
        ' The loop count comes from Val on a setting, so a missing or non-numeric value gives 0
        ' and skips the loop.
        Dim sFileNameToSave As String = String.Empty
        sFileNameToSave = M_AppSett.GetSetting(TenSoRPrefs.LastFileName)
        For iLoop As Integer = 1 To iLocCheck
            ' Setting keys are built by concatenating a number with the index. For example, 999
            ' and 1 give "9991", 998 and 1 give "9981", and 997 and 1 give "9971". Only the first
            ' slot matching the last file name is updated.
            If M_AppSett.GetSetting(999 & iLoop.ToString).Equals(sFileNameToSave) Then
                'this exists already - so update it
                M_AppSett.SaveSetting(998 & iLoop.ToString, tRoadnames)
                M_AppSett.SaveSetting(997 & iLoop.ToString, tDescr)
                Exit For
            End If
        Next

        'default value for the Valuation menu item
        'if there are no vals for this Job
        Dim iMaxVal As Integer
        ' Compute returns DBNull when ValDetail has no rows. For example, an empty table gives 0,
        ' so the menu reads "Go to Valuation #1" and is hidden, while a maximum of 3 gives "#4"
        ' and makes it visible.
        If IsDBNull(myTenSorJobs.dsTenSoR.Tables("ValDetail").Compute("Max(ValuationNo)", String.Empty)) Then
            iMaxVal = 0
        Else
            iMaxVal = CInt(myTenSorJobs.dsTenSoR.Tables("ValDetail").Compute("Max(ValuationNo)", String.Empty))
        End If
        Me.MenuItem5.Text = "Go to Valuation #" & iMaxVal + 1
        Me.MenuItem5.Visible = iMaxVal > 0

        ProgressBar1.Value = 0
        ToolTip1.SetToolTip(Me.ProgressBar1, String.Empty)

        Return bRet

    End Function
#End Region


#Region "AltPathsCheck"
    ''' <summary>
    ''' Returns True when the job file exists either in DataPath or in any location listed in
    ''' FileLocs. DataPath changes only in the second case.
    ''' </summary>
    Friend Function AltPathsCheck() As Boolean

        Dim bRet As Boolean = False

        ' A backslash is added only when DataPath does not already end with one. For example,
        ' "C:\Jobs" and "C:\Jobs\" both give "C:\Jobs\" followed by the file name.
        If File.Exists(myTenSorJobs.DataPath & _
            IIf(myTenSorJobs.DataPath.EndsWith("\"), String.Empty, "\") & myTenSorJobs.JobFile) Then
            'the job FileLoc is in the datapath in the 'locations' file
            bRet = True
            Console.WriteLine("Job Found in {default} location")
        Else
            ' Every location is tested without stopping early, so when the file exists in several
            ' places, the last matching row in FileLocs decides DataPath.
            For Each dr As DataRow In frmMain.tAud.dsTenSoR.Tables("FileLocs").Rows
                If File.Exists(dr(0) & _
                    IIf(CBool(dr(0).EndsWith("\")), String.Empty, "\") & myTenSorJobs.JobFile) Then
                    'it's lying around somewhere, the Mac? or something else anyway
                    bRet = True
                    ' The stored path always ends with a backslash, so later code can append the
                    ' file name directly.
                    myTenSorJobs.DataPath = dr(0) & _
                        IIf(CBool(dr(0).EndsWith("\")), String.Empty, "\")
                    Console.WriteLine("Job had to be found in " & dr(0) & " location - Opening Job")
                End If
            Next
        End If
        Return bRet

    End Function
#End Region

#Region "ModifyJobErrorDetail"
    ''' <summary>
    ''' Changes the JobErrorDetail key in the file only. The caller has to set the matching
    ''' DataColumn key in memory.
    ''' </summary>
    Friend Sub ModifyJobErrorDetail(ByVal pConn As OleDbConnection)
        ' Opens the connection only when needed, and leaves it open for the caller to close.
        If pConn.State <> System.Data.ConnectionState.Open Then pConn.Open()

        Dim sSQLstring As String
        Dim cmdAltTable As System.Data.OleDb.OleDbCommand

        ' The drop must succeed before the add, because Jet allows one primary key per table. If
        ' the drop throws, the key is left unchanged.
        sSQLstring = "ALTER TABLE JobErrorDetail DROP CONSTRAINT JobErrDetPK ;"
        cmdAltTable = New OleDbCommand(sSQLstring, pConn)
        cmdAltTable.ExecuteNonQuery()
        sSQLstring = "ALTER TABLE JobErrorDetail ADD CONSTRAINT JobErrDetPK PRIMARY KEY(ContID , Code) ;"
        cmdAltTable = New OleDbCommand(sSQLstring, pConn)
        cmdAltTable.ExecuteNonQuery()

        Console.WriteLine("TenSoR has now finished updating your JobErrorDetail Table.")

    End Sub
#End Region


End Class
