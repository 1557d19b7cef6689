Imports System.Globalization
Imports System.Text.RegularExpressions

''' <summary>
''' Pricing a job for one contractor. Each priced JobSheet line (Item RATE-… or RATERG…) is worth
''' its rate from the Col&lt;ContID&gt; column times its quantity (CalcMethod B, a lump sum: its
''' quantity). A markup item is worth nothing itself: what it adds is put on the lines it marks up,
''' so that a row filter takes lines together with their share of the markups.
''' Versions below 13 mark up by code (Series 31: the site's 311/313 items, rate x qty / 10000 of
''' the site's other lines). From 13 a line's MarkedUpBy lists the groups that mark it up ("3|1>":
''' "|" goes on, ">" stops once that group is present); a group's item is the line with that MarkUp
''' in the item's scope (ApplyTo U subsite, S site, J job) and adds rate / 100 (E) or
''' rate x qty / 10000 (D) of the line's value.
''' </summary>
Partial Public Class TenSoR

    Public Structure ContrJobCalc
        Public ContID As Integer
        Public ContName As String
        Public JobCalc() As JobCalc
    End Structure

    Private Shared ReadOnly LumpSumCodes() As Double = {2710123, 2710126, 2730123, 2730126, 2730129}
    Private Shared ReadOnly Series31Codes() As Double = {3110123, 3110126, 3110129, 3110233, 3130123, 3130126, 3130129}
    ''' <summary>Codes that are never counted as doesn't-do or disqualifying.</summary>
    Private Shared ReadOnly NeverDDDQCodes() As Double = {2710123, 2710126, 2710129, 3110123, 3110126, 3110200, 3110233, 3130123, 3130126}

    Private m_Calculations As Dictionary(Of String, CalculationMethod)

    Public ReadOnly Property Calculations() As Dictionary(Of String, CalculationMethod)
        Get
            CheckCalculations()
            Return m_Calculations
        End Get
    End Property

    Public Sub CheckCalculations()
        If m_Calculations IsNot Nothing Then Exit Sub
        Dim d As New Dictionary(Of String, CalculationMethod)
        For Each s As String In New String() {"A - Rate * Quantity", "B - Lump sum: the Quantity is the value",
                                              "C - Preset quantity", "D - Site markup: Rate * Quantity / 10000 of the lines it marks up",
                                              "E - Percentage markup: Rate % of the lines it marks up", "F - Rate shown as given",
                                              "G - Discuss with Client and Legal"}
            d.Add(s.Substring(0, 1), New CalculationMethod(s))
        Next
        m_Calculations = d
    End Sub

    ''' <summary>The well-formed group tokens of a MarkedUpBy text: "3|1>" gives "3|" and "1>".</summary>
    Public Function getIndividualMarkups(ByVal pMarkedUpBy As String) As List(Of String)
        Dim l As New List(Of String)
        For Each m As Match In Regex.Matches(If(pMarkedUpBy, String.Empty), "\d+[|>]")
            l.Add(m.Value)
        Next
        Return l
    End Function

    ''' <summary>The MarkedUpBy most used in this instance's schedule; the first met wins a tie.</summary>
    Public Function GetMostCommonMarkedUpBy() As String
        Dim counts As New Dictionary(Of String, Integer)
        Dim sBest As String = String.Empty
        If Not m_ds.Tables.Contains("TheBigTable") OrElse Not m_ds.Tables("TheBigTable").Columns.Contains("MarkedUpBy") Then Return sBest
        For Each dr As DataRow In m_ds.Tables("TheBigTable").Rows
            If dr.RowState = DataRowState.Deleted OrElse IsDBNull(dr("MarkedUpBy")) OrElse CStr(dr("MarkedUpBy")) = String.Empty Then Continue For
            Dim s As String = CStr(dr("MarkedUpBy"))
            counts(s) = If(counts.ContainsKey(s), counts(s), 0) + 1
            If sBest = String.Empty OrElse counts(s) > counts(sBest) Then sBest = s
        Next
        Return sBest
    End Function

