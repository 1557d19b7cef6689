Imports System.Data.OleDb
Imports System.Globalization

''' <summary>
''' The data layer of TenSoR. One instance holds one database in memory: the tenders file
''' (frmMain.t), the audit file (frmMain.tAud) or one job file (frmJobs.myTenSorJobs). Connect loads
''' every table of the file, with its keys and sizes, into dsTenSoR; Update writes back the tables
''' that this instance loaded itself. The pricing of a job is in TenSoRCalc.vb.
''' </summary>
Partial Public Class TenSoR

    ''' <summary>The audit database's file name in the Audit folder.</summary>
    Public Const AuditFileName As String = "TenSoRAudit.mdb"
    Private Const sINVALIDVERSION As String = "Version Number Invalid"
    Private Const sNOTSETYET As String = "<not set yet>"

    Public Enum TenSoRBitFields
        RptSaveLastChoices = TenSoRPrefs.RptBackColoursOff
    End Enum

    Public Enum AppDirs
        JobSS = TenSoRPrefs.JobPath
    End Enum

    Private m_ds As New DataSet("TenSoR")
    ' The file columns of each table this instance loaded. A table merged in from another
    ' instance is not among them, and a merge into a loaded table keeps its entry, so only this
    ' instance's own tables are written back here.
    Private ReadOnly m_FileColumns As New Dictionary(Of DataTable, List(Of String))
    Private m_Which As WhichTensor
    Private m_TenderPath As String = String.Empty
    Private m_TenderFile As String = String.Empty
    Private m_AuditPath As String = String.Empty
    Private m_DataPath As String = String.Empty
    Private m_JobFile As String = String.Empty
    Private m_IsConnected As Boolean

    Public dbcMain As OleDbConnection
    Public dbcAudit As OleDbConnection
    Public dbcJob As OleDbConnection
    Public UseJETProvider As Boolean
    Public iCurrJobVersion As Integer = -1
    Public iRecRead As Integer
    Public sNameOfMarkupSSite As String = "SiteMarkup"
    Public ReadOnly sNameOfJobLevelMarkupSSite As String = "JobMarkup"
    Public OutputCalculations As Boolean

    Public ReadOnly Property dsTenSoR() As DataSet
        Get
            Return m_ds
        End Get
    End Property

    Public ReadOnly Property IsConnected() As Boolean
        Get
            Return m_IsConnected
        End Get
    End Property

    Public Property TenderPath() As String
        Get
            Return m_TenderPath
        End Get
        Set(ByVal value As String)
            m_TenderPath = If(value, String.Empty)
        End Set
    End Property

    Public Property TenderFile() As String
        Get
            Return m_TenderFile
        End Get
        Set(ByVal value As String)
            m_TenderFile = If(value, String.Empty)
        End Set
    End Property

    Public Property AuditPath() As String
        Get
            Return m_AuditPath
        End Get
        Set(ByVal value As String)
            m_AuditPath = If(value, String.Empty)
        End Set
    End Property

    Public Property DataPath() As String
        Get
            Return m_DataPath
        End Get
        Set(ByVal value As String)
            m_DataPath = If(value, String.Empty)
        End Set
    End Property

    Public Property JobFile() As String
        Get
            Return m_JobFile
        End Get
        Set(ByVal value As String)
            m_JobFile = If(value, String.Empty)
        End Set
    End Property

#Region "Files and connections"

    ''' <summary>Joins a folder and a file name that callers write with "\".</summary>
    Private Shared Function JoinPath(ByVal pFolder As String, ByVal pFile As String) As String
        Dim sFolder As String = pFolder.Replace("\"c, IO.Path.DirectorySeparatorChar)
        Return IO.Path.Combine(sFolder, pFile.Replace("\"c, IO.Path.DirectorySeparatorChar))
    End Function

    Private Function FileOf(ByVal pWhich As WhichTensor) As String
        Select Case pWhich
            Case WhichTensor.TenderFile : Return JoinPath(TenderPath, TenderFile)
            Case WhichTensor.AuditFile : Return JoinPath(AuditPath, AuditFileName)
            Case Else : Return JoinPath(DataPath, JobFile)
        End Select
    End Function

    ''' <summary>
    ''' An OleDb connection string. Access files (.mdb, .mde) go through Jet. Workbooks go through Jet's
    ''' Excel 8.0 driver when pImport is set or UseJETProvider is on, otherwise through ACE. pImport is
    ''' set where a workbook is read row by row to import it: every row is data (HDR=NO) and mixed
    ''' columns come as text (IMEX=1). Otherwise the first row names the columns.
    ''' </summary>
    Public Function GiveMeAConnectionString(ByVal pFileName As String, ByVal pImport As Boolean) As String
        Dim sExt As String = IO.Path.GetExtension(pFileName).ToLower
        If sExt = ".mdb" OrElse sExt = ".mde" Then
            Return "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & pFileName & ";"
        End If
        Dim sProvider As String = If(pImport OrElse UseJETProvider, "Microsoft.Jet.OLEDB.4.0", "Microsoft.ACE.OLEDB.12.0")
        Dim sExcel As String = If(pFileName.ToLower.Contains(".xlsx"), "Excel 12.0 Xml", "Excel 8.0")
        Return "Provider=" & sProvider & ";Data Source=" & pFileName & ";Extended Properties=""" & sExcel & If(pImport, ";HDR=NO;IMEX=1", ";HDR=YES") & """;"
    End Function

    ''' <summary>
    ''' Opens the role's file and loads every table in it with keys and sizes. A missing or unreadable
    ''' file leaves IsConnected False and dsTenSoR empty. A missing audit database is created.
    ''' </summary>
    Public Sub Connect(ByVal pWhich As WhichTensor)
        m_Which = pWhich
        m_ds = New DataSet("TenSoR")
        m_IsConnected = False
        Dim sFile As String = FileOf(pWhich)
        If pWhich = WhichTensor.AuditFile AndAlso Not IO.File.Exists(sFile) AndAlso AuditPath <> String.Empty _
                AndAlso IO.Directory.Exists(AuditPath.Replace("\"c, IO.Path.DirectorySeparatorChar)) Then
            CreateTables(sFile, AuditTablesDDL)
            ' The seat table starts with its seed row, whose prefix allows three rows, and two free seats.
            Using connSeed As New OleDbConnection(GiveMeAConnectionString(sFile, False))
                connSeed.Open()
                Dim dSeed As Date = Now
                For Each seat() As String In New String()() {New String() {"GARRADEX" & Encrypt(0.0), "Albert" & Encrypt(0.0)}, New String() {"-", "-"}, New String() {"-", "-"}}
                    dSeed = dSeed.AddSeconds(1)
                    Execute(connSeed, "INSERT INTO UserInfo (MName, UName, rcdCreationDate) VALUES (?, ?, ?)", New List(Of Object)(New Object() {seat(0), seat(1), dSeed}))
                Next
            End Using
        End If
        Dim conn As New OleDbConnection(GiveMeAConnectionString(sFile, False))
        Select Case pWhich
            Case WhichTensor.TenderFile : dbcMain = conn
            Case WhichTensor.AuditFile : dbcAudit = conn
            Case Else : dbcJob = conn
        End Select
        If Not IO.File.Exists(sFile) Then Exit Sub
        Try
            conn.Open()
            Dim dtTables As DataTable = conn.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
            For Each drT As DataRow In dtTables.Rows
                LoadTable(conn, CStr(drT("TABLE_NAME")), String.Empty, Nothing)
            Next
            m_IsConnected = True
        Catch ex As OleDbException
            GARRADEX.Logging.WriteLog(EventLogEntryType.Error, Reflection.MethodBase.GetCurrentMethod, sFile & ": " & ex.Message)
        Finally
            conn.Close()
        End Try
    End Sub

    ''' <summary>Fills one table (or, with a WHERE clause, more of its rows) into dsTenSoR.</summary>
    Private Sub LoadTable(ByVal conn As OleDbConnection, ByVal pTable As String, ByVal pWhere As String, ByVal pParam As Object)
        Dim sSQL As String = "SELECT * FROM [" & pTable & "]"
        Dim da As New OleDbDataAdapter(sSQL & pWhere, conn)
        If pParam IsNot Nothing Then da.SelectCommand.Parameters.AddWithValue("?", pParam)
        da.MissingSchemaAction = MissingSchemaAction.AddWithKey
        If m_ds.Tables.Contains(pTable) Then
            Dim dtMore As New DataTable(pTable)
            da.Fill(dtMore)
            m_ds.Tables(pTable).Merge(dtMore, True)
            Exit Sub
        End If
        da.Fill(m_ds, pTable)
        Dim dt As DataTable = m_ds.Tables(pTable)
        Dim cols As New List(Of String)
        For Each dc As DataColumn In dt.Columns
            cols.Add(dc.ColumnName)
            ' An autonumber goes on from the highest one in the file, as Jet's does.
            If dc.AutoIncrement Then dc.AutoIncrementSeed = If(dt.Rows.Count = 0, 1, CLng(dt.Compute("MAX(" & dc.ColumnName & ")", "")) + 1)
        Next
        dt.ExtendedProperties("SQLs") = sSQL
        m_FileColumns(dt) = cols
    End Sub

    Public Sub Disconnect()
        For Each conn As OleDbConnection In New OleDbConnection() {dbcMain, dbcAudit, dbcJob}
            If conn IsNot Nothing AndAlso conn.State <> ConnectionState.Closed Then conn.Close()
        Next
        m_IsConnected = False
    End Sub

    Private Function MyConnection() As OleDbConnection
        Select Case m_Which
            Case WhichTensor.TenderFile : Return dbcMain
            Case WhichTensor.AuditFile : Return dbcAudit
            Case Else : Return dbcJob
        End Select
    End Function

    ''' <summary>
    ''' Writes every change of the tables this instance loaded back to its file: deletions first
    ''' (children before parents), then changes, then additions (parents before children). Only the
    ''' file's own columns are written, and rows are found by their original key. JobResults and
    ''' JobErrorDetail are emptied and re-filled by the calculation, so they are replaced whole.
    ''' </summary>
    Public Sub Update()
        Dim conn As OleDbConnection = MyConnection()
        If conn Is Nothing OrElse Not m_IsConnected Then Exit Sub
        Dim owned As New List(Of DataTable)
        For Each dt As DataTable In m_ds.Tables
            If m_FileColumns.ContainsKey(dt) Then owned.Add(dt)
        Next
        owned.Sort(Function(a, b) Depth(a).CompareTo(Depth(b)))
        Dim bWasOpen As Boolean = conn.State = ConnectionState.Open
        If Not bWasOpen Then conn.Open()
        Try
            For i As Integer = owned.Count - 1 To 0 Step -1
                If IsReplacedWhole(owned(i)) Then
                    Execute(conn, "DELETE FROM [" & owned(i).TableName & "]", New List(Of Object))
                Else
                    WriteRows(conn, owned(i), m_FileColumns(owned(i)), DataRowState.Deleted)
                End If
            Next
            For Each dt As DataTable In owned
                If Not IsReplacedWhole(dt) Then WriteRows(conn, dt, m_FileColumns(dt), DataRowState.Modified)
            Next
            For Each dt As DataTable In owned
                WriteRows(conn, dt, m_FileColumns(dt), If(IsReplacedWhole(dt), DataRowState.Added Or DataRowState.Modified Or DataRowState.Unchanged, DataRowState.Added))
            Next
            For Each dt As DataTable In owned
                dt.AcceptChanges()
            Next
        Finally
            If Not bWasOpen Then conn.Close()
        End Try
    End Sub

    Private Shared Function IsReplacedWhole(ByVal dt As DataTable) As Boolean
        Return dt.TableName = "JobResults" OrElse dt.TableName = "JobErrorDetail"
    End Function

    ''' <summary>How far a table sits below its parents: Contractors before Rates, Sites before SubSites before JobSheet.</summary>
    Private Shared Function Depth(ByVal dt As DataTable) As Integer
        Select Case dt.TableName
            Case "Rates", "SubSites" : Return 1
            Case "JobSheet" : Return 2
            Case Else : Return 0
        End Select
    End Function

    Private Shared Sub WriteRows(ByVal conn As OleDbConnection, ByVal dt As DataTable, ByVal cols As List(Of String), ByVal pStates As DataRowState)
        Dim keys() As DataColumn = dt.PrimaryKey
        If keys.Length = 0 Then keys = (From c As DataColumn In dt.Columns Where cols.Contains(c.ColumnName) Select c).ToArray
        For Each dr As DataRow In dt.Rows
            If (dr.RowState And pStates) = 0 Then Continue For
            Dim args As New List(Of Object)
            Dim sWhere As String = String.Empty
            If dr.RowState = DataRowState.Deleted OrElse (dr.RowState = DataRowState.Modified AndAlso (pStates And DataRowState.Added) = 0) Then
                For Each k As DataColumn In keys
                    Dim v As Object = dr(k, DataRowVersion.Original)
                    sWhere &= If(sWhere = String.Empty, " WHERE ", " AND ") & If(IsDBNull(v), "[" & k.ColumnName & "] IS NULL", "[" & k.ColumnName & "]=?")
                    If Not IsDBNull(v) Then args.Add(v)
                Next
            End If
            Dim sSQL As String
            If dr.RowState = DataRowState.Deleted Then
                sSQL = "DELETE FROM [" & dt.TableName & "]" & sWhere
            ElseIf sWhere <> String.Empty Then
                Dim sSet As String = String.Empty
                Dim setArgs As New List(Of Object)
                For Each c As String In cols
                    sSet &= If(sSet = String.Empty, "", ", ") & "[" & c & "]=?"
                    setArgs.Add(dr(c))
                Next
                setArgs.AddRange(args)
                args = setArgs
                sSQL = "UPDATE [" & dt.TableName & "] SET " & sSet & sWhere
            Else
                sSQL = "INSERT INTO [" & dt.TableName & "] ([" & String.Join("], [", cols.ToArray) & "]) VALUES (" & String.Join(", ", (From c In cols Select "?").ToArray) & ")"
                For Each c As String In cols
                    args.Add(dr(c))
                Next
            End If
            Execute(conn, sSQL, args)
        Next
    End Sub

    Private Shared Function Execute(ByVal conn As OleDbConnection, ByVal pSQL As String, ByVal pArgs As List(Of Object)) As Integer
        Using cmd As New OleDbCommand(pSQL, conn)
            For Each a As Object In pArgs
                cmd.Parameters.AddWithValue("?", a)
            Next
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    ''' <summary>Re-reads the audit tables that other users change, keeping this session's unsaved changes.</summary>
    Public Sub RefreshAudit()
        Dim conn As OleDbConnection = MyConnection()
        If conn Is Nothing OrElse Not m_IsConnected Then Exit Sub
        Try
            conn.Open()
            For Each dt As DataTable In m_ds.Tables
                If m_FileColumns.ContainsKey(dt) Then LoadTable(conn, dt.TableName, String.Empty, Nothing)
            Next
        Finally
            conn.Close()
        End Try
    End Sub

    Private Shared Sub CreateTables(ByVal pFile As String, ByVal pDDL() As String)
        Using conn As New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & pFile & ";")
            Dim cat As New ADOX.Catalog
            cat.Create(conn.ConnectionString)
            CType(cat.ActiveConnection, ADODB.Connection).Close()
            conn.Open()
            For Each sDDL As String In pDDL
                Execute(conn, sDDL, New List(Of Object))
            Next
        End Using
    End Sub

    Private Shared ReadOnly AuditTablesDDL() As String = {
        "CREATE TABLE Jobs (JobFileName TEXT(100) CONSTRAINT JobsPK PRIMARY KEY, EngName TEXT(50), JobDescr TEXT(255), Completed YESNO, rcdCreationDate DATETIME, ContID LONG, ContName TEXT(255), UniqueJobNo TEXT(50), OrderNo TEXT(50), CostCode TEXT(50), OrderNoCreationDate DATETIME, JobStartDate DATETIME, CurrJobValue DOUBLE, JobValueAtOrderDate DOUBLE, KeepOnList YESNO, rcdCheckSum TEXT(255))",
        "CREATE TABLE FileLocs (KnownLocation TEXT(255) CONSTRAINT FileLocsPK PRIMARY KEY, rcdCreationDate DATETIME, rcdCheckSum TEXT(255))",
        "CREATE TABLE UserInfo (MName TEXT(255), UName TEXT(100), rcdCreationDate DATETIME, rcdCheckSum TEXT(255), CONSTRAINT UserInfoPK PRIMARY KEY (MName, UName, rcdCreationDate))",
        "CREATE TABLE RefusedConts (JobFileName TEXT(100), ContID LONG, ContName TEXT(255), RefusedPrice SINGLE, rcdCreationDate DATETIME, rcdCheckSum TEXT(255))"}

    ''' <summary>
    ''' Creates an empty job database pPath &amp; pFileName with the current job schema and its one
    ''' JobDetails row, and makes it the current job (settings 1 and 42), which OpenJob then opens.
    ''' </summary>
    Public Function CreateAccessDatabase(ByVal pPath As String, ByVal pFileName As String) As Boolean
        Dim sFile As String = JoinPath(pPath, pFileName)
        If IO.File.Exists(sFile) Then Return False
        Try
            CreateTables(sFile, JobTablesDDL)
            Using conn As New OleDbConnection(GiveMeAConnectionString(sFile, False))
                conn.Open()
                Dim args As New List(Of Object)(New Object() {pFileName.Substring(0, Math.Min(3, pFileName.Length)), sNOTSETYET, sNOTSETYET, pFileName,
                                                               GetVersionNumber(Now), 333, Now, False, False, -1})
                Execute(conn, "INSERT INTO JobDetails (Engineer, RoadNames, Description, JobFileName, JobVersion, InternalVersion, rcdCreationDate, Completed, Awarded, AwardedTo) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?)", args)
            End Using
        Catch ex As Exception
            GARRADEX.Logging.WriteLog(EventLogEntryType.Error, Reflection.MethodBase.GetCurrentMethod, sFile & ": " & ex.Message)
            Return False
        End Try
        MovePrevFileNamesDown(pFileName, pPath, String.Empty, String.Empty)
        Return True
    End Function

    Private Shared ReadOnly JobTablesDDL() As String = {
        "CREATE TABLE JobDetails (Engineer TEXT(50), RoadNames TEXT(255), Description TEXT(255), JobFileName TEXT(100), JobVersion LONG, InternalVersion LONG, rcdCreationDate DATETIME, Completed YESNO, OrderNo TEXT(15), Awarded YESNO, AwardedTo LONG)",
        "CREATE TABLE Sites (SiteID TEXT(75) CONSTRAINT SitesPK PRIMARY KEY, SiteName TEXT(255), rcdCreationDate DATETIME)",
        "CREATE TABLE SubSites (SSiteID TEXT(75) CONSTRAINT SubSitesPK PRIMARY KEY, SSiteName TEXT(255), SiteID TEXT(75), rcdCreationDate DATETIME)",
        "CREATE TABLE JobSheet (Item TEXT(75) CONSTRAINT JobSheetPK PRIMARY KEY, Code DOUBLE, Comments TEXT(255), Quantity DOUBLE, SSiteID TEXT(75), ContID LONG, UnitRate DOUBLE, SignID TEXT(75), rcdCreationDate DATETIME)",
        "CREATE TABLE Signs (SignID TEXT(75), SignName TEXT(255), DiagNo TEXT(50), SignW DOUBLE, SignH DOUBLE, Clearance DOUBLE, MtHeight DOUBLE, PostCentres DOUBLE, NoPosts LONG, FndnD DOUBLE, FndnW DOUBLE, FndnL DOUBLE, rcdCreationDate DATETIME)",
        "CREATE TABLE TheBigTable (Coding DOUBLE, Description TEXT(255), Unit TEXT(50), Rate TEXT(255), English TEXT(255), Heads TEXT(2), UserInfo TEXT(255), NotInc YESNO, Notes TEXT(50), rcdCreationDate DATETIME, CodeParent DOUBLE, Mivolin TEXT(1), GroupAdd INTEGER, MarkUp INTEGER, MarkedUpBy TEXT(20), CalcMethod TEXT(2), ApplyTo TEXT(1), CONSTRAINT PrimaryKey PRIMARY KEY (Coding, Notes))",
        "CREATE TABLE Rates (Coding DOUBLE, ContID LONG, Version LONG, Rate TEXT(255), rcdCreationDate DATETIME, CONSTRAINT RatesPK PRIMARY KEY (Coding, ContID, Version))",
        "CREATE TABLE JobResults (ContID LONG CONSTRAINT JobResultsPK PRIMARY KEY, Price DOUBLE, ContName TEXT(255), cntDisQual LONG, cntDoesntDo LONG, rcdCreationDate DATETIME, Interested TEXT(14))",
        "CREATE TABLE JobErrorDetail (ContID LONG, Code DOUBLE, RelatesTo LONG, rcdCreationDate DATETIME, CONSTRAINT JobErrDetPK PRIMARY KEY (ContID, Code))",
        "CREATE TABLE Valuations (Item TEXT(75), ValuationNo LONG, Qty DOUBLE, rcdCreationDate DATETIME)",
        "CREATE TABLE ValDetail (Item TEXT(75), ValuationNo LONG, Comment TEXT(255), ValuationCompleted YESNO, rcdCreationDate DATETIME, CONSTRAINT ValDetailPK PRIMARY KEY (Item, ValuationNo))"}

    ''' <summary>
    ''' Puts a job at the top of the recent-jobs list (slots 999n file, 43n folder, 998n road names,
    ''' 997n description; setting 2 is their number) and makes it the current job (settings 1, 42,
    ''' 33 and 48). A slot that already held the file is taken out, so the job is listed once.
    ''' </summary>
    Public Sub MovePrevFileNamesDown(ByVal pFileName As String, ByVal pFilePath As String, ByVal pDescr As String, ByVal pDetail As String)
        Dim aps As New AppSettings(AppSettings.Config.PrivateFile)
        Dim families() As Integer = {TenSoRPrefs.FileName, TenSoRPrefs.FilePath, TenSoRPrefs.JobDescr, TenSoRPrefs.JobDetail}
        Dim iMax As Integer = CInt(Val(aps.GetSetting(TenSoRPrefs.MaxFilesToRemember)))
        Dim iFrom As Integer = iMax
        For i As Integer = 1 To iMax
            If aps.GetSetting(TenSoRPrefs.FileName & i.ToString) = pFileName Then iFrom = i : Exit For
        Next
        For i As Integer = iFrom To 2 Step -1
            For Each f As Integer In families
                aps.SaveSetting(f & i.ToString, If(aps.GetSetting(f & (i - 1).ToString), String.Empty))
            Next
        Next
        Dim values() As String = {pFileName, pFilePath, pDescr, pDetail}
        If iMax > 0 Then
            For j As Integer = 0 To 3
                aps.SaveSetting(families(j) & "1", If(values(j), String.Empty))
            Next
        End If
        aps.SaveSetting(TenSoRPrefs.LastFileName, If(pFileName, String.Empty))
        aps.SaveSetting(TenSoRPrefs.LastFilePath, If(pFilePath, String.Empty))
        aps.SaveSetting(TenSoRPrefs.LastFileDescr, If(pDescr, String.Empty))
        aps.SaveSetting(TenSoRPrefs.LastFileDetail, If(pDetail, String.Empty))
    End Sub

#End Region

#Region "Rates by version"

    ''' <summary>
    ''' Makes sure every Rates row of pVersion is loaded. Connect loads them all, so this only reads
    ''' the file again for a version whose rows are missing (a data load since). False on an error.
    ''' </summary>
    Public Function AnotherRatesVersion(ByVal pVersion As Integer) As Boolean
        Dim conn As OleDbConnection = MyConnection()
        If conn Is Nothing OrElse Not m_ds.Tables.Contains("Rates") Then Return False
        Dim bWasOpen As Boolean = conn.State = ConnectionState.Open
        Try
            If Not bWasOpen Then conn.Open()
            LoadTable(conn, "Rates", " WHERE Version=?", pVersion)
            Return True
        Catch ex As Exception
            GARRADEX.Logging.WriteLog(EventLogEntryType.Error, Reflection.MethodBase.GetCurrentMethod, ex.Message)
            Return False
        Finally
            If Not bWasOpen Then conn.Close()
        End Try
    End Function

    Public Sub LoadRatesVersionIfWeNeedTo(ByVal pVersion As Integer)
        If m_ds.Tables.Contains("Rates") AndAlso m_ds.Tables("Rates").Select("Version=" & pVersion).Length > 0 Then Exit Sub
        AnotherRatesVersion(pVersion)
    End Sub

    ''' <summary>The highest version a contractor has rates for; 0 when it has none.</summary>
    Public Function GetMaxVersionForContractor(ByVal pContID As Integer) As Integer
        Dim o As Object = m_ds.Tables("Rates").Compute("MAX(Version)", "ContID=" & pContID & " AND Version>0")
        Return If(IsDBNull(o), 0, CInt(o))
    End Function

#End Region

#Region "Versions"

    ''' <summary>
    ''' The description of a version: given a date, of the version in force then (the latest
    ''' DateFrom on or before it); given a number or "þ7"-style notes, of that version.
    ''' </summary>
    Public Function GetVersionText(ByVal pValue As Object) As String
        Dim dr As DataRow = VersionRow(pValue)
        Return If(dr Is Nothing, sINVALIDVERSION, CStr(dr("Descr")))
    End Function

    ''' <summary>The version number for a date or a description; -1 when there is none.</summary>
    Public Function GetVersionNumber(ByVal pValue As Object) As Integer
        Dim dr As DataRow = VersionRow(pValue)
        Return If(dr Is Nothing, -1, CInt(dr("Vers")))
    End Function

    Private Function VersionRow(ByVal pValue As Object) As DataRow
        If pValue Is Nothing OrElse IsDBNull(pValue) OrElse Not m_ds.Tables.Contains("VersDates") Then Return Nothing
        Dim dt As DataTable = m_ds.Tables("VersDates")
        If TypeOf pValue Is Date Then
            Dim found() As DataRow = dt.Select("DateFrom <= #" & CDate(pValue).ToString("MM/dd/yyyy HH:mm:ss", CultureInfo.InvariantCulture) & "#", "DateFrom DESC")
            Return If(found.Length = 0, Nothing, found(0))
        End If
        Dim s As String = CStr(pValue).Trim.TrimStart("þ"c)
        Dim found2() As DataRow
        If IsNumeric(s) Then
            found2 = dt.Select("Vers=" & CInt(s))
        Else
            found2 = dt.Select("Descr='" & s.Replace("'", "''") & "'")
        End If
        Return If(found2.Length = 0, Nothing, found2(0))
    End Function

    ''' <summary>No version is cached: each call reads VersDates, so there is nothing to reset.</summary>
    Public Sub ResetVersionNumber(ByVal pDate As Date)
    End Sub

#End Region

#Region "Utilities"

    ' Rates are stored as text: a marker, then the number's invariant digits with each character
    ' swapped for a letter. Equal numbers give equal text, and no quote can appear.
    Private Const sPLAIN As String = "0123456789-.E+"
    Private Const sCIPHER As String = "QWERTYUIOPZXCV"
    Private Const cMARK As Char = "#"c

    Public Function Encrypt(ByVal pValue As Object) As String
        Dim s As String = CDbl(pValue).ToString("R", CultureInfo.InvariantCulture)
        Dim sb As New System.Text.StringBuilder(cMARK)
        For Each c As Char In s
            sb.Append(sCIPHER(sPLAIN.IndexOf(c)))
        Next
        Return sb.ToString
    End Function

    ''' <summary>The number Encrypt stored, or DBNull for an empty value or text it did not make.</summary>
    Public Function Decrypt(ByVal pValue As Object) As Object
        If pValue Is Nothing OrElse IsDBNull(pValue) Then Return DBNull.Value
        Dim s As String = CStr(pValue)
        Dim iAt As Integer = s.IndexOf(cMARK)
        If iAt < 0 OrElse iAt = s.Length - 1 Then Return DBNull.Value
        Dim sb As New System.Text.StringBuilder
        For Each c As Char In s.Substring(iAt + 1)
            Dim i As Integer = sCIPHER.IndexOf(c)
            If i < 0 Then Return DBNull.Value
            sb.Append(sPLAIN(i))
        Next
        Return Double.Parse(sb.ToString, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' A check value over every column of the row but rcdCheckSum, with dates to the second and
    ''' numbers in invariant form, so the same row gives the same text after a save and reload.
    ''' </summary>
    Public Function CheckSum(ByVal pRow As DataRow) As String
        Dim sb As New System.Text.StringBuilder
        For Each dc As DataColumn In pRow.Table.Columns
            If dc.ColumnName.ToLower = "rcdchecksum" OrElse dc.Expression <> String.Empty Then Continue For
            Dim v As Object = pRow(dc)
            If TypeOf v Is Date Then
                sb.Append(CDate(v).ToString("yyyyMMddHHmmss", CultureInfo.InvariantCulture))
            ElseIf Not IsDBNull(v) Then
                sb.Append(Convert.ToString(v, CultureInfo.InvariantCulture))
            End If
            sb.Append("|"c)
        Next
        Using sha As Security.Cryptography.SHA1 = Security.Cryptography.SHA1.Create()
            Return BitConverter.ToString(sha.ComputeHash(System.Text.Encoding.UTF8.GetBytes(sb.ToString))).Replace("-", "")
        End Using
    End Function

    Private Shared m_IDCount As Integer

    ''' <summary>
    ''' A new key: the prefix in capitals, "-", then the time and a counter, so IDs made in a tight
    ''' loop differ. The licence is not part of the ID, which keeps IDs free of its characters.
    ''' </summary>
    Public Function GenerateID(ByVal pPrefix As String, ByVal pLicence As String) As String
        Dim iCount As Integer = Threading.Interlocked.Increment(m_IDCount)
        Return UCase(pPrefix) & "-" & Now.ToString("yyyyMMddHHmmssfff", CultureInfo.InvariantCulture) & (iCount Mod 100000).ToString("00000")
    End Function

    ''' <summary>Takes out of a file name the characters that files, filters and SQL can't hold.</summary>
    Public Function RemoveCharacters(ByVal pFileName As String) As String
        Dim sb As New System.Text.StringBuilder
        For Each c As Char In pFileName
            If "'""\/:*?<>|#%&".IndexOf(c) < 0 AndAlso Not Char.IsControl(c) Then sb.Append(c)
        Next
        Return sb.ToString
    End Function

#End Region

End Class
