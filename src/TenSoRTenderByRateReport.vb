' Prints a tender rate report from a DataTable, one page per PrintPage event, and groups rows into
' series that each close with a series sum and a page break. BeginPrint resets the row cursor and
' totals. PrintPage then walks DataTable from mRow and hands each data row to PrintRates, which
' writes the row's columns and adds its money value into the series and job sums. As each series
' closes, its heading name and sum go into a fixed array, and after the last row a final page
' lists them with the job total. Style objects given to the constructors supply the text, fonts,
' brushes and alignment that SetLEBrushes and the Print helpers apply, while JobVersion and
' IsNoValues choose which calculations run and whether money is shown.
Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports System.Data
Imports System.Data.OleDb

''' <summary>
''' Pages through DataTable using the PrintDocument events it handles; the row cursor and page
''' number persist in fields between PrintPage calls, so each call resumes where the last page
''' stopped.
''' </summary>
Public Class TenSoRTenderByRateReport
    Inherits TensPrintDoc

#Region "Properties"
    ''' <summary>
    ''' When True, PrintRates skips the Rate and Value columns, and the footer and series helpers
    ''' omit the contractor number and the sums; with Value skipped nothing is added to the series
    ''' or job totals.
    ''' </summary>
    Property IsNoValues As Boolean = False
    '        Due to the problem with the printout breaking on different series in the Rates Only printout
    '        in order to optimize the code it's decided to create a table with the Series headings and
    '        subtotals to simplify the printing routine code
    '         So here we putting information to the table
    '        in some of next paragraphs we use this table data (if their object type = "S" or
    '        it's time to print pages below the actual data
    Private mContID As TBRrptObj
    ''' <summary>
    ''' Its Text is printed in the footer after the contractor label, using this object's own font,
    ''' brush and alignment.
    ''' </summary>
    Public Property ContID As TBRrptObj
        Get
            Return mContID
        End Get
        Set(value As TBRrptObj)
            mContID = value
        End Set
    End Property
    Private mContName As TBRrptObj
    Public Property ContName As TBRrptObj
        Get
            Return mContName
        End Get
        Set(value As TBRrptObj)
            mContName = value
        End Set
    End Property
    Private mEngineerName As TBRrptObj
    Public Property EngineerName As TBRrptObj
        Get
            Return mEngineerName
        End Get
        Set(value As TBRrptObj)
            mEngineerName = value
        End Set
    End Property
    Private mJobName As TBRrptObj
    Public Property JobName As TBRrptObj
        Get
            Return mJobName
        End Get
        Set(value As TBRrptObj)
            mJobName = value
        End Set
    End Property
    Private mJobDescr As TBRrptObj
    Public Property JobDescr As TBRrptObj
        Get
            Return mJobDescr
        End Get
        Set(value As TBRrptObj)
            mJobDescr = value
        End Set
    End Property
    Private mJobVersion As Integer
    ''' <summary>
    ''' Selects the calculation rules: 13 or higher reads the CalcMethod, ApplyTo and MarkUp
    ''' columns, while in the older path a value above 5 changes the base and formula for Codes
    ''' 3130000 to 3130999.
    ''' </summary>
    Public Property JobVersion As Integer
        Get
            Return mJobVersion
        End Get
        Set(value As Integer)
            mJobVersion = value
        End Set
    End Property
    Property JobValue As Decimal

    ''' <summary>
    ''' Style used for the column headings and for every data row; it is kept in mDTSettings rather
    ''' than in a field declared beside it.
    ''' </summary>
    Property DTPrint As TBRrptObj
        Get
            Return mDTSettings
        End Get
        Set(value As TBRrptObj)
            mDTSettings = value
        End Set
    End Property

    Private mWatermark As TBRrptObj
    ''' <summary>
    ''' DoWatermark draws this only while its Visible flag is True, at the start of each page before
    ''' any other text.
    ''' </summary>
    Public Property Watermark As TBRrptObj
        Get
            Return mWatermark
        End Get
        Set(value As TBRrptObj)
            mWatermark = value
        End Set
    End Property
    ''' <summary>
    ''' colS, colH, colSH, colRH, colRG and colR each carry the back brush, fore brush and font for
    ''' one row style, which SetLEBrushes copies into the page arguments.
    ''' </summary>
    Private mcolS As TBRrptObj
    Public Property colS As TBRrptObj
        Get
            Return mcolS
        End Get
        Set(value As TBRrptObj)
            mcolS = value
        End Set
    End Property
    Private mcolH As TBRrptObj
    Public Property colH As TBRrptObj
        Get
            Return mcolH
        End Get
        Set(value As TBRrptObj)
            mcolH = value
        End Set
    End Property
    Private mcolSH As TBRrptObj
    Public Property colSH As TBRrptObj
        Get
            Return mcolSH
        End Get
        Set(value As TBRrptObj)
            mcolSH = value
        End Set
    End Property
    Private mcolRH As TBRrptObj
    Public Property colRH As TBRrptObj
        Get
            Return mcolRH
        End Get
        Set(value As TBRrptObj)
            mcolRH = value
        End Set
    End Property
    Private mcolRG As TBRrptObj
    Public Property colRG As TBRrptObj
        Get
            Return mcolRG
        End Get
        Set(value As TBRrptObj)
            mcolRG = value
        End Set
    End Property
    Private mcolR As TBRrptObj
    Public Property colR As TBRrptObj
        Get
            Return mcolR
        End Get
        Set(value As TBRrptObj)
            mcolR = value
        End Set
    End Property
#End Region

#Region "Creator & Reports Building Object"
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Wraps each string in a style object and gives the six row styles fixed strings of their own,
    ''' then forwards everything to the full constructor.
    ''' </summary>
    Public Sub New(ContID As String,
                   ContName As String,
                    EngineerName As String,
                    JobName As String,
                    JobDescription As String,
                    Watermark As String,
                    DataTable As DataTable)
        Me.New(New TBRrptObj(ContID),
               New TBRrptObj(ContName),
               New TBRrptObj(EngineerName),
               New TBRrptObj(JobName),
               New TBRrptObj(JobDescription),
               New TBRrptObj(Watermark),
               New TBRrptObj("Series"),
               New TBRrptObj("Heading"),
               New TBRrptObj("SubHeading"),
               New TBRrptObj("RateHeading"),
               New TBRrptObj("JSR"),
               New TBRrptObj("Rates"),
               DataTable)
    End Sub
    ''' <summary>
    ''' Stores each argument as given; DataTable must hold the columns read later (Heads, Code,
    ''' Description, Quantity, Rate, Value, Calc, Site, Subsite, ThismRate, and from version 13
    ''' CalcMethod, ApplyTo and MarkUp).
    ''' </summary>
    Public Sub New(ContID As TBRrptObj,
                   ContName As TBRrptObj,
                    EngineerName As TBRrptObj,
                    JobName As TBRrptObj,
                    JobDescription As TBRrptObj,
                    Watermark As TBRrptObj,
                    colS As TBRrptObj,
                    colH As TBRrptObj,
                    colSH As TBRrptObj,
                    colRH As TBRrptObj,
                    colRG As TBRrptObj,
                    colR As TBRrptObj,
                   DataTable As DataTable)
        MyBase.New()
        Me.ContID = ContID
        Me.ContName = ContName
        Me.EngineerName = EngineerName
        Me.JobName = JobName
        Me.JobDescr = JobDescription
        Me.Watermark = Watermark
        Me.colS = colS
        Me.colH = colH
        Me.colSH = colSH
        Me.colRH = colRH
        Me.colRG = colRG
        Me.colR = colR
        Me.DataTable = DataTable
    End Sub
