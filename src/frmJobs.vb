' A Windows Forms window, declared in part here, holding designer-made controls and the state its
' other parts share. The controls include a main menu, tree views, a data grid, splitters, a
' progress bar and a hint text box. The constructor builds the controls and then adjusts one panel
' for Mono, and Dispose frees the component container before the base form. The fields keep
' display colors, settings, a data view with its binding manager, a worker thread and
' per-contractor calculation data.
Imports Microsoft.Win32
Imports System.ComponentModel
Imports System.Threading

Partial Public Class frmJobs
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' InitializeComponent must run first, because pnlSumBoxes does not exist until it has built
    ''' the controls.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' Once squeezed below its scroll bars (as at the smallest sizes, or by the valuations
        ' window's own smaller client size as it is made), Mono's scrolling panel fails at every
        ' later resize, so on Mono the sum boxes don't scroll.
        If OnMono Then pnlSumBoxes.AutoScroll = False
    End Sub

    ''' <summary>
    ''' Managed components are released only when disposing is True. The base call runs in every
    ''' case, so the form's own resources are still freed.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Holds designer components such as the image list; it stays Nothing if the designer added
    ''' none, hence the check in Dispose.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents mnumSite As System.Windows.Forms.MenuItem
    Friend WithEvents mnusNewSite As System.Windows.Forms.MenuItem
    Friend WithEvents mnusNewSubSite As System.Windows.Forms.MenuItem
    Friend WithEvents mnusRenameSite As System.Windows.Forms.MenuItem
    Friend WithEvents mnusCopySite As System.Windows.Forms.MenuItem
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TreeView1 As System.Windows.Forms.TreeView
    Friend WithEvents dgJobSheet As System.Windows.Forms.DataGrid
    Friend WithEvents Splitter2 As System.Windows.Forms.Splitter
    Friend WithEvents tvSites As System.Windows.Forms.TreeView
    Friend WithEvents Splitter3 As System.Windows.Forms.Splitter
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem10 As System.Windows.Forms.MenuItem
    Friend WithEvents txtDirectCodeEntry As TextBoxHint
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents mnusTidySubSite As System.Windows.Forms.MenuItem
    Friend WithEvents mnusRptTenderByRateNoValues As System.Windows.Forms.MenuItem
#End Region

    Friend WithEvents dv As DataView
    Friend sProjRoadNames As String = "Project No."
    Friend sProjDescr As String = "Project Description"
    Friend sProjENG As String = "Engineer"
    Friend myTenSorJobs As New TenSoR
    Friend clrSeries As Color
    Friend clrSeriesB As Color
    Friend clrH As Color = Color.Red
    Friend clrHB As Color = Color.Yellow
    Friend clrSH As Color = Color.Green
    Friend clrSHB As Color = Color.Purple
    Friend clrRH As Color = Color.Orange
    Friend clrRHB As Color = Color.Blue
    Friend clrOther As Color = Color.Black
    Friend clrOtherB As Color = Color.White
    Friend M_AppSett As New AppSettings(AppSettings.Config.PrivateFile)
    Friend sLic As String = String.Empty
    Friend Label1Vis As Boolean
    Friend WithEvents myBMB As BindingManagerBase
    ''' <summary>
    ''' Starts at -1, which no binding position can hold because positions count from zero, so the
    ''' first real position always differs from it.
    ''' </summary>
    Friend mLastmyBMBPos As Integer = -1
    Friend miCountDelRows As Integer
    Friend mEnteredTextBox As TextBox
    ''' <summary>
    ''' A VB bound of 100 gives 101 elements, indexed 0 through 100.
    ''' </summary>
    Friend iBestContrs(100) As Integer
    Friend dNeedFiveAt As Double = 245000
    Friend thr As Thread
    Friend iCountOfContr As Integer
    Friend aryContrs() As TenSoR.ContrJobCalc
    Friend NeedsToReDoSiteShow As Boolean
    Friend CurrDGRow As Integer
    Private Const sNOTSETYET As String = "<not set yet>"
    Friend sCopyText As String = "Copy"
    Friend IsValuationOnly As Boolean = False
    Friend IsVersionLocked As Boolean = False
    Friend ContALL As Integer
    ''' <summary>
    ''' Written as a DataView sort expression: ascending by SSiteID, then by Code within each site.
    ''' </summary>
    Private mJobSheetSort As String = "SSiteID, Code"
    ''' <summary>
    ''' Field initializers run before the constructor body, so this delegate to ShowRateSumLabels
    ''' exists before InitializeComponent is called.
    ''' </summary>
    Private dRDW As [Delegate] = New ReportDoneWorking_Delegate(AddressOf ShowRateSumLabels)
    Private an_TN As TreeNode
    Private an_TempSelNode As System.Windows.Forms.TreeNode
    Private an_ParentNode As TreeNode
    Private an_tvwDesc As String
    Private acNodes As AutoCompleteStringCollection
    Friend CurrNode As TreeNode
End Class
