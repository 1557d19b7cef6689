''' <summary>
''' Draws DataGrid text columns whose cell colours come from a row's "Heads" code and from colour
''' preferences saved in the private settings file. The base class reads those preferences once per
''' column instance and turns them into solid brushes, and SetBrushes maps a code to a
''' foreground/background pair. SoRColourTextBoxColumn reads the code from its own row.
''' RateColourTextBoxColumn reads it from the first child row through a named relation.
''' ValColourTextBoxColumn also colours by comparing Quantity with Valuation, and it limits edits
''' against LastValuation. JoinChildTextBoxColumn shows a read-only child field. In every subclass,
''' a selected row keeps the grid's own selection brushes.
''' </summary>
Friend Class BaseTextBoxColumn
Inherits System.Windows.Forms.DataGridTextBoxColumn

    Protected Friend m_RelationName As String
    ''' <summary>
    ''' Each column instance opens its own settings object. It must stay above the colour fields,
    ''' because field initializers run in declaration order and those fields read from it.
    ''' </summary>
    Protected Friend M_AppSett As New AppSettings(AppSettings.Config.PrivateFile)
    ''' <summary>
    ''' When True, the Paint of the Rate and SoR columns passes the incoming brushes through
    ''' unchanged. Only ValColourTextBoxColumn sets it, and nothing here sets it back to False.
    ''' </summary>
    Protected Friend ColAlreadySet As Boolean = False

    ''' <summary>
    ''' A stored setting is parsed with Val and passed to FromArgb as a packed ARGB Integer. If the
    ''' key is missing, a fixed default is used. IIf evaluates both branches, so GetSetting runs
    ''' twice and the FromArgb branch is evaluated even when the default wins.
    ''' </summary>
    Protected Friend clrSeries As System.Drawing.Color = IIf(M_AppSett.GetSetting(TenSoRPrefs.ColourSeries) Is Nothing, System.Drawing.Color.Blue, System.Drawing.Color.FromArgb(Val(M_AppSett.GetSetting(TenSoRPrefs.ColourSeries))))
    Protected Friend clrH As System.Drawing.Color = IIf(M_AppSett.GetSetting(TenSoRPrefs.ColourHeading) Is Nothing, System.Drawing.Color.Red, System.Drawing.Color.FromArgb(Val(M_AppSett.GetSetting(TenSoRPrefs.ColourHeading))))
    Protected Friend clrSH As System.Drawing.Color = IIf(M_AppSett.GetSetting(TenSoRPrefs.ColourSHeading) Is Nothing, System.Drawing.Color.Green, System.Drawing.Color.FromArgb(Val(M_AppSett.GetSetting(TenSoRPrefs.ColourSHeading))))
    Protected Friend clrRH As System.Drawing.Color = IIf(M_AppSett.GetSetting(TenSoRPrefs.ColourRHeading) Is Nothing, System.Drawing.Color.Orange, System.Drawing.Color.FromArgb(Val(M_AppSett.GetSetting(TenSoRPrefs.ColourRHeading))))
    Protected Friend clrJSR As System.Drawing.Color = IIf(M_AppSett.GetSetting(TenSoRPrefs.ColourJSR) Is Nothing, System.Drawing.Color.Black, System.Drawing.Color.FromArgb(Val(M_AppSett.GetSetting(TenSoRPrefs.ColourJSR))))
    Protected Friend clrOther As System.Drawing.Color = IIf(M_AppSett.GetSetting(TenSoRPrefs.ColourRate) Is Nothing, System.Drawing.Color.Black, System.Drawing.Color.FromArgb(Val(M_AppSett.GetSetting(TenSoRPrefs.ColourRate))))

    ''' <summary>
    ''' These background colours pair with the foreground colours above, in the same order: series,
    ''' heading, sub-heading, RH, RG and other.
    ''' </summary>
    Protected Friend clrSeriesB As System.Drawing.Color = IIf(M_AppSett.GetSetting(TenSoRPrefs.ColourSeriesB) Is Nothing, System.Drawing.Color.White, System.Drawing.Color.FromArgb(Val(M_AppSett.GetSetting(TenSoRPrefs.ColourSeriesB))))
    Protected Friend clrHB As System.Drawing.Color = IIf(M_AppSett.GetSetting(TenSoRPrefs.ColourHeadingB) Is Nothing, System.Drawing.Color.White, System.Drawing.Color.FromArgb(Val(M_AppSett.GetSetting(TenSoRPrefs.ColourHeadingB))))
    Protected Friend clrSHB As System.Drawing.Color = IIf(M_AppSett.GetSetting(TenSoRPrefs.ColourSHeadingB) Is Nothing, System.Drawing.Color.White, System.Drawing.Color.FromArgb(Val(M_AppSett.GetSetting(TenSoRPrefs.ColourSHeadingB))))
    Protected Friend clrRHB As System.Drawing.Color = IIf(M_AppSett.GetSetting(TenSoRPrefs.ColourRHeadingB) Is Nothing, System.Drawing.Color.White, System.Drawing.Color.FromArgb(Val(M_AppSett.GetSetting(TenSoRPrefs.ColourRHeadingB))))
    Protected Friend clrJSRB As System.Drawing.Color = IIf(M_AppSett.GetSetting(TenSoRPrefs.ColourJSRB) Is Nothing, System.Drawing.Color.Yellow, System.Drawing.Color.FromArgb(Val(M_AppSett.GetSetting(TenSoRPrefs.ColourJSRB))))
    Protected Friend clrOtherB As System.Drawing.Color = IIf(M_AppSett.GetSetting(TenSoRPrefs.ColourRateB) Is Nothing, System.Drawing.Color.White, System.Drawing.Color.FromArgb(Val(M_AppSett.GetSetting(TenSoRPrefs.ColourRateB))))

    ''' <summary>
    ''' Brushes are built once, when the column is constructed, from the colours already read.
    ''' Assigning a new value to a clr field later does not change its brush.
    ''' </summary>
    Protected Friend brS As New System.Drawing.SolidBrush(clrSeries)
    Protected Friend brH As New System.Drawing.SolidBrush(clrH)
    Protected Friend brSH As New System.Drawing.SolidBrush(clrSH)
    Protected Friend brRH As New System.Drawing.SolidBrush(clrRH)
    Protected Friend brRG As New System.Drawing.SolidBrush(clrJSR)
    Protected Friend brOt As New System.Drawing.SolidBrush(clrOther)

    Protected Friend brSB As New System.Drawing.SolidBrush(clrSeriesB)
    Protected Friend brHB As New System.Drawing.SolidBrush(clrHB)
    Protected Friend brSHB As New System.Drawing.SolidBrush(clrSHB)
    Protected Friend brRHB As New System.Drawing.SolidBrush(clrRHB)
    Protected Friend brRGB As New System.Drawing.SolidBrush(clrJSRB)
    Protected Friend brOtB As New System.Drawing.SolidBrush(clrOtherB)

    ''' <summary>
    ''' These colours are used only by ValColourTextBoxColumn. The first two mark a Quantity that
    ''' falls short of Valuation (VO) and one that reaches it (VU).
    ''' </summary>
    Protected Friend clrVO As System.Drawing.Color = IIf(M_AppSett.GetSetting(TenSoRPrefs.ColourOverV) Is Nothing, System.Drawing.Color.Red, System.Drawing.Color.FromArgb(Val(M_AppSett.GetSetting(TenSoRPrefs.ColourOverV))))
    Protected Friend clrVU As System.Drawing.Color = IIf(M_AppSett.GetSetting(TenSoRPrefs.ColourUnderV) Is Nothing, System.Drawing.Color.Green, System.Drawing.Color.FromArgb(Val(M_AppSett.GetSetting(TenSoRPrefs.ColourUnderV))))
    Protected Friend clrVOB As System.Drawing.Color = IIf(M_AppSett.GetSetting(TenSoRPrefs.ColourOverVB) Is Nothing, System.Drawing.Color.White, System.Drawing.Color.FromArgb(Val(M_AppSett.GetSetting(TenSoRPrefs.ColourOverVB))))
    Protected Friend clrVUB As System.Drawing.Color = IIf(M_AppSett.GetSetting(TenSoRPrefs.ColourUnderVB) Is Nothing, System.Drawing.Color.White, System.Drawing.Color.FromArgb(Val(M_AppSett.GetSetting(TenSoRPrefs.ColourUnderVB))))
    Protected Friend brVO As New System.Drawing.SolidBrush(clrVO)
    Protected Friend brVU As New System.Drawing.SolidBrush(clrVU)
    Protected Friend brVOB As New System.Drawing.SolidBrush(clrVOB)
    Protected Friend brVUB As New System.Drawing.SolidBrush(clrVUB)


    ''' <summary>
    ''' The code must match one of the five cases exactly. For any other code, both ByRef brushes
    ''' keep what the caller passed, which is why every caller loads brOt/brOtB first.
    ''' </summary>
    Friend Sub SetBrushes(ByVal pHeads As String, ByRef foreBrush As System.Drawing.Brush, ByRef backBrush As System.Drawing.Brush)
        Select Case pHeads
            Case "S"
                foreBrush = brS
                backBrush = brSB
            Case "H"
                foreBrush = brH
                backBrush = brHB
            Case "SH"
                foreBrush = brSH
                backBrush = brSHB
            Case "RH"
                foreBrush = brRH
                backBrush = brRHB
            Case "RG"
                foreBrush = brRG
                backBrush = brRGB
        End Select
    End Sub
End Class

Friend Class SoRColourTextBoxColumn
Inherits BaseTextBoxColumn
    Public Sub New(ByVal pAlignment As System.Windows.Forms.HorizontalAlignment, ByVal pFormat As String, ByVal pHeaderText As String, ByVal pMappingName As String, ByVal pNullText As String, ByVal pReadOnly As Boolean, ByVal pWidth As Integer)
        MyBase.Alignment = pAlignment
        MyBase.Format = pFormat
        MyBase.HeaderText = pHeaderText
        MyBase.MappingName = pMappingName
        MyBase.NullText = pNullText
        MyBase.ReadOnly = pReadOnly
        MyBase.Width = pWidth
    End Sub

    Protected Overrides Sub Paint(ByVal g As System.Drawing.Graphics, ByVal bounds As System.Drawing.Rectangle, ByVal source As System.Windows.Forms.CurrencyManager, ByVal rowNum As Integer, ByVal backBrush As System.Drawing.Brush, ByVal foreBrush As System.Drawing.Brush, ByVal alignToRight As Boolean)
        ' Mono paints the grid's empty new-row line through here too; it has no row to colour.
        If rowNum >= source.Count Then
            MyBase.Paint(g, bounds, source, rowNum, backBrush, foreBrush, alignToRight)
            Exit Sub
        End If
        ' The grid must be bound to a DataView, or this cast throws. The row must also have a
        ' "Heads" column.
        Dim CurRow As DataRow = CType(source.List, DataView).Item(rowNum).Row
        Dim Seldet As Boolean
        ' A row counts as selected when the grid hands in a solid brush in the table style's
        ' selection colour. Any other brush type is treated as unselected.
        If TypeOf backBrush Is System.Drawing.SolidBrush Then
            Seldet = CType(backBrush, System.Drawing.SolidBrush).Color.Equals(Me.DataGridTableStyle.SelectionBackColor)
        Else
            Seldet = False
        End If
        ' Selected cells skip recolouring and keep the grid's highlight brushes.
        If ColAlreadySet = False AndAlso Not Seldet Then
            ' These defaults stay in place when Heads is DBNull or holds an unknown code.
            foreBrush = brOt
            backBrush = brOtB
            If Not IsDBNull(CurRow.Item("Heads")) Then
                SetBrushes(CurRow.Item("Heads").ToString, foreBrush, backBrush)
            End If
        End If
        MyBase.Paint(g, bounds, source, rowNum, backBrush, foreBrush, alignToRight)
    End Sub
End Class

Friend Class RateColourTextBoxColumn
Inherits BaseTextBoxColumn

    ''' <summary>
    ''' The relation name is stored in the base field, which this class's Paint uses to find child
    ''' rows.
    ''' </summary>
    Public Sub New(ByVal RelationName As String)
        MyBase.New()
        m_RelationName = RelationName
    End Sub

    Protected Overrides Sub Paint(ByVal g As System.Drawing.Graphics, ByVal bounds As System.Drawing.Rectangle, ByVal source As System.Windows.Forms.CurrencyManager, ByVal rowNum As Integer, ByVal backBrush As System.Drawing.Brush, ByVal foreBrush As System.Drawing.Brush, ByVal alignToRight As Boolean)
        Dim SeldetRate() As DataRow
        Dim Seldet As Boolean
        If TypeOf backBrush Is System.Drawing.SolidBrush Then
            Seldet = CType(backBrush, System.Drawing.SolidBrush).Color.Equals(Me.DataGridTableStyle.SelectionBackColor)
        Else
            Seldet = False
        End If
        If ColAlreadySet = False AndAlso Not Seldet Then
            ' Only the first child row's Heads counts. Unlike the SoR column, nothing checks
            ' rowNum against source.Count before indexing.
            SeldetRate = CType(source.List, DataView).Item(rowNum).Row.GetChildRows(m_RelationName)
            foreBrush = brOt
            backBrush = brOtB
            ' A row with no child rows keeps the "other" brushes.
            If SeldetRate.Length > 0 AndAlso Not IsDBNull(SeldetRate(0).Item("Heads")) Then
                SetBrushes(SeldetRate(0).Item("Heads").ToString, foreBrush, backBrush)
            End If
        End If
        MyBase.Paint(g, bounds, source, rowNum, backBrush, foreBrush, alignToRight)
    End Sub

    ''' <summary>
    ''' Makes the protected HideEditBox reachable from other code in the assembly.
    ''' </summary>
    Friend Sub HideEdit()
        Me.HideEditBox()
    End Sub