#End Region

#Region "Global Variables"
    ''' <summary>
    ''' Row index of the series heading that last closed a series; when mRow equals it, that heading
    ''' prints on the next page instead of closing the series again.
    ''' </summary>
    Private mFirstRowInSeries As Integer
    ''' <summary>
    ''' Running value of the current series; PrintRates adds to it and it is set back to zero each
    ''' time a series closes.
    ''' </summary>
    Private mSeriesSum As Double
    ''' <summary>
    ''' Running value of the whole job, reset only in BeginPrint and printed as the job total on the
    ''' summary page.
    ''' </summary>
    Private mJobSum As Double
    ''' <summary>
    ''' One slot per closed series: column 0 holds the closing series heading's Description and
    ''' column 1 its sum as text; rows 0 to 100 give room for 101 series.
    ''' </summary>
    Private mArrayOfSeriesSums(100, 1) As String
    Private mArrayPointer As Integer = 0
#End Region

#Region "Document Format Procedures"

    '
    ' Here we are creating report rows for a first time!
    '
    Private Sub ReportDocument_BeginPrint(ByVal sender As Object, e As PrintEventArgs) Handles Me.BeginPrint
        ' Resets the row cursor, page count and totals so each print or preview run starts from
        ' the first row; the series array and its pointer are cleared in PrintPage on page one.
        mPageNumber = 0
        mRow = 0
        mFirstRowInSeries = 0
        mSeriesSum = 0
        mJobSum = 0
    End Sub

    Private Sub ReportDocument_PrintPage(ByVal sender As Object, e As PrintPageEventArgs) Handles Me.PrintPage
        Dim x, i As Integer
        mPageNumber += 1
        ' Default font and brush for this page; each helper builds its own args from these,
        ' swapping in its style object's font and brush.
        Dim rpea As New ReportPageEventArgs(e, mPageNumber, _
        New Font("Arial", 10, FontStyle.Regular, GraphicsUnit.Pixel), _
        New SolidBrush(Color.Black), 2)
        ' On the first page only, the stored series names and sums from any earlier run are
        ' cleared and the pointer is set back to zero.
        If mPageNumber = 1 Then
            OnReportBegin(Me, rpea)
            Array.Clear(mArrayOfSeriesSums, 0, 100)
            mArrayPointer = 0
        End If
        SetColumnWidths(rpea)
        OnPrintPageBegin(Me, rpea)
        If Watermark.Visible = True Then DoWatermark(rpea)
        rpea.CurrentY = PrintHeader(rpea, JobName, rpea.CurrentY)
        rpea.CurrentY = PrintSubHeader(rpea, JobDescr, rpea.CurrentY)
        OnPrintPageBodyStart(Me, rpea)
        ' Headings print on every page that still has rows or the final series sum to show; once
        ' mRow passes Rows.Count the page is the summary page, which gets none.
        If mRow <= DataTable.Rows.Count Then
            rpea.CurrentY = PrintColumnHeadings(rpea, DTPrint, rpea.CurrentY)
        End If
        ' mRow is a field, so when the page reports its end the next PrintPage call carries on
        ' from the same row.
        While Not rpea.EndOfPage And mRow <= DataTable.Rows.Count - 1
            Dim currRow As DataRow = DataTable.Rows(mRow)
            ' DBNull and blank Heads are both treated as "None", an ordinary rate row.
            Dim CurrRowHead As String = IIf(IsDBNull(currRow("Heads")), "None", currRow("Heads"))

            If CurrRowHead.Trim = String.Empty Then
                CurrRowHead = "None"
            End If

            ' A series heading closes the open series, except at row zero or when it is the
            ' heading that already closed one (mRow = mFirstRowInSeries); in those cases it simply
            ' prints.
            If CurrRowHead = "S" And mRow > mFirstRowInSeries Then
                ' If the sum block would not fit, the loop ends with mRow unchanged, so the next
                ' page starts at this same heading and makes the test again.
                If rpea.SeriesSumWillNotFit = True Then ' Test to see if first line below first series sum will fit
                    Exit While
                End If
                ' Next 3 paragraphs are for adding series sums to another table for possible use on last page
                mFirstRowInSeries = mRow
                rpea.CurrentY = PrintSeriesSum(rpea, JobName, mSeriesSum, "Series Sum = ")

                ' Finds the heading that opened the closing series: the highest Code below this
                ' heading's Code among S rows, which relies on Code rising in print order. With S
                ' rows at Codes 100 and 200, reaching 200 stores the Description of Code 100.
                Dim sr() As DataRow = DataTable.Select("Heads='S' AND Code<" & currRow("Code"), "Code DESC")
                mArrayOfSeriesSums(mArrayPointer, 0) = CStr(sr(0)("Description"))
                mArrayOfSeriesSums(mArrayPointer, 1) = mSeriesSum.ToString
                mArrayPointer += 1
                mSeriesSum = 0
                ' Leaving the loop ends the page, so each later series starts on a fresh page,
                ' where its heading prints because mRow now equals mFirstRowInSeries.
                Exit While
            Else
                rpea.CurrentY = PrintRates(rpea, DTPrint, rpea.CurrentY, currRow)
                ' code2710123 covers Codes 3110000 to 3110999 and code2710126 covers 3130000 to
                ' 3130999, while the SITE and 2710129 flags each match one Code; PrintRates
                ' repeats these tests on the same row.
                Dim code2710123 As Boolean = ((currRow("Code") > 3109999) And (currRow("Code") < 3111000))
                Dim code2710126 As Boolean = ((currRow("Code") > 3129999) And (currRow("Code") < 3131000))
                Dim code2710123SITE As Boolean = currRow("Code") = 2710123
                Dim code2710126SITE As Boolean = currRow("Code") = 2710126
                Dim code2710129 As Boolean = currRow("Code") = 2710129
                Dim applyto As Boolean
                ' From version 13, a row whose ApplyTo is "U" or "S" is also printed on its own
                ' line.
                If JobVersion >= 13 Then
                    applyto = IIf(Not IsDBNull(currRow("ApplyTo")) AndAlso (currRow("ApplyTo") = "U" OrElse currRow("ApplyTo") = "S"), True, False)
                Else
                    applyto = False
                End If
                ' Plain or RG rows with one of these codes, or with ApplyTo set, advance one row
                ' at a time; any other row skips every row that shares its Code, since PrintRates
                ' summed those into one line. With three adjacent rows of Code 4500, one line
                ' prints and mRow moves by 3, which only lands right when rows sharing a Code are
                ' consecutive.
                If (CurrRowHead = "None" Or CurrRowHead = "RG") And (code2710123 Or code2710126 Or code2710123SITE Or code2710126SITE Or code2710129 Or applyto) Then
                    i = 1
                Else
                    i = DataTable.Select("Code=" & currRow("Code")).GetLength(0)
                End If
                mRow += i
            End If
        End While

        ' Still True when mRow equals Rows.Count, meaning every row is printed; that one further
        ' page carries the summary.
        rpea.HasMorePages = mRow <= DataTable.Rows.Count
        ' Summary page: each stored series prints as a name line with its sum, followed by the job
        ' total.
        If mRow > DataTable.Rows.Count Then
            For x = 0 To mArrayPointer Step 1
                rpea.CurrentY = PrintSeriesSummaryPage(rpea, DTPrint, CDbl(Val(mArrayOfSeriesSums(x, 1))), CStr(mArrayOfSeriesSums(x, 0)))
            Next
            rpea.CurrentY = PrintSeriesSum(rpea, JobName, mJobSum, "Job TOTAL = ")
        End If

        ' When the last sum would not fit, it waits for the next page, as a series break does.
        If mRow = DataTable.Rows.Count AndAlso Not rpea.SeriesSumWillNotFit Then
            ' Fills slot mArrayPointer without advancing it; the inclusive summary loop reads it
            ' from there. A table with no rows has no series to name.
            If mRow > 0 Then
                Dim todo() As DataRow = DataTable.Select("Heads='S' AND Code<" & DataTable.Rows(mRow - 1)("Code"), "Code DESC")
                mArrayOfSeriesSums(mArrayPointer, 0) = CStr(todo(0)("Description"))
            End If
            mArrayOfSeriesSums(mArrayPointer, 1) = mSeriesSum.ToString
            rpea.CurrentY = PrintSeriesSum(rpea, JobName, mSeriesSum, "Series Sum = ")
            ' Moving past Rows.Count makes the next page, already requested through HasMorePages
            ' above, the summary page.
            mRow += 1
        End If
        OnPrintPageBodyEnd(Me, rpea)
        PrintFooter(rpea, ContID)
        OnPrintPageEnd(Me, rpea)
        ' OnReportEnd fires only on the page that ends the document.
        If rpea.HasMorePages = False Then
            OnReportEnd(Me, rpea)
        End If
        ' The local args carry the result back to the PrintDocument event; without these two lines
        ' no further page would be printed and a cancel would be lost.
        e.Cancel = rpea.Cancel
        e.HasMorePages = rpea.HasMorePages
    End Sub

    ''' <summary>
    ''' Draws the watermark text four times, each with its own origin and rotation. For a 600 by 800
    ''' margin area the origins are (150, 15), (450, 200), (300, 400) and (150, 600), at 1, 33, 39
    ''' and 45 degrees.
    ''' </summary>
    Private Sub DoWatermark(ByVal e As ReportPageEventArgs)
        ' Saving transform information for all graphics
        Dim gs As Drawing2D.GraphicsState = e.Graphics.Save()

        ' Setting the watermark origin
        Dim pgSize As Size = e.MarginBounds.Size
        Dim wmOrigin As New Point(pgSize.Width \ 4, 15)
        ' Draw it at four different positions
        e.Graphics.TranslateTransform(wmOrigin.X, wmOrigin.Y)
        e.Graphics.RotateTransform(1)
        e.Graphics.DrawString(Watermark.Text, Watermark.Font, Watermark.FBrush, 0, 0)
        ' Resetting between draws stops the offsets and rotations from adding up; Restore at the
        ' end returns the transform the page had before.
        e.Graphics.ResetTransform()
        wmOrigin = New Point((pgSize.Width \ 4) * 3, pgSize.Height \ 4)
        e.Graphics.TranslateTransform(wmOrigin.X, wmOrigin.Y)
        e.Graphics.RotateTransform(33)
        e.Graphics.DrawString(Watermark.Text, Watermark.Font, Watermark.FBrush, 0, 0)
        e.Graphics.ResetTransform()
        wmOrigin = New Point(pgSize.Width \ 2, pgSize.Height \ 2)
        e.Graphics.TranslateTransform(wmOrigin.X, wmOrigin.Y)
        e.Graphics.RotateTransform(39)
        e.Graphics.DrawString(Watermark.Text, Watermark.Font, Watermark.FBrush, 0, 0)
        e.Graphics.ResetTransform()
        wmOrigin = New Point(pgSize.Width \ 4, (pgSize.Height \ 4) * 3)
        e.Graphics.TranslateTransform(wmOrigin.X, wmOrigin.Y)
        e.Graphics.RotateTransform(45)
        e.Graphics.DrawString(Watermark.Text, Watermark.Font, Watermark.FBrush, 0, 0)

        ' Restoring transform information
        e.Graphics.Restore(gs)
    End Sub

    ''' <summary>
    ''' Writes the item's text with its own alignment, then a horizontal rule, and returns the Y
    ''' below them for the next block.
    ''' </summary>
    Private Function PrintSubHeader(ByVal e As ReportPageEventArgs, _
                                  ByVal Item As TBRrptObj, _
                                    ByVal lclY As Integer) As Integer
        Dim pea As New ReportPageEventArgs(e, mPageNumber, Item.Font, Item.FBrush, 2)
        pea.CurrentY = lclY
        pea.WriteLine(Item.Text, CType(Item.Alignment, ReportLineJustification))
        pea.HorizontalRule(2)
        Return pea.CurrentY
    End Function

    ''' <summary>
    ''' Writes one heading per column whose Field is among the six listed, in Columns order and
    ''' using each column's Name; Site and Subsite, which are written full width under rows, get no
    ''' heading.
    ''' </summary>
    Private Function PrintColumnHeadings(ByVal e As ReportPageEventArgs, _
                                         ByVal Item As TBRrptObj, _
                                      ByVal lclY As Integer) As Integer
        Dim pea As New ReportPageEventArgs(e, mPageNumber, Item.Font, Item.FBrush, 2)
        With pea
            SetLEBrushes(pea)
            .CurrentY = lclY
            For Each c As ReportColumn In Columns
                Select Case c.Field
                    Case "Description", "Code", "Quantity", "Unit", "Rate", "Value"
                        .WriteColumn(c.Name, c, "None")
                End Select
            Next
            .WriteLine()
            .HorizontalRule(1)
        End With

        Return pea.CurrentY
    End Function

    ''' <summary>
    ''' Writes one report line for row r and returns the Y below it. Heading rows (S, H, SH, RH)
    ''' show only an indented Description, while other rows fill each column by Field and leave the
    ''' row's money value in m2 for the series and job sums. n keeps the largest count WriteColumn
    ''' returns, and the closing WriteLine loop moves down that many lines.
    ''' </summary>
    Private Function PrintRates(ByVal e As ReportPageEventArgs, _
                                       ByVal Item As TBRrptObj, _
                                       ByVal lclY As Integer, _
                                         ByVal r As DataRow) As Integer
        Dim pea As New ReportPageEventArgs(e, mPageNumber, Item.Font, Item.FBrush, 2), peat As ReportColumn
        Dim do1 As Integer, n As Integer = 1
        With pea
            .CurrentY = lclY
            SetLEBrushes(pea)
            Dim CurrRowHead As String = IIf(IsDBNull(r("Heads")), "None", r("Heads"))
            ' Indents are 0 for S, 10 for H, 20 for SH and 30 for RH, and the Description column
            ' is widened to the margin width less the indent so that headings span the page.
            If CurrRowHead = "S" Or CurrRowHead = "H" Or CurrRowHead = "RH" Or CurrRowHead = "SH" Then
                Dim Indent As Integer
                Select Case CurrRowHead
                    Case "S"
                        Indent = 0
                    Case "H"
                        Indent = 10
                    Case "RH"
                        Indent = 30
                    Case "SH"
                        Indent = 20
                End Select
                For Each c As ReportColumn In Columns
                    Select Case c.Field
                        Case "Description"
                            peat = New ReportColumn(c.Name, c.Field, 1 + Indent, e.MarginBounds.Width - Indent)
                            n = Math.Max(n, .WriteColumn(r(c.Field), peat, CurrRowHead))
                    End Select

                Next
            Else
                Dim m1, m2, m3 As Double?
                m1 = 0
                m2 = 0
                m3 = 0
                ' Reads Code from DataTable.Rows(mRow), the same row the caller passed as r;
                ' Single holds these seven-digit Codes exactly, so the equality tests below match.
                Dim FloatCode As Single = CType(Me.DataTable.Rows(mRow).Item("Code"), Single)
                Dim code2710123 As Boolean = ((FloatCode > 3109999) And (FloatCode < 3111000))
                Dim code2710126 As Boolean = ((FloatCode > 3129999) And (FloatCode < 3131000))
                Dim code2710123SITE As Boolean = FloatCode = 2710123
                Dim code2710126SITE As Boolean = FloatCode = 2710126
                Dim code2710129 As Boolean = FloatCode = 2710129
                Dim bRateCEr As Boolean
                If JobVersion >= 13 Then
                    bRateCEr = Not IsDBNull(r("MarkUp"))
                Else
                    bRateCEr = False
                End If
                Dim bCalcMethodCandE As Boolean
                If JobVersion >= 13 Then
                    ' True for "C", "E" or "CE", and also for an empty or DBNull CalcMethod, since
                    ' IndexOf of an empty string returns 0.
                    bCalcMethodCandE = "CE".IndexOf(r("CalcMethod").ToString) > -1
                Else
                    bCalcMethodCandE = False
                End If
                For Each c As ReportColumn In Columns
                    Select Case c.Field
                        Case "Site"
                            ' Site is written nearly full width and followed by n line feeds, so
                            ' it sits on its own line or lines above the columns written after it.
                            If bRateCEr = True Or code2710123 = True Or code2710126 = True Or code2710123SITE = True Or code2710126SITE = True Or code2710129 = True Then
                                peat = New ReportColumn(c.Name, c.Field, 1, .MarginBounds.Width - 10)
                                n = Math.Max(n, .WriteColumn(r(c.Field), peat, CurrRowHead))
                                For do1 = 1 To n Step 1
                                    .WriteLine()
                                Next
                                Exit Select
                            End If
                        Case "Subsite"
                            ' And binds tighter than Or here, so Subsite prints for a MarkUp row
                            ' with CalcMethod C or E, or for any of the three single Codes.
                            If bRateCEr = True And bCalcMethodCandE = True Or code2710123SITE = True Or code2710126SITE = True Or code2710129 = True Then

                                peat = New ReportColumn(c.Name, c.Field, 1, .MarginBounds.Width - 10)
                                n = Math.Max(n, .WriteColumn(r(c.Field), peat, CurrRowHead))
                                For do1 = 1 To n Step 1
                                    .WriteLine()
                                Next
                            End If
                            ' CalcMethod G rows get a fixed note in the RG style on a line of its
                            ' own.
                            If mJobVersion >= 13 AndAlso r("CalcMethod").ToString = "G" Then
                                peat = New ReportColumn(c.Name, c.Field, 1, .MarginBounds.Width - 10)
                                .WriteColumn("Discuss with Client and Legal", peat, "RG")
                                .WriteLine()
                            End If

                        Case "Description", "Code", "Unit"
                            n = Math.Max(n, .WriteColumn(r(c.Field), c, CurrRowHead))
                        ' Rate and Quantity both set m2 back to zero, so Value must follow them in
                        ' Columns or the row adds nothing to the sums.
                        Case "Rate"
                            m1 = 0
                            m2 = 0
                            If mJobVersion >= 13 Then
                                Select Case r("CalcMethod").ToString
                                    Case "A", "B", "E"
                                        If Me.IsNoValues = False Then
                                            ' Formatting with PriceFormat and parsing back rounds
                                            ' the rate to that format before it is shown.
                                            m1 = CType(Format(r(c.Field), Me.PriceFormat), Double)
                                            n = Math.Max(n, .WriteColumn(Format(m1, Me.PriceFormat), c, CurrRowHead))
                                        End If
                                    Case "D"
                                        If Me.IsNoValues = False Then
                                            m1 = CType(Format(r(c.Field), Me.PriceFormat), Double)
                                            n = Math.Max(n, .WriteColumn(Format(m1, Me.PriceFormat), c, CurrRowHead))
                                        End If
                                    Case "F"
                                        If Me.IsNoValues = False Then
                                            m1 = CType(Format(r(c.Field), Me.PriceFormat), Double)
                                            n = Math.Max(n, .WriteColumn(Format(m1, Me.PriceFormat), c, CurrRowHead))
                                        End If
                                    Case "G"
                                        If Me.IsNoValues = False Then
                                            n = Math.Max(n, .WriteColumn(r(c.Field), c, CurrRowHead))
                                        End If
                                    ' C writes nothing, while any method not listed shows "-".
                                    Case "C"
                                    Case Else
                                        If Me.IsNoValues = False Then
                                            n = Math.Max(n, .WriteColumn("-", c, CurrRowHead))
                                        End If
                                End Select
                            Else
                                If code2710123 Or code2710126 Then
                                    If Me.IsNoValues = False Then
                                        n = Math.Max(n, .WriteColumn(Format(r(c.Field), Me.PriceFormat), c, CurrRowHead))
                                    End If
                                ElseIf code2710123SITE Or code2710126SITE Then
                                ElseIf code2710129 Then
                                    If Me.IsNoValues = False Then
                                        Dim xm As Integer = 5
                                        ' Shows a percentage label against the summed Quantity of
                                        ' Code 2710126 rows at the same Site and Subsite; the
                                        ' label starts at Columns(5).Left and spans that column
                                        ' plus the Rate column.
                                        m1 = CheckNullToValue(r.Table.Compute("Sum(Quantity)", "Code = 2710126 AND Subsite = '" & r("Subsite").ToString.Replace("'", "''") & "' AND Site = '" & r("Site").ToString.Replace("'", "''") & "'"), 0)
                                        peat = New ReportColumn(c.Name, c.Field, Columns(xm).Left, c.Width + Columns(xm).Width)
                                        n = Math.Max(n, .WriteColumn("% of " + Format(m1, Me.PriceFormat) + " (above)=", peat, CurrRowHead))
                                    End If
                                Else
                                    If Me.IsNoValues = False Then
                                        n = Math.Max(n, .WriteColumn(r(c.Field), c, CurrRowHead))
                                    End If
                                End If
                            End If

                        Case "Quantity"
                            If mJobVersion >= 13 Then
                                m1 = 0
                                m2 = 0
                                ' C, E or an empty method shows no quantity and B shows the row's
                                ' own; otherwise a MarkUp row shows its own, and any other row
                                ' shows the total over every row with its Code, matching the one
                                ' line that stands for them all.
                                If "CE".IndexOf(r("CalcMethod").ToString) > -1 Then

                                ElseIf "B".IndexOf(r("CalcMethod").ToString) > -1 Then
                                    m1 = r(c.Field)
                                    n = Math.Max(n, .WriteColumn(Format(m1, Me.PriceFormat), c, CurrRowHead))
                                Else
                                    If bRateCEr = True Then
                                        n = Math.Max(n, .WriteColumn(Format(r(c.Field), Me.PriceFormat), c, CurrRowHead))
                                    Else
                                        ' Compute returns DBNull when no row matches, and
                                        ' CheckNullToValue turns that into 0.
                                        m1 = CheckNullToValue(r.Table.Compute("Sum(Quantity)", "Code = " & r("Code")), 0)
                                        n = Math.Max(n, .WriteColumn(Format(m1, Me.PriceFormat), c, CurrRowHead))
                                    End If
                                End If

                            Else
                                m1 = 0
                                m2 = 0

                                If code2710123 = True Or code2710126 = True Or code2710123SITE = True Or code2710126SITE = True Then
                                    n = Math.Max(n, .WriteColumn(Format(r(c.Field), Me.PriceFormat), c, CurrRowHead))
                                ElseIf code2710129 = True Then
                                    n = Math.Max(n, .WriteColumn(r(c.Field), c, CurrRowHead))
                                Else
                                    m1 = CheckNullToValue(r.Table.Compute("Sum(Quantity)", "Code = " & r("Code")), 0)
                                    n = Math.Max(n, .WriteColumn(Format(m1, Me.PriceFormat), c, CurrRowHead))
                                End If

                            End If
                        Case "Value"
                            If Me.IsNoValues = False Then
                                m1 = 0
                                m2 = 0
                                If mJobVersion >= 13 Then
                                    ' Methods B, C and E (or empty) and MarkUp rows total Calc by
                                    ' ApplyTo: "U" over rows with the same Code, Site and Subsite,
                                    ' "S" over the same Code and Site, and anything else takes the
                                    ' row's own Calc. Other methods total Calc over every row with
                                    ' the Code.
                                    If "BCE".IndexOf(r("CalcMethod").ToString) > -1 Or bRateCEr = True Then
                                        Select Case r("ApplyTo").ToString
                                            Case "U"
                                                ' Apostrophes in Site and Subsite are doubled so the
                                                ' DataTable filter string keeps its quoting.
                                                m2 = CheckNullToValue(r.Table.Compute("Sum(Calc)", "Code = " & r("Code") & " AND Subsite = '" & r("Subsite").ToString.Replace("'", "''") & "' AND Site = '" & r("Site").ToString.Replace("'", "''") & "'"), 0)
                                            Case "S"
                                                m2 = CheckNullToValue(r.Table.Compute("Sum(Calc)", "Code = " & r("Code") & " AND Site = '" & r("Site").ToString.Replace("'", "''") & "'"), 0)
                                            Case Else
                                                m2 = CType(r("Calc"), Double?)
                                        End Select
                                    Else
                                        m2 = CheckNullToValue(r.Table.Compute("Sum(Calc)", "Code = " & r("Code")), 0)
                                    End If
                                    n = Math.Max(n, .WriteColumn(Format(m2, Me.PriceFormat), c, CurrRowHead))
                                ElseIf code2710123 Then
                                    ' For Codes 3110000 to 3110999, the base is the Site's total
                                    ' Value without the listed codes, and m2 = base × (this Code's
                                    ' Value total at the Site and Subsite) / 10000. A base of
                                    ' 50,000 with a total of 250 gives 1,250.
                                    m1 = CheckNullToValue(r.Table.Compute("Sum(Value)", "NOT (Code IN (2710123,2710126,2710129,3110123,3110126,3110200,3110233,3120123,3120126,3120129,3130123,3130126)) AND Site = '" & r("Site").ToString.Replace("'", "''") & "'"), 0)
                                    m2 = m1
                                    m1 = CheckNullToValue(r.Table.Compute("Sum(Value)", "Code = " & r("Code") & " AND Subsite = '" & r("Subsite").ToString.Replace("'", "''") & "' AND Site = '" & r("Site").ToString.Replace("'", "''") & "'"), 0)
                                    m2 = m2 * (m1 / 10000)
                                    n = Math.Max(n, .WriteColumn(Format(m2, Me.PriceFormat), c, CurrRowHead))
                                ElseIf code2710126 Then
                                    ' For Codes 3130000 to 3130999, after version 5 the excluded
                                    ' list also holds 3120123, 3120126 and 3120129, and m2 = base
                                    ' × ThismRate × Quantity / 10000; a base of 20,000 with 5 and
                                    ' 2 gives 20. Up to version 5, m2 = base × ThismRate / 100.
                                    If Me.JobVersion > 5 Then
                                        m1 = CheckNullToValue(r.Table.Compute("Sum(Value)", "NOT (Code IN (2710123,2710126,2710129,3110123,3110126,3110200,3110233,3120123,3120126,3120129,3130123,3130126)) AND Site = '" & r("Site").ToString.Replace("'", "''") & "'"), 0)
                                    Else
                                        m1 = CheckNullToValue(r.Table.Compute("Sum(Value)", "NOT (Code IN (2710123,2710126,2710129,3110123,3110126,3110200,3110233,3130123,3130126)) AND Site = '" & r("Site").ToString.Replace("'", "''") & "'"), 0)
                                    End If
                                    m2 = m1
                                    If Me.JobVersion > 5 Then
                                        m1 = CheckNullToValue(r.Table.Compute("Sum(ThismRate)", "Code = " & r("Code") & " AND Subsite = '" & r("Subsite").ToString.Replace("'", "''") & "' AND Site = '" & r("Site").ToString.Replace("'", "''") & "'"), 0)
                                        m3 = CheckNullToValue(r.Table.Compute("Sum(Quantity)", "Code = " & r("Code") & " AND Subsite = '" & r("Subsite").ToString.Replace("'", "''") & "' AND Site = '" & r("Site").ToString.Replace("'", "''") & "'"), 0)
                                        m2 = m2 * (m1 * m3 / 10000)
                                    Else
                                        m1 = CheckNullToValue(r.Table.Compute("Sum(ThismRate)", "Code = " & r("Code") & " AND Subsite = '" & r("Subsite").ToString.Replace("'", "''") & "' AND Site = '" & r("Site").ToString.Replace("'", "''") & "'"), 0)
                                        m2 = m2 * (m1 / 100)
                                    End If
                                    n = Math.Max(n, .WriteColumn(Format(m2, Me.PriceFormat), c, CurrRowHead))
                                ElseIf code2710123SITE Or code2710126SITE Then
                                    ' The single SITE codes show their summed Quantity at this
                                    ' Site and Subsite as the value.
                                    m1 = CheckNullToValue(r.Table.Compute("Sum(Quantity)", "Code = " & r("Code") & " AND Subsite = '" & r("Subsite").ToString.Replace("'", "''") & "' AND Site = '" & r("Site").ToString.Replace("'", "''") & "'"), 0)
                                    m2 = m1
                                    n = Math.Max(n, .WriteColumn(Format(m1, Me.PriceFormat), c, CurrRowHead))
                                ElseIf code2710129 Then
                                    ' m2 is the 2710126 Quantity total at the same Site and
                                    ' Subsite times ThismRate / 100, so 400 and 5 give 20.
                                    m1 = CheckNullToValue(r.Table.Compute("Sum(Quantity)", "Code = 2710126 AND Subsite = '" & r("Subsite").ToString.Replace("'", "''") & "' AND Site = '" & r("Site").ToString.Replace("'", "''") & "'"), 0)
                                    m2 = m1
                                    m1 = CheckNullToValue(r.Table.Compute("Sum(ThismRate)", "Code = " & r("Code") & " AND Subsite = '" & r("Subsite").ToString.Replace("'", "''") & "' AND Site = '" & r("Site").ToString.Replace("'", "''") & "'"), 0)
                                    m2 = m2 * (m1 / 100)
                                    n = Math.Max(n, .WriteColumn(Format(m2, Me.PriceFormat), c, CurrRowHead))
                                Else
                                    ' Ordinary rows take the Quantity summed over every row with
                                    ' the Code times this row's Rate, with a null Rate counted as
                                    ' 0; quantities 2 and 3 at 10.00 give 50.00.
                                    m1 = CheckNullToValue(r.Table.Compute("Sum(Quantity)", "Code = " & r("Code")), 0)
                                    m2 = m1 * CheckNullToValue(r("Rate"), 0)
                                    n = Math.Max(n, .WriteColumn(Format(m2, Me.PriceFormat), c, CurrRowHead))
                                End If
                            End If
                    End Select
                Next
                ' Only data rows reach this point, so heading rows never change the totals.
                mSeriesSum += m2
                mJobSum += m2
            End If
            ' Advances past the row by the largest line count that any column needed.
            For do1 = 1 To n Step 1
                .WriteLine()
            Next
            n = 1
            Return pea.CurrentY
        End With
    End Function

    ''' <summary>
    ''' The Nullable overloads return defaultValue when no value is held, and otherwise return the
    ''' held value.
    ''' </summary>
    Public Function CheckNullToValue(ByVal pDec As Nullable(Of Decimal), _
                              ByVal defaultValue As Decimal) As Decimal
        If Not pDec.HasValue Then Return defaultValue
        If IsDBNull(pDec) Then Return defaultValue
        Return pDec.Value
    End Function
    Public Function CheckNullToValue(ByVal pDec As Nullable(Of Single), _
                              ByVal defaultValue As Single) As Single
        If Not pDec.HasValue Then Return defaultValue
        If IsDBNull(pDec) Then Return defaultValue
        Return pDec.Value
    End Function
    ''' <summary>
    ''' DataTable.Compute returns an Object, so this overload takes its results; Compute gives
    ''' DBNull when no row matches the filter, which becomes defaultValue.
    ''' </summary>
    Public Function CheckNullToValue(ByVal pDec As Object, _
                              ByVal defaultValue As Double) As Double
        If pDec Is Nothing Then Return defaultValue
        If IsDBNull(pDec) Then Return defaultValue
        ' Any other value is converted to Double on return, so a value that cannot convert raises
        ' an error here.
        Return pDec
    End Function
    Public Function CheckNullToValue(ByVal pDec As Nullable(Of Integer), _
                              ByVal defaultValue As Integer) As Integer
        If Not pDec.HasValue Then Return defaultValue
        If IsDBNull(pDec) Then Return defaultValue
        Return pDec.Value
    End Function

    ''' <summary>
    ''' Draws from PageBottom wherever the body ended: a rule, then the contractor number with the
    ''' item's alignment unless IsNoValues, and the page number on the right of the same line.
    ''' </summary>
    Private Sub PrintFooter(ByVal e As ReportPageEventArgs, _
                                    ByVal Item As TBRrptObj)
        Dim pea As New ReportPageEventArgs(e, mPageNumber, Item.Font, Item.FBrush, 2)
        With pea
            pea.CurrentY = pea.PageBottom
            .HorizontalRule(2)
            If Me.IsNoValues = False Then
                .Write("Contractor Number:" & Item.Text, CType(Item.Alignment, ReportLineJustification))
            End If
            .Write("Page " & CStr(e.PageNumber), ReportLineJustification.Right)
        End With
    End Sub

    ''' <summary>
    ''' The centered caption and the right-aligned amount share one line between two rules, so
    ''' 1234.5 shows as £1,234.50; the job total goes through this same helper.
    ''' </summary>
    Private Function PrintSeriesSum(ByVal e As ReportPageEventArgs, ByVal Item As TBRrptObj, _
                                      ByVal Value As Double, ByVal SeriesText As String) As Integer
        Dim pea As New ReportPageEventArgs(e, mPageNumber, Item.Font, Item.FBrush, 2)
        With pea
            pea.CurrentY = e.CurrentY
            ' Draws nothing, and leaves the cursor where it was, when the caption line would run
            ' past PageBottom.
            If pea.CurrentY + e.Graphics.MeasureString(SeriesText, Item.Font).Height > e.PageBottom Then Return e.CurrentY
            .HorizontalRule(1)
            .Write(SeriesText, ReportLineJustification.Centered)
            If Me.IsNoValues = False Then

                .Write(Format(Value, "£#,##0.00"), ReportLineJustification.Right)
            End If
            .WriteLine()
            .HorizontalRule(1)
        End With
        Return pea.CurrentY
    End Function

    ''' <summary>
    ''' Writes one summary line, with the series name on the left and its sum on the right,
    ''' shortening the name until it fits beside the amount or, under IsNoValues, within the full
    ''' margin width.
    ''' </summary>
    Private Function PrintSeriesSummaryPage(ByVal e As ReportPageEventArgs, ByVal Item As TBRrptObj, _
                                      ByVal Value As Double, ByVal SeriesText As String) As Integer
        Dim pea As New ReportPageEventArgs(e, mPageNumber, Item.Font, Item.FBrush, 2), maxw As Single, totlen As Single
        With pea
            pea.CurrentY = e.CurrentY
            If Me.IsNoValues = False Then
                maxw = e.MarginBounds.Width - e.Graphics.MeasureString(Format(Value, "£#,##0.00"), .mFont).Width
            Else
                maxw = e.MarginBounds.Width
            End If
            totlen = e.Graphics.MeasureString(SeriesText, .mFont).Width
            ' Each pass strips dots, drops the last two characters and adds "..", so "Drainage
            ' works" becomes "Drainage wor.." and then "Drainage w..".
            While totlen > maxw
                SeriesText = SeriesText.Trim("."c).Substring(0, SeriesText.Trim(".").Length - 2) & ".."
                totlen = e.Graphics.MeasureString(SeriesText, .mFont).Width
            End While
            .Write(SeriesText, ReportLineJustification.Left)
            If Me.IsNoValues = False Then
                .Write(Format(Value, "£#,##0.00"), ReportLineJustification.Right)
            End If
            .WriteLine()
        End With
        Return pea.CurrentY
    End Function

    ''' <summary>
    ''' Copies the back brush, fore brush and font of the six row styles into the given args;
    ''' PrintColumnHeadings and PrintRates call it on each new args object before writing columns.
    ''' </summary>
    Private Sub SetLEBrushes(ByRef pLE As ReportPageEventArgs)
        ' As I have to print the column headings with different formatting brushes etc. I've also got to change these in the PRdoc colunm rather than creating them independantly, else it has no effect!
        With pLE
            .RcolB = Me.colR.BBrush
            .RcolF = Me.colR.FBrush
            .RcolFont = Me.colR.Font
            .RGcolB = Me.colRG.BBrush
            .RGcolF = Me.colRG.FBrush
            .RGcolFont = Me.colRG.Font
            .RHcolB = Me.colRH.BBrush
            .RHcolF = Me.colRH.FBrush
            .RHcolFont = Me.colRH.Font
            .SHcolB = Me.colSH.BBrush
            .SHcolF = Me.colSH.FBrush
            .SHcolFont = Me.colSH.Font
            .HcolB = Me.colH.BBrush
            .HcolF = Me.colH.FBrush
            .HcolFont = Me.colH.Font
            .ScolB = Me.colS.BBrush
            .ScolF = Me.colS.FBrush
            .ScolFont = Me.colS.Font
        End With
    End Sub
#End Region

End Class
