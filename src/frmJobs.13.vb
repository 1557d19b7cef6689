' Builds and previews a tender-by-rate print report for one contractor, identified by the numeric
' text of report.ContID. It first checks the job-specific rates and stops with a message if any of
' them lack pricing for that contractor. It then reads fonts and colours for each report element
' from saved preferences. Next it flattens the job sheet into a temporary DataTable with site,
' subsite, code, quantity, rate and value columns, plus markup calculation columns for newer job
' versions. Rows are created in one pass and filled in a second, so markup amounts computed for
' one sheet item can be added to other items' rows that already exist. The finished table and its
' column layout are attached to the report, which is shown in a maximised print preview while a
' shared progress bar is stepped and finally reset.
Imports System.Drawing.Printing
Imports System.Xml.XPath
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization.Formatters.Binary
Imports TenSoRBitFields

Partial Public Class frmJobs
    Inherits System.Windows.Forms.Form

#Region "Declarations"
#End Region

#Region "Reports"
    ''' <summary>
    ''' mPB.Value is incremented directly: fourteen times during setup and once per job sheet row.
    ''' Its Maximum must cover that total, because a ProgressBar rejects values above Maximum, and
    ''' the resulting exception ends the table build early.
    ''' </summary>
    Friend Sub DoTenderByRateReport(ByVal report As TenSoRTenderByRateReport, ByVal mPB As System.Windows.Forms.ProgressBar)
        ' Points the computed ThisRate column at this contractor's column, so contractor 7 turns
        ' it into an expression over "Col7". Any later read of ThisRate then reflects this
        ' contractor.
        myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns("ThisRate").Expression = "Col" & report.ContID.Text

        ' Picks the job sheet rows whose largest Heads value among their RateDescs children is
        ' 'RG'. These are the job-specific rates whose pricing is checked below.
        Dim arJSRrows() As DataRow = myTenSorJobs.dsTenSoR.Tables("JobSheet").Select("Max(Child(RateDescs).Heads) = 'RG' ", String.Empty, DataViewRowState.CurrentRows)
        Dim JSRrows As System.Collections.Generic.List(Of DataRow) = Nothing
        Dim JobValue As Decimal = Decimal.Zero
        Dim JobRange As MaxMin
        Dim drJSRrow As DataRow
        Dim strColName As String
        Dim dictRateAndMarkup As System.Collections.Generic.Dictionary(Of Decimal, Decimal)
        Try
            ' With no such rows there is nothing to check, and the array is cleared.
            If arJSRrows.GetLength(0) > 0 Then
                ' AnyJSRsHere returns text naming the rates that are unpriced for this contractor.
                ' A non-empty result stops the method before any report element is built.
                Dim sMissingJSRs As String = AnyJSRsHere(arJSRrows, CInt(Val(report.ContID.Text)))
                If sMissingJSRs.Length > 0 Then
                    MessageBox.Show("TenSoR is unable to produce the report. There are Job-Specific Rates which need Pricing up for this contractor.These are (" & sMissingJSRs & ")", "TenSoR -Cannot Show Report", MessageBoxButtons.OK)
                    Exit Sub
                End If
            Else
                arJSRrows = Nothing
            End If

            mPB.Value += 1
            ' The trimmed per-contractor column name, read for ThismRate on job version 15 and
            ' later.
            strColName = "Col" & report.ContID.Text.Trim

            mPB.Value += 1

            mPB.Value += 1

            Dim fS As Single
            Dim fSt As FontStyle
            Dim cF As Color
            Dim cB As Color

            ' Background colours pass this flag as the third argument to SetFromSetting, while
            ' foreground colours always pass False. The flag is true only when the stored setting
            ' is the exact text "True".
            Dim bSaveColours As Boolean = (M_AppSett.GetSetting(TenSoR.TenSoRBitFields.RptSaveLastChoices) = "True")

            ' Every report element follows the same steps: font name, size, style, foreground and
            ' background are each read through SetFromSetting with a default, then wrapped in a
            ' TBRrptObj. The header font name read here is also used for the job description
            ' below.
            Dim sF As String = SetFromSetting(TenSoRPrefs.RptHeaderFontName, "Arial")
            fS = SetFromSetting(TenSoRPrefs.RptHeaderFontSize, 24)
            fSt = SetFromSetting(TenSoRPrefs.RptHeaderFontStyle, FontStyle.Bold)
            cF = SetFromSetting(TenSoRPrefs.RptHeaderColour, System.Drawing.Color.Black, False)
            cB = SetFromSetting(TenSoRPrefs.RptHeaderColourB, System.Drawing.Color.White, bSaveColours)
            ' Job name and description both come from the first JobDetails row, so that table must
            ' hold at least one row.
            report.JobName = New TensPrintDoc.TBRrptObj(myTenSorJobs.dsTenSoR.Tables("JobDetails").Rows(0).Item("RoadNames"), True, New Font(sF, fS, fSt, GraphicsUnit.Point), New SolidBrush(cF), New SolidBrush(cB), TensPrintDoc.TenSoRAlign.Centre, True)
            mPB.Value += 1

            ' The description uses the header size scaled to three quarters, so the default 24
            ' point gives 18 point.
            fS = SetFromSetting(TenSoRPrefs.RptHeaderFontSize, 24) * 0.75
            fSt = SetFromSetting(TenSoRPrefs.RptHeaderFontStyle, FontStyle.Bold)
            cF = SetFromSetting(TenSoRPrefs.RptHeaderColour, System.Drawing.Color.Black, False)
            cB = SetFromSetting(TenSoRPrefs.RptHeaderColourB, System.Drawing.Color.White, bSaveColours)
            report.JobDescr = New TensPrintDoc.TBRrptObj(myTenSorJobs.dsTenSoR.Tables("JobDetails").Rows(0).Item("Description"), True, New Font(sF, fS, fSt, GraphicsUnit.Point), New SolidBrush(cF), New SolidBrush(cB), TensPrintDoc.TenSoRAlign.Centre, True)
            mPB.Value += 1

            sF = SetFromSetting(TenSoRPrefs.RptFooterFontName, "Arial")
            fS = SetFromSetting(TenSoRPrefs.RptFooterFontSize, 11)
            fSt = SetFromSetting(TenSoRPrefs.RptFooterFontStyle, FontStyle.Bold Or FontStyle.Italic)
            cF = SetFromSetting(TenSoRPrefs.RptFooterColour, System.Drawing.Color.Black, False)
            cB = SetFromSetting(TenSoRPrefs.RptFooterColourB, System.Drawing.Color.White, bSaveColours)
            ' ContID already exists on the report, so its appearance is updated in place rather
            ' than replaced. This keeps the Text that identifies the contractor throughout this
            ' method.
            report.ContID.Alignment = TensPrintDoc.TenSoRAlign.Centre
            report.ContID.BBrush = New SolidBrush(cB)
            report.ContID.FBrush = New SolidBrush(cF)
            report.ContID.Font = New Font(sF, fS, fSt, GraphicsUnit.Point)
            report.ContID.Visible = True
            report.ContID.WordWrap = True
            mPB.Value += 1

            sF = SetFromSetting(TenSoRPrefs.RptWatermarkFontName, "Arial")
            fS = SetFromSetting(TenSoRPrefs.RptWatermarkFontSize, 70)
            fSt = SetFromSetting(TenSoRPrefs.RptWatermarkFontStyle, FontStyle.Bold)
            cF = SetFromSetting(TenSoRPrefs.RptWatermarkColour, System.Drawing.Color.LightGray, False)
            cB = SetFromSetting(TenSoRPrefs.RptWatermarkColourB, System.Drawing.Color.White, bSaveColours)
            ' The watermark has fixed text and is created with False as its second argument,
            ' unlike the other elements.
            report.Watermark = New TensPrintDoc.TBRrptObj("DRAFT", False, New Font(sF, fS, fSt, GraphicsUnit.Point), New SolidBrush(cF), New SolidBrush(cB), TensPrintDoc.TenSoRAlign.Centre, True)
            mPB.Value += 1

            sF = SetFromSetting(TenSoRPrefs.RptRateFontName, "Arial")
            fS = SetFromSetting(TenSoRPrefs.RptRateFontSize, 10)
            fSt = SetFromSetting(TenSoRPrefs.RptRateFontStyle, FontStyle.Regular)
            cF = SetFromSetting(TenSoRPrefs.RptRateColour, System.Drawing.Color.Blue, False)
            cB = SetFromSetting(TenSoRPrefs.RptRateColourB, System.Drawing.Color.White, bSaveColours)
            report.DTPrint = New TensPrintDoc.TBRrptObj("DataTable", True, New Font(sF, fS, fSt, GraphicsUnit.Point), New SolidBrush(cF), New SolidBrush(cB), TensPrintDoc.TenSoRAlign.Left, True)
            mPB.Value += 1
            ' Do it for each heading and its items

            sF = SetFromSetting(TenSoRPrefs.RptSeriesFontName, "Arial")
            fS = SetFromSetting(TenSoRPrefs.RptSeriesFontSize, 10)
            fSt = SetFromSetting(TenSoRPrefs.RptSeriesFontStyle, FontStyle.Regular)
            cF = SetFromSetting(TenSoRPrefs.RptSeriesColour, System.Drawing.Color.Blue, False)
            ' From here on, background colours default to Transparent and pass through
            ' ProcessTransparent before becoming brushes.
            cB = ProcessTransparent(SetFromSetting(TenSoRPrefs.RptSeriesColourB, System.Drawing.Color.Transparent, bSaveColours))
            report.colS = New TensPrintDoc.TBRrptObj("Series", True, New Font(sF, fS, fSt, GraphicsUnit.Point), New SolidBrush(cF), New SolidBrush(cB), TensPrintDoc.TenSoRAlign.Left, True)
            mPB.Value += 1

            sF = SetFromSetting(TenSoRPrefs.RptHeadingFontName, "Arial")
            fS = SetFromSetting(TenSoRPrefs.RptHeadingFontSize, 10)
            fSt = SetFromSetting(TenSoRPrefs.RptHeadingFontStyle, FontStyle.Regular)
            cF = SetFromSetting(TenSoRPrefs.RptHeadingColour, System.Drawing.Color.Blue, False)
            cB = ProcessTransparent(SetFromSetting(TenSoRPrefs.RptHeadingColourB, System.Drawing.Color.Transparent, bSaveColours))
            report.colH = New TensPrintDoc.TBRrptObj("Heading", True, New Font(sF, fS, fSt, GraphicsUnit.Point), New SolidBrush(cF), New SolidBrush(cB), TensPrintDoc.TenSoRAlign.Left, True)
            mPB.Value += 1

            sF = SetFromSetting(TenSoRPrefs.RptSHeadingFontName, "Arial")
            fS = SetFromSetting(TenSoRPrefs.RptSHeadingFontSize, 10)
            fSt = SetFromSetting(TenSoRPrefs.RptSHeadingFontStyle, FontStyle.Regular)
            cF = SetFromSetting(TenSoRPrefs.RptSHeadingColour, System.Drawing.Color.Blue, False)
            cB = ProcessTransparent(SetFromSetting(TenSoRPrefs.RptSHeadingColourB, System.Drawing.Color.Transparent, bSaveColours))
            report.colSH = New TensPrintDoc.TBRrptObj("SubHeading", True, New Font(sF, fS, fSt, GraphicsUnit.Point), New SolidBrush(cF), New SolidBrush(cB), TensPrintDoc.TenSoRAlign.Left, True)
            mPB.Value += 1

            'Rate Heading
            sF = SetFromSetting(TenSoRPrefs.RptRHeadingFontName, "Arial")
            fS = SetFromSetting(TenSoRPrefs.RptRHeadingFontSize, 10)
            fSt = SetFromSetting(TenSoRPrefs.RptRHeadingFontStyle, FontStyle.Regular)
            cF = SetFromSetting(TenSoRPrefs.RptRHeadingColour, System.Drawing.Color.Blue, False)
            cB = ProcessTransparent(SetFromSetting(TenSoRPrefs.RptRHeadingColourB, System.Drawing.Color.Transparent, bSaveColours))
            report.colRH = New TensPrintDoc.TBRrptObj("RateHeading", True, New Font(sF, fS, fSt, GraphicsUnit.Point), New SolidBrush(cF), New SolidBrush(cB), TensPrintDoc.TenSoRAlign.Left, True)
            mPB.Value += 1

            ' JSR
            sF = SetFromSetting(TenSoRPrefs.RptJSRFontName, "Arial")
            fS = SetFromSetting(TenSoRPrefs.RptJSRFontSize, 10)
            fSt = SetFromSetting(TenSoRPrefs.RptJSRFontStyle, FontStyle.Regular)
            cF = SetFromSetting(TenSoRPrefs.RptJSRColour, System.Drawing.Color.Blue, False)
            cB = ProcessTransparent(SetFromSetting(TenSoRPrefs.RptJSRColourB, System.Drawing.Color.Transparent, bSaveColours))
            report.colRG = New TensPrintDoc.TBRrptObj("JSR", True, New Font(sF, fS, fSt, GraphicsUnit.Point), New SolidBrush(cF), New SolidBrush(cB), TensPrintDoc.TenSoRAlign.Left, True)
            mPB.Value += 1

            ' Rate
            sF = SetFromSetting(TenSoRPrefs.RptRateFontName, "Arial")
            fS = SetFromSetting(TenSoRPrefs.RptRateFontSize, 10)
            fSt = SetFromSetting(TenSoRPrefs.RptRateFontStyle, FontStyle.Regular)
            cF = SetFromSetting(TenSoRPrefs.RptRateColour, System.Drawing.Color.Blue, False)
            cB = ProcessTransparent(SetFromSetting(TenSoRPrefs.RptRateColourB, System.Drawing.Color.Transparent, bSaveColours))
            report.colR = New TensPrintDoc.TBRrptObj("Rate", True, New Font(sF, fS, fSt, GraphicsUnit.Point), New SolidBrush(cF), New SolidBrush(cB), TensPrintDoc.TenSoRAlign.Right, True)
            mPB.Value += 1

            ' Data Structure (name it from the table in the Database setup
            Dim dtSite As New DataTable("TemprptDT")
            ' Set up the columns needed fore the different reports
            dtSite.Columns.Add("Site", GetType(String))
            dtSite.Columns.Add("Subsite", GetType(String))
            dtSite.Columns.Add("Code", GetType(Double))
            dtSite.Columns.Add("Description", GetType(String))
            dtSite.Columns.Add("Quantity", GetType(Double))
            dtSite.Columns.Add("Unit", GetType(String))
            dtSite.Columns.Add("Rate", GetType(Double))
            dtSite.Columns.Add("Value", GetType(Double))
            dtSite.Columns.Add("Heads", GetType(String))
            dtSite.Columns.Add("ThismRate", GetType(Double))
            ' Calc, CalcMethod, MarkUp and ApplyTo exist only for job version 13 and later. The
            ' code that writes them sits behind version checks.
            If myTenSorJobs.iCurrJobVersion >= 13 Then
                dtSite.Columns.Add("Calc", GetType(Double))
                dtSite.Columns.Add("CalcMethod", GetType(String))
                dtSite.Columns.Add("MarkUp", GetType(String))
                dtSite.Columns.Add("ApplyTo", GetType(String))
            End If

            ' All current job sheet rows, ordered by Code. Both passes walk this same array, so
            ' index i refers to the same sheet item in each pass.
            Dim arSheetSites() As DataRow = myTenSorJobs.dsTenSoR.Tables("JobSheet").Select(String.Empty, "Code", DataViewRowState.CurrentRows)
            ' To handle MarkUps and ThresholdUps
            JSRrows = New System.Collections.Generic.List(Of DataRow)
            ' JobValue is the job total tested against each code's range during markup
            ' distribution and job-specific rate blanking.
            JobValue = report.JobValue

            Dim drSItem As DataRow
            Dim drSRow As DataRow
            Dim sSite As String
            Dim sSubSite As String
            Dim dCode As Double
            Dim iVal As Double
            Dim i As Integer, j As Integer
            Dim sThisRate As String

            ' 1st loop adds rows, 2nd adds other values. Otherwise can get duplicate rows
            ' 1st loop = SETUP
            For i = 0 To arSheetSites.GetLength(0) - 1
                drSItem = arSheetSites(i)
                ' The site name is reached through two parent relations, from item to subsite to
                ' site. An item missing either parent raises an exception here.
                sSite = drSItem.GetParentRow("rSSites").GetParentRow("rSites")("SiteName")
                sSubSite = drSItem.GetParentRow("rSSites")("SSiteName")
                dCode = drSItem("Code")
                ' Adding data rows to Table
                drSRow = dtSite.NewRow
                drSRow("Site") = sSite
                drSRow("Subsite") = sSubSite
                drSRow("Code") = dCode
                If myTenSorJobs.iCurrJobVersion >= 13 Then
                    drSRow("Calc") = 0
                    drSRow("CalcMethod") = drSItem("CalcMethod")
                    drSRow("MarkUp") = drSItem("MarkUp")
                    drSRow("ApplyTo") = drSItem("ApplyTo")
                    sThisRate = drSItem("ApplyTo").ToString
                    ' Rows whose ApplyTo is "J" are remembered so that their Value can be blanked
                    ' later when the job value falls outside their range.
                    If sThisRate = "J" Then JSRrows.Add(drSRow)
                End If

                ' The row is inserted before any values are computed. This lets the second pass
                ' and the markup distribution find it by Site, Subsite and Code.
                dtSite.Rows.Add(drSRow)
            Next
            ' 2nd loop = ADD CONTENTS AND CALCULATE VALUES
            For i = 0 To arSheetSites.GetLength(0) - 1
                drSItem = arSheetSites(i)
                sSite = drSItem.GetParentRow("rSSites").GetParentRow("rSites")("SiteName")
                sSubSite = drSItem.GetParentRow("rSSites")("SSiteName")
                dCode = drSItem("Code")
                Console.Write(sSite & ", " & sSubSite & ", " & dCode)
                ' Finds the row made in the first pass by its key, doubling apostrophes so a name
                ' containing one still parses in the filter. If two items share the same key, both
                ' resolve to the first row.
                drSRow = dtSite.Select("Site='" & sSite.Replace("'", "''") & "' AND Subsite='" & sSubSite.Replace("'", "''") & "' AND Code=" & dCode)(0)
                ' Description, Unit and Heads all come from the item's first RateDescs child. An
                ' item with no such child raises an exception.
                drSRow("Description") = drSItem.GetChildRows("RateDescs")(0)("Description")

                If report.JobVersion >= 13 Then
                    ' On version 13 and later, Quantity is added to rather than assigned, so a
                    ' DBNull starting value is set to 0 first.
                    If IsDBNull(drSRow.Item("Quantity")) Then
                        drSRow.Item("Quantity") = 0
                    End If
                    ' "CE".IndexOf matches "C", "E" and "CE". It also matches an empty CalcMethod,
                    ' because IndexOf of an empty string returns 0, so all of these rows get a
                    ' zero quantity.
                    If "CE".IndexOf(drSItem("CalcMethod").ToString) > -1 Then
                        drSRow.Item("Quantity") = 0
                    Else
                        drSRow.Item("Quantity") += IIf(IsDBNull(drSItem.Item("Quantity")), 0, drSItem.Item("Quantity"))
                    End If
                Else
                    drSRow.Item("Quantity") = IIf(IsDBNull(drSItem.Item("Quantity")), 0, drSItem.Item("Quantity"))
                End If

                drSRow.Item("Unit") = IIf(IsDBNull(drSItem.GetChildRows("RateDescs")(0)("Unit")), "-", drSItem.GetChildRows("RateDescs")(0)("Unit"))

                ' Scans the contractor rates under the first description and keeps the decrypted
                ' rate of the last entry whose ContID equals the contractor number. With no match,
                ' iVal stays 0.
                Dim drContRates() As DataRow = drSItem.GetChildRows("RateDescs")(0).GetChildRows("ContrRates")
                iVal = 0
                For j = 0 To drContRates.GetLength(0) - 1
                    If drContRates(j)("ContID") = Val(report.ContID.Text) Then
                        iVal = IIf(IsDBNull(myTenSorJobs.Decrypt(drContRates(j)("Rate"))), 0, myTenSorJobs.Decrypt(drContRates(j)("Rate")))
                    End If
                Next
                ' For job versions above 5, only the two specific negative values listed are shown
                ' as a zero rate, and other negatives pass through. Older versions show every
                ' negative rate as 0.
                If report.JobVersion > 5 Then
                    If IsDBNull(iVal) Then
                        drSRow("Rate") = 0
                    ElseIf iVal = -214747.99 Then
                        drSRow("Rate") = 0
                    ElseIf iVal = -214747.77 Then
                        drSRow("Rate") = 0
                    Else
                        drSRow("Rate") = iVal
                    End If
                Else
                    drSRow("Rate") = IIf(IsDBNull(iVal), 0, IIf(iVal < 0, 0, iVal))
                End If
                ' Value is the rate times the item's raw quantity, with any negative rate treated
                ' as 0. For example, a rate of 12.5 and a quantity of 4 give 50, while a rate of
                ' -3 gives 0.
                drSRow("Value") = IIf(IsDBNull(iVal), 0, IIf(iVal < 0, 0, iVal)) * IIf(IsDBNull(drSItem.Item("Quantity")), 0, drSItem.Item("Quantity"))

                drSRow("Heads") = drSItem.GetChildRows("RateDescs")(0)("Heads")

                ' Before version 15 the stored ThismRate is copied. From version 15 the
                ' contractor's own column is read instead, with DBNull and the same two negative
                ' values mapped to 0.
                If report.JobVersion < 15 Then
                    drSRow("ThismRate") = IIf(IsDBNull(drSItem.Item("ThismRate")), 0, drSItem.Item("ThismRate"))
                Else
                    If IsDBNull(drSItem.Item(strColName)) OrElse drSItem.Item(strColName) = -214747.99 OrElse drSItem.Item(strColName) = -214747.77 Then
                        drSRow("ThismRate") = 0
                    Else
                        drSRow("ThismRate") = drSItem.Item(strColName)
                    End If
                End If

                ' Versions 13 and 14 use CalculateRowAndMarkup, while 15 and later fill a
                ' RowWithMarkup2017 through GetRateWithMarkup. Either way the row's own value is
                ' added to Calc, and a dictionary mapping code to amount is kept for distribution.
                If report.JobVersion >= 13 Then
                    If report.JobVersion < 15 Then
                        Dim r As RowWithMarkup = myTenSorJobs.CalculateRowAndMarkup(drSItem, CInt(Val(report.ContID.Text)), drSItem("SiteID"), drSItem("SSiteID"))
                        If IsDBNull(drSRow("Calc")) Then drSRow("Calc") = 0
                        drSRow("Calc") += r.Value
                        Console.Write(" = " & drSRow("Calc"))

                        dictRateAndMarkup = r.dictRateAndMarkup
                    Else
                        Dim rowRm As New RowWithMarkup2017
                        rowRm.dictRateAndMarkup = New System.Collections.Generic.Dictionary(Of Decimal, Decimal)()
                        myTenSorJobs.GetRateWithMarkup(drSItem, Decimal.Zero, rowRm, CInt(Val(report.ContID.Text)))
                        If IsDBNull(drSRow("Calc")) Then drSRow("Calc") = 0
                        drSRow("Calc") += rowRm.Value
                        Console.Write(" = (!)" & drSRow("Calc"))

                        dictRateAndMarkup = rowRm.dictRateAndMarkup
                    End If


                    ' Each amount goes to this row when its key equals the item's Code. Otherwise
                    ' the search tries the same subsite, then the same site, then the whole job,
                    ' taking the first match. A job-wide match is only credited when its code's
                    ' range is not applicable or contains JobValue. For example, key 900 found
                    ' only elsewhere, with range 0 to 50000 and JobValue 30000, is added.
                    For Each kvp As System.Collections.Generic.KeyValuePair(Of Decimal, Decimal) In dictRateAndMarkup
                        If kvp.Key = drSItem("Code") Then
                            drSRow("Calc") += kvp.Value
                        Else
                            ' go back up and check
                            ' markup(s) may have multiple ApplyTos
                            Dim rX() As DataRow
                            rX = dtSite.Select("Code=" & kvp.Key & " AND Subsite='" & sSubSite.Replace("'", "''") & "'")
                            If rX.Length > 0 Then
                                rX(0)("Calc") += kvp.Value
                                Console.Write(" = (" & kvp.Key & ")" & rX(0)("Calc"))
                            Else
                                rX = dtSite.Select("Code=" & kvp.Key & " AND Site='" & sSite.Replace("'", "''") & "'")
                                If rX.Length > 0 Then
                                    rX(0)("Calc") += kvp.Value
                                    Console.Write(" = (" & kvp.Key & ")" & rX(0)("Calc"))
                                Else
                                    rX = dtSite.Select("Code=" & kvp.Key)
                                    If rX.Length > 0 Then
                                        JobRange = myTenSorJobs.GetRanges(Convert.ToDouble(kvp.Key))
                                        If Not JobRange.NotApplicable Then
                                            If JobRange.Between(JobValue) Then
                                                rX(0)("Calc") += kvp.Value
                                                Console.Write(" = (" & kvp.Key & ")" & rX(0)("Calc"))
                                            End If
                                        Else
                                            rX(0)("Calc") += kvp.Value
                                            Console.Write(" = (" & kvp.Key & ")" & rX(0)("Calc"))
                                        End If

                                    ElseIf Debugger.IsAttached Then
                                        Debugger.Break()
                                    End If
                                End If
                            End If

                        End If
                    Next

                    ' This pass runs at the end of every iteration. A job-specific rate row's
                    ' Value is therefore cleared right after its own pass sets it, and it stays
                    ' cleared on later passes.
                    If Not JSRrows Is Nothing Then
                        ' If JSR is ApplyTo is Jobvalue and Jobvalue is out of its range
                        ' then reset its value to DBNull.Value
                        ' If range is DBZero then always include it
                        For Each drJSRrow In JSRrows
                            JobRange = myTenSorJobs.GetRanges(CType(drJSRrow("Code"), Double))
                            If Not JobRange.NotApplicable Then
                                If Not JobRange.Between(JobValue) Then
                                    drJSRrow("Value") = DBNull.Value
                                End If
                            End If
                        Next
                    End If
                End If
                mPB.Value += 1
                Console.WriteLine()
            Next
            ' The table is attached only after both passes complete.
            report.DataTable = dtSite

            ' Display columns are listed in print order. Only Site, Subsite and Code pass a fourth
            ' argument.
            report.Columns.Add("Site", "Site", 75, 0)
            report.Columns.Add("Subsite", "Subsite", 75, 5)
            report.Columns.Add("Code", "Code", 12, 0)
            report.Columns.Add("Description", "Description", 41)
            report.Columns.Add("Qty", "Quantity", 14)
            report.Columns.Add("Unit", "Unit", 9)
            report.Columns.Add("Rate", "Rate", 9)
            report.Columns.Add("Value", "Value", 15)

            Console.WriteLine("Completed setup for TenderByRate report")
        Catch exc As System.Exception
            If Debugger.IsAttached Then Debugger.Break()
        End Try
        Dim prvMy As New PrintPreviewDialog
        Dim ms As String = String.Empty
        Try

            ' PrintFromPreview is given the dialog before it is shown. Printer failures get their
            ' own message, any other exception gets a general one, and Finally closes the dialog
            ' in every case.
            prvMy.Document = report
            PrintFromPreview(prvMy)
            prvMy.WindowState = FormWindowState.Maximized

            prvMy.ShowDialog()
        Catch ex As InvalidPrinterException
            MessageBox.Show("Printer error caused TenSoR to fail in printing this report.", "TenSoR - Printer problem", MessageBoxButtons.OK)
        Catch ex As System.Exception
            MessageBox.Show("Non-printer related error caused TenSoR to fail in printing this report.", "TenSoR - Print problem", MessageBoxButtons.OK)
        Finally
            prvMy.Close()
        End Try

        ' Clearing the ByVal parameter releases only this method's reference. Resetting the
        ' progress bar leaves it ready for the next report.
        report = Nothing
        mPB.Value = 0

    End Sub

#End Region

End Class