End Class

Friend Class JoinChildTextBoxColumn
Inherits RateColourTextBoxColumn
    ''' <summary>
    ''' This private field hides the base m_RelationName. The constructor sets both to the same
    ''' name: the inherited Paint reads the base copy and GetColumnValueAtRow reads this one.
    ''' </summary>
    Private m_RelationName As String
    Private m_ChildField As System.Data.DataColumn
    Private m_Functiontorun As String
    Public Sub New(ByVal RelationName As String, ByVal ChildField As System.Data.DataColumn, Optional ByVal FunctionName As String = "")
        MyBase.New(RelationName)
        m_RelationName = RelationName
        m_ChildField = ChildField
        ' An empty name is stored as Nothing, so GetColumnValueAtRow shows the child text without
        ' calling any method.
        If FunctionName <> "" Then
            m_Functiontorun = FunctionName
        Else
            m_Functiontorun = Nothing
        End If
        MyBase.ReadOnly = True

    End Sub
    ''' <summary>
    ''' The cell shows m_ChildField from the first child row of the current parent row.
    ''' </summary>
    Protected Overrides Function GetColumnValueAtRow(ByVal cm As System.Windows.Forms.CurrencyManager, ByVal RowNum As Integer) As Object
        Try
            Dim SeldetRate() As DataRow = CType(cm.List, DataView).Item(RowNum).Row.GetChildRows(m_RelationName)
            If m_Functiontorun Is Nothing Then
                Return SeldetRate(0).Item(m_ChildField).ToString
            Else

                ' CallByName runs the named method on a new TenSoR instance, passing the child
                ' field's text as the only argument, and the result is converted to String.
                Return CStr(CallByName(New TenSoR, m_Functiontorun, CallType.Method, SeldetRate(0).Item(m_ChildField).ToString))
            End If
        Catch
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Returning 0 means False, so the grid never accepts an edit into this column.
    ''' </summary>
    Protected Overrides Function Commit(ByVal cm As System.Windows.Forms.CurrencyManager, ByVal RowNum As Integer) As Boolean
        Return 0
    End Function
    ''' <summary>
    ''' This property hides the inherited one instead of overriding it. Code that holds a base-typed
    ''' reference reads MyBase.ReadOnly, which the constructor also sets to True.
    ''' </summary>
    Public ReadOnly Property [ReadOnly]() As Boolean
        Get
            Return True
        End Get
    End Property
