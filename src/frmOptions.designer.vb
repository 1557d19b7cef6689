<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOptions
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents gbPaths As System.Windows.Forms.GroupBox
    Friend WithEvents lblAudit As System.Windows.Forms.Label
    Friend WithEvents txtAudit As System.Windows.Forms.TextBox
    Friend WithEvents txtTenders As System.Windows.Forms.TextBox
    Friend WithEvents lblTenders As System.Windows.Forms.Label
    Friend WithEvents txtJobs As System.Windows.Forms.TextBox
    Friend WithEvents lblJobs As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnApply As System.Windows.Forms.Button
    Friend WithEvents cbReopenLastFile As System.Windows.Forms.CheckBox
    Friend WithEvents udMaxFilesToRemember As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblMaxFilesToRemember01 As System.Windows.Forms.Label
    Friend WithEvents lblMaxFilesToRemember02 As System.Windows.Forms.Label
    Friend WithEvents btnClearRememberedJobs As System.Windows.Forms.Button
    Friend WithEvents gbSettingsFileHistory As System.Windows.Forms.GroupBox
    Friend WithEvents gbSettingsSORDisplay As System.Windows.Forms.GroupBox
    Friend WithEvents chkEnglish As System.Windows.Forms.CheckBox
    Friend WithEvents cbFlyoverRateCode As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents btnChangeColour As System.Windows.Forms.Button
    Friend WithEvents TreeView1 As System.Windows.Forms.TreeView
    Friend WithEvents ColorDialog1 As System.Windows.Forms.ColorDialog
    Friend WithEvents gbAutoSave As System.Windows.Forms.GroupBox
    Friend WithEvents cbAutoSave As System.Windows.Forms.CheckBox
    Friend WithEvents lblAutoSaveInterval As System.Windows.Forms.Label
    Friend WithEvents udSaveInterval As System.Windows.Forms.NumericUpDown
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents cbSubSiteNameShow As System.Windows.Forms.CheckBox
    Friend WithEvents cbSeeHeadingCodes As System.Windows.Forms.CheckBox
    Friend WithEvents btnChangeBackColour As System.Windows.Forms.Button
    Friend WithEvents cbBackColours4JobsheetOnly As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents cboChooseRunTots As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents gbReportSettings As System.Windows.Forms.GroupBox
    Friend WithEvents tvReportColours As System.Windows.Forms.TreeView
    Friend WithEvents btnRptFont As System.Windows.Forms.Button
    Friend WithEvents cbShowBackColoursInReport As System.Windows.Forms.CheckBox
    Friend WithEvents btnRptBackColour As System.Windows.Forms.Button
    Friend WithEvents btnRptForeColour As System.Windows.Forms.Button
    Friend WithEvents FontDialog1 As System.Windows.Forms.FontDialog
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents FolderDlg As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents btnTendersFolder As System.Windows.Forms.Button
    Friend WithEvents btnJobsFolder As System.Windows.Forms.Button
    Friend WithEvents cbSortSites As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents btnJobsheetFont As System.Windows.Forms.Button
    Friend WithEvents lblJobsheetFont As System.Windows.Forms.Label
    Friend WithEvents cboFiltContr As System.Windows.Forms.ComboBox
    Friend WithEvents btnRptMargins As System.Windows.Forms.Button
    Friend WithEvents BindingSource1 As System.Windows.Forms.BindingSource
    Friend WithEvents udNoOfRunningTots As System.Windows.Forms.NumericUpDown

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim TreeNode1 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Rate")
        Dim TreeNode2 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Job Specific")
        Dim TreeNode3 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Valn Under")
        Dim TreeNode4 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Valn Over")
        Dim TreeNode5 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("RateHeading", New System.Windows.Forms.TreeNode() {TreeNode1, TreeNode2, TreeNode3, TreeNode4})
        Dim TreeNode6 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("SubHeading", New System.Windows.Forms.TreeNode() {TreeNode5})
        Dim TreeNode7 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Heading", New System.Windows.Forms.TreeNode() {TreeNode6})
        Dim TreeNode8 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Series Heading", New System.Windows.Forms.TreeNode() {TreeNode7})
        Dim TreeNode9 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("SoR Colour Sample", New System.Windows.Forms.TreeNode() {TreeNode8})
        Dim TreeNode10 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("JobSpecific")
        Dim TreeNode11 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Rate", New System.Windows.Forms.TreeNode() {TreeNode10})
        Dim TreeNode12 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("RateHeading", New System.Windows.Forms.TreeNode() {TreeNode11})
        Dim TreeNode13 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("SubHeading", New System.Windows.Forms.TreeNode() {TreeNode12})
        Dim TreeNode14 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Heading", New System.Windows.Forms.TreeNode() {TreeNode13})
        Dim TreeNode15 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Series Heading", New System.Windows.Forms.TreeNode() {TreeNode14})
        Dim TreeNode16 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Report Heading")
        Dim TreeNode17 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Report Footer")
        Dim TreeNode18 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Watermark")
        Dim TreeNode19 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("SoR Colour Sample", New System.Windows.Forms.TreeNode() {TreeNode15, TreeNode16, TreeNode17, TreeNode18})
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmOptions))
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.gbPaths = New System.Windows.Forms.GroupBox()
        Me.btnJobsFolder = New System.Windows.Forms.Button()
        Me.btnTendersFolder = New System.Windows.Forms.Button()
        Me.txtJobs = New System.Windows.Forms.TextBox()
        Me.lblJobs = New System.Windows.Forms.Label()
        Me.txtTenders = New System.Windows.Forms.TextBox()
        Me.lblTenders = New System.Windows.Forms.Label()
        Me.txtAudit = New System.Windows.Forms.TextBox()
        Me.lblAudit = New System.Windows.Forms.Label()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnApply = New System.Windows.Forms.Button()
        Me.gbSettingsFileHistory = New System.Windows.Forms.GroupBox()
        Me.btnClearRememberedJobs = New System.Windows.Forms.Button()
        Me.lblMaxFilesToRemember02 = New System.Windows.Forms.Label()
        Me.udMaxFilesToRemember = New System.Windows.Forms.NumericUpDown()
        Me.lblMaxFilesToRemember01 = New System.Windows.Forms.Label()
        Me.cbReopenLastFile = New System.Windows.Forms.CheckBox()
        Me.gbSettingsSORDisplay = New System.Windows.Forms.GroupBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cbBackColours4JobsheetOnly = New System.Windows.Forms.CheckBox()
        Me.btnChangeBackColour = New System.Windows.Forms.Button()
        Me.TreeView1 = New System.Windows.Forms.TreeView()
        Me.btnChangeColour = New System.Windows.Forms.Button()
        Me.cbFlyoverRateCode = New System.Windows.Forms.CheckBox()
        Me.chkEnglish = New System.Windows.Forms.CheckBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.lblJobsheetFont = New System.Windows.Forms.Label()
        Me.btnJobsheetFont = New System.Windows.Forms.Button()
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog()
        Me.gbAutoSave = New System.Windows.Forms.GroupBox()
        Me.udSaveInterval = New System.Windows.Forms.NumericUpDown()
        Me.lblAutoSaveInterval = New System.Windows.Forms.Label()
        Me.cbAutoSave = New System.Windows.Forms.CheckBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.cbSortSites = New System.Windows.Forms.CheckBox()
        Me.cbSeeHeadingCodes = New System.Windows.Forms.CheckBox()
        Me.cbSubSiteNameShow = New System.Windows.Forms.CheckBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.udNoOfRunningTots = New System.Windows.Forms.NumericUpDown()
        Me.cboFiltContr = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cboChooseRunTots = New System.Windows.Forms.ComboBox()
        Me.gbReportSettings = New System.Windows.Forms.GroupBox()
        Me.btnRptMargins = New System.Windows.Forms.Button()
        Me.btnRptBackColour = New System.Windows.Forms.Button()
        Me.btnRptForeColour = New System.Windows.Forms.Button()
        Me.cbShowBackColoursInReport = New System.Windows.Forms.CheckBox()
        Me.btnRptFont = New System.Windows.Forms.Button()
        Me.tvReportColours = New System.Windows.Forms.TreeView()
        Me.FontDialog1 = New System.Windows.Forms.FontDialog()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.FolderDlg = New System.Windows.Forms.FolderBrowserDialog()
        Me.BindingSource1 = New System.Windows.Forms.BindingSource(Me.components)
        Me.gbPaths.SuspendLayout()
        Me.gbSettingsFileHistory.SuspendLayout()
        CType(Me.udMaxFilesToRemember, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbSettingsSORDisplay.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.gbAutoSave.SuspendLayout()
        CType(Me.udSaveInterval, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        CType(Me.udNoOfRunningTots, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbReportSettings.SuspendLayout()
        CType(Me.BindingSource1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblTitle
        '
        Me.lblTitle.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.lblTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(854, 23)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "TenSoR Settings"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'gbPaths
        '
        Me.gbPaths.Controls.Add(Me.btnJobsFolder)
        Me.gbPaths.Controls.Add(Me.btnTendersFolder)
        Me.gbPaths.Controls.Add(Me.txtJobs)
        Me.gbPaths.Controls.Add(Me.lblJobs)
        Me.gbPaths.Controls.Add(Me.txtTenders)
        Me.gbPaths.Controls.Add(Me.lblTenders)
        Me.gbPaths.Controls.Add(Me.txtAudit)
        Me.gbPaths.Controls.Add(Me.lblAudit)
        Me.gbPaths.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.gbPaths.Location = New System.Drawing.Point(6, 30)
        Me.gbPaths.Name = "gbPaths"
        Me.gbPaths.Size = New System.Drawing.Size(162, 168)
        Me.gbPaths.TabIndex = 0
        Me.gbPaths.TabStop = False
        Me.gbPaths.Text = "Paths"
        '
        'btnJobsFolder
        '
        Me.btnJobsFolder.Location = New System.Drawing.Point(90, 114)
        Me.btnJobsFolder.Name = "btnJobsFolder"
        Me.btnJobsFolder.Size = New System.Drawing.Size(60, 23)
        Me.btnJobsFolder.TabIndex = 3
        Me.btnJobsFolder.Text = "change..."
        '
        'btnTendersFolder
        '
        Me.btnTendersFolder.Location = New System.Drawing.Point(90, 66)
        Me.btnTendersFolder.Name = "btnTendersFolder"
        Me.btnTendersFolder.Size = New System.Drawing.Size(60, 23)
        Me.btnTendersFolder.TabIndex = 1
        Me.btnTendersFolder.Text = "change..."
        '
        'txtJobs
        '
        Me.txtJobs.Location = New System.Drawing.Point(6, 138)
        Me.txtJobs.Name = "txtJobs"
        Me.txtJobs.Size = New System.Drawing.Size(150, 20)
        Me.txtJobs.TabIndex = 4
        Me.txtJobs.Text = "Jobs"
        '
        'lblJobs
        '
        Me.lblJobs.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblJobs.Location = New System.Drawing.Point(6, 120)
        Me.lblJobs.Name = "lblJobs"
        Me.lblJobs.Size = New System.Drawing.Size(72, 12)
        Me.lblJobs.TabIndex = 4
        Me.lblJobs.Text = "Jobs"
        '
        'txtTenders
        '
        Me.txtTenders.Location = New System.Drawing.Point(6, 90)
        Me.txtTenders.Name = "txtTenders"
        Me.txtTenders.Size = New System.Drawing.Size(150, 20)
        Me.txtTenders.TabIndex = 2
        Me.txtTenders.Text = "Tenders"
        '
        'lblTenders
        '
        Me.lblTenders.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblTenders.Location = New System.Drawing.Point(6, 72)
        Me.lblTenders.Name = "lblTenders"
        Me.lblTenders.Size = New System.Drawing.Size(72, 12)
        Me.lblTenders.TabIndex = 2
        Me.lblTenders.Text = "Tenders"
        '
        'txtAudit
        '
        Me.txtAudit.Location = New System.Drawing.Point(6, 42)
        Me.txtAudit.Name = "txtAudit"
        Me.txtAudit.ReadOnly = True
        Me.txtAudit.Size = New System.Drawing.Size(150, 20)
        Me.txtAudit.TabIndex = 0
        Me.txtAudit.Text = "Audit"
        '
        'lblAudit
        '
        Me.lblAudit.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblAudit.Location = New System.Drawing.Point(6, 24)
        Me.lblAudit.Name = "lblAudit"
        Me.lblAudit.Size = New System.Drawing.Size(72, 12)
        Me.lblAudit.TabIndex = 0
        Me.lblAudit.Text = "Audit"
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Location = New System.Drawing.Point(592, 430)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 7
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(682, 430)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 8
        Me.btnCancel.Text = "Cancel"
        '
        'btnApply
        '
        Me.btnApply.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnApply.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnApply.Location = New System.Drawing.Point(772, 430)
        Me.btnApply.Name = "btnApply"
        Me.btnApply.Size = New System.Drawing.Size(75, 23)
        Me.btnApply.TabIndex = 9
        Me.btnApply.Text = "&Apply"
        '
        'gbSettingsFileHistory
        '
        Me.gbSettingsFileHistory.Controls.Add(Me.btnClearRememberedJobs)
        Me.gbSettingsFileHistory.Controls.Add(Me.lblMaxFilesToRemember02)
        Me.gbSettingsFileHistory.Controls.Add(Me.udMaxFilesToRemember)
        Me.gbSettingsFileHistory.Controls.Add(Me.lblMaxFilesToRemember01)
        Me.gbSettingsFileHistory.Controls.Add(Me.cbReopenLastFile)
        Me.gbSettingsFileHistory.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.gbSettingsFileHistory.Location = New System.Drawing.Point(6, 282)
        Me.gbSettingsFileHistory.Name = "gbSettingsFileHistory"
        Me.gbSettingsFileHistory.Size = New System.Drawing.Size(234, 96)
        Me.gbSettingsFileHistory.TabIndex = 2
        Me.gbSettingsFileHistory.TabStop = False
        Me.gbSettingsFileHistory.Text = "File History Settings"
        '
        'btnClearRememberedJobs
        '
        Me.btnClearRememberedJobs.Location = New System.Drawing.Point(156, 30)
        Me.btnClearRememberedJobs.Name = "btnClearRememberedJobs"
        Me.btnClearRememberedJobs.Size = New System.Drawing.Size(72, 48)
        Me.btnClearRememberedJobs.TabIndex = 3
        Me.btnClearRememberedJobs.Text = "&Clear Job History"
        '
        'lblMaxFilesToRemember02
        '
        Me.lblMaxFilesToRemember02.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblMaxFilesToRemember02.Location = New System.Drawing.Point(126, 30)
        Me.lblMaxFilesToRemember02.Name = "lblMaxFilesToRemember02"
        Me.lblMaxFilesToRemember02.Size = New System.Drawing.Size(30, 18)
        Me.lblMaxFilesToRemember02.TabIndex = 3
        Me.lblMaxFilesToRemember02.Text = "files"
        '
        'udMaxFilesToRemember
        '
        Me.udMaxFilesToRemember.Location = New System.Drawing.Point(84, 30)
        Me.udMaxFilesToRemember.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.udMaxFilesToRemember.Name = "udMaxFilesToRemember"
        Me.udMaxFilesToRemember.Size = New System.Drawing.Size(36, 20)
        Me.udMaxFilesToRemember.TabIndex = 1
        '
        'lblMaxFilesToRemember01
        '
        Me.lblMaxFilesToRemember01.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblMaxFilesToRemember01.Location = New System.Drawing.Point(6, 30)
        Me.lblMaxFilesToRemember01.Name = "lblMaxFilesToRemember01"
        Me.lblMaxFilesToRemember01.Size = New System.Drawing.Size(90, 18)
        Me.lblMaxFilesToRemember01.TabIndex = 0
        Me.lblMaxFilesToRemember01.Text = "Remember last"
        '
        'cbReopenLastFile
        '
        Me.cbReopenLastFile.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbReopenLastFile.Location = New System.Drawing.Point(6, 60)
        Me.cbReopenLastFile.Name = "cbReopenLastFile"
        Me.cbReopenLastFile.Size = New System.Drawing.Size(150, 18)
        Me.cbReopenLastFile.TabIndex = 2
        Me.cbReopenLastFile.Text = "Start with last opened job."
        '
        'gbSettingsSORDisplay
        '
        Me.gbSettingsSORDisplay.Controls.Add(Me.GroupBox1)
        Me.gbSettingsSORDisplay.Controls.Add(Me.cbFlyoverRateCode)
        Me.gbSettingsSORDisplay.Controls.Add(Me.chkEnglish)
        Me.gbSettingsSORDisplay.Controls.Add(Me.GroupBox4)
        Me.gbSettingsSORDisplay.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.gbSettingsSORDisplay.Location = New System.Drawing.Point(174, 30)
        Me.gbSettingsSORDisplay.Name = "gbSettingsSORDisplay"
        Me.gbSettingsSORDisplay.Size = New System.Drawing.Size(360, 246)
        Me.gbSettingsSORDisplay.TabIndex = 4
        Me.gbSettingsSORDisplay.TabStop = False
        Me.gbSettingsSORDisplay.Text = "Schedule Display Settings"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cbBackColours4JobsheetOnly)
        Me.GroupBox1.Controls.Add(Me.btnChangeBackColour)
        Me.GroupBox1.Controls.Add(Me.TreeView1)
        Me.GroupBox1.Controls.Add(Me.btnChangeColour)
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox1.Location = New System.Drawing.Point(6, 96)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(348, 144)
        Me.GroupBox1.TabIndex = 3
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Schedule Colours"
        '
        'cbBackColours4JobsheetOnly
        '
        Me.cbBackColours4JobsheetOnly.Location = New System.Drawing.Point(6, 120)
        Me.cbBackColours4JobsheetOnly.Name = "cbBackColours4JobsheetOnly"
        Me.cbBackColours4JobsheetOnly.Size = New System.Drawing.Size(300, 18)
        Me.cbBackColours4JobsheetOnly.TabIndex = 2
        Me.cbBackColours4JobsheetOnly.Text = "Only Apply BackColours to JobSheet (not to SoR Tree)"
        '
        'btnChangeBackColour
        '
        Me.btnChangeBackColour.Location = New System.Drawing.Point(252, 66)
        Me.btnChangeBackColour.Name = "btnChangeBackColour"
        Me.btnChangeBackColour.Size = New System.Drawing.Size(90, 48)
        Me.btnChangeBackColour.TabIndex = 1
        Me.btnChangeBackColour.Text = "Change BackColour of Selected Level"
        '
        'TreeView1
        '
        Me.TreeView1.Location = New System.Drawing.Point(6, 18)
        Me.TreeView1.Name = "TreeView1"
        TreeNode1.Name = ""
        TreeNode1.Text = "Rate"
        TreeNode2.Name = ""
        TreeNode2.Text = "Job Specific"
        TreeNode3.Name = ""
        TreeNode3.Text = "Valn Under"
        TreeNode4.Name = ""
        TreeNode4.Text = "Valn Over"
        TreeNode5.Name = ""
        TreeNode5.Text = "RateHeading"
        TreeNode6.Name = ""
        TreeNode6.Text = "SubHeading"
        TreeNode7.Name = ""
        TreeNode7.Text = "Heading"
        TreeNode8.Name = ""
        TreeNode8.Text = "Series Heading"
        TreeNode9.Name = ""
        TreeNode9.Text = "SoR Colour Sample"
        Me.TreeView1.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode9})
        Me.TreeView1.Size = New System.Drawing.Size(240, 96)
        Me.TreeView1.TabIndex = 12
        '
        'btnChangeColour
        '
        Me.btnChangeColour.Location = New System.Drawing.Point(252, 18)
        Me.btnChangeColour.Name = "btnChangeColour"
        Me.btnChangeColour.Size = New System.Drawing.Size(90, 48)
        Me.btnChangeColour.TabIndex = 0
        Me.btnChangeColour.Text = "Change ForeColour of Selected Level"
        '
        'cbFlyoverRateCode
        '
        Me.cbFlyoverRateCode.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbFlyoverRateCode.Location = New System.Drawing.Point(192, 24)
        Me.cbFlyoverRateCode.Name = "cbFlyoverRateCode"
        Me.cbFlyoverRateCode.Size = New System.Drawing.Size(156, 18)
        Me.cbFlyoverRateCode.TabIndex = 1
        Me.cbFlyoverRateCode.Text = "Rate Code Flyover Label"
        '
        'chkEnglish
        '
        Me.chkEnglish.Location = New System.Drawing.Point(12, 24)
        Me.chkEnglish.Name = "chkEnglish"
        Me.chkEnglish.Size = New System.Drawing.Size(126, 18)
        Me.chkEnglish.TabIndex = 0
        Me.chkEnglish.Text = "English Descriptions"
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.lblJobsheetFont)
        Me.GroupBox4.Controls.Add(Me.btnJobsheetFont)
        Me.GroupBox4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox4.Location = New System.Drawing.Point(6, 48)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(348, 48)
        Me.GroupBox4.TabIndex = 2
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Jobsheet Font"
        '
        'lblJobsheetFont
        '
        Me.lblJobsheetFont.Location = New System.Drawing.Point(6, 18)
        Me.lblJobsheetFont.Name = "lblJobsheetFont"
        Me.lblJobsheetFont.Size = New System.Drawing.Size(238, 26)
        Me.lblJobsheetFont.TabIndex = 1
        Me.lblJobsheetFont.Text = "Please Choose..."
        '
        'btnJobsheetFont
        '
        Me.btnJobsheetFont.Location = New System.Drawing.Point(252, 20)
        Me.btnJobsheetFont.Name = "btnJobsheetFont"
        Me.btnJobsheetFont.Size = New System.Drawing.Size(90, 20)
        Me.btnJobsheetFont.TabIndex = 0
        Me.btnJobsheetFont.Text = "Change Font"
        '
        'gbAutoSave
        '
        Me.gbAutoSave.Controls.Add(Me.udSaveInterval)
        Me.gbAutoSave.Controls.Add(Me.lblAutoSaveInterval)
        Me.gbAutoSave.Controls.Add(Me.cbAutoSave)
        Me.gbAutoSave.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.gbAutoSave.Location = New System.Drawing.Point(6, 204)
        Me.gbAutoSave.Name = "gbAutoSave"
        Me.gbAutoSave.Size = New System.Drawing.Size(162, 72)
        Me.gbAutoSave.TabIndex = 1
        Me.gbAutoSave.TabStop = False
        Me.gbAutoSave.Text = "Save Settings"
        '
        'udSaveInterval
        '
        Me.udSaveInterval.Location = New System.Drawing.Point(48, 42)
        Me.udSaveInterval.Maximum = New Decimal(New Integer() {25, 0, 0, 0})
        Me.udSaveInterval.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.udSaveInterval.Name = "udSaveInterval"
        Me.udSaveInterval.Size = New System.Drawing.Size(48, 20)
        Me.udSaveInterval.TabIndex = 1
        Me.udSaveInterval.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lblAutoSaveInterval
        '
        Me.lblAutoSaveInterval.Location = New System.Drawing.Point(102, 48)
        Me.lblAutoSaveInterval.Name = "lblAutoSaveInterval"
        Me.lblAutoSaveInterval.Size = New System.Drawing.Size(48, 18)
        Me.lblAutoSaveInterval.TabIndex = 1
        Me.lblAutoSaveInterval.Text = "minutes"
        '
        'cbAutoSave
        '
        Me.cbAutoSave.Location = New System.Drawing.Point(12, 18)
        Me.cbAutoSave.Name = "cbAutoSave"
        Me.cbAutoSave.Size = New System.Drawing.Size(108, 24)
        Me.cbAutoSave.TabIndex = 0
        Me.cbAutoSave.Text = "AutoSave. Every"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.cbSortSites)
        Me.GroupBox2.Controls.Add(Me.cbSeeHeadingCodes)
        Me.GroupBox2.Controls.Add(Me.cbSubSiteNameShow)
        Me.GroupBox2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox2.Location = New System.Drawing.Point(246, 282)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(288, 96)
        Me.GroupBox2.TabIndex = 5
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "JobSheet/Sites Display"
        '
        'cbSortSites
        '
        Me.cbSortSites.Location = New System.Drawing.Point(6, 66)
        Me.cbSortSites.Name = "cbSortSites"
        Me.cbSortSites.Size = New System.Drawing.Size(276, 18)
        Me.cbSortSites.TabIndex = 2
        Me.cbSortSites.Text = "Sort Sites/Subsites"
        '
        'cbSeeHeadingCodes
        '
        Me.cbSeeHeadingCodes.Location = New System.Drawing.Point(6, 42)
        Me.cbSeeHeadingCodes.Name = "cbSeeHeadingCodes"
        Me.cbSeeHeadingCodes.Size = New System.Drawing.Size(276, 18)
        Me.cbSeeHeadingCodes.TabIndex = 1
        Me.cbSeeHeadingCodes.Text = "Show Codes for Headings and Rates"
        '
        'cbSubSiteNameShow
        '
        Me.cbSubSiteNameShow.Location = New System.Drawing.Point(6, 18)
        Me.cbSubSiteNameShow.Name = "cbSubSiteNameShow"
        Me.cbSubSiteNameShow.Size = New System.Drawing.Size(276, 18)
        Me.cbSubSiteNameShow.TabIndex = 0
        Me.cbSubSiteNameShow.Text = "Only Display Site/SubSite Name once per Subsite."
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.udNoOfRunningTots)
        Me.GroupBox3.Controls.Add(Me.cboFiltContr)
        Me.GroupBox3.Controls.Add(Me.Label2)
        Me.GroupBox3.Controls.Add(Me.cboChooseRunTots)
        Me.GroupBox3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox3.Location = New System.Drawing.Point(6, 384)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(528, 42)
        Me.GroupBox3.TabIndex = 3
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Running Totals"
        '
        'udNoOfRunningTots
        '
        Me.udNoOfRunningTots.Location = New System.Drawing.Point(474, 18)
        Me.udNoOfRunningTots.Minimum = New Decimal(New Integer() {3, 0, 0, 0})
        Me.udNoOfRunningTots.Name = "udNoOfRunningTots"
        Me.udNoOfRunningTots.Size = New System.Drawing.Size(48, 20)
        Me.udNoOfRunningTots.TabIndex = 2
        Me.udNoOfRunningTots.Value = New Decimal(New Integer() {3, 0, 0, 0})
        '
        'cboFiltContr
        '
        Me.cboFiltContr.Location = New System.Drawing.Point(114, 18)
        Me.cboFiltContr.Name = "cboFiltContr"
        Me.cboFiltContr.Size = New System.Drawing.Size(156, 21)
        Me.cboFiltContr.TabIndex = 0
        Me.cboFiltContr.Text = "All Versions"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(6, 18)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(100, 12)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Please Choose..."
        '
        'cboChooseRunTots
        '
        Me.cboChooseRunTots.Location = New System.Drawing.Point(276, 18)
        Me.cboChooseRunTots.Name = "cboChooseRunTots"
        Me.cboChooseRunTots.Size = New System.Drawing.Size(198, 21)
        Me.cboChooseRunTots.TabIndex = 1
        Me.cboChooseRunTots.Text = "Best Contractors"
        '
        'gbReportSettings
        '
        Me.gbReportSettings.Controls.Add(Me.btnRptMargins)
        Me.gbReportSettings.Controls.Add(Me.btnRptBackColour)
        Me.gbReportSettings.Controls.Add(Me.btnRptForeColour)
        Me.gbReportSettings.Controls.Add(Me.cbShowBackColoursInReport)
        Me.gbReportSettings.Controls.Add(Me.btnRptFont)
        Me.gbReportSettings.Controls.Add(Me.tvReportColours)
        Me.gbReportSettings.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.gbReportSettings.Location = New System.Drawing.Point(540, 30)
        Me.gbReportSettings.Name = "gbReportSettings"
        Me.gbReportSettings.Size = New System.Drawing.Size(312, 396)
        Me.gbReportSettings.TabIndex = 6
        Me.gbReportSettings.TabStop = False
        Me.gbReportSettings.Text = "Report Display Settings"
        '
        'btnRptMargins
        '
        Me.btnRptMargins.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRptMargins.Location = New System.Drawing.Point(216, 18)
        Me.btnRptMargins.Name = "btnRptMargins"
        Me.btnRptMargins.Size = New System.Drawing.Size(90, 20)
        Me.btnRptMargins.TabIndex = 1
        Me.btnRptMargins.Text = "Margins"
        '
        'btnRptBackColour
        '
        Me.btnRptBackColour.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnRptBackColour.Location = New System.Drawing.Point(108, 336)
        Me.btnRptBackColour.Name = "btnRptBackColour"
        Me.btnRptBackColour.Size = New System.Drawing.Size(90, 48)
        Me.btnRptBackColour.TabIndex = 3
        Me.btnRptBackColour.Text = "Change BackColour of Selected Level"
        '
        'btnRptForeColour
        '
        Me.btnRptForeColour.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnRptForeColour.Location = New System.Drawing.Point(18, 336)
        Me.btnRptForeColour.Name = "btnRptForeColour"
        Me.btnRptForeColour.Size = New System.Drawing.Size(90, 48)
        Me.btnRptForeColour.TabIndex = 2
        Me.btnRptForeColour.Text = "Change ForeColour of Selected Level"
        '
        'cbShowBackColoursInReport
        '
        Me.cbShowBackColoursInReport.Location = New System.Drawing.Point(12, 24)
        Me.cbShowBackColoursInReport.Name = "cbShowBackColoursInReport"
        Me.cbShowBackColoursInReport.Size = New System.Drawing.Size(216, 18)
        Me.cbShowBackColoursInReport.TabIndex = 0
        Me.cbShowBackColoursInReport.Text = "Do not show Back Colours in Reports."
        '
        'btnRptFont
        '
        Me.btnRptFont.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnRptFont.Location = New System.Drawing.Point(198, 336)
        Me.btnRptFont.Name = "btnRptFont"
        Me.btnRptFont.Size = New System.Drawing.Size(90, 48)
        Me.btnRptFont.TabIndex = 4
        Me.btnRptFont.Text = "Change Font of Selected Level"
        '
        'tvReportColours
        '
        Me.tvReportColours.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tvReportColours.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvReportColours.Location = New System.Drawing.Point(6, 48)
        Me.tvReportColours.Name = "tvReportColours"
        TreeNode10.Name = ""
        TreeNode10.Text = "JobSpecific"
        TreeNode11.Name = ""
        TreeNode11.Text = "Rate"
        TreeNode12.Name = ""
        TreeNode12.Text = "RateHeading"
        TreeNode13.Name = ""
        TreeNode13.Text = "SubHeading"
        TreeNode14.Name = ""
        TreeNode14.Text = "Heading"
        TreeNode15.Name = ""
        TreeNode15.Text = "Series Heading"
        TreeNode16.Name = ""
        TreeNode16.Text = "Report Heading"
        TreeNode17.Name = ""
        TreeNode17.Text = "Report Footer"
        TreeNode18.Name = ""
        TreeNode18.Text = "Watermark"
        TreeNode19.Name = ""
        TreeNode19.Text = "SoR Colour Sample"
        Me.tvReportColours.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode19})
        Me.tvReportColours.Size = New System.Drawing.Size(300, 282)
        Me.tvReportColours.TabIndex = 13
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = "tensor.chm"
        '
        'frmOptions
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(854, 457)
        Me.Controls.Add(Me.gbReportSettings)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.gbAutoSave)
        Me.Controls.Add(Me.gbSettingsSORDisplay)
        Me.Controls.Add(Me.gbSettingsFileHistory)
        Me.Controls.Add(Me.btnApply)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.gbPaths)
        Me.Controls.Add(Me.lblTitle)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.HelpProvider1.SetHelpKeyword(Me, "Options")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.HelpProvider1.SetHelpString(Me, "See the help for Options.")
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmOptions"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "Options"
        Me.gbPaths.ResumeLayout(False)
        Me.gbPaths.PerformLayout()
        Me.gbSettingsFileHistory.ResumeLayout(False)
        CType(Me.udMaxFilesToRemember, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbSettingsSORDisplay.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.gbAutoSave.ResumeLayout(False)
        CType(Me.udSaveInterval, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        CType(Me.udNoOfRunningTots, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbReportSettings.ResumeLayout(False)
        CType(Me.BindingSource1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
