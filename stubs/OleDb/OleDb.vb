' Stand-in for System.Data.OleDb and the Jet provider, which Mono does not implement. It is
' compiled in only off Windows (see src/TenSoR.vbproj). An Access file (.mdb/.mde) is one SQLite
' database; an Excel 8.0 workbook (.xls) is loaded into an in-memory SQLite database, one table a
' sheet, and written back when the connection closes (OleDbWorkbook.vb). The Jet SQL that the
' program sends is translated in JetSql.vb. Only the members the program calls are here.
Imports System.Data.Common
Imports System.Globalization
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    ''' <summary>
    ''' The connection opens a SQLite connection (or a workbook loaded into one) and hands it to
    ''' commands, which rewrite their Jet text into SQLite statements, bind the parameters by
    ''' position, and wrap the SQLite reader so values come back as their declared column types.
    ''' SqliteException from a command, and any error other than OleDbException while opening, is
    ''' rethrown as OleDbException.
    ''' </summary>
    Public Enum OleDbType
        [Integer] = 3
        [Double] = 5
        [Date] = 7
        [Boolean] = 11
        VarChar = 200
        VarWChar = 202
    End Enum

    Public NotInheritable Class OleDbSchemaGuid
        Public Shared ReadOnly Tables As New Guid("c8b52229-5cf3-11ce-ade5-00aa0044773d")
    End Class

    Public Class OleDbException
        Inherits DbException

        Public Sub New(ByVal pMessage As String, ByVal pInner As Exception)
            MyBase.New(pMessage, pInner)
        End Sub
    End Class

    Public NotInheritable Class OleDbConnection
        Inherits DbConnection

        Private m_ConnStr As String = String.Empty
        Friend Sqlite As SqliteConnection
        Friend Workbook As OleDbWorkbook
        Private m_State As ConnectionState = ConnectionState.Closed

        Public Sub New()
        End Sub

        Public Sub New(ByVal pConnectionString As String)
            m_ConnStr = pConnectionString
        End Sub

        Public Overrides Property ConnectionString() As String
            Get
                Return m_ConnStr
            End Get
            Set(ByVal value As String)
                m_ConnStr = value
            End Set
        End Property

        ''' <summary>The Data Source of the connection string, quoted or not, with "\" as the separator here.</summary>
        Friend ReadOnly Property FileName() As String
            Get
                Dim m As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(m_ConnStr, "Data Source\s*=\s*(""([^""]*)""|([^;]*))", Text.RegularExpressions.RegexOptions.IgnoreCase)
                Dim s As String = If(m.Groups(2).Success, m.Groups(2).Value, m.Groups(3).Value).Trim
                Return s.Replace("\"c, IO.Path.DirectorySeparatorChar)
            End Get
        End Property

        Friend ReadOnly Property IsExcel() As Boolean
            Get
                Return m_ConnStr.IndexOf("Excel", StringComparison.OrdinalIgnoreCase) >= 0
            End Get
        End Property

        Public Overrides ReadOnly Property Database() As String
            Get
                Return FileName
            End Get
        End Property

        Public Overrides ReadOnly Property DataSource() As String
            Get
                Return FileName
            End Get
        End Property

        Public Overrides ReadOnly Property ServerVersion() As String
            Get
                Return "04.00.0000"
            End Get
        End Property

        Public Overrides ReadOnly Property State() As ConnectionState
            Get
                Return m_State
            End Get
        End Property

        ''' <summary>Makes a new, empty database file (ADOX's Catalog.Create) and leaves it open.</summary>
        Friend Sub CreateDatabase()
            If IO.File.Exists(FileName) Then Throw New OleDbException("Database already exists.", Nothing)
            SqliteConnection.CreateFile(FileName)
            Open()
        End Sub

        Public Overrides Sub Open()
            If m_State = ConnectionState.Open Then Throw New InvalidOperationException("The connection is already open.")
            Try
                If IsExcel Then
                    Workbook = New OleDbWorkbook(FileName, m_ConnStr.IndexOf("HDR=NO", StringComparison.OrdinalIgnoreCase) < 0)
                    Sqlite = Workbook.Load()
                Else
                    If Not IO.File.Exists(FileName) Then Throw New OleDbException("Could not find file '" & FileName & "'.", Nothing)
                    Sqlite = New SqliteConnection("Data Source=" & FileName & ";DateTimeFormat=ISO8601")
                    Sqlite.Open()
                End If
            Catch ex As OleDbException
                Throw
            Catch ex As Exception
                Throw New OleDbException(ex.Message, ex)
            End Try
            m_State = ConnectionState.Open
        End Sub

        Public Overrides Sub Close()
            If m_State <> ConnectionState.Open Then Exit Sub
            Try
                If Workbook IsNot Nothing Then Workbook.Save(Sqlite)
            Finally
                Sqlite.Close()
                Sqlite = Nothing
                Workbook = Nothing
                m_State = ConnectionState.Closed
            End Try
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then Close()
            MyBase.Dispose(disposing)
        End Sub

        Public Overrides Sub ChangeDatabase(ByVal databaseName As String)
            Throw New NotSupportedException()
        End Sub

        ''' <summary>
        ''' In this stub BeginTransaction always throws NotSupportedException, whereas
        ''' System.Data.OleDb returns an OleDbTransaction on an open connection.
        ''' </summary>
        Protected Overrides Function BeginDbTransaction(ByVal isolationLevel As IsolationLevel) As DbTransaction
            Throw New NotSupportedException()
        End Function

        Protected Overrides Function CreateDbCommand() As DbCommand
            Return New OleDbCommand(String.Empty, Me)
        End Function

        ''' <summary>The tables (TABLE_NAME, TABLE_TYPE "TABLE"); in a workbook, each sheet as "Name$".</summary>
        Public Function GetOleDbSchemaTable(ByVal schema As Guid, ByVal restrictions As Object()) As DataTable
            Dim dt As New DataTable("Tables")
            dt.Columns.Add("TABLE_CATALOG", GetType(String))
            dt.Columns.Add("TABLE_SCHEMA", GetType(String))
            dt.Columns.Add("TABLE_NAME", GetType(String))
            dt.Columns.Add("TABLE_TYPE", GetType(String))
            Using cmd As New SqliteCommand("SELECT name FROM sqlite_master WHERE type='table' AND name NOT LIKE 'sqlite_%' ORDER BY name", Sqlite)
                Using r As SqliteDataReader = cmd.ExecuteReader()
                    While r.Read()
                        dt.Rows.Add(Nothing, Nothing, r.GetString(0), "TABLE")
                    End While
                End Using
            End Using
            Return dt
        End Function
    End Class

    Public NotInheritable Class OleDbParameter
        Inherits DbParameter

        Public Sub New()
        End Sub

        Public Sub New(ByVal pName As String, ByVal pValue As Object)
            ParameterName = pName
            Value = pValue
        End Sub

        Public Sub New(ByVal pName As String, ByVal pType As OleDbType)
            ParameterName = pName
            OleDbType = pType
        End Sub

        ''' <summary>
        ''' DbType and OleDbType are separate fields in this stub, so setting one leaves the other
        ''' unchanged and ResetDbType does nothing, whereas in System.Data.OleDb each one follows
        ''' the other.
        ''' </summary>
        Public Overrides Property DbType() As DbType
        Public Overrides Property Direction() As ParameterDirection = ParameterDirection.Input
        Public Overrides Property IsNullable() As Boolean
        Public Overrides Property Size() As Integer
        Public Overrides Property SourceColumnNullMapping() As Boolean
        Public Overrides Property SourceVersion() As DataRowVersion = DataRowVersion.Current
        Public Property OleDbType() As OleDbType
        Public Overrides Property ParameterName() As String = String.Empty
        Public Overrides Property SourceColumn() As String = String.Empty
        Public Overrides Property Value() As Object

        Public Overrides Sub ResetDbType()
        End Sub
    End Class

    Public NotInheritable Class OleDbParameterCollection
        Inherits DbParameterCollection

        Private ReadOnly m_List As New List(Of OleDbParameter)

        Public Function AddWithValue(ByVal pName As String, ByVal pValue As Object) As OleDbParameter
            Dim p As New OleDbParameter(pName, pValue)
            m_List.Add(p)
            Return p
        End Function

        Public Overloads Function Add(ByVal pName As String, ByVal pType As OleDbType) As OleDbParameter
            Dim p As New OleDbParameter(pName, pType)
            m_List.Add(p)
            Return p
        End Function

        Public Overloads Function Add(ByVal p As OleDbParameter) As OleDbParameter
            m_List.Add(p)
            Return p
        End Function

        ''' <summary>
        ''' This stub adds any value, even Nothing, without the check that System.Data.OleDb makes,
        ''' which throws for a null parameter or for one that is already in another collection.
        ''' </summary>
        Public Overloads Overrides Function Add(ByVal value As Object) As Integer
            m_List.Add(CType(value, OleDbParameter))
            Return m_List.Count - 1
        End Function

        Public Overrides ReadOnly Property Count() As Integer
            Get
                Return m_List.Count
            End Get
        End Property

        Public Overrides ReadOnly Property SyncRoot() As Object
            Get
                Return m_List
            End Get
        End Property

        Default Public Overloads Property Item(ByVal index As Integer) As OleDbParameter
            Get
                Return m_List(index)
            End Get
            Set(ByVal value As OleDbParameter)
                m_List(index) = value
            End Set
        End Property

        Public Overrides Sub AddRange(ByVal values As Array)
            For Each o As Object In values
                Add(o)
            Next
        End Sub

        Public Overrides Sub Clear()
            m_List.Clear()
        End Sub

        Public Overloads Overrides Function Contains(ByVal value As Object) As Boolean
            Return m_List.Contains(TryCast(value, OleDbParameter))
        End Function

        Public Overloads Overrides Function Contains(ByVal value As String) As Boolean
            Return IndexOf(value) >= 0
        End Function

        Public Overrides Sub CopyTo(ByVal array As Array, ByVal index As Integer)
            CType(m_List, ICollection).CopyTo(array, index)
        End Sub

        Public Overrides Function GetEnumerator() As IEnumerator
            Return m_List.GetEnumerator()
        End Function

        Public Overloads Overrides Function IndexOf(ByVal value As Object) As Integer
            Return m_List.IndexOf(TryCast(value, OleDbParameter))
        End Function

        ''' <summary>
        ''' The match is exact and case-sensitive here, whereas System.Data.OleDb falls back to a
        ''' case-insensitive match when no exact name is found.
        ''' </summary>
        Public Overloads Overrides Function IndexOf(ByVal parameterName As String) As Integer
            Return m_List.FindIndex(Function(p) p.ParameterName = parameterName)
        End Function

        Public Overrides Sub Insert(ByVal index As Integer, ByVal value As Object)
            m_List.Insert(index, CType(value, OleDbParameter))
        End Sub

        Public Overrides Sub Remove(ByVal value As Object)
            m_List.Remove(CType(value, OleDbParameter))
        End Sub

        Public Overloads Overrides Sub RemoveAt(ByVal index As Integer)
            m_List.RemoveAt(index)
        End Sub

        Public Overloads Overrides Sub RemoveAt(ByVal parameterName As String)
            m_List.RemoveAt(IndexOf(parameterName))
        End Sub

        Protected Overloads Overrides Function GetParameter(ByVal index As Integer) As DbParameter
            Return m_List(index)
        End Function

        Protected Overloads Overrides Function GetParameter(ByVal parameterName As String) As DbParameter
            Return m_List(IndexOf(parameterName))
        End Function

        Protected Overloads Overrides Sub SetParameter(ByVal index As Integer, ByVal value As DbParameter)
            m_List(index) = CType(value, OleDbParameter)
        End Sub

        Protected Overloads Overrides Sub SetParameter(ByVal parameterName As String, ByVal value As DbParameter)
            m_List(IndexOf(parameterName)) = CType(value, OleDbParameter)
        End Sub
    End Class

    Public NotInheritable Class OleDbCommand
        Inherits DbCommand

        Private m_Conn As OleDbConnection
        Private ReadOnly m_Params As New OleDbParameterCollection

        Public Sub New()
        End Sub

        Public Sub New(ByVal pSQL As String)
            CommandText = pSQL
        End Sub

        Public Sub New(ByVal pSQL As String, ByVal pConn As OleDbConnection)
            CommandText = pSQL
            m_Conn = pConn
        End Sub

        Public Overrides Property CommandText() As String = String.Empty
        Public Overrides Property CommandTimeout() As Integer = 30
        Public Overrides Property CommandType() As CommandType = CommandType.Text
        Public Overrides Property DesignTimeVisible() As Boolean
        Public Overrides Property UpdatedRowSource() As UpdateRowSource = UpdateRowSource.None

        Public Shadows Property Connection() As OleDbConnection
            Get
                Return m_Conn
            End Get
            Set(ByVal value As OleDbConnection)
                m_Conn = value
            End Set
        End Property

        Protected Overrides Property DbConnection() As DbConnection
            Get
                Return m_Conn
            End Get
            Set(ByVal value As DbConnection)
                m_Conn = CType(value, OleDbConnection)
            End Set
        End Property

        ''' <summary>
        ''' The transaction assigned here is stored but never used when the statements run.
        ''' </summary>
        Protected Overrides Property DbTransaction() As DbTransaction

        Public Shadows ReadOnly Property Parameters() As OleDbParameterCollection
            Get
                Return m_Params
            End Get
        End Property

        Protected Overrides ReadOnly Property DbParameterCollection() As DbParameterCollection
            Get
                Return m_Params
            End Get
        End Property

        ''' <summary>
        ''' Cancel and Prepare do nothing in this stub, and CommandTimeout is never applied.
        ''' </summary>
        Public Overrides Sub Cancel()
        End Sub

        Public Overrides Sub Prepare()
        End Sub

        Protected Overrides Function CreateDbParameter() As DbParameter
            Return New OleDbParameter()
        End Function

        ''' <summary>The SQLite commands for this Jet text, with the parameters bound by position.</summary>
        Private Function Translate() As List(Of SqliteCommand)
            If m_Conn Is Nothing OrElse m_Conn.State <> ConnectionState.Open Then Throw New InvalidOperationException("The connection is not open.")
            Dim l As New List(Of SqliteCommand)
            Dim iParam As Integer = 0
            For Each sSQL As String In JetSql.Translate(CommandText, m_Conn)
                Dim cmd As New SqliteCommand(sSQL, m_Conn.Sqlite)
                For i As Integer = 1 To sSQL.Length - sSQL.Replace("?", "").Length
                    Dim p As New SqliteParameter()
                    ' A placeholder with no parameter left to fill gets DBNull in this stub. Jet
                    ' through System.Data.OleDb instead fails with an error saying that no value
                    ' was given for one or more required parameters.
                    p.Value = JetSql.ToStored(If(iParam < m_Params.Count, m_Params(iParam).Value, DBNull.Value))
                    cmd.Parameters.Add(p)
                    iParam += 1
                Next
                l.Add(cmd)
            Next
            Return l
        End Function

        Public Overrides Function ExecuteNonQuery() As Integer
            Try
                ' SELECT … INTO [Excel 8.0;Database=<file>].[<sheet>] FROM … writes the rows into a sheet of that workbook.
                Dim mXls As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(CommandText, "^\s*SELECT\s+(.*?)\s+INTO\s+\[Excel 8\.0;Database=([^\]]+)\]\.\[([^\]]+)\]\s+(FROM\s.*)$", Text.RegularExpressions.RegexOptions.IgnoreCase Or Text.RegularExpressions.RegexOptions.Singleline)
                If mXls.Success Then
                    Dim dt As New DataTable
                    Dim sSelect As String = CommandText
                    CommandText = "SELECT " & mXls.Groups(1).Value & " " & mXls.Groups(4).Value
                    Try
                        dt.Load(ExecuteReader())
                    Finally
                        CommandText = sSelect
                    End Try
                    OleDbWorkbook.Export(dt, mXls.Groups(2).Value.Replace("\"c, IO.Path.DirectorySeparatorChar), mXls.Groups(3).Value)
                    Return dt.Rows.Count
                End If
                Dim n As Integer = 0
                For Each cmd As SqliteCommand In Translate()
                    n = cmd.ExecuteNonQuery()
                Next
                If m_Conn.Workbook IsNot Nothing Then m_Conn.Workbook.Dirty = True
                Return n
            Catch ex As SqliteException
                Throw New OleDbException(ex.Message, ex)
            End Try
        End Function

        Public Overrides Function ExecuteScalar() As Object
            Using r As DbDataReader = ExecuteReader()
                Return If(r.Read(), r.GetValue(0), Nothing)
            End Using
        End Function

        Public Shadows Function ExecuteReader() As OleDbDataReader
            Return CType(ExecuteDbDataReader(CommandBehavior.Default), OleDbDataReader)
        End Function

        Public Shadows Function ExecuteReader(ByVal behavior As CommandBehavior) As OleDbDataReader
            Return CType(ExecuteDbDataReader(behavior), OleDbDataReader)
        End Function

        ''' <summary>
        ''' The behavior argument is ignored. CommandBehavior.CloseConnection does not close the
        ''' connection when the reader closes, unlike System.Data.OleDb.
        ''' </summary>
        Protected Overrides Function ExecuteDbDataReader(ByVal behavior As CommandBehavior) As DbDataReader
            Try
                Dim cmds As List(Of SqliteCommand) = Translate()
                Dim last As SqliteCommand = cmds(cmds.Count - 1)
                For i As Integer = 0 To cmds.Count - 2
                    cmds(i).ExecuteNonQuery()
                Next
                Return New OleDbDataReader(last.ExecuteReader(), m_Conn, last.CommandText)
            Catch ex As SqliteException
                Throw New OleDbException(ex.Message, ex)
            End Try
        End Function
    End Class

    ''' <summary>Rows of a SELECT, each value as the type its column was declared with.</summary>
    Public NotInheritable Class OleDbDataReader
        Inherits DbDataReader

        Private ReadOnly m_R As SqliteDataReader
        Private ReadOnly m_Conn As OleDbConnection
        Private ReadOnly m_Table As String
        Private ReadOnly m_Cols As New List(Of JetColumn)

        Friend Sub New(ByVal r As SqliteDataReader, ByVal conn As OleDbConnection, ByVal pSQL As String)
            m_R = r
            m_Conn = conn
            Dim m As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(pSQL, "^\s*SELECT\s.*?\sFROM\s+(\[[^\]]+\]|""[^""]+""|\w+)\s*(WHERE|ORDER|$)", Text.RegularExpressions.RegexOptions.IgnoreCase Or Text.RegularExpressions.RegexOptions.Singleline)
            m_Table = If(m.Success, m.Groups(1).Value.Trim("["c, "]"c, """"c), String.Empty)
            Dim declared As Dictionary(Of String, JetColumn) = If(m_Table = String.Empty, New Dictionary(Of String, JetColumn), JetSql.Columns(conn.Sqlite, m_Table))
            For i As Integer = 0 To r.FieldCount - 1
                Dim c As JetColumn = Nothing
                If Not declared.TryGetValue(r.GetName(i).ToLower, c) Then c = New JetColumn With {.Name = r.GetName(i), .Type = Nothing}
                m_Cols.Add(c)
            Next
        End Sub

        Public Overrides ReadOnly Property FieldCount() As Integer
            Get
                Return m_Cols.Count
            End Get
        End Property

        Public Overrides Function GetName(ByVal ordinal As Integer) As String
            Return m_R.GetName(ordinal)
        End Function

        Public Overrides Function GetOrdinal(ByVal name As String) As Integer
            Return m_R.GetOrdinal(name)
        End Function

        Public Overrides Function GetFieldType(ByVal ordinal As Integer) As Type
            Return If(m_Cols(ordinal).Type, GetType(Object))
        End Function

        Public Overrides Function GetDataTypeName(ByVal ordinal As Integer) As String
            Return GetFieldType(ordinal).Name
        End Function

        Public Overrides Function GetValue(ByVal ordinal As Integer) As Object
            Dim raw As Object
            Try
                raw = m_R.GetValue(ordinal)
            Catch ex As FormatException
                ' A date written as a number (Jet's OLE Automation date) in a DATETIME column.
                raw = m_R.GetDouble(ordinal)
            End Try
            Return JetSql.FromStored(raw, m_Cols(ordinal).Type)
        End Function

        Public Overrides Function GetValues(ByVal values As Object()) As Integer
            Dim n As Integer = Math.Min(values.Length, FieldCount)
            For i As Integer = 0 To n - 1
                values(i) = GetValue(i)
            Next
            Return n
        End Function

        Public Overrides Function IsDBNull(ByVal ordinal As Integer) As Boolean
            Return m_R.IsDBNull(ordinal)
        End Function

        Public Overrides Function Read() As Boolean
            Return m_R.Read()
        End Function

        Public Overrides Function NextResult() As Boolean
            Return False
        End Function

        Public Overrides ReadOnly Property HasRows() As Boolean
            Get
                Return m_R.HasRows
            End Get
        End Property

        Public Overrides ReadOnly Property IsClosed() As Boolean
            Get
                Return m_R.IsClosed
            End Get
        End Property

        Public Overrides ReadOnly Property RecordsAffected() As Integer
            Get
                Return -1
            End Get
        End Property

        Public Overrides ReadOnly Property Depth() As Integer
            Get
                Return 0
            End Get
        End Property

        Default Public Overloads Overrides ReadOnly Property Item(ByVal ordinal As Integer) As Object
            Get
                Return GetValue(ordinal)
            End Get
        End Property

        Default Public Overloads Overrides ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return GetValue(GetOrdinal(name))
            End Get
        End Property

        Public Overrides Sub Close()
            m_R.Close()
        End Sub

        Public Overrides Function GetEnumerator() As IEnumerator
            Return New DbEnumerator(Me)
        End Function

        Public Overrides Function GetBoolean(ByVal ordinal As Integer) As Boolean
            Return CBool(GetValue(ordinal))
        End Function

        Public Overrides Function GetByte(ByVal ordinal As Integer) As Byte
            Return CByte(GetValue(ordinal))
        End Function

        Public Overrides Function GetBytes(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer As Byte(), ByVal bufferOffset As Integer, ByVal length As Integer) As Long
            Return m_R.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function

        Public Overrides Function GetChar(ByVal ordinal As Integer) As Char
            Return CChar(GetValue(ordinal))
        End Function

        Public Overrides Function GetChars(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer As Char(), ByVal bufferOffset As Integer, ByVal length As Integer) As Long
            Return m_R.GetChars(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function

        Public Overrides Function GetDateTime(ByVal ordinal As Integer) As DateTime
            Return CDate(GetValue(ordinal))
        End Function

        Public Overrides Function GetDecimal(ByVal ordinal As Integer) As Decimal
            Return CDec(GetValue(ordinal))
        End Function

        Public Overrides Function GetDouble(ByVal ordinal As Integer) As Double
            Return CDbl(GetValue(ordinal))
        End Function

        Public Overrides Function GetFloat(ByVal ordinal As Integer) As Single
            Return CSng(GetValue(ordinal))
        End Function

        Public Overrides Function GetGuid(ByVal ordinal As Integer) As Guid
            Return CType(GetValue(ordinal), Guid)
        End Function

        Public Overrides Function GetInt16(ByVal ordinal As Integer) As Short
            Return CShort(GetValue(ordinal))
        End Function

        Public Overrides Function GetInt32(ByVal ordinal As Integer) As Integer
            Return CInt(GetValue(ordinal))
        End Function

        Public Overrides Function GetInt64(ByVal ordinal As Integer) As Long
            Return CLng(GetValue(ordinal))
        End Function

        Public Overrides Function GetString(ByVal ordinal As Integer) As String
            Return CStr(GetValue(ordinal))
        End Function

        ''' <summary>The columns as Jet reports them: declared type, size, key, unique and autonumber, with the base table.</summary>
        Public Overrides Function GetSchemaTable() As DataTable
            Dim dt As New DataTable("SchemaTable")
            For Each s As String In New String() {"ColumnName", "BaseColumnName", "BaseTableName", "BaseSchemaName", "BaseCatalogName"}
                dt.Columns.Add(s, GetType(String))
            Next
            dt.Columns.Add("ColumnOrdinal", GetType(Integer))
            dt.Columns.Add("ColumnSize", GetType(Integer))
            dt.Columns.Add("NumericPrecision", GetType(Short))
            dt.Columns.Add("NumericScale", GetType(Short))
            dt.Columns.Add("DataType", GetType(Type))
            dt.Columns.Add("ProviderType", GetType(Integer))
            For Each s As String In New String() {"IsLong", "AllowDBNull", "IsReadOnly", "IsRowVersion", "IsUnique", "IsKey", "IsAutoIncrement", "IsAliased", "IsExpression", "IsHidden"}
                dt.Columns.Add(s, GetType(Boolean))
            Next
            For i As Integer = 0 To m_Cols.Count - 1
                Dim c As JetColumn = m_Cols(i)
                Dim bBase As Boolean = c.Type IsNot Nothing
                ' ProviderType is always 0 here, NumericPrecision and NumericScale are always
                ' null, and IsRowVersion and IsLong come only from the declared column, whereas
                ' System.Data.OleDb fills these columns from the provider's metadata.
                dt.Rows.Add(GetName(i), If(bBase, c.Name, GetName(i)), If(bBase, m_Table, Nothing), Nothing, Nothing, i,
                            If(c.Type Is GetType(String), c.Size, -1), Nothing, Nothing, GetFieldType(i), 0,
                            c.Size > 65535, Not c.IsKey AndAlso Not c.NotNull, Not bBase, False, c.IsUnique, c.IsKey, c.IsAutoIncrement,
                            False, Not bBase, False)
            Next
            Return dt
        End Function
    End Class

    Public NotInheritable Class OleDbDataAdapter
        Inherits DbDataAdapter

        Public Sub New()
        End Sub

        Public Sub New(ByVal pSelect As OleDbCommand)
            SelectCommand = pSelect
        End Sub

        Public Sub New(ByVal pSQL As String, ByVal pConn As OleDbConnection)
            SelectCommand = New OleDbCommand(pSQL, pConn)
        End Sub

        Public Sub New(ByVal pSQL As String, ByVal pConnectionString As String)
            SelectCommand = New OleDbCommand(pSQL, New OleDbConnection(pConnectionString))
        End Sub

        Public Shadows Property SelectCommand() As OleDbCommand
            Get
                Return CType(MyBase.SelectCommand, OleDbCommand)
            End Get
            Set(ByVal value As OleDbCommand)
                MyBase.SelectCommand = value
            End Set
        End Property

        Public Shadows Property InsertCommand() As OleDbCommand
            Get
                Return CType(MyBase.InsertCommand, OleDbCommand)
            End Get
            Set(ByVal value As OleDbCommand)
                MyBase.InsertCommand = value
            End Set
        End Property

        Public Shadows Property UpdateCommand() As OleDbCommand
            Get
                Return CType(MyBase.UpdateCommand, OleDbCommand)
            End Get
            Set(ByVal value As OleDbCommand)
                MyBase.UpdateCommand = value
            End Set
        End Property

        Public Shadows Property DeleteCommand() As OleDbCommand
            Get
                Return CType(MyBase.DeleteCommand, OleDbCommand)
            End Get
            Set(ByVal value As OleDbCommand)
                MyBase.DeleteCommand = value
            End Set
        End Property
    End Class

    Public NotInheritable Class OleDbCommandBuilder
        Inherits DbCommandBuilder

        Public Sub New()
            QuotePrefix = "["
            QuoteSuffix = "]"
        End Sub

        Public Sub New(ByVal pAdapter As OleDbDataAdapter)
            Me.New()
            DataAdapter = pAdapter
        End Sub

        Public Shadows Function GetInsertCommand() As OleDbCommand
            Return CType(MyBase.GetInsertCommand(), OleDbCommand)
        End Function

        Public Shadows Function GetUpdateCommand() As OleDbCommand
            Return CType(MyBase.GetUpdateCommand(), OleDbCommand)
        End Function

        Public Shadows Function GetDeleteCommand() As OleDbCommand
            Return CType(MyBase.GetDeleteCommand(), OleDbCommand)
        End Function

        ''' <summary>
        ''' The body is empty, so generated parameters get no type, size or precision from the
        ''' schema row, as System.Data.OleDb's builder gives them.
        ''' </summary>
        Protected Overrides Sub ApplyParameterInfo(ByVal parameter As DbParameter, ByVal row As DataRow, ByVal statementType As StatementType, ByVal whereClause As Boolean)
        End Sub

        Protected Overloads Overrides Function GetParameterName(ByVal parameterOrdinal As Integer) As String
            Return "p" & parameterOrdinal
        End Function

        Protected Overloads Overrides Function GetParameterName(ByVal parameterName As String) As String
            Return parameterName
        End Function

        Protected Overrides Function GetParameterPlaceholder(ByVal parameterOrdinal As Integer) As String
            Return "?"
        End Function

        ''' <summary>
        ''' The body is empty, so the builder never subscribes to the adapter's RowUpdating event
        ''' and DataAdapter.Update does not generate missing commands on its own as
        ''' System.Data.OleDb does; the commands must be fetched with GetInsertCommand,
        ''' GetUpdateCommand or GetDeleteCommand and set on the adapter.
        ''' </summary>
        Protected Overrides Sub SetRowUpdatingHandler(ByVal adapter As DbDataAdapter)
        End Sub
    End Class

End Namespace
