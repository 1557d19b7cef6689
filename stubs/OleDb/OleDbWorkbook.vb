' Part of the OleDb stand-in (see OleDb.vb): Jet's Excel 8.0 driver. The workbook's sheets are read
' with NPOI into an in-memory SQLite database, one table "Sheet$" a sheet, its first row the column
' names; a column whose cells are all numbers is a Double column. If a statement changed anything,
' the tables are written back into their sheets (name without "$") when the connection closes.
Imports System.Globalization
Imports Mono.Data.Sqlite
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel

Namespace Global.System.Data.OleDb

    Friend Class OleDbWorkbook
        Private ReadOnly m_File As String
        Private ReadOnly m_Header As Boolean
        Friend Dirty As Boolean

        ''' <summary>pHeader: the first row names the columns (HDR=YES); otherwise every row is data and the columns are F1…Fn.</summary>
        Friend Sub New(ByVal pFile As String, ByVal pHeader As Boolean)
            m_File = pFile
            m_Header = pHeader
        End Sub

        ''' <summary>Writes a table into a new sheet of a workbook, header row first.</summary>
        Friend Shared Sub Export(ByVal dt As DataTable, ByVal pFile As String, ByVal pSheet As String)
            Dim conn As New SqliteConnection("Data Source=:memory:")
            conn.Open()
            Dim defs As New List(Of String)
            For Each c As DataColumn In dt.Columns
                Dim bNumber As Boolean = c.DataType IsNot GetType(String) AndAlso c.DataType IsNot GetType(Object) AndAlso c.DataType IsNot GetType(DateTime)
                defs.Add("[" & c.ColumnName & "] " & If(bNumber, "DOUBLE", "TEXT"))
            Next
            AddTable(conn, "[" & pSheet & "$]", defs, dt.Rows.Cast(Of DataRow).Select(Function(dr) dr.ItemArray))
            Dim wb As New OleDbWorkbook(pFile, True)
            wb.Dirty = True
            wb.Save(conn)
            conn.Close()
        End Sub

        ''' <summary>Creates a table of the given column definitions and inserts the rows, one value a column.</summary>
        Private Shared Sub AddTable(ByVal conn As SqliteConnection, ByVal pTable As String, ByVal pDefs As List(Of String), ByVal pRows As IEnumerable(Of Object()))
            Using cmd As New SqliteCommand("CREATE TABLE " & pTable & " (" & String.Join(", ", pDefs.ToArray) & ")", conn)
                cmd.ExecuteNonQuery()
            End Using
            For Each vals As Object() In pRows
                Using cmd As New SqliteCommand("INSERT INTO " & pTable & " VALUES (" & String.Join(", ", Linq.Enumerable.Repeat("?", pDefs.Count).ToArray) & ")", conn)
                    For Each v As Object In vals
                        cmd.Parameters.Add(New SqliteParameter With {.Value = v})
                    Next
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Sub

        Private Shared Function CellValue(ByVal c As ICell) As Object
            If c Is Nothing Then Return DBNull.Value
            Dim t As CellType = If(c.CellType = CellType.Formula, c.CachedFormulaResultType, c.CellType)
            Select Case t
                ' A date-formatted cell is numeric to NPOI, so it comes back here as its Double
                ' serial number; Jet's Excel driver reads a column of date-formatted cells as
                ' DateTime.
                Case CellType.Numeric : Return c.NumericCellValue
                Case CellType.String
                    Return If(c.StringCellValue = String.Empty, CObj(DBNull.Value), c.StringCellValue)
                Case CellType.Boolean : Return c.BooleanCellValue
                Case Else : Return DBNull.Value
            End Select
        End Function

        Friend Function Load() As SqliteConnection
            Dim conn As New SqliteConnection("Data Source=:memory:")
            conn.Open()
            If Not IO.File.Exists(m_File) Then Return conn
            Dim wb As IWorkbook
            Using fs As New IO.FileStream(m_File, IO.FileMode.Open, IO.FileAccess.Read)
                wb = WorkbookFactory.Create(fs)
            End Using
            For i As Integer = 0 To wb.NumberOfSheets - 1
                Dim sh As ISheet = wb.GetSheetAt(i)
                Dim head As IRow = sh.GetRow(0)
                Dim names As New List(Of String)
                Dim iWidth As Integer = 0
                For r As Integer = 0 To sh.LastRowNum
                    If sh.GetRow(r) IsNot Nothing Then iWidth = Math.Max(iWidth, sh.GetRow(r).LastCellNum)
                Next
                If m_Header AndAlso head IsNot Nothing Then iWidth = head.LastCellNum
                For j As Integer = 0 To iWidth - 1
                    Dim v As Object = If(m_Header AndAlso head IsNot Nothing, CellValue(head.GetCell(j)), DBNull.Value)
                    names.Add(If(IsDBNull(v), "F" & (j + 1), Convert.ToString(v, CultureInfo.InvariantCulture)))
                Next
                Dim rows As New List(Of Object())
                For r As Integer = If(m_Header, 1, 0) To sh.LastRowNum
                    Dim row As IRow = sh.GetRow(r)
                    Dim vals(names.Count - 1) As Object
                    Dim bAny As Boolean = False
                    For j As Integer = 0 To names.Count - 1
                        vals(j) = If(row Is Nothing, DBNull.Value, CellValue(row.GetCell(j)))
                        bAny = bAny OrElse Not IsDBNull(vals(j))
                    Next
                    If bAny Then rows.Add(vals)
                Next
                Dim defs As New List(Of String)
                For j As Integer = 0 To names.Count - 1
                    Dim jj As Integer = j
                    ' A column is Double only when every non-empty cell in every row is a number,
                    ' and otherwise its numbers and Booleans are turned into text below; Jet's
                    ' driver instead guesses the type from the first eight rows by default and
                    ' returns cells of the other type as null.
                    Dim bNumber As Boolean = rows.Exists(Function(v) Not IsDBNull(v(jj))) AndAlso rows.TrueForAll(Function(v) IsDBNull(v(jj)) OrElse TypeOf v(jj) Is Double)
                    defs.Add("[" & names(j) & "] " & If(bNumber, "DOUBLE", "TEXT COLLATE NOCASE"))
                    If Not bNumber Then rows.ForEach(Sub(v) If TypeOf v(jj) Is Double OrElse TypeOf v(jj) Is Boolean Then v(jj) = Convert.ToString(v(jj), CultureInfo.InvariantCulture))
                Next
                If defs.Count = 0 Then Continue For
                AddTable(conn, "[" & sh.SheetName & "$]", defs, rows)
            Next
            Return conn
        End Function

        ''' <summary>Writes every table into the sheet of its name, header row first, when anything changed.</summary>
        Friend Sub Save(ByVal conn As SqliteConnection)
            If Not Dirty Then Exit Sub
            Dim wb As IWorkbook
            If IO.File.Exists(m_File) Then
                Using fs As New IO.FileStream(m_File, IO.FileMode.Open, IO.FileAccess.Read)
                    wb = WorkbookFactory.Create(fs)
                End Using
            Else
                wb = New HSSFWorkbook()
            End If
            Dim tables As New List(Of String)
            Using cmd As New SqliteCommand("SELECT name FROM sqlite_master WHERE type='table' ORDER BY rowid", conn)
                Using r As SqliteDataReader = cmd.ExecuteReader()
                    While r.Read()
                        tables.Add(r.GetString(0))
                    End While
                End Using
            End Using
            For Each sTable As String In tables
                Dim sSheet As String = sTable.TrimEnd("$"c)
                Dim sh As ISheet = If(wb.GetSheet(sSheet), wb.CreateSheet(sSheet))
                Using cmd As New SqliteCommand("SELECT * FROM [" & sTable & "]", conn)
                    Using r As SqliteDataReader = cmd.ExecuteReader()
                        If m_Header Then
                            Dim head As IRow = If(sh.GetRow(0), sh.CreateRow(0))
                            For j As Integer = 0 To r.FieldCount - 1
                                Dim hc As ICell = If(head.GetCell(j), head.CreateCell(j))
                                hc.SetCellValue(r.GetName(j))
                            Next
                        End If
                        Dim iRow As Integer = If(m_Header, 1, 0)
                        While r.Read()
                            Dim row As IRow = If(sh.GetRow(iRow), sh.CreateRow(iRow))
                            For j As Integer = 0 To r.FieldCount - 1
                                Dim c As ICell = If(row.GetCell(j), row.CreateCell(j))
                                Dim v As Object = r.GetValue(j)
                                If IsDBNull(v) Then
                                    c.SetBlank()
                                ElseIf TypeOf v Is Double OrElse TypeOf v Is Long OrElse TypeOf v Is Integer OrElse TypeOf v Is Decimal OrElse TypeOf v Is Single Then
                                    c.SetCellValue(Convert.ToDouble(v, CultureInfo.InvariantCulture))
                                Else
                                    c.SetCellValue(Convert.ToString(v, CultureInfo.InvariantCulture))
                                End If
                            Next
                            iRow += 1
                        End While
                        For k As Integer = sh.LastRowNum To iRow Step -1
                            If sh.GetRow(k) IsNot Nothing Then sh.RemoveRow(sh.GetRow(k))
                        Next
                    End Using
                End Using
            Next
            Using fs As New IO.FileStream(m_File, IO.FileMode.Create, IO.FileAccess.Write)
                wb.Write(fs)
            End Using
        End Sub
    End Class

End Namespace
