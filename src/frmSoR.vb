' Declares part of a Windows Forms window: its designer-built controls and the fields that its
' other code shares. The controls include a menu, a password panel, two data grids and three combo
' boxes. The constructor calls InitializeComponent before anything else, so every control field is
' set before it is used. Dispose releases the designer's component container before the base form.
' The fields after the designer region hold column positions, filter text and flags.
Option Strict On
Option Explicit On
Partial Public Class frmSoR
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The component container is released only on an explicit dispose, when disposing is True,
        ' and not during finalization; the base form is disposed in both cases.
        If disposing Then
            ' The check skips the call when no container was created.
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents mnumFile As System.Windows.Forms.MenuItem
    Friend WithEvents mnusSaveSoRChanges As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents pnlPassword As System.Windows.Forms.Panel
    Friend WithEvents btnPassword As System.Windows.Forms.Button
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents pnlMain As System.Windows.Forms.Panel
    Friend WithEvents DataGrid2 As System.Windows.Forms.DataGrid
    Friend WithEvents Splitter2 As System.Windows.Forms.Splitter
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cboParent As System.Windows.Forms.ComboBox
    Friend WithEvents cboCoding As System.Windows.Forms.ComboBox
    Friend WithEvents cboVersions As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents DataGrid1 As System.Windows.Forms.DataGrid
    Friend WithEvents mnusProduceSpreadsheet As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuScheduleActions As System.Windows.Forms.MenuItem
#End Region

    ''' <summary>
    ''' Coding, description and unit start at positions 0, 1 and 2, while the other positions start
    ''' at Integer.MaxValue - 2, far past any real column.
    ''' </summary>
    Dim iCoding As Integer = 0
    Dim iDescr As Integer = 1
    Dim iUnit As Integer = 2
    Dim iMivolin As Integer = Integer.MaxValue - 2
    Dim iHeads As Integer = Integer.MaxValue - 2
    Dim iEnglish As Integer = Integer.MaxValue - 2
    Dim iGroupAdd As Integer = Integer.MaxValue - 2
    Dim iMarkUp As Integer = Integer.MaxValue - 2
    Dim iMarkedUpBy As Integer = Integer.MaxValue - 2
    Dim iCalcMethod As Integer = Integer.MaxValue - 2
    Dim iApplyTo As Integer = Integer.MaxValue - 2
    Dim myT As New TenSoR
    Private M_AppSett As New AppSettings(AppSettings.Config.PrivateFile)

    Dim DVcboV As DataView
    Dim DVcboC As DataView
    Dim DVcboP As DataView
    ''' <summary>
    ''' This is filter text in DataView expression syntax: LIKE '*' matches any Notes value that is
    ''' not null, and the two comparisons below keep values greater than -1, which for whole numbers
    ''' means 0 and up.
    ''' </summary>
    Dim sFiltV As String = "Notes LIKE '*'"
    Dim sFiltC As String = "Coding > -1"
    Dim sFiltP As String = "CodeParent >-1 "
    Dim SuspendDVRefresh As Boolean
    Dim ForceClose As Boolean = False
    Dim ResettingMarkUpGroup As Boolean = False
    Friend SettingDisplay As Boolean = False

    Dim selectedDG As DataGrid
    Dim selectedDV As DataView

End Class
