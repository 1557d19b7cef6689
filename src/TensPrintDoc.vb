Imports System.Data
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.ControlChars


''' <summary>
''' Base print document: loads page margins from saved settings, lays out columns and raises
''' ReportBegin, PrintPageBegin, PrintPageBodyStart, PrintPageBodyEnd, PrintPageEnd and ReportEnd,
''' in that order, for derived reports.
''' </summary>
Public Class TensPrintDoc
    Inherits PrintDocument
    Public Enum TenSoRAlign
        Left
        Centre
        Right
        Indent01
        Indent02
        Indent03
        Indent04
        Code
        Description
        Quantity
        Unit
        Rate
        Value
    End Enum

    ''' <summary>
    ''' Holds the style for one report part. The defaults are Arial 10 pixel, black text on a
    ''' transparent background, left alignment, word wrap on and Visible False.
    ''' </summary>
    Public Class TBRrptObj
        Dim mText As String
        Dim mVisible As Boolean
        Dim mFont As Font
        Dim mFBrush As Brush
        Dim mBBrush As Brush
        Dim mAlign As TenSoRAlign
        Dim mWordWrap As Boolean

        Public Sub New()
            Me.New("")
        End Sub

        Public Sub New(ByVal Text As String)
            Me.New(Text, False, New Font("Arial", 10, FontStyle.Regular, GraphicsUnit.Pixel))
        End Sub
        Public Sub New(ByVal Text As String, ByVal Font As Font)
            Me.New(Text, False, Font)
        End Sub

        Public Sub New(ByVal Text As String, ByVal Visible As Boolean, ByVal Font As Font)
            Me.New(Text, Visible, Font, New SolidBrush(Color.Black), New SolidBrush(Color.Transparent), TenSoRAlign.Left, True)
        End Sub

        Public Sub New(ByVal Text As String, ByVal Visible As Boolean, ByVal Font As Font, ByVal Align As TenSoRAlign)
            Me.New(Text, Visible, Font, New SolidBrush(Color.Black), New SolidBrush(Color.Transparent), Align, True)
        End Sub

        Public Sub New(ByVal Text As String, ByVal Visible As Boolean, ByVal Font As Font, ByVal FBrush As Brush, ByVal BBrush As Brush, ByVal Align As TenSoRAlign, ByVal WordWrap As Boolean)
            mText = Text
            mVisible = Visible
            mFont = Font
            mFBrush = FBrush
            mBBrush = BBrush
            mAlign = Align
            mWordWrap = WordWrap
        End Sub

        Public Property Font() As Font
            Get
                Return Me.mFont
            End Get
            Set(ByVal Value As Font)
                Me.mFont = Value
            End Set
        End Property

        Public Property Text() As String
            Get
                Return mText
            End Get
            Set(ByVal Value As String)
                mText = Value
            End Set
        End Property

        Public Property Visible() As Boolean
            Get
                Return mVisible
            End Get
            Set(ByVal Value As Boolean)
                mVisible = Value
            End Set
        End Property

        Public Property FBrush() As Brush
            Get
                Return mFBrush
            End Get
            Set(ByVal Value As Brush)
                mFBrush = Value
            End Set
        End Property

        Public Property BBrush() As Brush
            Get
                Return mBBrush
            End Get
            Set(ByVal Value As Brush)
                mBBrush = Value
            End Set
        End Property

        Public Property Alignment() As TenSoRAlign
            Get
                Return mAlign
            End Get
            Set(ByVal Value As TenSoRAlign)
                mAlign = Value
            End Set
        End Property

        Public Property WordWrap() As Boolean
            Get
                Return mWordWrap
            End Get
            Set(ByVal Value As Boolean)
                mWordWrap = Value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' False until the first OnBeginPrint. Every later print shows the print dialog first.
    ''' </summary>
    Friend BeenHereOnce As Boolean = False
    Friend M_AppSett As New AppSettings(AppSettings.Config.PrivateFile)
    Friend mPageNumber As Integer
    Friend mDT As DataTable
    Friend mDTSettings As TBRrptObj
    Friend mColumns As New ReportColumnCollection
    ''' <summary>
    ''' Two decimals with thousands separators, e.g. 1234.5 prints as "1,234.50".
    ''' </summary>
    Friend PriceFormat As String = "#,##0.00"

    Public Event ReportBegin(ByVal sender As Object, ByVal e As BaseReportPageEventArgs)
    Public Event PrintPageBegin(ByVal sender As Object, ByVal e As BaseReportPageEventArgs)
    Public Event PrintPageBodyStart(ByVal sender As Object, ByVal e As BaseReportPageEventArgs)
    Public Event PrintPageBodyEnd(ByVal sender As Object, ByVal e As BaseReportPageEventArgs)
    Public Event PrintPageEnd(ByVal sender As Object, ByVal e As BaseReportPageEventArgs)
    Public Event ReportEnd(ByVal sender As Object, ByVal e As BaseReportPageEventArgs)

    ''' <summary>
    ''' Index of the next DataTable row to print. Derived reports reset it in BeginPrint.
    ''' </summary>
    Friend mRow As Integer
    Friend mCountOfPages As Integer

    Public Sub New()
        With Me.PrinterSettings
            .FromPage = 1
            .ToPage = 9999
            Dim MarginInit As Short
            Dim MarginConvert As Single
            ' Margins are in hundredths of an inch. A saved margin is multiplied by 3.937
            ' (hundredths of an inch per millimetre) in metric, or by 100 otherwise. For example,
            ' 20 gives CInt(78.74) = 79 in metric.
            If IsMetric() Then
                MarginInit = 50
                MarginConvert = 3.937F
            Else
                MarginInit = 150
                MarginConvert = 100
            End If
            With Me.DefaultPageSettings.Margins
                ' set default paper margins if none are saved (and save them in the unit a saved margin is read in), otherwise use the saved AppSettings values
                If M_AppSett.GetSetting(TenSoRPrefs.RptMarginsLeft) Is Nothing Then
                    .Left = CInt(MarginInit)
                    M_AppSett.SaveSetting(TenSoRPrefs.RptMarginsLeft, (MarginInit / MarginConvert).ToString)
                Else
                    .Left = CInt(M_AppSett.GetSetting(TenSoRPrefs.RptMarginsLeft) * MarginConvert)
                End If

                If M_AppSett.GetSetting(TenSoRPrefs.RptMarginsRight) Is Nothing Then
                    .Right = CInt(MarginInit)
                    M_AppSett.SaveSetting(TenSoRPrefs.RptMarginsRight, (MarginInit / MarginConvert).ToString)
                Else
                    .Right = CInt(M_AppSett.GetSetting(TenSoRPrefs.RptMarginsRight) * MarginConvert)
                End If

                If M_AppSett.GetSetting(TenSoRPrefs.RptMarginsTop) Is Nothing Then
                    .Top = CInt(MarginInit)
                    M_AppSett.SaveSetting(TenSoRPrefs.RptMarginsTop, (MarginInit / MarginConvert).ToString)
                Else
                    .Top = CInt(M_AppSett.GetSetting(TenSoRPrefs.RptMarginsTop) * MarginConvert)
                End If

                If M_AppSett.GetSetting(TenSoRPrefs.RptMarginsBottom) Is Nothing Then
                    .Bottom = CInt(MarginInit)
                    M_AppSett.SaveSetting(TenSoRPrefs.RptMarginsBottom, (MarginInit / MarginConvert).ToString)
                Else
                    .Bottom = CInt(M_AppSett.GetSetting(TenSoRPrefs.RptMarginsBottom) * MarginConvert)
                End If
            End With
        End With
    End Sub

    ''' <summary>
    ''' These are public so a derived report can raise each event with its own page arguments.
    ''' </summary>
    Public Sub OnReportBegin(ByVal sender As Object, ByVal e As BaseReportPageEventArgs)
        RaiseEvent ReportBegin(sender, e)
    End Sub

    Public Sub OnPrintPageBegin(ByVal sender As Object, ByVal e As BaseReportPageEventArgs)
        RaiseEvent PrintPageBegin(sender, e)
    End Sub

    Public Sub OnPrintPageBodyStart(ByVal sender As Object, ByVal e As BaseReportPageEventArgs)
        RaiseEvent PrintPageBodyStart(sender, e)
    End Sub

    Public Sub OnPrintPageBodyEnd(ByVal sender As Object, ByVal e As BaseReportPageEventArgs)
        RaiseEvent PrintPageBodyEnd(sender, e)
    End Sub

    Public Sub OnPrintPageEnd(ByVal sender As Object, ByVal e As BaseReportPageEventArgs)
        RaiseEvent PrintPageEnd(sender, e)
    End Sub

    Public Sub OnReportEnd(ByVal sender As Object, ByVal e As BaseReportPageEventArgs)
        RaiseEvent ReportEnd(sender, e)
    End Sub

    Public Property DataTable() As DataTable
        Get
            Return mDT
        End Get
        Set(ByVal value As DataTable)
            mDT = value
        End Set
    End Property

    Public Property Columns() As ReportColumnCollection
        Get
            Return mColumns
        End Get
        Set(ByVal value As ReportColumnCollection)
            mColumns = value
        End Set
    End Property

    ''' <summary>
    ''' Writes the item's text as one line at lclY and returns the Y below it.
    ''' </summary>
    Friend Function PrintHeader(ByVal e As BaseReportPageEventArgs, ByVal Item As TBRrptObj, ByVal lclY As Integer) As Integer
        Dim rpe As New ReportPageEventArgs(e, mPageNumber, Item.Font, Item.FBrush, 2)
        rpe.CurrentY = lclY
        rpe.WriteLine(Item.Text, Item.Alignment)
        PrintHeader = rpe.CurrentY
    End Function

    ''' <summary>
    ''' A Width of -1 takes WidthPercentage of the margin width, or 75 if that is also -1. For
    ''' example, 20% of 700 gives 140. A Left of -1 places the column directly after the previous
    ''' one, counting from 0.
    ''' </summary>
    Friend Sub SetColumnWidths(ByVal e As BaseReportPageEventArgs)
        'this is called to determine how much space would be allowed for each column to be printer on each line
        Dim c As ReportColumn
        Dim lclLeft As Integer = 0

        For Each c In Columns
            If c.Width = -1 And Not c.WidthPercentage = -1 Then
                c.Width = e.MarginBounds.Width * (c.WidthPercentage / 100)
            ElseIf c.Width = -1 Then
                c.Width = 75
            End If
            If c.Left = -1 Then c.Left = lclLeft
            lclLeft = c.Left + c.Width
        Next
    End Sub

    ''' <summary>
    ''' Mono's printer graphics places text in points rather than in hundredths of an inch, so text
    ''' lands out of place or off the page. There each printed page is drawn as the preview draws
    ''' it, on a picture of the page, and the picture is printed.
    ''' </summary>
    Protected Overrides Sub OnPrintPage(ByVal e As PrintPageEventArgs)
        If Not OnMono OrElse PrintController Is Nothing OrElse PrintController.IsPreview Then
            MyBase.OnPrintPage(e)
            Return
        End If
        Using page As New Bitmap(e.PageBounds.Width, e.PageBounds.Height), g As Graphics = Graphics.FromImage(page)
            g.Clear(Color.White)
            Dim onPage As New PrintPageEventArgs(g, e.MarginBounds, e.PageBounds, e.PageSettings)
            MyBase.OnPrintPage(onPage)
            e.HasMorePages = onPage.HasMorePages
            e.Cancel = onPage.Cancel
            e.Graphics.DrawImage(page, e.PageBounds)
        End Using
    End Sub

    ''' <summary>
    ''' The first print goes ahead without a dialog. After that, OK or Yes applies the chosen
    ''' printer and raises BeginPrint, and Cancel, Abort or No cancels the print.
    ''' </summary>
    Protected Overrides Sub OnBeginPrint(ByVal e As PrintEventArgs)
        If BeenHereOnce Then
            Dim pd As New PrintDialog
            pd.Document = Me
            ' The dialog opens on the current printer settings.
            pd.PrinterSettings = Me.PrinterSettings
            Select Case pd.ShowDialog
                Case DialogResult.OK, System.Windows.Forms.DialogResult.Yes
                    Me.PrinterSettings = pd.PrinterSettings
                    ' This is the only place the BeginPrint event is raised, which derived reports
                    ' use to reset their page and row counters.
                    MyBase.OnBeginPrint(e)
                Case DialogResult.Cancel, DialogResult.Abort, DialogResult.No
                    e.Cancel = True
            End Select
        End If
        BeenHereOnce = True
    End Sub
