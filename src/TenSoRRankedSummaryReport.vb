' Prints a DataTable as a ranked summary report. BeginPrint resets the page counter and the row
' cursor mRow. Each PrintPage draws the title, column headings, as many rows as fit and a footer,
' raising the base class's report and page events in between. mRow carries over from page to page,
' so each page resumes at the first row not yet printed, and HasMorePages follows from it.
Imports System.Drawing.Printing
Imports System.Data
Imports System.Math

Public Class TenSoRRankedSummaryReport
    Inherits TensPrintDoc

    ''' <summary>
    ''' Text, font, brushes and alignment for the title, footer and body rows; SetLEBrushes reads
    ''' all three, so they must be set before printing.
    ''' </summary>
    Public Property colTitle As TBRrptObj
    Public Property colFooter As TBRrptObj
    Public Property colContLine As TBRrptObj

    Public Sub New()
        MyBase.New()

    End Sub
    Public Sub New(ByVal DataTable As DataTable)
        ' Default items are black Arial, 10 pixels, left-aligned, so the default footer reads
        ' "Job:Footer".
        Me.New(New TBRrptObj("Title"), New TBRrptObj("Footer"), New TBRrptObj("ContLine"), DataTable)
    End Sub

    Public Sub New(ByVal colTitle As TBRrptObj, ByVal colFooter As TBRrptObj, ByVal colContLine As TBRrptObj, ByVal DataTable As DataTable)
        ' Runs the base constructor, which loads or seeds the page margins from the saved
        ' settings.
        Me.New()

        Me.colTitle = colTitle
        Me.colFooter = colFooter
        Me.colContLine = colContLine
        Me.DataTable = DataTable
    End Sub

    Private Sub ReportDocument_BeginPrint(ByVal sender As Object, ByVal e As PrintEventArgs) Handles Me.BeginPrint
        ' Resetting here lets a second print or preview of the same document start again at page 1
        ' and the first row.
        mPageNumber = 0
        mRow = 0
    End Sub

    Private Sub ReportDocument_PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs) Handles Me.PrintPage
        mPageNumber += 1
        Dim pageFont As New Font("Arial", 10, FontStyle.Regular, GraphicsUnit.Pixel)
        Dim pageBrush As New SolidBrush(Color.Black)
        Dim rpe As New ReportPageRSEventArgs(e, mPageNumber, pageFont,
                                             pageBrush, 2)
        'If the first page then raise the ReportBegin event
        If mPageNumber = 1 Then
            OnReportBegin(Me, rpe)
        End If
        SetColumnWidths(rpe)
        OnPrintPageBegin(Me, rpe)
        rpe.CurrentY = PrintHeader(rpe, colTitle, rpe.CurrentY)
        OnPrintPageBodyStart(Me, rpe)
        ' Print each line of the document.
        If mRow <= DataTable.Rows.Count Then
            rpe.CurrentY = PrintColumnHeadings(rpe, colContLine, rpe.CurrentY)
        End If
        ' EndOfPage is checked only before each row, so a row begun near the bottom is written
        ' whole. With 25 rows and room for 20, page 1 prints rows 0–19 and leaves mRow at 20; page
        ' 2 prints rows 20–24, and HasMorePages becomes False.
        While Not rpe.EndOfPage And (mRow <= DataTable.Rows.Count - 1)
            rpe.CurrentY = PrintContLines(rpe, colContLine, rpe.CurrentY, DataTable.Rows(mRow))
            mRow += 1
        End While
        rpe.HasMorePages = (mRow <= DataTable.Rows.Count - 1)
        OnPrintPageBodyEnd(Me, rpe)
        PrintFooter(rpe, colFooter)
        OnPrintPageEnd(Me, rpe)
        If rpe.HasMorePages = False Then
            OnReportEnd(Me, rpe)
        End If
        ' rpe is a separate object, so its outcome must be copied back for the print framework to
        ' see it.
        e.Cancel = rpe.Cancel
        e.HasMorePages = rpe.HasMorePages
        pageFont.Dispose()
        pageBrush.Dispose()
    End Sub

    Private Function PrintColumnHeadings(ByVal e As ReportPageRSEventArgs, ByVal Item As TBRrptObj, ByVal lclY As Integer) As Integer
        Dim rpe As New ReportPageRSEventArgs(e, mPageNumber, Item.Font, Item.FBrush, 2)
        With rpe
            SetLEBrushes(rpe)
            .CurrentY = lclY
            Dim col As ReportColumn
            For Each col In Columns
                Select Case col.Field
                    ' These four fields are right-aligned to sit over their numbers; data rows
                    ' right-align every field except ContName.
                    Case "Price", "cntDoesntDo", "cntDisQual", "Rank"
                        .WriteColumn(col.Name, col, ReportLineJustification.Right)
                    Case Else
                        .WriteColumn(col.Name, col, ReportLineJustification.Left)
                End Select
            Next
            .WriteLine()
            .HorizontalRule(1)
        End With
        PrintColumnHeadings = rpe.CurrentY
    End Function

    Private Function PrintContLines(ByVal e As ReportPageRSEventArgs, ByVal Item As TBRrptObj, ByVal lclY As Integer, ByVal r As DataRow) As Integer
        Dim rpe As New ReportPageRSEventArgs(e, mPageNumber, Item.Font, Item.FBrush, 2)
        With rpe
            .CurrentY = lclY
            SetLEBrushes(rpe)
            ' The row's height is the largest value WriteColumn returns across its columns. If
            ' ContName wraps to 3 lines and the rest take 1, three WriteLine calls move the next
            ' row below the tallest cell.
            Dim thisnnuallineheight As Integer = 1
            Dim tnnualnblines As Integer = 0
            Dim col As ReportColumn
            For Each col In Columns
                Select Case col.Field
                    Case "ContName"
                        tnnualnblines = .WriteColumn(CStr(r(col.Field)), col, ReportLineJustification.Left)
                        If tnnualnblines > thisnnuallineheight Then thisnnuallineheight = tnnualnblines
                    Case "Price"
                        ' PriceFormat is "#,##0.00", so 1234.5 prints as "1,234.50".
                        tnnualnblines = .WriteColumn(Format(r(col.Field), PriceFormat), col, ReportLineJustification.Right)
                        If tnnualnblines > thisnnuallineheight Then thisnnuallineheight = tnnualnblines
                    Case Else
                        ' Every other field prints as a whole number with separators, so 12345.6
                        ' prints as "12,346".
                        tnnualnblines = .WriteColumn(Format(r(col.Field), "#,##0"), col, ReportLineJustification.Right)
                        If tnnualnblines > thisnnuallineheight Then thisnnuallineheight = tnnualnblines
                End Select
            Next
            Dim i As Integer
            For i = 1 To thisnnuallineheight
                .WriteLine()
            Next
            thisnnuallineheight = 1
        End With
        PrintContLines = rpe.CurrentY
    End Function

    Private Sub PrintFooter(ByVal e As ReportPageRSEventArgs, ByVal Item As TBRrptObj)
        Dim rpe As New ReportPageRSEventArgs(e, mPageNumber, Item.Font, Item.FBrush, 2)
        With rpe
            ' The footer is placed from the page bottom, whatever height the body reached.
            .CurrentY = .PageBottom
            .HorizontalRule(2)
            .Write("Job:" & Item.Text, Item.Alignment)
            .Write("Page " & CStr(e.PageNumber), ReportLineJustification.Right)
        End With
    End Sub

    ''' <summary>
    ''' Copies the title, footer and body styles onto the page arguments that the column writers
    ''' draw with.
    ''' </summary>
    Private Sub SetLEBrushes(ByRef pLE As ReportPageRSEventArgs)
        With pLE
            .ContLinecolB = colContLine.BBrush
            .ContLinecolF = colContLine.FBrush
            .ContLinecolFont = colContLine.Font
            .FootercolB = colFooter.BBrush
            .FootercolF = colFooter.FBrush
            .FootercolFont = colFooter.Font
            .TitlecolB = colTitle.BBrush
            .TitlecolF = colTitle.FBrush
            .TitlecolFont = colTitle.Font
        End With
    End Sub
End Class