#Region "One line"

    Private Function IsPriced(ByVal dr As DataRow) As Boolean
        Dim sItem As String = CStr(dr("Item")).ToUpper
        Return sItem.StartsWith("RATE-") OrElse sItem.StartsWith("RATERG")
    End Function

    Private Function Field(ByVal dr As DataRow, ByVal pCol As String) As Object
        If Not dr.Table.Columns.Contains(pCol) Then Return DBNull.Value
        Return dr(pCol)
    End Function

    Private Function Text(ByVal dr As DataRow, ByVal pCol As String) As String
        Dim o As Object = Field(dr, pCol)
        Return If(IsDBNull(o), String.Empty, CStr(o).Trim.ToUpper)
    End Function

    ''' <summary>True on a thread while it prices a job's lines for its sums (PriceLines).</summary>
    <ThreadStatic> Private Shared s_Summing As Boolean

    ''' <summary>The line's quantity; in a valuation's sums, the quantity valued. A line priced on its own (a report's, a MiniBill's) is its tender.</summary>
    Private Function Qty(ByVal dr As DataRow) As Decimal
        Dim o As Object = If(s_Summing AndAlso dr.Table.Columns.Contains("Valuation"), dr("Valuation"), dr("Quantity"))
        Return If(IsDBNull(o), 0D, CDec(o))
    End Function

    ''' <summary>The contractor's rate for the line; Nothing when it has none (disqualifying).</summary>
    Private Function RateOf(ByVal dr As DataRow, ByVal pContID As Integer) As Object
        Dim o As Object = Field(dr, "Col" & pContID)
        ' Boxed, so that no rate stays Nothing (a Decimal If would make it 0).
        Return If(IsDBNull(o), Nothing, CObj(CDec(o)))
    End Function

    Private Function IsDD(ByVal r As Decimal) As Boolean
        Return r = If(iCurrJobVersion < 6, -1D, -214747.77D)
    End Function

    Private Function IsDQ(ByVal r As Object) As Boolean
        Return r Is Nothing OrElse CDec(r) = If(iCurrJobVersion < 6, -999D, -214747.99D)
    End Function

    ''' <summary>pVersion is the version whose rules apply: the job's, or 12 for a version 13 job's old figures.</summary>
    Private Function IsMarkupItem(ByVal dr As DataRow, ByVal pVersion As Integer) As Boolean
        If pVersion < 13 Then Return Array.IndexOf(Series31Codes, CDbl(dr("Code"))) >= 0
        Dim sMethod As String = Text(dr, "CalcMethod")
        Return (sMethod = "D" OrElse sMethod = "E") AndAlso Not IsDBNull(Field(dr, "MarkUp")) AndAlso CInt(dr("MarkUp")) > 0
    End Function

    ''' <summary>A line's own value: rate x quantity, the quantity for a lump sum, 0 for markers and markup items.</summary>
    Private Function BaseValue(ByVal dr As DataRow, ByVal pContID As Integer, ByVal pVersion As Integer) As Decimal
        Dim r As Object = RateOf(dr, pContID)
        If IsMarkupItem(dr, pVersion) Then Return 0D
        Dim bLump As Boolean = If(pVersion < 13, Array.IndexOf(LumpSumCodes, CDbl(dr("Code"))) >= 0, Text(dr, "CalcMethod") = "B")
        If bLump Then Return Qty(dr)
        If IsDQ(r) OrElse IsDD(CDec(r)) Then Return 0D
        Return CDec(r) * Qty(dr)
    End Function

    ''' <summary>What one markup item adds per unit of the value it marks up.</summary>
    Private Function MarkupFactor(ByVal m As DataRow, ByVal pContID As Integer, ByVal pVersion As Integer) As Decimal
        Dim r As Object = RateOf(m, pContID)
        If IsDQ(r) OrElse IsDD(CDec(r)) Then Return 0D
        If pVersion >= 13 AndAlso Text(m, "CalcMethod") = "E" Then Return CDec(r) / 100D
        If pVersion <= 5 AndAlso CDbl(m("Code")) >= 3130000 Then Return CDec(r) / 100D
        Return CDec(r) * Qty(m) / 10000D
    End Function

    ''' <summary>A column of the line's subsite row; "" when the subsite is missing.</summary>
    Private Function OfSubSite(ByVal dr As DataRow, ByVal pColumn As String) As String
        Dim ss() As DataRow = m_ds.Tables("SubSites").Select("SSiteID='" & CStr(dr("SSiteID")).Replace("'", "''") & "'")
        Return If(ss.Length = 0, String.Empty, CStr(ss(0)(pColumn)))
    End Function

    Private Function SiteOf(ByVal dr As DataRow) As String
        Dim o As Object = Field(dr, "SiteID")
        Return If(IsDBNull(o), OfSubSite(dr, "SiteID"), CStr(o))
    End Function

    Private Function SubSiteName(ByVal dr As DataRow) As String
        Return OfSubSite(dr, "SSiteName")
    End Function

    ''' <summary>
    ''' The markup items that mark up a line, in order, for the version's rules. A job-level item with
    ''' a range band is left out unless pJobValue (when given) is inside the band.
    ''' </summary>
    Private Function MarkupsOf(ByVal dr As DataRow, ByVal pJobValue As Object, ByVal pVersion As Integer) As List(Of DataRow)
        Dim l As New List(Of DataRow)
        If IsMarkupItem(dr, pVersion) AndAlso pVersion < 13 Then Return l
        Dim all() As DataRow = m_ds.Tables("JobSheet").Select(String.Empty, "Item", DataViewRowState.CurrentRows)
        If pVersion < 13 Then
            If Array.IndexOf(NeverDDDQCodes, CDbl(dr("Code"))) >= 0 OrElse SubSiteName(dr).ToLower = sNameOfMarkupSSite.ToLower Then Return l
            For Each m As DataRow In all
                If IsPriced(m) AndAlso IsMarkupItem(m, pVersion) AndAlso SiteOf(m) = SiteOf(dr) Then l.Add(m)
            Next
            Return l
        End If
        For Each sToken As String In getIndividualMarkups(CStr(If(IsDBNull(Field(dr, "MarkedUpBy")), "", dr("MarkedUpBy"))))
            Dim cmc As New CalcMethodCode(sToken)
            Dim bPresent As Boolean = False
            For Each m As DataRow In all
                If Not IsPriced(m) OrElse m Is dr OrElse Not IsMarkupItem(m, pVersion) OrElse CInt(m("MarkUp")) <> cmc.Markup Then Continue For
                Dim bInScope As Boolean
                Select Case Text(m, "ApplyTo")
                    Case "J" : bInScope = True
                    Case "S" : bInScope = SiteOf(m) = SiteOf(dr)
                    Case Else : bInScope = CStr(m("SSiteID")) = CStr(dr("SSiteID")) OrElse (SiteOf(m) = SiteOf(dr) AndAlso SubSiteName(m).ToLower = sNameOfMarkupSSite.ToLower)
                End Select
                If Not bInScope Then Continue For
                If Text(m, "ApplyTo") = "J" AndAlso pJobValue IsNot Nothing Then
                    Dim mm As MaxMin = GetRanges(CDbl(m("Code")))
                    If Not mm.NotApplicable AndAlso Not mm.Between(CDec(pJobValue)) Then Continue For
                End If
                l.Add(m)
                bPresent = True
            Next
            If bPresent AndAlso Not cmc.AllowAnother Then Exit For
        Next
        Return l
    End Function

    ''' <summary>One line's value and the markup it puts on each markup item (versions 13 and 14).</summary>
    Public Function CalculateRowAndMarkup(ByVal pRow As DataRow, ByVal pContID As Integer, ByVal pSiteID As String, ByVal pSSiteID As String) As RowWithMarkup
        Dim rwm As New RowWithMarkup
        rwm.Value = BaseValue(pRow, pContID, iCurrJobVersion)
        rwm.dictRateAndMarkup = New Dictionary(Of Decimal, Decimal)
        AddMarkups(pRow, rwm.Value, rwm.dictRateAndMarkup, pContID, Nothing, iCurrJobVersion)
        Return rwm
    End Function

    ''' <summary>
    ''' Fills pResult for one line (version 15 and later): its value, or pBase where that is not 0,
    ''' and the markup it puts on each markup item, job-level range markups included.
    ''' </summary>
    Public Sub GetRateWithMarkup(ByVal pRow As DataRow, ByVal pBase As Decimal, ByVal pResult As RowWithMarkup2017, ByVal pContID As Integer)
        pResult.RateCode = pRow("Code")
        pResult.SubSiteID = CStr(pRow("SSiteID"))
        pResult.SiteID = SiteOf(pRow)
        pResult.Value = If(pBase <> 0D, pBase, BaseValue(pRow, pContID, iCurrJobVersion))
        If pResult.dictRateAndMarkup Is Nothing Then pResult.dictRateAndMarkup = New Dictionary(Of Decimal, Decimal)
        AddMarkups(pRow, pResult.Value, pResult.dictRateAndMarkup, pContID, Nothing, iCurrJobVersion)
    End Sub

    Private Sub AddMarkups(ByVal pRow As DataRow, ByVal pValue As Decimal, ByVal pDict As Dictionary(Of Decimal, Decimal), ByVal pContID As Integer, ByVal pJobValue As Object, ByVal pVersion As Integer)
        For Each m As DataRow In MarkupsOf(pRow, pJobValue, pVersion)
            Dim k As Decimal = CDec(m("Code"))
            pDict(k) = If(pDict.ContainsKey(k), pDict(k), 0D) + pValue * MarkupFactor(m, pContID, pVersion)
        Next
    End Sub

    ''' <summary>
    ''' The job-value band of a job-level range markup, read from the first two numbers after
    ''' "range" in its description ("… range 0 - 50000"). Not applicable when it has none.
    ''' </summary>
    Public Function GetRanges(ByVal pCode As Double) As MaxMin
        Dim mm As New MaxMin
        If Not m_ds.Tables.Contains("TheBigTable") Then Return mm
        For Each dr As DataRow In m_ds.Tables("TheBigTable").Select("Coding=" & pCode.ToString(CultureInfo.InvariantCulture))
            Dim s As String = If(IsDBNull(dr("Description")), String.Empty, CStr(dr("Description")))
            Dim iAt As Integer = s.ToLower.IndexOf("range")
            If iAt < 0 Then Continue For
            Dim nums As MatchCollection = Regex.Matches(s.Substring(iAt).Replace(",", ""), "\d+(\.\d+)?")
            If nums.Count >= 2 Then
                mm.Min = Decimal.Parse(nums(0).Value, CultureInfo.InvariantCulture)
                mm.Max = Decimal.Parse(nums(1).Value, CultureInfo.InvariantCulture)
                mm.NotApplicable = False
            End If
        Next
        Return mm
    End Function