End Class

''' <summary>What differs between the machines the program runs on.</summary>
Friend Module Host
    ''' <summary>Whether the program runs on Mono, whose Windows Forms and printing differ from Windows'.</summary>
    Friend ReadOnly OnMono As Boolean = Type.GetType("Mono.Runtime") IsNot Nothing

    ''' <summary>
    ''' When an empty list gets its first row, Mono's CurrencyManager raises PositionChanged before
    ''' ItemChanged, so Mono's DataGrid moves its current cell to a row it has not made yet: the
    ''' move throws before the grid makes its rows and leaves its "setting current cell" flag set,
    ''' and the grid takes no more cell edits. There a refresh of the list makes the rows (the grid
    ''' ignores the move while the flag is set), and then the flag is cleared.
    ''' </summary>
    Friend Sub ReleaseCurrentCell(ByVal pGrid As DataGrid)
        If Not OnMono Then Exit Sub
        Dim flag As Reflection.FieldInfo = GetType(DataGrid).GetField("setting_current_cell", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        If Not CBool(flag.GetValue(pGrid)) Then Exit Sub
        CType(pGrid.BindingContext(pGrid.DataSource, pGrid.DataMember), CurrencyManager).Refresh()
        flag.SetValue(pGrid, False)
    End Sub

    ''' <summary>
    ''' Mono's DataGrid ends a cell's edit through the column of the table style it shows, so when
    ''' that style is removed while a cell is in edit, the removed column's edit box stays on the
    ''' grid and what was typed in it is never taken. There the edit is ended through the style's
    ''' own column before the style goes.
    ''' </summary>
    Friend Sub EndStyleEdit(ByVal pGrid As DataGrid, ByVal pStyle As DataGridTableStyle)
        If OnMono Then pGrid.EndEdit(pStyle.GridColumnStyles(pGrid.CurrentCell.ColumnNumber), pGrid.CurrentCell.RowNumber, False)
    End Sub

    ''' <summary>
    ''' Mono's DataGrid keeps its selected rows when it is bound to another list, and a click in it
    ''' then fails on a selected row that the new list doesn't have. There this drops the selection.
    ''' </summary>
    Friend Sub DropSelection(ByVal pGrid As DataGrid)
        If OnMono Then CType(GetType(DataGrid).GetField("selected_rows", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(pGrid), Hashtable).Clear()
    End Sub

    ''' <summary>
    ''' A folder as the argument of a program started. Mono splits the arguments as a shell does,
    ''' where the "\" that ends a folder is an unfinished escape and the start fails; in single
    ''' quotes the folder stands as written.
    ''' </summary>
    Friend Function FolderArgument(ByVal pFolder As String) As String
        Return If(OnMono, "'" & pFolder & "'", pFolder)
    End Function

    ''' <summary>Whether this machine's region measures in millimetres rather than inches.</summary>
    Friend Function IsMetric() As Boolean
        Return Globalization.RegionInfo.CurrentRegion.IsMetric
    End Function

    ''' <summary>
    ''' Mono's preview window has a Print button that does nothing, and it leaves the document on
    ''' its preview controller; there the button prints the document to the printer.
    ''' </summary>
    Friend Sub PrintFromPreview(ByVal pPreview As PrintPreviewDialog)
        If Not OnMono Then Exit Sub
        For Each c As Control In pPreview.Controls
            If TypeOf c Is ToolBar Then AddHandler CType(c, ToolBar).ButtonClick, Sub(sender As Object, e As ToolBarButtonClickEventArgs)
                                                                                     If Not Equals(e.Button.Tag, 0) Then Exit Sub
                                                                                     pPreview.Document.PrintController = New StandardPrintController
                                                                                     pPreview.Document.Print()
                                                                                 End Sub
        Next
    End Sub
End Module
