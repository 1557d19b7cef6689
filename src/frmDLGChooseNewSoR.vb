' Records which of three buttons the user pressed and closes the dialog. Callers read Choice after
' it closes, and only Cancel returns DialogResult.Cancel.
#Region "Options and Imports"
Option Explicit
#End Region

Public Class frmDLGChooseNewSoR

    Enum myChoice
        CreateNew
        Import
        Cancel
    End Enum
    ''' <summary>
    ''' Keeps its default of CreateNew if the form is closed without pressing any button, such as
    ''' from the title bar.
    ''' </summary>
    Private mchoice As myChoice

    Public ReadOnly Property Choice() As myChoice
        Get
            Return mchoice
        End Get
    End Property


#Region "Button Events"

    Private Sub btnCreateNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCreateNew.Click
        mchoice = myChoice.CreateNew
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnImport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnImport.Click
        mchoice = myChoice.Import
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        mchoice = myChoice.Cancel
        ' Matches DialogResult to the choice, so a caller that tests only DialogResult treats
        ' Cancel the same as any other way of closing.
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub
#End Region


End Class
