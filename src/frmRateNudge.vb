''' <summary>
''' Dialog for one row of pDV; the caller reads Result and NewRateCode after it closes.
''' </summary>
Public Class frmRateNudge
    Inherits System.Windows.Forms.Form

    Friend Enum NudgeResult
        NotSetYet
        ChangeNumber
        DeleteRow
    End Enum

    Private mDRV As DataRowView
    Private mDV As DataView
    Private mNudgeResult As NudgeResult = NudgeResult.NotSetYet
    Private mNewRateCode As Single = 0

    Private mCurrVers As String

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        If OnMono Then NumericUpDown1.Controls(1).BringToFront() ' Mono docks the text under the spinner, as frmDLGPrinterMargins tells
    End Sub

    'Overloaded sub-new
    Public Sub New(ByVal pDV As DataView, ByVal pCurrVers As Integer)
        Me.New()
        mDV = pDV
        ' pDV must hold at least one row, since the row at index 0 is the one being converted.
        mDRV = pDV.Item(0)
        ' Notes must equal this exact string for a code to be offered, e.g. version 7 gives the
        ' prefix followed by "7".
        mCurrVers = "þ" & pCurrVers.ToString.Trim
        ' Disabled before DisplayNudge, because a pre-selected alternative fires
        ' SelectedIndexChanged and re-enables it.
        btnAccept.Enabled = False
        Call DisplayNudge()
    End Sub

    Friend ReadOnly Property Result() As NudgeResult
        Get
            Result = mNudgeResult
        End Get
    End Property

    Friend ReadOnly Property NewRateCode() As Single
        Get
            NewRateCode = mNewRateCode
        End Get
    End Property

    Private Sub DisplayNudge()

        lblCode.Text = mDRV.Item("Code")
        lblDesc.Text = TryToGetDesc(mDRV.Item("Code"))
        lblQty.Text = "Quantity=" & mDRV.Item("Quantity")

        Dim i As Integer = 0
        If mDV.Count = 1 Then
            Label3.Text = "Last Code to be converted"
        Else
            Label3.Text = "Next codes to be converted"
        End If
        If mDV.Count > 1 Then
            For Each xdrv As DataRowView In mDV
                ' Row 0 is the code already shown above, so only rows 1 to 4 are listed.
                If i > 0 Then
                    Label3.Text &= vbCrLf
                    If xdrv.Item("Quantity").ToString.Trim <> String.Empty Then
                        Label3.Text &= xdrv.Item("Quantity") & " of :"
                    End If
                    Label3.Text &= TryToGetDesc(xdrv.Item("Code"))
                End If
                i += 1
                If i > 4 Then
                    Exit For
                End If
            Next
        End If
        'Tack this one on last...
        Call LoadUpPossibleCodes(mDRV.Item("Code"))
    End Sub

    'Load up the previous and next codes around the given code
    Private Sub LoadUpPossibleCodes(ByVal pRateCode As Single)

        Dim xDRs() As DataRow
        Dim xDR As DataRow

        'Get number of codes to show either side (from the Numeric Up Down)
        Dim xCodeCount As Integer = NumericUpDown1.Value()
        cboAlternatives.Items.Clear()

        xDRs = frmMain.t.dsTenSoR.Tables("TheBigTable").Select("Coding<" & pRateCode & " AND Notes = '" & mCurrVers & "'", "Coding DESC")
        Dim i As Integer = 0
        Dim xDesc As String
        For Each xDR In xDRs
            xDesc = xDR.Item("Description")
            ' Rows come nearest-first, and inserting at the top leaves the whole list in ascending
            ' code order.
            cboAlternatives.Items.Insert(0, xDR.Item("Coding") & " - " & xDesc)
            i = i + 1
            ' The test runs after adding, so xCodeCount+1 codes are added each side, e.g. 15 gives
            ' 16.
            If i > xCodeCount Then
                Exit For
            End If
        Next

        xDRs = frmMain.t.dsTenSoR.Tables("TheBigTable").Select("Coding>" & pRateCode & " AND Notes = '" & mCurrVers & "'", "Coding ASC")
        i = 0
        For Each xDR In xDRs
            xDesc = xDR.Item("Description")
            cboAlternatives.Items.Add(xDR.Item("Coding") & " - " & xDesc)
            i = i + 1
            If i > xCodeCount Then
                Exit For
            End If
        Next

        'See if we already have the description e.g. Tissue Sample, then pre-select it in the combo
        For Each xStr As String In cboAlternatives.Items
            ' When several items match, the last one stays selected.
            If xStr.Contains(lblDesc.Text) Then
                cboAlternatives.SelectedIndex = cboAlternatives.FindStringExact(xStr)
            End If
        Next

    End Sub

    'Get the Description from the tenSoR Code (Rate)
    Private Function TryToGetDesc(ByVal pRateCode As Single) As String
        TryToGetDesc = String.Empty 'Reset
        Dim xDR As DataRow
        Dim xDRs() As DataRow
        xDRs = frmMain.t.dsTenSoR.Tables("TheBigTable").Select("Coding=" & pRateCode)
        If xDRs.GetLength(0) > 0 Then
            For Each xDR In xDRs
                'Some codes descriptions appear more than once, e.g. Coding=10322 then shows 2 description
                '"Zero Tissue Sample During Company's Routine Physical at Clinic"
                'OR "Zero Tissue Sample During Company's Routine Physical at Surgery" 
                'In 1.2006.0.0 changed so there us "OR" inbetween description
                If TryToGetDesc.IndexOf(xDR.Item("Description")) = -1 Then
                    If TryToGetDesc <> String.Empty Then
                        TryToGetDesc &= vbCrLf & "OR "
                    End If
                    TryToGetDesc &= xDR.Item("Description")
                End If
            Next
            TryToGetDesc = TryToGetDesc
        Else
            TryToGetDesc = "Sorry,no Description could be found! Hopefully you can guess what this code might be now."
        End If
    End Function

    Private Sub btnAccept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAccept.Click
        ' Val takes the leading number of "Coding - Description", e.g. "10322 - ..." gives 10322.
        mNewRateCode = Val(cboAlternatives.SelectedItem)
        mNudgeResult = NudgeResult.ChangeNumber
        Me.Close()
    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        mNudgeResult = NudgeResult.DeleteRow
        Me.Close()
    End Sub

    'Change Numeric Up Down and re-load possible choices...
    Private Sub NumericUpDown1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumericUpDown1.ValueChanged
        ' InitializeComponent sets the value before mDRV is assigned, so the reload is skipped
        ' until then.
        If mDRV Is Nothing = False Then
            Call LoadUpPossibleCodes(mDRV.Item("Code"))
        End If
    End Sub

    Private Sub cboAlternatives_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboAlternatives.SelectedIndexChanged
        btnAccept.Enabled = cboAlternatives.SelectedIndex > -1
    End Sub
End Class
