' Lets the user pick a tender version and a contractor priced in that version, then writes that
' contractor's rates for the version's items to an Excel sheet. SetVersions fills the version list
' on load, choosing a version enables the contractor list that SetContractors fills, and choosing
' a contractor enables export. The export builds a scratch Jet database, fills an Export table in
' Coding order with blank spacer rows, copies it to a worksheet with SELECT INTO, then deletes the
' database. All data comes from the dataset of the TenSoR object taken from frmMain on load.
Option Explicit On
Imports TenSoR
Imports System.Data.OleDb
Namespace Global.ZaldeTec
Public Class frmMivolinExport

    ''' <summary>
    ''' Assigned in the Load handler; every other method reads the dataset through it, so nothing
    ''' here works before Load has run.
    ''' </summary>
    Private myT As Global.TenSoR.TenSoR

    ''' <summary>
    ''' Collects each distinct version number above 6 from the Notes column of TheBigTable, where
    ''' Notes holds the number behind a þ marker, so "þ12" gives 12. Keying a SortedList by the
    ''' integer both drops duplicates and orders the dropdown numerically, putting 9 before 12.
    ''' </summary>
    Private Sub SetVersions()
        Dim dr As DataRow

        Dim iarea As Integer
        Dim p As System.Collections.SortedList = New SortedList()
        Dim de As DictionaryEntry

        Me.cboVersions.Items.Clear()

        For Each dr In myT.dsTenSoR.Tables("TheBigTable").Rows
            ' Values of a deleted row cannot be read, so such rows are skipped before Notes is
            ' touched.
            If dr.RowState <> DataRowState.Deleted And dr.RowState <> DataRowState.Detached Then
                ' A Notes value that is not a whole number once þ is removed makes Convert.ToInt32
                ' throw out of this method.
                iarea = Convert.ToInt32(CStr(dr("Notes")).Replace("þ", String.Empty))

                'add the area to the company list if we haven't got it already.
                If iarea > 6 Then
                    If Not p.ContainsKey(iarea) Then
                        p.Add(iarea, myT.GetVersionText(dr("Notes")))
                    End If
                End If
            End If
        Next dr

        'Pack the Dropdown with sorted data
        For Each de In p
            cboVersions.Items.Add(de.Value)
        Next
    End Sub

    ''' <summary>
    ''' The version list is filled while both later controls are still disabled; the selection
    ''' handlers below enable them step by step.
    ''' </summary>
    Private Sub frmMivolin_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        myT = frmMain.t
        SetVersions()
        cboContractors.Enabled = False
        btnExport.Enabled = False
    End Sub
    Private Sub cboVersions_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboVersions.SelectedIndexChanged
        ' Choosing a version always rebuilds the contractor list for it.
        cboContractors.Enabled = (cboVersions.SelectedIndex > -1)
        SetContractors()
    End Sub
    ''' <summary>
    ''' Lists, in Contractors-table order, each contractor with at least one Rates row for the
    ''' chosen version. Each item is a myComboObject carrying ContID and ContName, which
    ''' btnExport_Click reads back; frmMain.t is the same object as myT after Load.
    ''' </summary>
    Private Sub SetContractors()
        Dim VersionNumber As Integer = CInt(myT.GetVersionNumber(cboVersions.SelectedItem))
        Dim dr As DataRow
        Dim mco As myComboObject
        cboContractors.Items.Clear()
        For Each dr In myT.dsTenSoR.Tables("Contractors").Rows
            ' The filter is built by concatenation, so version 12 and contractor 5 give
            ' "Version=12 AND ContID=5".
            If frmMain.t.dsTenSoR.Tables("Rates").Select("Version=" & VersionNumber & " AND ContID=" & dr("ContID")).Length > 0 Then
                mco = New myComboObject(CInt(dr("ContID")), CStr(dr("ContName")))
                cboContractors.Items.Add(mco)
            End If
        Next dr

    End Sub
    Private Sub cboContractors_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboContractors.SelectedIndexChanged
        btnExport.Enabled = (cboContractors.SelectedIndex > -1)
    End Sub
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Errors are written to the console rather than shown to the user; the scratch database is
    ''' deleted and the open prompt offered whether or not the export worked.
    ''' </summary>
    Private Sub btnExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExport.Click
        Dim myAppSettings As New AppSettings(AppSettings.Config.PrivateFile)
        Dim cat As ADOX.Catalog

        Dim cn As System.Data.OleDb.OleDbConnection = Nothing
        Dim cmd As System.Data.OleDb.OleDbCommand = Nothing
        Dim cont As Integer
        Dim vers As Integer

        Dim mco As myComboObject = CType(cboContractors.SelectedItem, myComboObject)
        Dim excelexportfile As String = String.Empty
        Dim sheetname As String = String.Empty
        Dim drTBT As DataRow
        Dim drArray() As DataRow
        Dim param As OleDbParameter
        Dim paramCoding As OleDbParameter
        Dim paramDescription As OleDbParameter
        Dim paramUnit As OleDbParameter
        Dim paramRate As OleDbParameter
        Dim paramFlag As OleDbParameter
        Dim iRow As Integer = 0
        Dim blnCreate As Boolean
        Dim dbfile As String
        ' The scratch database lives in the job folder and is deleted again at the end of this
        ' method.
        dbfile = myAppSettings.GetSetting(TenSoRPrefs.JobPath) & "\CTExport.mdb"
        Try

            Me.Cursor = Cursors.WaitCursor

            cont = mco.ContID
            vers = CInt(myT.GetVersionNumber(cboVersions.SelectedItem))

            ' For contractor "Smith Ltd" and version 12 this gives a name ending "Tender for Smith
            ' Ltd Version 12.xls".
            excelexportfile = myAppSettings.GetSetting(TenSoRPrefs.JobPath) & "Tender for " & mco.ContName & " Version " & vers & ".xls"

            'sheet names in Excel also cannot have ' characters in either
            'Shorten the Contractor Name for sheet name
            sheetname = mco.ContName.ToString.Replace("'", "").Replace(" ", "_").Replace("[", "").Replace("]", "")
            ' Apostrophes and brackets would break the bracketed sheet name in the SELECT INTO
            ' below; for example "O'Brien [North] Ltd" becomes "OBrien_North_Ltd", then is cut to
            ' 30 characters.
            If sheetname.Length > 30 Then sheetname = sheetname.Substring(0, 30)

            'delete MDB and spreadsheet (if required) before we start any actual work!
            Try
                ' Leftovers from a previous run are removed; a failure to remove the database is
                ' only logged and the export carries on.
                If System.IO.File.Exists(dbfile) Then
                    System.IO.File.Delete(dbfile)
                End If
                Console.WriteLine("Export MDB deleted")
            Catch ex As Exception
                Console.WriteLine("0a.Error(" & ex.Message & ") ")
                If ex.InnerException IsNot Nothing Then
                    Console.WriteLine("InnerException (" & ex.InnerException.Message & ")")
                End If
            End Try
            Try
                If System.IO.File.Exists(excelexportfile) Then
                    System.IO.File.Delete(excelexportfile)
                End If
                Console.WriteLine("Spreadsheet deleted")
            Catch ex As Exception
                Console.WriteLine("0b.Error(" & ex.Message & ") ")
                If ex.InnerException IsNot Nothing Then
                    Console.WriteLine("InnerException (" & ex.InnerException.Message & ")")
                End If
                ' The old spreadsheet would be offered as this export's result, so the export stops.
                Me.Cursor = Cursors.Default
                Return
            End Try

            ' The version's rates must be in the dataset before the Rates lookups in the loop
            ' below.
            myT.LoadRatesVersionIfWeNeedTo(vers)

            cat = New ADOX.Catalog

            blnCreate = False
            Try
                ' Create the database and get the catalog object for it  
                cat.Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & dbfile & ";Jet OLEDB:Engine Type=4")
                ' A newly made database has no Export table yet, which this flag records for the
                ' CREATE TABLE step.
                blnCreate = True
                Console.WriteLine("Database Created Successfully:" & dbfile)
            Catch ex As Exception
                ' A database that still exists is reused, and its Export table is emptied instead
                ' of created; any other failure ends the export.
                If ex.Message.StartsWith("Database already exists") Then
                    blnCreate = False
                Else
                    Console.WriteLine("Didnt manage to create:" & dbfile)
                    Return
                End If
            Finally
                ' The ADOX connection, when Create made one, is closed so the file is released
                ' before the OleDb connection opens it.
                If cat.ActiveConnection IsNot Nothing Then CType(cat.ActiveConnection, ADODB.Connection).Close()
                cat.ActiveConnection = Nothing

                cat = Nothing
                Console.WriteLine("cat disposed")
            End Try
            ' Engine Type=4 matches the format the catalog created.
            cn = New OleDbConnection("Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:Database Locking Mode=0;Jet OLEDB:Database Password=;Data Source=""" & dbfile & """;Password=;Jet OLEDB:Engine Type=4;Jet OLEDB:Global Bulk Transactions=1;Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:System database=;Jet OLEDB:SFP=False;Extended Properties=;Jet OLEDB:New Database Password=;Jet OLEDB:Create System Database=False;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Compact Without Replica Repair=False;User ID=Admin;Jet OLEDB:Encrypt Database=False")
            If cn.State <> ConnectionState.Open Then cn.Open()
            If blnCreate Then
                cmd = New OleDbCommand("CREATE TABLE Export (Idx DOUBLE PRIMARY KEY , Code DOUBLE , Description TEXT (255) ,Unit TEXT (10) , Rate DOUBLE, Flagged TEXT (10))", cn)
                cmd.ExecuteNonQuery()
            Else
                cmd = New OleDbCommand("DELETE * FROM Export", cn)
                cmd.ExecuteNonQuery()
            End If

            ' OleDb binds ? placeholders by position, so the parameters must be added in the
            ' column order shown; their names are only labels.
            cmd = New OleDbCommand("INSERT INTO Export (Idx , Code , Description ,Unit , Rate ,Flagged ) VALUES (?,?,?,?,?,?)", cn)

            param = New OleDbParameter("parIdx", OleDb.OleDbType.Double)
            ' Every insert reassigns this value from iRow, which is already 1 here, so the first
            ' Idx written is 1.
            param.Value = iRow
            iRow += 1
            cmd.Parameters.Add(param)

            paramCoding = New OleDbParameter("parCoding", OleDb.OleDbType.Double)
            paramCoding.Value = DBNull.Value
            cmd.Parameters.Add(paramCoding)

            paramDescription = New OleDbParameter("parDescription", OleDb.OleDbType.VarChar)
            paramDescription.Value = DBNull.Value
            cmd.Parameters.Add(paramDescription)

            paramUnit = New OleDbParameter("parUnit", OleDb.OleDbType.VarChar)
            paramUnit.Value = DBNull.Value
            cmd.Parameters.Add(paramUnit)

            paramRate = New OleDbParameter("parRate", OleDb.OleDbType.Double)
            paramRate.Value = DBNull.Value
            cmd.Parameters.Add(paramRate)

            paramFlag = New OleDbParameter("parFlag", OleDb.OleDbType.VarChar)
            paramFlag.Value = DBNull.Value
            cmd.Parameters.Add(paramFlag)

            ' Only rows whose Notes is exactly þ followed by the version belong to it; sorting by
            ' Coding sets the order of the Idx values and so of the sheet.
            For Each drTBT In myT.dsTenSoR.Tables("TheBigTable").Select("Notes='þ" & vers & "'", "Coding ASC")

                'put the code in here to extract all the data
                Select Case drTBT("Heads").ToString
                    ' A row marked "S" gets two blank rows before it and "H" gets one. Tracing an
                    ' "S" row then an "H" row: blanks take Idx 1 and 2, the S row 3, a blank 4,
                    ' the H row 5.
                    Case "S"
                        param.Value = iRow
                        iRow += 1
                        paramCoding.Value = DBNull.Value
                        paramDescription.Value = DBNull.Value
                        paramUnit.Value = DBNull.Value
                        paramRate.Value = DBNull.Value
                        paramFlag.Value = DBNull.Value
                        cmd.ExecuteNonQuery()
                        param.Value = iRow
                        iRow += 1
                        cmd.ExecuteNonQuery()
                    Case "H"
                        param.Value = iRow
                        iRow += 1
                        paramCoding.Value = DBNull.Value
                        paramDescription.Value = DBNull.Value
                        paramUnit.Value = DBNull.Value
                        paramRate.Value = DBNull.Value
                        paramFlag.Value = DBNull.Value
                        cmd.ExecuteNonQuery()

                        'case "T" : do nowt
                End Select
                ' Every row gets its own data row whatever its Heads value.
                param.Value = iRow
                iRow += 1
                paramCoding.Value = drTBT("Coding")

                paramDescription.Value = drTBT("Description")
                paramUnit.Value = drTBT("Unit")

                'get the rate for this row
                drArray = myT.dsTenSoR.Tables("Rates").Select("ContID=" & cont & " AND Version=" & vers & " AND Coding=" & drTBT("Coding"))
                If drArray.Length = 0 Then
                    paramRate.Value = DBNull.Value
                    paramFlag.Value = DBNull.Value
                Else
                    ' The stored rate is encrypted text, so it is decrypted before conversion to
                    ' Decimal.
                    Dim toto As Decimal = CDec(myT.Decrypt(CStr(drArray(0)("Rate"))))
                    Select Case toto
                        ' Marker values go to the sheet as flag text with an empty rate instead of
                        ' as numbers.
                        Case -214747.77D, -1
                            paramRate.Value = DBNull.Value
                            paramFlag.Value = "xxxxx"

                        Case -214747.99D, -999
                            paramRate.Value = DBNull.Value
                            paramFlag.Value = "NULL"

                        Case Else
                            paramRate.Value = toto
                            paramFlag.Value = DBNull.Value

                    End Select
                End If

                cmd.ExecuteNonQuery()

            Next drTBT

            ' SELECT INTO through the Excel 8.0 driver creates the workbook and a sheet named
            ' sheetname; ORDER BY Idx keeps spacer rows in place, and Idx itself is not copied.
            cmd = New OleDbCommand("SELECT Code , Description ,Unit , Rate ,Flagged  INTO [Excel 8.0;Database=" & excelexportfile & "].[" & sheetname & "] FROM [Export] ORDER BY Idx ASC", cn)
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            ' The failing command's text is logged to show which step broke.
            Console.Write("1.Error(" & ex.Message & "): ")
            If cmd IsNot Nothing Then Console.WriteLine(cmd.CommandText) Else Console.WriteLine()
            If ex.InnerException IsNot Nothing Then
                Console.WriteLine("InnerException (" & ex.InnerException.Message & ")")
            End If
        End Try
        ' The connection must be closed before the database file can be deleted below.
        If cn IsNot Nothing Then
            cn.Close()
        End If
        If cn IsNot Nothing Then
            cn.Dispose()
        End If

        If cmd IsNot Nothing Then
            cmd.Dispose()
        End If
        cmd = Nothing
        paramCoding = Nothing
        paramDescription = Nothing
        paramUnit = Nothing
        paramRate = Nothing
        paramFlag = Nothing
        cn = Nothing
        Try
            ' Runs even after a failed export, so no scratch database is left in the job folder.
            System.IO.File.Delete(dbfile)
        Catch ex As Exception
            Console.WriteLine("2.Error(" & ex.Message & ") ")
            If ex.InnerException IsNot Nothing Then
                Console.WriteLine("InnerException (" & ex.InnerException.Message & ")")
            End If
        End Try
        ' The earlier deletion means a spreadsheet found here was written by this run.
        If System.IO.File.Exists(excelexportfile) Then
            If MessageBox.Show("Would you like to open the spreadsheet file?", "ZaldeTec - Open File?", MessageBoxButtons.YesNo) = DialogResult.Yes Then
                ' Mono's shell cannot open documents itself; the desktop's opener does.
                If Environment.OSVersion.Platform = PlatformID.Unix Then Process.Start("xdg-open", """" & excelexportfile & """") Else System.Diagnostics.Process.Start(excelexportfile)
            End If
        End If
        ' Restored on every path that reaches the end of the method.
        Me.Cursor = Cursors.Default
    End Sub
End Class
End Namespace
