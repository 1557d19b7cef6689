' Works on the schedule rows in myT.dsTenSoR that the form shows through myDV and DataGrid1. It
' looks up a field from the last matching row in a row array and keeps a version's Mivolin rows in
' step with the bandings its rows use. It exports the selected version's rows to a new .xls
' workbook through OleDb, and it has two COM routines that drive Excel or OpenOffice Calc
' directly. Most of the code sets a row's level in the Heads hierarchy (S, H, SH, RH, then empty
' for a normal rate) together with its CodeParent. The right mouse button first moves the grid's
' current row to the clicked row, the popup then captions the menu with that row's Coding, and
' each menu item acts on DataGrid1.CurrentRowIndex.
Imports TenSoR.GARRADEX
Imports TenSoR.GARRADEX.RENSARIA

Imports System.Windows.Forms
Imports System.IO

Partial Public Class frmSoR
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Scans pDRS from the end, so the last row whose Coding equals pCode supplies the value. For
    ''' codes 10, 20, 10 and pCode 10, index 2 is used. If no row matches, or reading sFieldName
    ''' throws (for example a missing column), the result stays String.Empty.
    ''' </summary>
    Private Function FindPreviousCalcMarkups(pCode As Long, sFieldName As String, pDRS() As DataRow) As Object
        Dim pPrevCalcMarkups As Object = String.Empty
        For P = pDRS.GetLength(0) - 1 To 0 Step -1
            If pDRS(P)("Coding") = pCode Then
                Try
                    If IsDBNull(pDRS(P)(sFieldName)) Then
                        pPrevCalcMarkups = DBNull.Value
                    Else
                        pPrevCalcMarkups = pDRS(P)(sFieldName)
                    End If
                Catch
                End Try
                Exit For
            End If
        Next
        ' String.Empty is returned as such for the other names, but for groupadd and markup it
        ' becomes DBNull. DBNull's ToString is empty, so a DBNull value also stays DBNull.
        Select Case sFieldName.ToLower
            Case "groupadd", "markup"
                If String.IsNullOrEmpty(pPrevCalcMarkups.ToString) Then pPrevCalcMarkups = DBNull.Value
            Case "markedupby", "calcmethod", "applyto"
        End Select
        Return pPrevCalcMarkups
    End Function
    ''' <summary>
    ''' Keeps the Mivolin rows of version pVers in step with the bandings used by that version's
    ''' rows. A missing banding gets a new row with PC 0, and a Mivolin row that no row uses is
    ''' deleted.
    ''' </summary>
    Friend Sub UpdateMivolinIndices(pVers As Integer, T As TenSoR)
        Try
            ' The version's schedule rows are found by an exact match on Notes, built from pVers.
            Dim pdrsSorTable As DataRow() = T.dsTenSoR.Tables("TheBigTable").Select("Notes='þ" & pVers & "'")
            Dim pdrsMivolinTable As DataRow() = T.dsTenSoR.Tables("Mivolin").Select("Vers=" & pVers)
            ' There is one used-flag per Mivolin row, in the same order as pdrsMivolinTable. With no
            ' Mivolin rows the array is empty.
            Dim AMivolinIndex(pdrsMivolinTable.GetLength(0) - 1) As Boolean
            Dim pindex As Integer
            Dim pdrSoR As DataRow
            Dim pMivolin As String
            Dim pFound As Boolean
            For pindex = 0 To AMivolinIndex.GetLength(0) - 1
                AMivolinIndex(pindex) = False
            Next
            For Each pdrSoR In pdrsSorTable
                If Not IsDBNull(pdrSoR("Mivolin")) Then
                    pMivolin = pdrSoR("Mivolin").ToString.Trim
                    If Not pMivolin = String.Empty Then
                        pFound = False
                        pindex = 0
                        For Each pdrMivolin As DataRow In pdrsMivolinTable
                            ' Bandings match on trimmed text and only the first match is flagged.
                            ' A second Mivolin row with the same Banding stays unflagged and is
                            ' deleted below.
                            If pdrMivolin("Banding").ToString.Trim = pMivolin Then
                                pFound = True
                                AMivolinIndex(pindex) = True
                                Exit For
                            End If
                            pindex += 1
                        Next
                        ' After the table is re-selected, a later schedule row with the same
                        ' banding finds this new row in the snapshot, so each missing banding is
                        ' added once.
                        If Not pFound Then
                            Dim pNewMivolinRow As DataRow = T.dsTenSoR.Tables("Mivolin").NewRow
                            pNewMivolinRow("Vers") = pVers
                            pNewMivolinRow("Banding") = pMivolin
                            pNewMivolinRow("PC") = 0
                            T.dsTenSoR.Tables("Mivolin").Rows.Add(pNewMivolinRow)
                            ' The snapshot is re-selected so that it includes the new row. The
                            ' row's position is then found with Array.IndexOf and flagged, so the
                            ' delete pass keeps it.
                            pdrsMivolinTable = T.dsTenSoR.Tables("Mivolin").Select("Vers=" & pVers)
                            ReDim Preserve AMivolinIndex(pdrsMivolinTable.GetLength(0) - 1)
                            pindex = Array.IndexOf(pdrsMivolinTable, pNewMivolinRow)
                            If pindex >= 0 Then AMivolinIndex(pindex) = True
                        End If
                    End If
                End If
            Next
            ' pdrsMivolinTable is a snapshot array, so its indices stay valid while rows are
            ' deleted from the table.
            For pindex = AMivolinIndex.GetLength(0) - 1 To 0 Step -1
                If Not AMivolinIndex(pindex) Then pdrsMivolinTable(pindex).Delete()
            Next
        Catch ex As Exception
            ' The error is logged and swallowed. Rows added or deleted before the failure stay
            ' changed.
            Logging.WriteLog(EventLogEntryType.Error, System.Reflection.MethodInfo.GetCurrentMethod(), ex.Message, False)
        End Try
    End Sub

    Private Sub mnusProduceSpreadsheet_Click(sender As Object, e As EventArgs) Handles mnusProduceSpreadsheet.Click
        Dim sVers As String = cboVersions.SelectedItem.trim
        Dim pres As DialogResult = MessageBox.Show("Do you want to produce the spreadsheet for the '" & sVers & "' ?" & ControlChars.CrLf & _
                                                   "If 'No', then you can select a different Version, and try again.", _
                                                   "TenSoR - Spreadsheet Production", MessageBoxButtons.YesNo)
        If pres <> Windows.Forms.DialogResult.Yes Then Exit Sub
        ' CreateXLS catches and reports its own errors, so the cursor is always restored here.
        Cursor = Cursors.WaitCursor
        CreateXLS()
        Cursor = Cursors.Default
    End Sub
    Private Sub CreateXLS()
        ' The base folder comes from the JobSS application setting, and a JobSS subfolder is
        ' appended.
        Dim sDir As String = M_AppSett.GetSetting(TenSoR.AppDirs.JobSS) & "\JobSS\"
        ' The name carries a minute-level timestamp. A second export within the same minute
        ' targets an existing file, so CREATE TABLE fails and the export is reported as failed.
        Dim sCopySS As String = "SoRon" & Now.ToString("yyyyMMddHHmm") & ".xls"
        Dim daSoR As OleDb.OleDbDataAdapter = Nothing
        Dim oleDBConn As OleDb.OleDbConnection = Nothing
        ' With the Excel OleDb provider, CREATE TABLE defines a worksheet with these column
        ' headers. The adapter below reads the same sheet back as [Schedule$].
        Dim strXcel97Create As String = "CREATE TABLE Schedule (Code NUMBER, Description TEXT, English TEXT, Unit TEXT, Rate NUMBER, Heads TEXT)"
        Dim dsSpreadsheet As DataSet = Nothing
        Dim i As Integer
        Dim drOriginal As DataRow
        Dim drSpreadsheet As DataRow
        Try
            If Not Directory.Exists(sDir) Then Directory.CreateDirectory(sDir)
            oleDBConn = New OleDb.OleDbConnection(myT.GiveMeAConnectionString(sDir & sCopySS, False))
            Dim oleDBCmdCreate97 As New OleDb.OleDbCommand(strXcel97Create, oleDBConn)

            If Not (oleDBConn.State = ConnectionState.Open) Then oleDBConn.Open()
            oleDBCmdCreate97.ExecuteNonQuery()


            daSoR = New OleDb.OleDbDataAdapter("select * from [Schedule$]", oleDBConn)

            Dim pdrsOriginal() As DataRow

            ' Only current rows of the selected version are exported. Deleted rows are excluded by
            ' DataViewRowState.CurrentRows.
            pdrsOriginal = myT.dsTenSoR.Tables("TheBigTable").Select("Notes LIKE '" & ConvertVersDescToNotes(cboVersions.SelectedItem.ToString) & "'", String.Empty, DataViewRowState.CurrentRows)


            ' The builder generates the INSERT from the schema of the select above. Square
            ' brackets quote the column names.
            Dim daSSBuilder As New OleDb.OleDbCommandBuilder(daSoR)
            daSSBuilder.QuotePrefix = "["
            daSSBuilder.QuoteSuffix = "]"
            daSoR.InsertCommand = daSSBuilder.GetInsertCommand()
            dsSpreadsheet = New DataSet
            ' Fill only supplies the sheet's column schema. Clear ensures that only the rows added
            ' below reach the adapter as Added rows, and Update inserts exactly those.
            daSoR.Fill(dsSpreadsheet)
            dsSpreadsheet.Tables(0).Clear()

            For i = 0 To pdrsOriginal.GetLength(0) - 1
                drOriginal = pdrsOriginal(i)
                drSpreadsheet = dsSpreadsheet.Tables(0).NewRow
                drSpreadsheet("Code") = drOriginal("Coding")
                drSpreadsheet("Description") = drOriginal("Description")
                drSpreadsheet("English") = drOriginal("English")
                ' A null Unit is written as "-". Rate is left empty for every row.
                drSpreadsheet("Unit") = IIf(IsDBNull(drOriginal("Unit")), "-", drOriginal("Unit"))
                drSpreadsheet("Rate") = DBNull.Value
                drSpreadsheet("Heads") = drOriginal("Heads")
                dsSpreadsheet.Tables(0).Rows.Add(drSpreadsheet)
            Next
            daSoR.Update(dsSpreadsheet)
        Catch ex As Exception
            If Debugger.IsAttached Then Debugger.Break()
            Logging.WriteLog(EventLogEntryType.Error, System.Reflection.MethodInfo.GetCurrentMethod(), ex.Message, False)
            MessageBox.Show("The spreadsheet could not be produced." & ControlChars.CrLf & ex.Message, "TenSoR - Spreadsheet Production", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        Finally
            ' Runs after a failure too, since Exit Sub in the Catch still passes through Finally,
            ' so the connection is always closed.
            dsSpreadsheet = Nothing
            daSoR = Nothing
            If Not oleDBConn Is Nothing Then oleDBConn.Close()
            oleDBConn = Nothing
        End Try
        ' This prompt shows only when the export succeeded, because errors above end the routine
        ' after reporting them.
        If MessageBox.Show("Would you like to open the folder where the spreadsheets have been created?", "TenSoR - Quick Open", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            ' The trailing backslash is trimmed and doubled backslashes are collapsed, and the
            ' path is quoted in case it has spaces. For example, "C:\Data\\JobSS\" becomes
            ' "C:\Data\JobSS".
            Shell("""explorer.exe"" """ & sDir.TrimEnd("\"c).Replace("\\", "\") & """", AppWinStyle.NormalFocus, False)
        End If
    End Sub
    ''' <summary>
    ''' Starts Excel through late-bound COM, adds a workbook, and writes three values into column B,
    ''' rows 2 to 4. Excel is left running and visible for the user.
    ''' </summary>
    Private Sub CreateSSUsingADOX()
        Dim oXcel, oBooks, oLibro, oHoja 'declaramos como de tipo object
        oXcel = CreateObject("Excel.Application") 'Creamos el objeto Excel (Lo iniciamos)
        oBooks = oXcel.Workbooks 'Creamos los libros de trabajo
        oLibro = oBooks.Add 'Agregamos un libro de trabajo
        oHoja = oLibro.Worksheets(1) 'Nos ubicamos en la hoja numero 1 del libro para colocar los datos
        oHoja.Activate() 'activamos la hoja
        oHoja.Application.Visible = True 'hacemos visible el libro
        oHoja.Cells(2, 2) = "Arithmetic" 'colocamos los datos
        oHoja.Cells(3, 2) = "244.62"
        oHoja.Cells(4, 2) = "1450.55"
    End Sub
    ''' <summary>
    ''' Drives Calc through the UNO ServiceManager ProgID using reflection. It creates a Desktop,
    ''' opens a blank spreadsheet, and writes 22 into cell A1.
    ''' </summary>
    Private Sub CreateSSUsingOpenOffice()

        '//Get a link to our OpenOffice instance
        Dim oSM As Type = Type.GetTypeFromProgID("com.sun.star.ServiceManager")
        Dim oObj As Object = Activator.CreateInstance(oSM)

        Dim args1() As Object = (New Object(0) {"com.sun.star.frame.Desktop"})
        ' These are the four arguments of loadComponentFromUrl: the new-Calc-document URL, the
        ' "_blank" target frame, search flags 0, and an empty property array (args3).
        Dim args2() As Object = New Object(3) {}
        Dim args3() As Object = New Object(-1) {}

        args2(0) = "private:factory/scalc"
        args2(1) = "_blank"
        args2(2) = 0
        args2(3) = args3

        Dim args4() As Object = New Object(-1) {}
        ' args5 is reused: first it holds the sheet index for getByIndex, then the value for
        ' setValue. args6 holds the column and row for getCellByPosition.
        Dim args5() As Object = (New Object(0) {})
        Dim args6() As Object = (New Object(1) {})


        '//Create our Desktop object from our OpenOffice instance
        Dim oDtp As Object = oSM.InvokeMember("createInstance", System.Reflection.BindingFlags.InvokeMethod, Nothing, oObj, args1)

        '//Open up a new document
        Dim oDoc As Object = oDtp.GetType.InvokeMember("loadComponentFromUrl", System.Reflection.BindingFlags.InvokeMethod, Nothing, oDtp, args2)

        '//Here we are assuming the document is a Spreadsheet
        If Not oDoc Is Nothing Then
            Try
                '//Get all our sheets
                Dim oSheets As Object = oDoc.GetType.InvokeMember("getSheets", System.Reflection.BindingFlags.InvokeMethod, Nothing, oDoc, args4)

                '//Get the first sheet
                args5(0) = 0
                Dim oSheet As Object = oSheets.GetType.InvokeMember("getByIndex", System.Reflection.BindingFlags.InvokeMethod, Nothing, oSheets, args5)

                '//Get a cell from the First column on the first row
                args6(0) = 0
                args6(1) = 0
                Dim oCell As Object = oSheet.GetType.InvokeMember("getCellByPosition", System.Reflection.BindingFlags.InvokeMethod, Nothing, oSheet, args6)

                '//Place the value 22 in Cell A1
                args5(0) = 22
                oCell.GetType.InvokeMember("setValue", System.Reflection.BindingFlags.InvokeMethod, Nothing, oCell, args5)
            Finally
                '//Close our OpenOffice instance
                oDoc = Nothing
                ' Sits in Finally, so the desktop is terminated even when a sheet or cell call
                ' throws.
                oDtp.TERMINATE()
                oDtp = Nothing
                oObj = Nothing
            End Try
        End If

    End Sub

    ''' <summary>
    ''' A Series is the top level, so it has no parent and CodeParent is set to 0.
    ''' </summary>
    Private Sub SetSeries()
        ' The grid's current row index is used directly as an index into myDV. The edited row is
        ' the one at that position in the view.
        Dim dv As DataRowView = CType(myDV.Item(DataGrid1.CurrentRowIndex), DataRowView)
        dv.BeginEdit()
        dv("Heads") = "S"
        dv("CodeParent") = 0
        dv.EndEdit()
        DataGrid1.Refresh()
    End Sub
    Private Sub SetHeading()
        Dim dv As DataRowView = CType(myDV.Item(DataGrid1.CurrentRowIndex), DataRowView)
        dv.BeginEdit()
        dv("Heads") = "H"
        ' GetParentCode gets a filter fragment ending in AND, plus the row's Notes. For Coding
        ' 1200 the fragment is "Coding < 1200 AND Heads='S' AND", which limits the candidates to
        ' Series rows with a lower Coding.
        dv("CodeParent") = GetParentCode("Coding < " & dv("Coding") & " AND Heads='S' AND", dv("Notes"))
        dv.EndEdit()
        dv = Nothing
        DataGrid1.Refresh()
    End Sub
    Private Sub SetSubHeading()
        Dim dv As DataRowView = CType(myDV.Item(DataGrid1.CurrentRowIndex), DataRowView)
        dv.BeginEdit()
        dv("Heads") = "SH"
        dv("CodeParent") = GetParentCode("Coding < " & dv("Coding") & " AND Heads='H' AND", dv("Notes"))
        dv.EndEdit()
        dv = Nothing
        DataGrid1.Refresh()
    End Sub
    Private Sub SetRateHeading()
        Dim dv As DataRowView = CType(myDV.Item(DataGrid1.CurrentRowIndex), DataRowView)
        dv.BeginEdit()
        dv("Heads") = "RH"
        ' A rate heading can sit under either a SubHeading or a Heading, so both levels are
        ' allowed as its parent.
        dv("CodeParent") = GetParentCode("Coding < " & dv("Coding") & " AND (Heads='SH' OR Heads='H') AND", dv("Notes"))
        dv.EndEdit()
        dv = Nothing
        DataGrid1.Refresh()
    End Sub
    Private Sub SetNormal()
        Dim dv As DataRowView = CType(myDV.Item(DataGrid1.CurrentRowIndex), DataRowView)
        dv.BeginEdit()
        dv("Heads") = String.Empty
        ' A normal row accepts any earlier row that has a non-empty Heads value as its parent.
        dv("CodeParent") = GetParentCode("Coding < " & dv("Coding") & " AND Heads>'' AND", dv("Notes"))
        dv.EndEdit()
        dv = Nothing
        DataGrid1.Refresh()
    End Sub


    Private Sub mnuDemote_Click(sender As Object, e As EventArgs) Handles mnuDemote.Click
        ' A null Heads value is left unchanged. An empty Heads value, a normal row, matches no
        ' case below, so the lowest level cannot be demoted.
        If IsDBNull(myDV.Item(DataGrid1.CurrentRowIndex).Item("Heads")) Then Exit Sub
        Select Case myDV.Item(DataGrid1.CurrentRowIndex).Item("Heads").ToString
            Case "S" 'Series -> Heading
                SetHeading()
            Case "H" 'Heading -> SubHeading
                SetSubHeading()
            Case "SH" 'SubHeading -> RateHeading
                SetRateHeading()
            Case "RH" 'RateHeading -> Normal
                SetNormal()
        End Select
    End Sub

    Private Sub mnuPromote_Click(sender As Object, e As EventArgs) Handles mnuPromote.Click
        ' A null Heads value is treated like an empty one and becomes a RateHeading. "S" matches
        ' no case, so a Series stays at the top level.
        If IsDBNull(myDV.Item(DataGrid1.CurrentRowIndex).Item("Heads")) Then
            SetRateHeading()
            Exit Sub
        End If
        Select Case myDV.Item(DataGrid1.CurrentRowIndex).Item("Heads").ToString
            Case "H" 'Heading -> Series
                SetSeries()
            Case "SH" 'SubHeading -> Heading
                SetHeading()
            Case "RH" 'Rate Heading -> SubHeading
                SetSubHeading()
            Case String.Empty 'No Heads Value -> RateHeading
                SetRateHeading()

        End Select

    End Sub

    Private Sub mnuMakeMeASeries_Click(sender As Object, e As EventArgs) Handles mnuMakeMeASeries.Click
        SetSeries()
    End Sub

    Private Sub mnuMakeMeAHeading_Click(sender As Object, e As EventArgs) Handles mnuMakeMeAHeading.Click
        SetHeading()
    End Sub

    Private Sub mnuMakeMeASubHeading_Click(sender As Object, e As EventArgs) Handles mnuMakeMeASubHeading.Click
        SetSubHeading()
    End Sub

    Private Sub mnuMakeMeARateHeading_Click(sender As Object, e As EventArgs) Handles mnuMakeMeARateHeading.Click
        SetRateHeading()
    End Sub

    Private Sub mnuMakeMeANormalRate_Click(sender As Object, e As EventArgs) Handles mnuMakeMeANormalRate.Click
        SetNormal()
    End Sub


    Private Sub DataGrid1_Click(sender As Object, e As EventArgs) Handles DataGrid1.Click
        ' A right-click on a cell or row header makes that row current before the context menu
        ' appears, so the menu actions edit the clicked row. Clicks elsewhere leave the current
        ' row alone.
        If Control.MouseButtons = MouseButtons.Right Then
            Dim C As Point = DataGrid1.PointToClient(Control.MousePosition)
            Dim dghti As DataGrid.HitTestInfo = DataGrid1.HitTest(C.X, C.Y)
            Console.WriteLine("HitTest:" & dghti.ToString)
            Select Case dghti.Type
                Case System.Windows.Forms.DataGrid.HitTestType.Cell, System.Windows.Forms.DataGrid.HitTestType.RowHeader
                    DataGrid1.Select(dghti.Row)
                    DataGrid1.CurrentRowIndex = dghti.Row
            End Select
        End If

    End Sub


    Private Sub cmuHeads_Popup(sender As Object, e As EventArgs) Handles cmuHeads.Popup
        ' A CurrentRowIndex of -1 means no row is current, so generic captions are used.
        If (DataGrid1.CurrentRowIndex > -1) Then
            Dim drv As DataRowView = CType(myDV.Item(DataGrid1.CurrentRowIndex), DataRowView)
            MenuItem2.Text = "Make " & drv("Coding").ToString & " a ..."
            mnuPromote.Text = "Promote " & drv("Coding").ToString & " a level"
            mnuDemote.Text = "Demote " & drv("Coding").ToString & " a level"
            drv = Nothing
            ' The previous row's Coding can be named only when a row exists above the current one,
            ' that is, when the index is greater than 0.
            If DataGrid1.CurrentRowIndex > 0 Then
                mnuCopyCalcMarkupFromPrevRow.Text = "Copy Calculation/Markup from previous Row(" & myDV(DataGrid1.CurrentRowIndex - 1)("Coding").ToString & ")"
            Else
                mnuCopyCalcMarkupFromPrevRow.Text = "CANNOT Copy Calculation/Markup from previous Row"
            End If

        Else
            MenuItem2.Text = "Make me a ..."
            mnuPromote.Text = "Promote a level"
            mnuDemote.Text = "Demote a level"
            mnuCopyCalcMarkupFromPrevRow.Text = "Copy Calculation/Markup from previous Row"
        End If
    End Sub

End Class
