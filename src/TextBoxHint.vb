Imports System.ComponentModel

''' <summary>
''' A TextBox that shows a hint in grey while it is empty, such as "start typing the Rate Code
''' here…". The hint is a label over the box and never part of Text.
''' </summary>
Public Class TextBoxHint
    Inherits TextBox

    Public Class HintInfo
        Friend Owner As TextBoxHint
        Private m_HintText As String = String.Empty

        Public Property HintText() As String
            Get
                Return m_HintText
            End Get
            Set(ByVal value As String)
                m_HintText = If(value, String.Empty)
                If Owner IsNot Nothing Then Owner.ShowHint()
            End Set
        End Property
    End Class

    Private ReadOnly m_Hint As New HintInfo
    Private WithEvents lblHint As New Label

    Public Sub New()
        m_Hint.Owner = Me
        lblHint.ForeColor = SystemColors.GrayText
        lblHint.BackColor = Color.Transparent
        lblHint.AutoSize = True
        lblHint.Location = New Point(1, 1)
        lblHint.Cursor = Cursors.IBeam
        Controls.Add(lblHint)
    End Sub

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property HintDetails() As HintInfo
        Get
            Return m_Hint
        End Get
    End Property

    Friend Sub ShowHint()
        lblHint.Text = m_Hint.HintText
        lblHint.Font = Font
        lblHint.Visible = Text.Length = 0
    End Sub

    Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
        ShowHint()
        MyBase.OnTextChanged(e)
    End Sub

    Private Sub lblHint_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lblHint.Click
        Focus()
    End Sub
End Class
