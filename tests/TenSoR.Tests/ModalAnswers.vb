Imports System.Reflection

''' <summary>
''' Answers the program's modal dialogs as a user would, in the order they appear: message boxes,
''' input boxes and file dialogs. What each message box said is kept in Seen.
''' </summary>
Friend Class ModalAnswers
    Implements IDisposable

    Private WithEvents tmr As New Timer With {.Interval = 50}
    Private ReadOnly m_Pending As New Queue(Of Action(Of Form))
    Private ReadOnly m_Done As New HashSet(Of Form)
    Private m_Given As Integer
    Private m_Failure As Exception
    Friend ReadOnly Seen As New List(Of String)

    Friend Sub New(ParamArray answers() As Action(Of Form))
        For Each a As Action(Of Form) In answers
            m_Pending.Enqueue(a)
        Next
        m_Given = answers.Length
        tmr.Start()
    End Sub

    Private Sub tmr_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmr.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
            If Not f.Modal OrElse Not f.Visible OrElse m_Done.Contains(f) Then Continue For
            m_Done.Add(f)
            Dim fi As FieldInfo = f.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            Seen.Add(If(fi Is Nothing, f.Text, CStr(fi.GetValue(f))))
            If m_Pending.Count = 0 Then
                f.DialogResult = DialogResult.Cancel
            Else
                ' Answered after this tick returns, so that a dialog the answer opens can be answered in turn.
                ' An answer that throws closes its dialog and fails the test (Mono would show the exception and wait).
                Dim answer As Action(Of Form) = m_Pending.Dequeue()
                f.BeginInvoke(Sub()
                                  Try
                                      answer(f)
                                  Catch ex As Exception
                                      If m_Failure Is Nothing Then m_Failure = ex
                                      f.DialogResult = DialogResult.Cancel
                                  End Try
                              End Sub)
            End If
        Next
    End Sub

    Private Shared Function Controls(ByVal c As Control) As IEnumerable(Of Control)
        Dim l As New List(Of Control)
        For Each child As Control In c.Controls
            l.Add(child)
            l.AddRange(Controls(child))
        Next
        Return l
    End Function

    ''' <summary>Clicks the button with this text (OK, Yes, No, Cancel, Open, Save…).</summary>
    Friend Shared Function Press(ByVal pText As String) As Action(Of Form)
        Return Sub(f) Controls(f).OfType(Of Button).First(Function(b) b.Text.Replace("&", "") = pText).PerformClick()
    End Function

    ''' <summary>Types into the first text box (an input box) and presses OK.</summary>
    Friend Shared Function Type(ByVal pText As String) As Action(Of Form)
        Return Sub(f)
                   Controls(f).OfType(Of TextBox).First().Text = pText
                   Press("OK")(f)
               End Sub
    End Function

    ''' <summary>Gives a file dialog this path and presses Open or Save.</summary>
    Friend Shared Function Choose(ByVal pPath As String) As Action(Of Form)
        Return Sub(f)
                   Controls(f).OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = pPath
                   Controls(f).OfType(Of Button).First(Function(b) b.Text.Replace("&", "") = "Open" OrElse b.Text.Replace("&", "") = "Save").PerformClick()
               End Sub
    End Function

    ''' <summary>Makes this choice in a common dialog (SelectedPath, Color, Font) and presses OK.</summary>
    Friend Shared Function Choice(ByVal pProperty As String, ByVal pValue As Object) As Action(Of Form)
        Return Sub(f)
                   Dim owner As Object = f.GetType.GetField("owner", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)
                   owner.GetType.GetProperty(pProperty).SetValue(owner, pValue)
                   Press("OK")(f)
               End Sub
    End Function

    Friend Shared Function Folder(ByVal pPath As String) As Action(Of Form)
        Return Choice("SelectedPath", pPath)
    End Function

    ''' <summary>Selects the list row with this text (waiting for the list to fill) and presses the button.</summary>
    Friend Shared Function Pick(ByVal pRow As String, ByVal pButton As String) As Action(Of Form)
        Return Sub(f)
                   Dim lv As ListView = Controls(f).OfType(Of ListView).First()
                   Dim limit As Date = Now.AddSeconds(20)
                   Do While Not lv.Items.Cast(Of ListViewItem).Any(Function(i) i.Text = pRow) AndAlso Now < limit
                       Application.DoEvents()
                       Threading.Thread.Sleep(20)
                   Loop
                   Dim settle As Date = Now.AddMilliseconds(500)
                   Do While Now < settle
                       Application.DoEvents()
                   Loop
                   lv.Items.Cast(Of ListViewItem).First(Function(i) i.Text = pRow).Selected = True
                   Press(pButton)(f)
               End Sub
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        tmr.Stop()
        tmr.Dispose()
        If m_Failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(m_Failure).Throw()
        Assert.True(m_Pending.Count = 0 AndAlso Seen.Count = m_Given, "Dialogs answered " & m_Given - m_Pending.Count & " of " & m_Given & "; seen: " & String.Join(" | ", Seen))
    End Sub
End Class
