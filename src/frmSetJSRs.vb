''' <summary>
''' Shows one rate text box and one name label per contractor in a panel, and enables OK once enough
''' rates are filled in. The first row comes from the designer and the rest are built at run time.
''' Setting JSR fills the coding and job value boxes, then calls SetJSRs to lay out the rows.
''' Reading JSR writes each box's rate back into the stored JSRs, using the index in the box's name.
''' A placeholder text stands for Double.MinValue both ways.
''' </summary>
Public Class frmSetJSRs
    Private Const sNOTSETYET = "<not set yet>"
    Private m_JSRitms As JSRs
    Public Property JSR() As JSRItemRates
        Get
            Dim d As New JSRItemRates
            d.Coding = Val(txtCoding.Text)
            d.JobValue = Val(txtJobValue.Text)
            d.JSRs = m_JSRitms
            Dim c As Control
            For Each c In pnlContIDs.Controls
                If TypeOf c Is TextBox Then
                    If c.Text = sNOTSETYET Then
                        ' TrimStart removes any leading characters found in "txtContRate", and
                        ' digits are not among them, so "txtContRate12" gives index 12.
                        d.JSRs.Item(CInt(Val(c.Name.TrimStart("txtContRate".ToCharArray))), False).Rate = Double.MinValue
                    Else
                        ' The boxes show "n4" with group separators, which Val would stop at.
                        d.JSRs.Item(CInt(Val(c.Name.TrimStart("txtContRate".ToCharArray))), False).Rate = Val(c.Text.Replace(Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, String.Empty))
                    End If
                End If
            Next
            Return d
        End Get
        Set(ByVal Value As JSRItemRates)
            txtCoding.Text = Value.Coding
            txtJobValue.Text = Value.JobValue
            SetJSRs(Value.JSRs)
            m_JSRitms = Value.JSRs
        End Set
    End Property
    Public Sub SetJSRs(ByVal pJSR As JSRs)
        Dim iCount As Integer = pJSR.Count
        'first set up the contractors and their associated rates.
        txtContRate0.Text = IIf(pJSR.Item(0, False).Rate = Double.MinValue, sNOTSETYET, pJSR.Item(0, False).Rate.ToString("n4"))
        lblContID0.Text = pJSR.Item(0, False).ContName
        ' The form grows by one row height plus a 2-pixel gap per row, capped at 10 rows: 5
        ' contractors add 3 rows, and 20 contractors add 10.
        If iCount > 12 Then
            Me.Height = Me.Height + (txtContRate0.Height + 2) * 10
        Else
            Me.Height = Me.Height + (txtContRate0.Height + 2) * (iCount - 2)
        End If
        Console.WriteLine("NoOfJSRs=" & iCount)
        Dim i As Integer
        For i = 1 To iCount - 1
            Dim tb As New TextBox
            tb.Name = "txtContRate" & i.ToString
            tb.Text = IIf(pJSR.Item(i, False).Rate = Double.MinValue, sNOTSETYET, pJSR.Item(i, False).Rate.ToString("n4"))
            tb.Left = txtContRate0.Left
            ' This relies on the panel holding txtContRate0 and lblContID0 first, followed by the
            ' tb/lb pairs in order. Index (i-1)*2+1 is then the previous row's label, and the new
            ' row goes 2 pixels below it.
            tb.Top = pnlContIDs.Controls((i - 1) * 2 + 1).Top + pnlContIDs.Controls((i - 1) * 2 + 1).Height + 2
            tb.Width = txtContRate0.Width
            tb.Height = txtContRate0.Height
            tb.TabIndex = txtContRate0.TabIndex + i
            tb.Anchor = AnchorStyles.Top Or AnchorStyles.Right
            tb.AutoSize = False
            pnlContIDs.Controls.Add(tb)
            AddHandler tb.TextChanged, AddressOf TextBoxes_TextChanged
            Dim lb As New Label
            lb.Name = "lblContID" & i.ToString
            lb.Left = lblContID0.Left
            lb.Top = tb.Top
            lb.Width = lblContID0.Width
            lb.Height = lblContID0.Height
            lb.BorderStyle = BorderStyle.FixedSingle
            lb.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
            lb.Text = pJSR.Item(i, False).ContName
            pnlContIDs.Controls.Add(lb)
        Next
        ' Row 0 is hooked after the loop, and the handler is called once to fill empty boxes and
        ' set OK.
        AddHandler txtContRate0.TextChanged, AddressOf TextBoxes_TextChanged
        TextBoxes_TextChanged(Me, EventArgs.Empty)
    End Sub
    Private Sub TextBoxes_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim i As Integer = 0
        Dim c As Control
        For Each c In pnlContIDs.Controls
            If TypeOf c Is TextBox Then
                ' Setting Text raises TextChanged again, but the box is no longer empty, so the
                ' nested call ends.
                If c.Text = "" Then
                    c.Text = sNOTSETYET
                End If
                If c.Text <> sNOTSETYET Then
                    i = i + 1
                End If
            End If
        Next
        ' At least 3 set rates are needed below a job value of 75000, and 5 otherwise. For
        ' example, 80000 with 4 rates leaves OK disabled.
        btnOK.Enabled = If(i >= IIf(Val(txtJobValue.Text) < 75000, 3, 5), True, False)
    End Sub

    Private Sub frmSetJSRs_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated

    End Sub
End Class
