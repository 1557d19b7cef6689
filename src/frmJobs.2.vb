Imports System.Windows.Forms
Imports System.IO
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.ComponentModel
Partial Public Class frmJobs
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmJobs))
        Me.MainMenu1 = New System.Windows.Forms.MainMenu(Me.components)
        Me.mnumFile = New System.Windows.Forms.MenuItem()
        Me.mnusSaveJob = New System.Windows.Forms.MenuItem()
        Me.MenuItem7 = New System.Windows.Forms.MenuItem()
        Me.MenuItem4 = New System.Windows.Forms.MenuItem()
        Me.mnusRptTenderByRate = New System.Windows.Forms.MenuItem()
        Me.mnusRptTenderByRateNoValues = New System.Windows.Forms.MenuItem()
        Me.MenuItem10 = New System.Windows.Forms.MenuItem()
        Me.mnusRankedSummary = New System.Windows.Forms.MenuItem()
        Me.mnumRates = New System.Windows.Forms.MenuItem()
        Me.mnusAddJobRate = New System.Windows.Forms.MenuItem()
        Me.mnusPriceJobRate = New System.Windows.Forms.MenuItem()
        Me.mnuJSRItemSeparator2 = New System.Windows.Forms.MenuItem()
        Me.mnusEditJSRItem2 = New System.Windows.Forms.MenuItem()
        Me.mnuJSRItemSeparator3 = New System.Windows.Forms.MenuItem()
        Me.mnusShowJSRs = New System.Windows.Forms.MenuItem()
        Me.mnumSite = New System.Windows.Forms.MenuItem()
        Me.mnusEditProjectName = New System.Windows.Forms.MenuItem()
        Me.MenuItem3 = New System.Windows.Forms.MenuItem()
        Me.mnusNewSite = New System.Windows.Forms.MenuItem()
        Me.mnusNewSubSite = New System.Windows.Forms.MenuItem()
        Me.mnusRenameSite = New System.Windows.Forms.MenuItem()
        Me.mnusDeleteSite = New System.Windows.Forms.MenuItem()
        Me.MenuItem8 = New System.Windows.Forms.MenuItem()
        Me.mnusSortSite = New System.Windows.Forms.MenuItem()
        Me.mnusTidySubSite = New System.Windows.Forms.MenuItem()
        Me.MenuItem2 = New System.Windows.Forms.MenuItem()
        Me.mnusCopySite = New System.Windows.Forms.MenuItem()
        Me.mnusCutSite = New System.Windows.Forms.MenuItem()
        Me.mnusPasteSite = New System.Windows.Forms.MenuItem()
        Me.MenuItem1 = New System.Windows.Forms.MenuItem()
        Me.mnumTools = New System.Windows.Forms.MenuItem()
        Me.mnusJobDetails = New System.Windows.Forms.MenuItem()
        Me.mnussJobDetailsEdit = New System.Windows.Forms.MenuItem()
        Me.mnussJobDetailsView = New System.Windows.Forms.MenuItem()
        Me.mnusCompareRates = New System.Windows.Forms.MenuItem()
        Me.MenuItem5 = New System.Windows.Forms.MenuItem()
        Me.ImgLstToolbar = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.TreeView1 = New System.Windows.Forms.TreeView()
        Me.popSoR = New System.Windows.Forms.ContextMenu()
        Me.mnusAddRate = New System.Windows.Forms.MenuItem()
        Me.mnusDelRate = New System.Windows.Forms.MenuItem()
        Me.MenuItem6 = New System.Windows.Forms.MenuItem()
        Me.mnusFindAllRate = New System.Windows.Forms.MenuItem()
        Me.mnusTotThisRate = New System.Windows.Forms.MenuItem()
        Me.mnuJSRItemSeparator = New System.Windows.Forms.MenuItem()
        Me.mnusEditJSRItem = New System.Windows.Forms.MenuItem()
        Me.mnusDelJSRItem = New System.Windows.Forms.MenuItem()
        Me.mnusPriceJSRItem = New System.Windows.Forms.MenuItem()
        Me.MenuItem9 = New System.Windows.Forms.MenuItem()
        Me.mnusFindInThisNode = New System.Windows.Forms.MenuItem()
        Me.Splitter1 = New System.Windows.Forms.Splitter()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.dgJobSheet = New System.Windows.Forms.DataGrid()
        Me.Splitter2 = New System.Windows.Forms.Splitter()
        Me.tvSites = New System.Windows.Forms.TreeView()
        Me.popSites = New System.Windows.Forms.ContextMenu()
        Me.Splitter3 = New System.Windows.Forms.Splitter()
        Me.tmrAutoSave = New System.Windows.Forms.Timer(Me.components)
        Me.popFindAll = New System.Windows.Forms.ContextMenu()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.lblSum3 = New System.Windows.Forms.Label()
        Me.lblSum4 = New System.Windows.Forms.Label()
        Me.lblSum5 = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.pnlSumBoxes = New System.Windows.Forms.Panel()
        Me.lblSum2 = New System.Windows.Forms.Label()
        Me.lblSum1 = New System.Windows.Forms.Label()
        Me.txtDirectCodeEntry = New TextBoxHint()
        Me.Panel1 = New System.Windows.Forms.Panel()
        CType(Me.dgJobSheet, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlSumBoxes.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnumFile, Me.MenuItem4, Me.mnumRates, Me.mnumSite, Me.mnumTools})
        '
        'mnumFile
        '
        Me.mnumFile.Index = 0
        Me.mnumFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnusSaveJob, Me.MenuItem7})
        Me.mnumFile.MergeType = System.Windows.Forms.MenuMerge.MergeItems
        Me.mnumFile.Text = "&File"
        '
        'mnusSaveJob
        '
        Me.mnusSaveJob.Index = 0
        Me.mnusSaveJob.MergeOrder = 1
        Me.mnusSaveJob.MergeType = System.Windows.Forms.MenuMerge.MergeItems
        Me.mnusSaveJob.Shortcut = System.Windows.Forms.Shortcut.CtrlS
        Me.mnusSaveJob.Text = "&Save Job..."
        '
        'MenuItem7
        '
        Me.MenuItem7.Index = 1
        Me.MenuItem7.MergeOrder = 1
        Me.MenuItem7.Shortcut = System.Windows.Forms.Shortcut.CtrlF4
        Me.MenuItem7.Text = "&Close Job"
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 1
        Me.MenuItem4.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnusRptTenderByRate, Me.mnusRptTenderByRateNoValues, Me.MenuItem10, Me.mnusRankedSummary})
        Me.MenuItem4.MergeOrder = 4
        Me.MenuItem4.Text = "&Reports"
        '
        'mnusRptTenderByRate
        '
        Me.mnusRptTenderByRate.Index = 0
        Me.mnusRptTenderByRate.MergeOrder = 4
        Me.mnusRptTenderByRate.Shortcut = System.Windows.Forms.Shortcut.F8
        Me.mnusRptTenderByRate.Text = "&Tender By Rate"
        '
        'mnusRptTenderByRateNoValues
        '
        Me.mnusRptTenderByRateNoValues.Index = 1
        Me.mnusRptTenderByRateNoValues.MergeOrder = 5
        Me.mnusRptTenderByRateNoValues.Text = "BoQ Only"
        '
        'MenuItem10
        '
        Me.MenuItem10.Index = 2
        Me.MenuItem10.MergeOrder = 6
        Me.MenuItem10.Text = "-"
        '
        'mnusRankedSummary
        '
        Me.mnusRankedSummary.Index = 3
        Me.mnusRankedSummary.MergeOrder = 7
        Me.mnusRankedSummary.Text = "&Ranked Summary"
        '
        'mnumRates
        '
        Me.mnumRates.Index = 2
        Me.mnumRates.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnusAddJobRate, Me.mnusPriceJobRate, Me.mnuJSRItemSeparator2, Me.mnusEditJSRItem2, Me.mnuJSRItemSeparator3, Me.mnusShowJSRs})
        Me.mnumRates.MergeOrder = 5
        Me.mnumRates.Text = "R&ates"
        '
        'mnusAddJobRate
        '
        Me.mnusAddJobRate.Index = 0
        Me.mnusAddJobRate.MergeOrder = 5
        Me.mnusAddJobRate.Text = "&Add Job Specific Rates"
        '
        'mnusPriceJobRate
        '
        Me.mnusPriceJobRate.Index = 1
        Me.mnusPriceJobRate.MergeOrder = 5
        Me.mnusPriceJobRate.Text = "&Price Up Job Specific Rates"
        '
        'mnuJSRItemSeparator2
        '
        Me.mnuJSRItemSeparator2.Index = 2
        Me.mnuJSRItemSeparator2.MergeOrder = 5
        Me.mnuJSRItemSeparator2.Text = "-"
        '
        'mnusEditJSRItem2
        '
        Me.mnusEditJSRItem2.Index = 3
        Me.mnusEditJSRItem2.MergeOrder = 5
        Me.mnusEditJSRItem2.Text = "&Edit This Job Specific Rate"
        '
        'mnuJSRItemSeparator3
        '
        Me.mnuJSRItemSeparator3.Index = 4
        Me.mnuJSRItemSeparator3.MergeOrder = 5
        Me.mnuJSRItemSeparator3.Text = "-"
        '
        'mnusShowJSRs
        '
        Me.mnusShowJSRs.Index = 5
        Me.mnusShowJSRs.MergeOrder = 5
        Me.mnusShowJSRs.Shortcut = System.Windows.Forms.Shortcut.F9
        Me.mnusShowJSRs.Text = "&Show the Job Specific Rates"
        '
        'mnumSite
        '
        Me.mnumSite.Index = 3
        Me.mnumSite.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnusEditProjectName, Me.MenuItem3, Me.mnusNewSite, Me.mnusNewSubSite, Me.mnusRenameSite, Me.mnusDeleteSite, Me.MenuItem8, Me.mnusSortSite, Me.mnusTidySubSite, Me.MenuItem2, Me.mnusCopySite, Me.mnusCutSite, Me.mnusPasteSite, Me.MenuItem1})
        Me.mnumSite.MergeOrder = 6
        Me.mnumSite.Text = "&Sites"
        '
        'mnusEditProjectName
        '
        Me.mnusEditProjectName.Index = 0
        Me.mnusEditProjectName.MergeOrder = 5
        Me.mnusEditProjectName.Text = "Edit Project Name"
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 1
        Me.MenuItem3.MergeOrder = 5
        Me.MenuItem3.Text = "-"
        '
        'mnusNewSite
        '
        Me.mnusNewSite.Index = 2
        Me.mnusNewSite.MergeOrder = 5
        Me.mnusNewSite.Shortcut = System.Windows.Forms.Shortcut.F5
        Me.mnusNewSite.Text = "New &Site"
        '
        'mnusNewSubSite
        '
        Me.mnusNewSubSite.Index = 3
        Me.mnusNewSubSite.MergeOrder = 5
        Me.mnusNewSubSite.Shortcut = System.Windows.Forms.Shortcut.F6
        Me.mnusNewSubSite.Text = "New S&ubSite"
        '
        'mnusRenameSite
        '
        Me.mnusRenameSite.Index = 4
        Me.mnusRenameSite.MergeOrder = 5
        Me.mnusRenameSite.Shortcut = System.Windows.Forms.Shortcut.F7
        Me.mnusRenameSite.Text = "&Rename (Sub)Site"
        '
        'mnusDeleteSite
        '
        Me.mnusDeleteSite.Index = 5
        Me.mnusDeleteSite.MergeOrder = 5
        Me.mnusDeleteSite.Text = "&Delete (Sub)Site"
        '
        'MenuItem8
        '
        Me.MenuItem8.Index = 6
        Me.MenuItem8.MergeOrder = 5
        Me.MenuItem8.Text = "-"
        '
        'mnusSortSite
        '
        Me.mnusSortSite.Index = 7
        Me.mnusSortSite.MergeOrder = 5
        Me.mnusSortSite.Text = "&Sort Site"
        '
        'mnusTidySubSite
        '
        Me.mnusTidySubSite.Index = 8
        Me.mnusTidySubSite.MergeOrder = 5
        Me.mnusTidySubSite.Text = "Tidy (Sub)Site"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 9
        Me.MenuItem2.MergeOrder = 5
        Me.MenuItem2.Text = "-"
        '
        'mnusCopySite
        '
        Me.mnusCopySite.Index = 10
        Me.mnusCopySite.MergeOrder = 5
        Me.mnusCopySite.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftC
        Me.mnusCopySite.Text = "&Copy SubSite"
        '
        'mnusCutSite
        '
        Me.mnusCutSite.Index = 11
        Me.mnusCutSite.MergeOrder = 5
        Me.mnusCutSite.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftX
        Me.mnusCutSite.Text = "Cu&t SubSite"
        '
        'mnusPasteSite
        '
        Me.mnusPasteSite.Index = 12
        Me.mnusPasteSite.MergeOrder = 5
        Me.mnusPasteSite.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftV
        Me.mnusPasteSite.Text = "&Paste SubSite"
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 13
        Me.MenuItem1.MergeOrder = 5
        Me.MenuItem1.Text = "test"
        Me.MenuItem1.Visible = False
        '
        'mnumTools
        '
        Me.mnumTools.Index = 4
        Me.mnumTools.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnusJobDetails, Me.mnusCompareRates, Me.MenuItem5})
        Me.mnumTools.MergeOrder = 6
        Me.mnumTools.MergeType = System.Windows.Forms.MenuMerge.MergeItems
        Me.mnumTools.Text = "&Tools"
        '
        'mnusJobDetails
        '
        Me.mnusJobDetails.Index = 0
        Me.mnusJobDetails.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnussJobDetailsEdit, Me.mnussJobDetailsView})
        Me.mnusJobDetails.MergeOrder = 4
        Me.mnusJobDetails.Text = "Job &Details"
        '
        'mnussJobDetailsEdit
        '
        Me.mnussJobDetailsEdit.Index = 0
        Me.mnussJobDetailsEdit.Shortcut = System.Windows.Forms.Shortcut.F10
        Me.mnussJobDetailsEdit.Text = "&Edit"
        '
        'mnussJobDetailsView
        '
        Me.mnussJobDetailsView.Index = 1
        Me.mnussJobDetailsView.Text = "&View"
        '
        'mnusCompareRates
        '
        Me.mnusCompareRates.Index = 1
        Me.mnusCompareRates.Text = "&Compare.."
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 2
        Me.MenuItem5.Text = "Test 2Valuations"
        Me.MenuItem5.Visible = False
        '
        'ImgLstToolbar
        '
        Me.ImgLstToolbar.ImageStream = CType(resources.GetObject("ImgLstToolbar.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImgLstToolbar.TransparentColor = System.Drawing.Color.Magenta
        Me.ImgLstToolbar.Images.SetKeyName(0, "")
        Me.ImgLstToolbar.Images.SetKeyName(1, "")
        Me.ImgLstToolbar.Images.SetKeyName(2, "")
        Me.ImgLstToolbar.Images.SetKeyName(3, "")
        Me.ImgLstToolbar.Images.SetKeyName(4, "")
        Me.ImgLstToolbar.Images.SetKeyName(5, "")
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "")
        Me.ImageList1.Images.SetKeyName(1, "")
        Me.ImageList1.Images.SetKeyName(2, "")
        Me.ImageList1.Images.SetKeyName(3, "")
        Me.ImageList1.Images.SetKeyName(4, "")
        Me.ImageList1.Images.SetKeyName(5, "")
        Me.ImageList1.Images.SetKeyName(6, "")
        Me.ImageList1.Images.SetKeyName(7, "")
        Me.ImageList1.Images.SetKeyName(8, "")
        Me.ImageList1.Images.SetKeyName(9, "")
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ProgressBar1.Location = New System.Drawing.Point(0, 404)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(856, 23)
        Me.ProgressBar1.TabIndex = 0
        '
        'TreeView1
        '
        Me.TreeView1.ContextMenu = Me.popSoR
        Me.TreeView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HelpProvider1.SetHelpKeyword(Me.TreeView1, "PopUp")
        Me.HelpProvider1.SetHelpNavigator(Me.TreeView1, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.HelpProvider1.SetHelpString(Me.TreeView1, "Use the right-click menu to Add/Remove rates.")
        Me.TreeView1.ImageIndex = 0
        Me.TreeView1.ImageList = Me.ImageList1
        Me.TreeView1.Indent = 19
        Me.TreeView1.ItemHeight = 14
        Me.TreeView1.Location = New System.Drawing.Point(0, 20)
        Me.TreeView1.Name = "TreeView1"
        Me.TreeView1.SelectedImageIndex = 4
        Me.HelpProvider1.SetShowHelp(Me.TreeView1, True)
        Me.TreeView1.Size = New System.Drawing.Size(350, 384)
        Me.TreeView1.TabIndex = 1
        '
        'popSoR
        '
        Me.popSoR.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnusAddRate, Me.mnusDelRate, Me.MenuItem6, Me.mnusFindAllRate, Me.mnusTotThisRate, Me.mnuJSRItemSeparator, Me.mnusEditJSRItem, Me.mnusDelJSRItem, Me.mnusPriceJSRItem, Me.MenuItem9, Me.mnusFindInThisNode})
        '
        'mnusAddRate
        '
        Me.mnusAddRate.DefaultItem = True
        Me.mnusAddRate.Index = 0
        Me.mnusAddRate.Text = "&Add This Rate to "
        '
        'mnusDelRate
        '
        Me.mnusDelRate.Index = 1
        Me.mnusDelRate.Text = "D&elete This Rate from"
        '
        'MenuItem6
        '
        Me.MenuItem6.Index = 2
        Me.MenuItem6.Text = "-"
        '
        'mnusFindAllRate
        '
        Me.mnusFindAllRate.Index = 3
        Me.mnusFindAllRate.Text = "&Find All of this rate"
        '
        'mnusTotThisRate
        '
        Me.mnusTotThisRate.Index = 4
        Me.mnusTotThisRate.Text = "&Total all this Rate"
        '
        'mnuJSRItemSeparator
        '
        Me.mnuJSRItemSeparator.Index = 5
        Me.mnuJSRItemSeparator.Text = "-"
        '
        'mnusEditJSRItem
        '
        Me.mnusEditJSRItem.Index = 6
        Me.mnusEditJSRItem.Text = "&Edit This Job Specific Rate"
        '
        'mnusDelJSRItem
        '
        Me.mnusDelJSRItem.Index = 7
        Me.mnusDelJSRItem.Text = "&Delete This Job Specific Rate"
        '
        'mnusPriceJSRItem
        '
        Me.mnusPriceJSRItem.Index = 8
        Me.mnusPriceJSRItem.Text = "&Price Up Job Specific Rates"
        '
        'MenuItem9
        '
        Me.MenuItem9.Index = 9
        Me.MenuItem9.Text = "-"
        '
        'mnusFindInThisNode
        '
        Me.mnusFindInThisNode.Index = 10
        Me.mnusFindInThisNode.Text = "Find in this node..."
        '
        'Splitter1
        '
        Me.Splitter1.Location = New System.Drawing.Point(350, 0)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(4, 404)
        Me.Splitter1.TabIndex = 7
        Me.Splitter1.TabStop = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(282, 120)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(39, 13)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Label1"
        '
        'dgJobSheet
        '
        Me.dgJobSheet.AllowNavigation = False
        Me.dgJobSheet.AllowSorting = False
        Me.dgJobSheet.CaptionVisible = False
        Me.dgJobSheet.DataMember = ""
        Me.dgJobSheet.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.dgJobSheet.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.HelpProvider1.SetHelpKeyword(Me.dgJobSheet, "PopUp")
        Me.HelpProvider1.SetHelpNavigator(Me.dgJobSheet, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.HelpProvider1.SetHelpString(Me.dgJobSheet, "")
        Me.dgJobSheet.Location = New System.Drawing.Point(354, 176)
        Me.dgJobSheet.Name = "dgJobSheet"
        Me.HelpProvider1.SetShowHelp(Me.dgJobSheet, True)
        Me.dgJobSheet.Size = New System.Drawing.Size(502, 228)
        Me.dgJobSheet.TabIndex = 3
        Me.ToolTip1.SetToolTip(Me.dgJobSheet, "This will have useful comments")
        '
        'Splitter2
        '
        Me.Splitter2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Splitter2.Location = New System.Drawing.Point(354, 173)
        Me.Splitter2.MinExtra = 72
        Me.Splitter2.MinSize = 72
        Me.Splitter2.Name = "Splitter2"
        Me.Splitter2.Size = New System.Drawing.Size(502, 3)
        Me.Splitter2.TabIndex = 9
        Me.Splitter2.TabStop = False
        '
        'tvSites
        '
        Me.tvSites.ContextMenu = Me.popSites
        Me.tvSites.Dock = System.Windows.Forms.DockStyle.Left
        Me.HelpProvider1.SetHelpKeyword(Me.tvSites, "PopUp")
        Me.HelpProvider1.SetHelpNavigator(Me.tvSites, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.HelpProvider1.SetHelpString(Me.tvSites, "Use the right-click menu to edit/add (Sub)Sites.")
        Me.tvSites.HideSelection = False
        Me.tvSites.ImageIndex = 0
        Me.tvSites.ImageList = Me.ImageList1
        Me.tvSites.Indent = 19
        Me.tvSites.Location = New System.Drawing.Point(354, 0)
        Me.tvSites.Name = "tvSites"
        Me.tvSites.SelectedImageIndex = 4
        Me.HelpProvider1.SetShowHelp(Me.tvSites, True)
        Me.tvSites.Size = New System.Drawing.Size(195, 173)
        Me.tvSites.TabIndex = 2
        '
        'Splitter3
        '
        Me.Splitter3.Location = New System.Drawing.Point(549, 0)
        Me.Splitter3.MinExtra = 160
        Me.Splitter3.MinSize = 75
        Me.Splitter3.Name = "Splitter3"
        Me.Splitter3.Size = New System.Drawing.Size(3, 173)
        Me.Splitter3.TabIndex = 11
        Me.Splitter3.TabStop = False
        '
        'tmrAutoSave
        '
        '
        'popFindAll
        '
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = "TenSoR.chm"
        '
        'lblSum3
        '
        Me.lblSum3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSum3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblSum3.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.HelpProvider1.SetHelpKeyword(Me.lblSum3, "Menus")
        Me.lblSum3.Location = New System.Drawing.Point(186, 54)
        Me.lblSum3.Name = "lblSum3"
        Me.HelpProvider1.SetShowHelp(Me.lblSum3, True)
        Me.lblSum3.Size = New System.Drawing.Size(99, 23)
        Me.lblSum3.TabIndex = 18
        Me.lblSum3.Text = "Avg="
        '
        'lblSum4
        '
        Me.lblSum4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSum4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblSum4.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.HelpProvider1.SetHelpKeyword(Me.lblSum4, "Menus")
        Me.lblSum4.Location = New System.Drawing.Point(186, 78)
        Me.lblSum4.Name = "lblSum4"
        Me.HelpProvider1.SetShowHelp(Me.lblSum4, True)
        Me.lblSum4.Size = New System.Drawing.Size(99, 23)
        Me.lblSum4.TabIndex = 19
        Me.lblSum4.Text = "Avg="
        '
        'lblSum5
        '
        Me.lblSum5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSum5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblSum5.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.HelpProvider1.SetHelpKeyword(Me.lblSum5, "Menus")
        Me.lblSum5.Location = New System.Drawing.Point(186, 102)
        Me.lblSum5.Name = "lblSum5"
        Me.HelpProvider1.SetShowHelp(Me.lblSum5, True)
        Me.lblSum5.Size = New System.Drawing.Size(99, 23)
        Me.lblSum5.TabIndex = 20
        Me.lblSum5.Text = "Avg="
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 5000
        Me.ToolTip1.InitialDelay = 350
        Me.ToolTip1.ReshowDelay = 100
        Me.ToolTip1.ShowAlways = True
        '
        'pnlSumBoxes
        '
        Me.pnlSumBoxes.AutoScroll = True
        Me.pnlSumBoxes.Controls.Add(Me.lblSum5)
        Me.pnlSumBoxes.Controls.Add(Me.lblSum4)
        Me.pnlSumBoxes.Controls.Add(Me.lblSum3)
        Me.pnlSumBoxes.Controls.Add(Me.lblSum2)
        Me.pnlSumBoxes.Controls.Add(Me.lblSum1)
        Me.pnlSumBoxes.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pnlSumBoxes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlSumBoxes.Location = New System.Drawing.Point(552, 0)
        Me.pnlSumBoxes.Name = "pnlSumBoxes"
        Me.pnlSumBoxes.Size = New System.Drawing.Size(304, 173)
        Me.pnlSumBoxes.TabIndex = 12
        Me.ToolTip1.SetToolTip(Me.pnlSumBoxes, "Click here to update Sum Boxes.")
        '
        'lblSum2
        '
        Me.lblSum2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSum2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblSum2.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.lblSum2.Location = New System.Drawing.Point(186, 30)
        Me.lblSum2.Name = "lblSum2"
        Me.lblSum2.Size = New System.Drawing.Size(99, 23)
        Me.lblSum2.TabIndex = 0
        Me.lblSum2.Text = "Avg="
        '
        'lblSum1
        '
        Me.lblSum1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSum1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblSum1.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.lblSum1.Location = New System.Drawing.Point(186, 6)
        Me.lblSum1.Name = "lblSum1"
        Me.lblSum1.Size = New System.Drawing.Size(99, 23)
        Me.lblSum1.TabIndex = 16
        Me.lblSum1.Text = "Avg="
        '
        'txtDirectCodeEntry
        '
        Me.txtDirectCodeEntry.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.txtDirectCodeEntry.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.txtDirectCodeEntry.Dock = System.Windows.Forms.DockStyle.Top
        Me.txtDirectCodeEntry.HintDetails.HintText = "(F3) start typing the Rate Code here..."
        Me.txtDirectCodeEntry.Location = New System.Drawing.Point(0, 0)
        Me.txtDirectCodeEntry.Name = "txtDirectCodeEntry"
        Me.txtDirectCodeEntry.Size = New System.Drawing.Size(350, 20)
        Me.txtDirectCodeEntry.TabIndex = 13
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.TreeView1)
        Me.Panel1.Controls.Add(Me.txtDirectCodeEntry)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(350, 404)
        Me.Panel1.TabIndex = 14
        '
        'frmJobs
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(856, 427)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.pnlSumBoxes)
        Me.Controls.Add(Me.Splitter3)
        Me.Controls.Add(Me.tvSites)
        Me.Controls.Add(Me.Splitter2)
        Me.Controls.Add(Me.dgJobSheet)
        Me.Controls.Add(Me.Splitter1)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.ProgressBar1)
        Me.HelpProvider1.SetHelpKeyword(Me, "PopUp")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.MainMenu1
        Me.Name = "frmJobs"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "Job is "
        CType(Me.dgJobSheet, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlSumBoxes.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

End Class
