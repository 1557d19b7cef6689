''' <summary>
''' Dialog that edits the percentage stored for one version and band in the Mivolin table. The
''' constructor stores the three values, and Load shows the band and percentage in CMivolinItem1. OK
''' finds rows that match the stored version and the control's current band, writes the control's
''' percentage to the first match and calls Update. Both buttons set DialogResult before closing.
''' </summary>
Public Class frmMivolinONE
    Inherits System.Windows.Forms.Form

    Public Sub New(ByVal pVers As Integer, ByVal pBanding As String, ByVal pPC As Double)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Version = pVers
        Banding = pBanding
        PC = pPC
    End Sub

    Private Sub frmMivolinONE_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CMivolinItem1.Band = _Banding
        CMivolinItem1.Percentage = _PC
    End Sub
    Private _Version As Integer
    Public Property Version() As Integer
        Get
            Return _Version
        End Get
        Set(ByVal pValue As Integer)
            _Version = pValue
        End Set
    End Property
    Private _Banding As String
    Public Property Banding() As String
        Get
            Return _Banding
        End Get
        Set(ByVal pValue As String)
            _Banding = pValue
        End Set
    End Property
    Private _PC As Double
    Public Property PC() As Double
        Get
            Return _PC
        End Get
        Set(ByVal pValue As Double)
            _PC = pValue
        End Set
    End Property
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        With frmMain.t
            Dim rowsToEdit() As Data.DataRow
            ' Quotes in the band are doubled so the filter's string literal stays valid; for
            ' example, a'b becomes 'a''b'.
            rowsToEdit = .dsTenSoR.Tables("Mivolin").Select("Vers=" & _Version & " AND Banding='" & Replace(CMivolinItem1.Band, "'", "''") & "'")
            ' With no match the table is left untouched, yet Update still runs; matches after the
            ' first are ignored.
            If rowsToEdit.GetLength(0) > 0 Then
                rowsToEdit(0).Item("PC") = CMivolinItem1.Percentage
            End If
            .Update()
        End With
        DialogResult = DialogResult.OK
        Me.Close()
    End Sub
End Class
