' Part of the OleDb stand-in (see OleDb.vb): turns the Jet SQL that the program sends into SQLite,
' and Jet's declared column types into the .NET types Jet reports.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Friend Class JetColumn
        Public Name As String
        Public Type As Type
        Public Size As Integer = -1
        Public IsKey As Boolean
        Public IsUnique As Boolean
        Public IsAutoIncrement As Boolean
        Public NotNull As Boolean
    End Class

    Friend NotInheritable Class JetSql

        Private Shared ReadOnly TextType As New Regex("\b(TEXT|VARCHAR|CHAR|MEMO|LONGTEXT|STRING)\b(\s*\(\s*\d+\s*\))?", RegexOptions.IgnoreCase)

        ''' <summary>The .NET type and size Jet reports for a declared column type.</summary>
        Friend Shared Function TypeOf_(ByVal pDecl As String, ByRef pSize As Integer) As Type
            Dim s As String = pDecl.ToUpper.Trim
            Dim m As Match = Regex.Match(s, "\((\d+)\)")
            pSize = -1
            If Regex.IsMatch(s, "^(TEXT|VARCHAR|CHAR|STRING)") Then
                pSize = If(m.Success, CInt(m.Groups(1).Value), 255)
                Return GetType(String)
            End If
            If Regex.IsMatch(s, "^(MEMO|LONGTEXT)") Then pSize = 1073741823 : Return GetType(String)
            If Regex.IsMatch(s, "^(SINGLE|REAL)") Then Return GetType(Single)
            If Regex.IsMatch(s, "^(DOUBLE|FLOAT|NUMBER|NUMERIC)") Then Return GetType(Double)
            ' SMALLINT, SHORT and BYTE all come back as Integer in this stub, whereas Jet reports
            ' Int16 for SHORT and SMALLINT and Byte for BYTE.
            If Regex.IsMatch(s, "^(INTEGER|INT|LONG|COUNTER|AUTOINCREMENT|SMALLINT|SHORT|BYTE)") Then Return GetType(Integer)
            If Regex.IsMatch(s, "^(YESNO|BIT|BOOLEAN|LOGICAL)") Then Return GetType(Boolean)
            If Regex.IsMatch(s, "^(DATETIME|DATE|TIME)") Then Return GetType(DateTime)
            If Regex.IsMatch(s, "^(CURRENCY|MONEY|DECIMAL)") Then Return GetType(Decimal)
            ' Any declaration that none of the patterns match, including the empty one given for a
            ' column with no declared type, is read as a 255-character String. Jet instead rejects
            ' an unknown type name in CREATE TABLE.
            pSize = 255
            Return GetType(String)
        End Function

        ''' <summary>A table's columns as declared, keyed by lower-case name, with keys, unique indexes and autonumber.</summary>
        Friend Shared Function Columns(ByVal conn As SqliteConnection, ByVal pTable As String) As Dictionary(Of String, JetColumn)
            Dim d As New Dictionary(Of String, JetColumn)
            Dim sCreate As String = String.Empty
            Using cmd As New SqliteCommand("SELECT sql FROM sqlite_master WHERE type='table' AND name=? COLLATE NOCASE", conn)
                cmd.Parameters.Add(New SqliteParameter With {.Value = pTable})
                Dim o As Object = cmd.ExecuteScalar()
                If o Is Nothing OrElse IsDBNull(o) Then Return d
                sCreate = CStr(o)
            End Using
            Dim nKeys As Integer = 0
            Using cmd As New SqliteCommand("PRAGMA table_info([" & pTable & "])", conn)
                Using r As SqliteDataReader = cmd.ExecuteReader()
                    While r.Read()
                        Dim c As New JetColumn
                        c.Name = r.GetString(1)
                        c.Type = TypeOf_(If(r.IsDBNull(2), "", r.GetString(2)), c.Size)
                        c.NotNull = r.GetInt64(3) <> 0
                        c.IsKey = r.GetInt64(5) > 0
                        If c.IsKey Then nKeys += 1
                        d(c.Name.ToLower) = c
                    End While
                End Using
            End Using
            For Each c As JetColumn In d.Values
                If c.IsKey AndAlso nKeys = 1 Then
                    c.IsUnique = True
                    c.IsAutoIncrement = sCreate.ToUpper.Contains("AUTOINCREMENT")
                End If
            Next
            Return d
        End Function

        ''' <summary>A value as SQLite stores it: dates as ISO text, Yes/No as 1/0.</summary>
        Friend Shared Function ToStored(ByVal v As Object) As Object
            If v Is Nothing Then Return DBNull.Value
            If TypeOf v Is DateTime Then Return CDate(v).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
            If TypeOf v Is Boolean Then Return If(CBool(v), 1L, 0L)
            ' Decimal values, and so Currency columns, are stored as Double here. Jet keeps
            ' Currency as a scaled 64-bit integer, so a value can read back rounded where Jet's
            ' would not.
            If TypeOf v Is Decimal Then Return CDbl(v)
            Return v
        End Function

        ''' <summary>A stored value as the declared type; with no declared type, as SQLite gives it.</summary>
        Friend Shared Function FromStored(ByVal raw As Object, ByVal pType As Type) As Object
            If raw Is Nothing OrElse IsDBNull(raw) Then Return DBNull.Value
            If pType Is Nothing Then
                If TypeOf raw Is Long AndAlso CLng(raw) <= Integer.MaxValue AndAlso CLng(raw) >= Integer.MinValue Then Return CInt(raw)
                Return raw
            End If
            If pType Is GetType(String) Then Return Convert.ToString(raw, CultureInfo.InvariantCulture)
            If pType Is GetType(DateTime) Then
                If TypeOf raw Is DateTime Then Return raw
                If TypeOf raw Is String Then Return DateTime.Parse(CStr(raw), CultureInfo.InvariantCulture)
                Return DateTime.FromOADate(Convert.ToDouble(raw, CultureInfo.InvariantCulture))
            End If
            If pType Is GetType(Boolean) Then
                If TypeOf raw Is String Then Return CStr(raw).ToLower = "true" OrElse CStr(raw) = "1" OrElse CStr(raw) = "-1"
                Return Convert.ToDouble(raw, CultureInfo.InvariantCulture) <> 0
            End If
            If TypeOf raw Is String AndAlso CStr(raw).Trim = String.Empty Then Return DBNull.Value
            Return Convert.ChangeType(raw, pType, CultureInfo.InvariantCulture)
        End Function

        ''' <summary>Applies f to the parts of a statement outside its '…' strings.</summary>
        Private Shared Function OutsideQuotes(ByVal pSQL As String, ByVal f As Func(Of String, String)) As String
            Dim parts() As String = pSQL.Split("'"c)
            For i As Integer = 0 To parts.Length - 1 Step 2
                parts(i) = f(parts(i))
            Next
            Return String.Join("'", parts)
        End Function

        Private Shared ReadOnly DateFormats() As String = {"M/d/yyyy H:mm:ss", "M/d/yyyy", "d/M/yyyy H:mm:ss", "d/M/yyyy", "yyyy/M/d H:mm:ss", "yyyy/M/d",
                                                          "d/MMM/yyyy H:mm:ss", "d MMM yyyy", "d MMMM yyyy", "yyyy-MM-dd H:mm:ss", "yyyy-MM-dd"}

        Private Shared Function DateLiteral(ByVal m As Match) As String
            Dim s As String = m.Groups(1).Value.Trim.Replace("Sept ", "Sep ")
            Dim d As DateTime
            If Not DateTime.TryParseExact(s, DateFormats, CultureInfo.InvariantCulture, DateTimeStyles.AllowWhiteSpaces, d) Then
                d = DateTime.Parse(s, CultureInfo.CurrentCulture)
            End If
            Return "'" & d.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "'"
        End Function

        ''' <summary>The SQLite statements for one Jet statement.</summary>
        Friend Shared Function Translate(ByVal pSQL As String, ByVal conn As OleDbConnection) As List(Of String)
            Dim s As String = pSQL.Trim.TrimEnd(";"c)
            Dim l As New List(Of String)
            ' IN '<file>' names another database: it is attached for the statement.
            Dim mIn As Match = Regex.Match(s, "^(SELECT\s.*\sINTO\s+|INSERT\s+INTO\s+|UPDATE\s+)(\[[^\]]+\]|\w+)(\s*\([^)]*\))?\s+IN\s+'([^']+)'", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If mIn.Success Then
                l.Add("ATTACH DATABASE '" & mIn.Groups(4).Value.Replace("\"c, IO.Path.DirectorySeparatorChar).Replace("'", "''") & "' AS ext")
                s = s.Substring(0, mIn.Groups(2).Index) & "ext." & mIn.Groups(2).Value & mIn.Groups(3).Value & s.Substring(mIn.Index + mIn.Length)
                Dim mInto As Match = Regex.Match(s, "^SELECT\s+(.*)\sINTO\s+(ext\.\S+)\s+(FROM\s.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
                If mInto.Success Then s = "CREATE TABLE " & mInto.Groups(2).Value & " AS SELECT " & mInto.Groups(1).Value & " " & mInto.Groups(3).Value
                l.AddRange(Translate(s, conn))
                l.Add("DETACH DATABASE ext")
                Return l
            End If
            If conn.IsExcel Then s = Regex.Replace(s, "^(CREATE\s+TABLE\s+)\[?([^\s\[\]($]+)\]?", "$1[$2$$]", RegexOptions.IgnoreCase)
            ' Jet's LIKE takes * as well as %.
            s = Regex.Replace(s, "(LIKE\s+)'([^']*)'", Function(m) m.Groups(1).Value & "'" & m.Groups(2).Value.Replace("*", "%") & "'", RegexOptions.IgnoreCase)
            s = OutsideQuotes(s, Function(p)
                                     p = Regex.Replace(p, "#([^#]+)#", AddressOf DateLiteral)
                                     p = Regex.Replace(p, "\bTrue\b", "1", RegexOptions.IgnoreCase)
                                     p = Regex.Replace(p, "\bFalse\b", "0", RegexOptions.IgnoreCase)
                                     p = Regex.Replace(p, "^\s*DELETE\s+(\w+\.)?\*\s+FROM", "DELETE FROM", RegexOptions.IgnoreCase)
                                     ' Only an & with a space on each side becomes ||. Jet also
                                     ' takes a&b written without spaces, and that form passes
                                     ' through unchanged.
                                     p = p.Replace(" & ", " || ")
                                     ' LEFT and RIGHT are rewritten only when the first argument
                                     ' has no comma or parentheses and the length is a literal
                                     ' number. For example, LEFT(Code, 3) becomes substr(Code, 1,
                                     ' 3), but LEFT(Trim(Code), n) is left as it stands, though
                                     ' Jet accepts any expression there.
                                     p = Regex.Replace(p, "\bLEFT\s*\(([^,()]+),\s*(\d+)\)", "substr($1, 1, $2)", RegexOptions.IgnoreCase)
                                     p = Regex.Replace(p, "\bRIGHT\s*\(([^,()]+),\s*(\d+)\)", "substr($1, -$2)", RegexOptions.IgnoreCase)
                                     p = Regex.Replace(p, "(\bSET\s+|,\s*)(\[?\w+\]?)\.(\[?\w+\]?\s*=)", "$1$3", RegexOptions.IgnoreCase)
                                     Return p
                                 End Function)
            Dim mAdd As Match = Regex.Match(s, "^ALTER\s+TABLE\s+(\[[^\]]+\]|\w+)\s+ADD\s+(COLUMN\s+)?(.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If mAdd.Success AndAlso Not Regex.IsMatch(mAdd.Groups(3).Value, "^\s*CONSTRAINT", RegexOptions.IgnoreCase) Then
                For Each sCol As String In Regex.Split(mAdd.Groups(3).Value, ",(?![^(]*\))")
                    l.Add("ALTER TABLE " & mAdd.Groups(1).Value & " ADD COLUMN " & ColumnDef(sCol.Trim))
                Next
                Return l
            End If
            Dim mCreate As Match = Regex.Match(s, "^CREATE\s+TABLE\s+(\[[^\]]+\]|\w+)\s*\((.*)\)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If mCreate.Success Then
                Dim defs As New List(Of String)
                For Each sCol As String In Regex.Split(mCreate.Groups(2).Value, ",(?![^(]*\))")
                    defs.Add(If(Regex.IsMatch(sCol, "^\s*CONSTRAINT", RegexOptions.IgnoreCase), sCol.Trim, ColumnDef(sCol.Trim)))
                Next
                l.Add("CREATE TABLE " & mCreate.Groups(1).Value & " (" & String.Join(", ", defs.ToArray) & ")")
                Return l
            End If
            l.Add(s)
            Return l
        End Function

        ''' <summary>A Jet column definition for SQLite: text compares without case, COUNTER is an autonumber key.</summary>
        Private Shared Function ColumnDef(ByVal pDef As String) As String
            If Regex.IsMatch(pDef, "^\S+\s+(COUNTER|AUTOINCREMENT)\b", RegexOptions.IgnoreCase) Then
                Return Regex.Match(pDef, "^\S+").Value & " INTEGER PRIMARY KEY AUTOINCREMENT"
            End If
            Return TextType.Replace(pDef, "$0 COLLATE NOCASE", 1)
        End Function

    End Class

End Namespace