End Class

Friend Class ValColourTextBoxColumn
    Inherits RateColourTextBoxColumn

    Public Sub New(ByVal RelationName As String)
        MyBase.New(RelationName)
    End Sub

    ''' <summary>
    ''' MyBase here is RateColourTextBoxColumn.Paint, which receives the brushes chosen below.
    ''' </summary>
    Protected Overrides Sub Paint(ByVal g As System.Drawing.Graphics, ByVal bounds As System.Drawing.Rectangle, ByVal source As System.Windows.Forms.CurrencyManager, ByVal rowNum As Integer, ByVal backBrush As System.Drawing.Brush, ByVal foreBrush As System.Drawing.Brush, ByVal alignToRight As Boolean)
        Dim CurRow As DataRow = CType(source.List, DataView).Item(rowNum).Row
        Dim Seldet As Boolean
        If TypeOf backBrush Is System.Drawing.SolidBrush Then
            Seldet = CType(backBrush, System.Drawing.SolidBrush).Color.Equals(Me.DataGridTableStyle.SelectionBackColor)
        Else
            Seldet = False
        End If

        ' Child rows are fetched even when the cell is selected, and their result is ignored in
        ' that case.
        Dim SeldetRate() As DataRow = CurRow.GetChildRows(m_RelationName)
        ' This Paint ignores ColAlreadySet and recomputes the colours on every call.
        If Not Seldet Then
            foreBrush = brOt
            backBrush = brOtB
            If SeldetRate.Length > 0 AndAlso Not IsDBNull(SeldetRate(0).Item("Heads")) Then
                ' The same code-to-brush mapping as SetBrushes.
                Select Case SeldetRate(0).Item("Heads").ToString
                    Case "S"
                        foreBrush = brS
                        backBrush = brSB
                    Case "H"
                        foreBrush = brH
                        backBrush = brHB
                    Case "SH"
                        foreBrush = brSH
                        backBrush = brSHB
                    Case "RH"
                        foreBrush = brRH
                        backBrush = brRHB
                    Case "RG"
                        foreBrush = brRG
                        backBrush = brRGB
                End Select
            End If
            ' The valuation colours override the Heads colours. With Quantity 5 and Valuation 3,
            ' or Valuation DBNull, the cell gets brVU/brVUB. With Quantity 2 and Valuation 3, it
            ' gets brVO/brVOB. The comparison is late-bound on Object values.
            If Not IsDBNull(CurRow.Item("Quantity")) Then
                If IsDBNull(CurRow.Item("Valuation")) Then
                    foreBrush = brVU
                    backBrush = brVUB
                ElseIf CurRow.Item("Quantity") >= CurRow.Item("Valuation") Then
                    foreBrush = brVU
                    backBrush = brVUB
                Else
                    foreBrush = brVO
                    backBrush = brVOB
                End If
                ' Setting the flag makes RateColourTextBoxColumn.Paint pass these brushes through
                ' instead of redoing the Heads lookup. It stays True for every later row this
                ' column paints.
                ColAlreadySet = True
            End If
        End If
        MyBase.Paint(g, bounds, source, rowNum, backBrush, foreBrush, alignToRight)
    End Sub
    ''' <summary>
    ''' When the row has both LastValuation and Valuation, a value lower than LastValuation is
    ''' replaced by LastValuation and the system beeps. For example, with LastValuation 100, typing
    ''' 80 stores 100 and typing 120 stores 120. If either field is DBNull, the typed value is
    ''' stored unchanged.
    ''' </summary>
    Protected Overrides Sub SetColumnValueAtRow(ByVal source As System.Windows.Forms.CurrencyManager, ByVal rowNum As Integer, ByVal value As Object)
        Dim CurRow As DataRow = CType(source.List, DataView).Item(rowNum).Row
        Dim LastVal As Object = CurRow.Item("LastValuation")
        If Not IsDBNull(LastVal) Then
            If IsDBNull(CurRow.Item("Valuation")) Then
                MyBase.SetColumnValueAtRow(source, rowNum, value)
            Else
                ' The comparison is late-bound between the edited value and the row's
                ' LastValuation.
                If value < LastVal Then
                    Beep()
                    MyBase.SetColumnValueAtRow(source, rowNum, LastVal)
                Else
                    MyBase.SetColumnValueAtRow(source, rowNum, value)
                End If
            End If
        Else
            MyBase.SetColumnValueAtRow(source, rowNum, value)
        End If

    End Sub
End Class
