' Lets the user set four report margins, loads them from and saves them to private application
' settings, and draws a scaled page preview with the margins. The load handler fixes the preview
' page's position and size in a 120-unit square from the default page settings, and the paint
' handler reads them. Every spinner change repaints the preview, which converts millimetres or
' inches into preview units. OK writes all four values back before closing.
Option Explicit On 


Public Class frmDLGPrinterMargins
    ''' <summary>
    ''' Settings store read by the load handler for the starting values and written by the OK
    ''' handler.
    ''' </summary>
    Private M_AppSett As New AppSettings(AppSettings.Config.PrivateFile)

    ''' <summary>
    ''' Its dash style is set to Dash in the load handler, so it draws dashed only after the form
    ''' has loaded.
    ''' </summary>
    Private DottedPen As New Pen(Color.Black)
    Private DottedBrush As System.Drawing.Brush = New System.Drawing.Drawing2D.HatchBrush(System.Drawing.Drawing2D.HatchStyle.DashedHorizontal, Color.Black, Color.White)

    ''' <summary>
    ''' Preview page rectangle, set once in the load handler and reused by every paint.
    ''' </summary>
    Dim iLeft As Short
    Dim iTop As Short
    Dim iWidth As Short
    Dim iHeight As Short

    ''' <summary>
    ''' Margins in preview units, recomputed on each paint.
    ''' </summary>
    Dim iLeftMargin As Short
    Dim iTopMargin As Short
    Dim iRightMargin As Short
    Dim iBottomMargin As Short

    ''' <summary>
    ''' New page settings, which take their paper size and orientation from the default printer;
    ''' they fix the preview's proportions.
    ''' </summary>
    Private ps As New Printing.PageSettings

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' All four spinner values are saved before Me.Close.
        M_AppSett.SaveSetting(TenSoRPrefs.RptMarginsLeft, udLeft.Value)
        M_AppSett.SaveSetting(TenSoRPrefs.RptMarginsRight, udRight.Value)
        M_AppSett.SaveSetting(TenSoRPrefs.RptMarginsTop, udTop.Value)
        M_AppSett.SaveSetting(TenSoRPrefs.RptMarginsBottom, udBottom.Value)

        Me.Close()

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
    End Sub

    Private Sub frmDLGPrinterMargins_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim bMetric As Boolean = IsMetric()
        ' Mono docks each box's text over its spinner, and right-aligned figures fall under it;
        ' brought to the front, the text is docked after the spinner, in the room it leaves.
        If OnMono Then
            For Each ud As NumericUpDown In New NumericUpDown() {udLeft, udTop, udRight, udBottom}
                ud.Controls(1).BringToFront()
            Next
        End If
        If bMetric Then
            lblInfo.Text = "Enter Margins in Millimeters(mm)"
            udLeft.DecimalPlaces = 0
            udTop.DecimalPlaces = 0
            udRight.DecimalPlaces = 0
            udBottom.DecimalPlaces = 0
        Else
            lblInfo.Text = "Enter Margins in Inches(in)"
            udLeft.DecimalPlaces = 2
            udTop.DecimalPlaces = 2
            udRight.DecimalPlaces = 2
            udBottom.DecimalPlaces = 2
        End If

        ' A missing setting takes a default of 25 mm or 1 inch; a stored value above the spinner's
        ' Maximum is clamped to it. There is no matching check against Minimum.
        If M_AppSett.GetSetting(TenSoRPrefs.RptMarginsLeft) Is Nothing Then
            udLeft.Value = CDec(IIf(bMetric, 25, 1))
        Else
            udLeft.Value = CDec(IIf(M_AppSett.GetSetting(TenSoRPrefs.RptMarginsLeft) > udLeft.Maximum, udLeft.Maximum, M_AppSett.GetSetting(TenSoRPrefs.RptMarginsLeft)))
        End If

        If M_AppSett.GetSetting(TenSoRPrefs.RptMarginsRight) Is Nothing Then
            udRight.Value = CDec(IIf(bMetric, 25, 1))
        Else
            udRight.Value = CDec(IIf(M_AppSett.GetSetting(TenSoRPrefs.RptMarginsRight) > udRight.Maximum, udRight.Maximum, M_AppSett.GetSetting(TenSoRPrefs.RptMarginsRight)))
        End If

        If M_AppSett.GetSetting(TenSoRPrefs.RptMarginsTop) Is Nothing Then
            udTop.Value = CDec(IIf(bMetric, 25, 1))
        Else
            udTop.Value = CDec(IIf(M_AppSett.GetSetting(TenSoRPrefs.RptMarginsTop) > udTop.Maximum, udTop.Maximum, M_AppSett.GetSetting(TenSoRPrefs.RptMarginsTop)))
        End If

        If M_AppSett.GetSetting(TenSoRPrefs.RptMarginsBottom) Is Nothing Then
            udBottom.Value = CDec(IIf(bMetric, 25, 1))
        Else
            udBottom.Value = CDec(IIf(M_AppSett.GetSetting(TenSoRPrefs.RptMarginsBottom) > udBottom.Maximum, udBottom.Maximum, M_AppSett.GetSetting(TenSoRPrefs.RptMarginsBottom)))
        End If

        DottedPen.DashStyle = Drawing2D.DashStyle.Dash

        If ps.Landscape Then

            ' PaperSize is in hundredths of an inch. For Letter portrait (850 x 1100), iWidth =
            ' CShort(77.27) = 77 and iHeight = 100, so iLeft = CShort(21.5) = 22 (rounded to even)
            ' and iTop = 10, which centres the page in 120 units.
            iWidth = 100
            iHeight = CShort(ps.PaperSize.Width / ps.PaperSize.Height * 100)

            iLeft = CShort((120 - iWidth) / 2)
            iTop = CShort((120 - iHeight) / 2)

        Else

            iWidth = CShort(ps.PaperSize.Width / ps.PaperSize.Height * 100)
            iHeight = 100

            iLeft = CShort((120 - iWidth) / 2)
            iTop = CShort((120 - iHeight) / 2)

        End If
    End Sub

    Private Sub udSelectAll(ByVal sender As Object, ByVal e As System.EventArgs) Handles udBottom.Enter, udLeft.Enter, udRight.Enter, udTop.Enter
        Dim udTmp As NumericUpDown = CType(sender, NumericUpDown)
        ' Selects all text on entry, so typing replaces the old value.
        udTmp.Select(0, udTmp.Text.Length)
    End Sub


    Private Sub ud_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles udTop.ValueChanged, udRight.ValueChanged, udLeft.ValueChanged, udBottom.ValueChanged
        ' Any value change redraws the preview with the new margins.
        PictureBox1.Invalidate()

    End Sub

    Private Sub PictureBox1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox1.Paint
        ' Divisor that turns a margin value into preview units. In metric, 25 mm / 3.937 = 6.35,
        ' which gives 6. In inches, for Letter portrait it is 0.01 * 1100 / 100 = 0.11, so 1 inch
        ' / 0.11 = 9.09, which gives 9.
        Dim iFOR_PrntMarginconv As Single
        If IsMetric() Then
            iFOR_PrntMarginconv = 3.937
        Else
            iFOR_PrntMarginconv = 0.01 * (If(ps.Landscape, ps.PaperSize.Width, ps.PaperSize.Height) / iHeight)
        End If

        If ps.Landscape Then

            iLeftMargin = CShort(CSng(udLeft.Value) / iFOR_PrntMarginconv)
            iTopMargin = CShort(CSng(udTop.Value) / iFOR_PrntMarginconv)
            iRightMargin = CShort(CSng(udRight.Value) / iFOR_PrntMarginconv)
            iBottomMargin = CShort(CSng(udBottom.Value) / iFOR_PrntMarginconv)

            Console.WriteLine(String.Format("Landscape - L{0}:T{1}:W{2}:H{3}  :LM{4}:TM{5}:RM{6}:BM{7}  : PR{8}", iLeft, iTop, iWidth, iHeight, iLeftMargin, iTopMargin, iRightMargin, iBottomMargin, iFOR_PrntMarginconv))
        Else
            iLeftMargin = CShort(CSng(udLeft.Value) / iFOR_PrntMarginconv)
            iTopMargin = CShort(CSng(udTop.Value) / iFOR_PrntMarginconv)
            iRightMargin = CShort(CSng(udRight.Value) / iFOR_PrntMarginconv)
            iBottomMargin = CShort(CSng(udBottom.Value) / iFOR_PrntMarginconv)

            Console.WriteLine(String.Format("Portrait - L{0}:T{1}:W{2}:H{3}  :LM{4}:TM{5}:RM{6}:BM{7}  : PR{8}", iLeft, iTop, iWidth, iHeight, iLeftMargin, iTopMargin, iRightMargin, iBottomMargin, iFOR_PrntMarginconv))
        End If

        ' Page outline and white fill come first; the dashed margin box goes inside them.
        e.Graphics.DrawRectangle(Pens.Black, iLeft, iTop, iWidth, iHeight)
        e.Graphics.FillRectangle(Brushes.White, iLeft, iTop, iWidth, iHeight)

        e.Graphics.DrawRectangle(DottedPen, iLeft + iLeftMargin, iTop + iTopMargin, iWidth - iLeftMargin - iRightMargin, iHeight - iTopMargin - iBottomMargin)
        ' The hatch fill is inset by 1 unit and shrunk by 2 on each axis, so it lies inside the
        ' dashed outline.
        e.Graphics.FillRectangle(DottedBrush, iLeft + iLeftMargin + 1, iTop + iTopMargin + 1, iWidth - iLeftMargin - iRightMargin - 2, iHeight - iTopMargin - iBottomMargin - 2)

    End Sub

    Private Sub ud_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles udTop.Leave, udRight.Leave, udLeft.Leave, udBottom.Leave
        Dim ud As NumericUpDown = CType(sender, NumericUpDown)

        ' Repaints only when the value lies strictly between the spinner's limits.
        If (ud.Value > ud.Minimum) And (ud.Value < ud.Maximum) Then
            PictureBox1.Invalidate()
        End If

    End Sub


End Class