#End Region

#Region "The job"

    ''' <summary>
    ''' Prices the job's lines that pRowFilter selects for one contractor (versions below 15). Pair 1
    ''' follows the code-based Series 31 rules, pair 2 the MarkedUpBy rules; for versions below 13
    ''' both pairs are the Series 31 figures. Doesn't-do and disqualifying lines are recorded in
    ''' JobErrorDetail.
    ''' </summary>
    Public Function CalcJob(ByVal pContID As Integer, ByVal pRowFilter As String) As JobCalc()
        Return PriceLines(pContID, pRowFilter, Nothing)
    End Function

    ''' <summary>CalcJob for version 15 and later: job-level range markups apply by the contractor's JobValueExcRanges.</summary>
    Public Function CalcJob2017(ByVal pContID As Integer, ByVal pRowFilter As String, ByVal pJobValues As List(Of ContractorJobCalc2017)) As JobCalc()
        Dim jobValue As Object = Nothing
        If pJobValues IsNot Nothing Then
            For Each c As ContractorJobCalc2017 In pJobValues
                If c.ContID = pContID Then jobValue = c.JobValueExcRanges
            Next
        End If
        Return PriceLines(pContID, pRowFilter, If(jobValue, 0D))
    End Function

    Private Function PriceLines(ByVal pContID As Integer, ByVal pRowFilter As String, ByVal pJobValue As Object) As JobCalc()
        Dim l As New List(Of JobCalc)
        Dim dtErr As DataTable = If(m_ds.Tables.Contains("JobErrorDetail"), m_ds.Tables("JobErrorDetail"), Nothing)
        s_Summing = True
        Try
            For Each dr As DataRow In m_ds.Tables("JobSheet").Select(pRowFilter, "Item", DataViewRowState.CurrentRows)
                If Not IsPriced(dr) Then Continue For
                Dim jc As New JobCalc
                jc.Code = CDbl(dr("Code"))
                jc.SSiteID = CStr(dr("SSiteID"))
                jc.SiteID = SiteOf(dr)
                Dim r As Object = RateOf(dr, pContID)
                If Array.IndexOf(NeverDDDQCodes, jc.Code) < 0 Then
                    jc.IsDQ = IsDQ(r)
                    jc.IsDD = Not jc.IsDQ AndAlso IsDD(CDec(r))
                End If
                jc.Value = BaseValue(dr, pContID, iCurrJobVersion)
                Dim dict As New Dictionary(Of Decimal, Decimal)
                AddMarkups(dr, jc.Value, dict, pContID, pJobValue, iCurrJobVersion)
                jc.Markup = dict.Values.Sum()
                jc.Value2 = jc.Value
                jc.Markup2 = jc.Markup
                If iCurrJobVersion = 13 Then
                    ' The old figures of a version 13 job are its Series 31 markups.
                    Dim dictOld As New Dictionary(Of Decimal, Decimal)
                    jc.Value = BaseValue(dr, pContID, 12)
                    AddMarkups(dr, jc.Value, dictOld, pContID, Nothing, 12)
                    jc.Markup = dictOld.Values.Sum()
                End If
                jc.Value += jc.Markup
                jc.Value2 += jc.Markup2
                If (jc.IsDD OrElse jc.IsDQ) AndAlso dtErr IsNot Nothing AndAlso dtErr.Rows.Find(New Object() {pContID, jc.Code}) Is Nothing Then
                    dtErr.Rows.Add(pContID, jc.Code, If(jc.IsDQ, 1, 0), Now)
                End If
                l.Add(jc)
            Next
        Finally
            s_Summing = False
        End Try
        Return l.ToArray
    End Function

    ''' <summary>One entry per contractor with rates at the job's version, with each line and the job's value before range markups.</summary>
    Public Function CalculateJobValue() As List(Of ContractorJobCalc2017)
        Dim l As New List(Of ContractorJobCalc2017)
        For Each drC As DataRow In m_ds.Tables("Contractors").Rows
            Dim iCont As Integer = CInt(drC("ContID"))
            If Not m_ds.Tables("JobSheet").Columns.Contains("Col" & iCont) Then Continue For
            If m_ds.Tables("Rates").Select("ContID=" & iCont & " AND Version=" & iCurrJobVersion).Length = 0 Then Continue For
            Dim c As New ContractorJobCalc2017
            c.ContID = iCont
            c.ContName = CStr(drC("ContName"))
            c.MinThreshold = drC("MinThreshold")
            For Each dr As DataRow In m_ds.Tables("JobSheet").Select(String.Empty, "Item", DataViewRowState.CurrentRows)
                If Not IsPriced(dr) Then Continue For
                Dim rwm As New RowWithMarkup2017
                GetRateWithMarkup(dr, 0D, rwm, iCont)
                c.IndividualRates.Add(rwm)
                c.JobValueExcRanges += rwm.Value
                For Each m As DataRow In MarkupsOf(dr, Nothing, iCurrJobVersion)
                    If Text(m, "ApplyTo") <> "J" OrElse GetRanges(CDbl(m("Code"))).NotApplicable Then
                        c.JobValueExcRanges += rwm.dictRateAndMarkup(CDec(m("Code")))
                    End If
                Next
            Next
            l.Add(c)
        Next
        Return l
    End Function

    Public Function AddUpJobCalc(ByVal p() As JobCalc) As Decimal
        Return If(p Is Nothing, 0D, p.Sum(Function(j) j.Value))
    End Function

    Public Function AddUpJobMarkup(ByVal p() As JobCalc) As Decimal
        Return If(p Is Nothing, 0D, p.Sum(Function(j) j.Markup))
    End Function

    Public Function AddUpJobCalc2(ByVal p() As JobCalc) As Decimal
        Return If(p Is Nothing, 0D, p.Sum(Function(j) j.Value2))
    End Function

    Public Function AddUpJobMarkup2(ByVal p() As JobCalc) As Decimal
        Return If(p Is Nothing, 0D, p.Sum(Function(j) j.Markup2))
    End Function

    ''' <summary>Counted per line.</summary>
    Public Function AddUpDoesntDoes(ByVal p() As JobCalc) As Integer
        Return If(p Is Nothing, 0, p.Count(Function(j) j.IsDD))
    End Function

    Public Function AddUpDisquals(ByVal p() As JobCalc) As Integer
        Return If(p Is Nothing, 0, p.Count(Function(j) j.IsDQ))
    End Function

    ''' <summary>
    ''' Gives each JobResults row the contractor's rank for the job's version, from its Rankings
    ''' ("#15þ2#16þ999"), else its Rank, else 999.
    ''' </summary>
    Public Sub SetRankIntoJobResults()
        Dim dtR As DataTable = m_ds.Tables("JobResults")
        If Not dtR.Columns.Contains("Rank") Then dtR.Columns.Add("Rank", GetType(Integer))
        For Each dr As DataRow In dtR.Rows
            If dr.RowState = DataRowState.Deleted Then Continue For
            Dim iRank As Integer = 999
            Dim drC() As DataRow = m_ds.Tables("Contractors").Select("ContID=" & dr("ContID"))
            If drC.Length > 0 Then
                Dim m As Match = Regex.Match(If(drC(0).Table.Columns.Contains("Rankings") AndAlso Not IsDBNull(drC(0)("Rankings")), CStr(drC(0)("Rankings")), ""), "#" & iCurrJobVersion & "þ(\d+)")
                If m.Success Then
                    iRank = CInt(m.Groups(1).Value)
                ElseIf drC(0).Table.Columns.Contains("Rank") AndAlso Not IsDBNull(drC(0)("Rank")) Then
                    iRank = CInt(drC(0)("Rank"))
                End If
            End If
            dr("Rank") = iRank
        Next
    End Sub

#End Region

End Class

Public Class JobCalc
    Public Code As Double
    Public SSiteID As String
    Public SiteID As String
    ''' <summary>The line's value including its markup, and the markup, by the old rules.</summary>
    Public Value As Decimal
    Public Markup As Decimal
    ''' <summary>The same by the MarkedUpBy rules.</summary>
    Public Value2 As Decimal
    Public Markup2 As Decimal
    Public IsDD As Boolean
    Public IsDQ As Boolean
End Class

Public Class ContractorJobCalc2017
    Public ContID As Integer
    Public ContName As String
    Public MinThreshold As Object
    Public JobValueExcRanges As Decimal
    Public IndividualRates As New List(Of RowWithMarkup2017)
End Class

''' <summary>A value: one that is never set, as the MiniBill of a job before version 13 leaves it, reads as 0.</summary>
Public Structure RowWithMarkup
    Public Value As Decimal
    Public dictRateAndMarkup As Dictionary(Of Decimal, Decimal)
