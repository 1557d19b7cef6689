' Shows a band label beside a percentage spinner and keeps both in step with the Band and
' Percentage properties. Setting either property redraws the controls unless SuspendUpdate is in
' effect, and ResumeUpdate redraws. Spinner edits flow back through ChangePercentage, which raises
' Percentage_Changed.
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports TenSoR.Statistics
Imports System.Math

Public Class cMivolinItem

    Public Event Percentage_Changed(sender As cMivolinItem, NewValue As Double, OldValue As Double)

    Public Property Band As String
        Get
            Return _Band
        End Get
        Set(value As String)
            _Band = value
            If UpdateSuspended = False Then
                DODisplay()
            End If
        End Set
    End Property

    Public Property Percentage As Double
        Get
            Return _Percentage
        End Get
        Set(value As Double)
            _Percentage = value
            If UpdateSuspended = False Then
                DODisplay()
            End If
        End Set
    End Property

    Public Sub SuspendUpdate()
        UpdateSuspended = True
    End Sub

    Public Sub ResumeUpdate()
        UpdateSuspended = False
        DODisplay()
    End Sub

    Sub New()
        'just call main with some defaults
        Me.New("No Band", 10.0)
    End Sub
    Public Sub New(sBand As String, dPercentage As Double, Optional pDecPlaces As Integer = 3)

        ' This call is required by the designer.
        InitializeComponent()
        ' Suspending lets the constructor redraw once, after DecimalPlaces is set.
        Me.SuspendUpdate()
        Band = sBand
        Percentage = dPercentage
        Me.NumericUpDown1.DecimalPlaces = pDecPlaces
        Me.ResumeUpdate()
    End Sub

    Private Sub DODisplay()
        Label1.Text = Band
        ' Setting the spinner raises ValueChanged, but _Percentage already holds the same value,
        ' so no Percentage_Changed follows.
        NumericUpDown1.Value = Percentage
    End Sub

    Private Sub NumericUpDown1_ValueChanged(sender As Object, e As EventArgs) Handles NumericUpDown1.ValueChanged
        ChangePercentage()
    End Sub

    Private Sub NumericUpDown1_Leave(sender As Object, e As EventArgs) Handles NumericUpDown1.Leave
        ChangePercentage()
    End Sub
    Private Sub ChangePercentage()
        ' ValueChanged and Leave both land here, and the comparison reports each change only once.
        If _Percentage <> Me.NumericUpDown1.Value Then
            ' The event fires before _Percentage is updated, so handlers reading Percentage still
            ' see OldValue.
            RaiseEvent Percentage_Changed(Me, Me.NumericUpDown1.Value, _Percentage)
            _Percentage = Me.NumericUpDown1.Value
        End If
    End Sub

    Private _Band As String
    Private _Percentage As Double
    Private UpdateSuspended As Boolean = False
End Class