End Structure

Public Class RowWithMarkup2017
    Public RateCode As Object
    Public SiteID As String
    Public SubSiteID As String
    Public Value As Decimal
    Public dictRateAndMarkup As Dictionary(Of Decimal, Decimal)
End Class

''' <summary>A job-value band; Min is Decimal.MinValue when there is none. Both ends count as inside.</summary>
Public Class MaxMin
    Public Min As Decimal = Decimal.MinValue
    Public Max As Decimal = Decimal.MaxValue
    Public NotApplicable As Boolean = True

    Public Function Between(ByVal pValue As Decimal) As Boolean
        Return pValue >= Min AndAlso pValue <= Max
    End Function

    Public Overrides Function ToString() As String
        Return If(NotApplicable, "n/a", Min & " - " & Max)
    End Function
End Class

Public Class CalculationMethod
    Public Description As String

    Public Sub New(ByVal pDescription As String)
        Description = pDescription
    End Sub
End Class

''' <summary>One MarkedUpBy token: "3|" is group 3, allowing another; "1>" is group 1, stopping there.</summary>
Public Class CalcMethodCode
    Public Markup As Integer
    Public AllowAnother As Boolean

    Public Sub New(ByVal pEntry As String)
        Dim m As Match = Regex.Match(If(pEntry, String.Empty), "(\d+)([|>]?)")
        If m.Success Then Markup = CInt(m.Groups(1).Value)
        AllowAnother = m.Groups(2).Value = "|"
    End Sub
End Class
