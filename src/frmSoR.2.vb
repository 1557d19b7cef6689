Partial Public Class frmSoR

    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSoR))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.MainMenu1 = New System.Windows.Forms.MainMenu(Me.components)
        Me.mnumFile = New System.Windows.Forms.MenuItem()
        Me.mnusSaveSoRChanges = New System.Windows.Forms.MenuItem()
        Me.MenuItem1 = New System.Windows.Forms.MenuItem()
        Me.mnuScheduleActions = New System.Windows.Forms.MenuItem()
        Me.mnusProduceSpreadsheet = New System.Windows.Forms.MenuItem()
        Me.MenuItem4 = New System.Windows.Forms.MenuItem()
        Me.mnusCreateNewVersion = New System.Windows.Forms.MenuItem()
        Me.mnusEditVersion = New System.Windows.Forms.MenuItem()
        Me.mnusRemoveVersion = New System.Windows.Forms.MenuItem()
        Me.mnuApplyMarkUpsFromPrevVersion = New System.Windows.Forms.MenuItem()
        Me.pnlPassword = New System.Windows.Forms.Panel()
        Me.btnPassword = New System.Windows.Forms.Button()
        Me.lblPassword = New System.Windows.Forms.Label()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.pnlMain = New System.Windows.Forms.Panel()
        Me.scGridsAndMarkup = New System.Windows.Forms.SplitContainer()
        Me.DataGrid1 = New System.Windows.Forms.DataGrid()
        Me.cmuHeads = New System.Windows.Forms.ContextMenu()
        Me.MenuItem2 = New System.Windows.Forms.MenuItem()
        Me.mnuMakeMeASeries = New System.Windows.Forms.MenuItem()
        Me.mnuMakeMeAHeading = New System.Windows.Forms.MenuItem()
        Me.mnuMakeMeASubHeading = New System.Windows.Forms.MenuItem()
        Me.mnuMakeMeARateHeading = New System.Windows.Forms.MenuItem()
        Me.mnuMakeMeANormalRate = New System.Windows.Forms.MenuItem()
        Me.MenuItem3 = New System.Windows.Forms.MenuItem()
        Me.mnuPromote = New System.Windows.Forms.MenuItem()
        Me.mnuDemote = New System.Windows.Forms.MenuItem()
        Me.Splitter2 = New System.Windows.Forms.Splitter()
        Me.DataGrid2 = New System.Windows.Forms.DataGrid()
        Me.pnlMarkUps_Affects = New System.Windows.Forms.Panel()
        Me.scMarkUp_Affects = New System.Windows.Forms.SplitContainer()
        Me.btnMarkUps_MoveToAffects = New System.Windows.Forms.Button()
        Me.btnMarkUps_MoveToNotAffects = New System.Windows.Forms.Button()
        Me.lbMarkUps_Affects = New System.Windows.Forms.ListBox()
        Me.lblMarkUps_Affects = New System.Windows.Forms.Label()
        Me.lbMarkUps_NotAffects = New System.Windows.Forms.ListBox()
        Me.lblMarkUps_NotAffects = New System.Windows.Forms.Label()
        Me.pnlMarkUps_IAmAMarkup = New System.Windows.Forms.Panel()
        Me.lblMarkUps_ApplyTo = New System.Windows.Forms.Label()
        Me.lblMarkUps_CalcMethod = New System.Windows.Forms.Label()
        Me.cboMarkUps_CalcMethod = New System.Windows.Forms.ComboBox()
        Me.cboMarkUps_ApplyTo = New System.Windows.Forms.ComboBox()
        Me.cboMarkUps_MarkUpGroup = New System.Windows.Forms.ComboBox()
        Me.lblMarkUps_ThisRateMarksUpAs = New System.Windows.Forms.Label()
        Me.splitAffected_AffectedBy = New System.Windows.Forms.Splitter()
        Me.pnlMarkUps_AffectedBy = New System.Windows.Forms.Panel()
        Me.scMarkUp_AffectedBy = New System.Windows.Forms.SplitContainer()
        Me.btnMarkUps_MakeExclusive = New System.Windows.Forms.Button()
        Me.btnMarkUps_MoveToAffectedBy = New System.Windows.Forms.Button()
        Me.btnMarkUps_MoveToNotAffectedBy = New System.Windows.Forms.Button()
        Me.lbMarkUps_AffectedBy = New System.Windows.Forms.ListBox()
        Me.lblMarkUps_AffectedBy = New System.Windows.Forms.Label()
        Me.lbMarkUps_NotAffectedBy = New System.Windows.Forms.ListBox()
        Me.lblMarkUps_NotAffectedBy = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cboParent = New System.Windows.Forms.ComboBox()
        Me.cboCoding = New System.Windows.Forms.ComboBox()
        Me.cboVersions = New System.Windows.Forms.ComboBox()
        Me.MenuItem5 = New System.Windows.Forms.MenuItem()
        Me.mnuCopyCalcMarkupFromPrevRow = New System.Windows.Forms.MenuItem()
        Me.pnlPassword.SuspendLayout()
        Me.pnlMain.SuspendLayout()
        Me.scGridsAndMarkup.Panel1.SuspendLayout()
        Me.scGridsAndMarkup.Panel2.SuspendLayout()
        Me.scGridsAndMarkup.SuspendLayout()
        CType(Me.DataGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGrid2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlMarkUps_Affects.SuspendLayout()
        Me.scMarkUp_Affects.Panel1.SuspendLayout()
        Me.scMarkUp_Affects.Panel2.SuspendLayout()
        Me.scMarkUp_Affects.SuspendLayout()
        Me.pnlMarkUps_IAmAMarkup.SuspendLayout()
        Me.pnlMarkUps_AffectedBy.SuspendLayout()
        Me.scMarkUp_AffectedBy.Panel1.SuspendLayout()
        Me.scMarkUp_AffectedBy.Panel2.SuspendLayout()
        Me.scMarkUp_AffectedBy.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnumFile, Me.mnuScheduleActions})
        '
        'mnumFile
        '
        Me.mnumFile.Index = 0
        Me.mnumFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnusSaveSoRChanges, Me.MenuItem1})
        Me.mnumFile.MergeType = System.Windows.Forms.MenuMerge.MergeItems
        Me.mnumFile.Text = "&File"
        '
        'mnusSaveSoRChanges
        '
        Me.mnusSaveSoRChanges.Index = 0
        Me.mnusSaveSoRChanges.MergeOrder = 1
        Me.mnusSaveSoRChanges.MergeType = System.Windows.Forms.MenuMerge.MergeItems
        Me.mnusSaveSoRChanges.Shortcut = System.Windows.Forms.Shortcut.CtrlS
        Me.mnusSaveSoRChanges.Text = "&Save Changes..."
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 1
        Me.MenuItem1.MergeOrder = 1
        Me.MenuItem1.Shortcut = System.Windows.Forms.Shortcut.CtrlF4
        Me.MenuItem1.Text = "&Close SoR"
        '
        'mnuScheduleActions
        '
        Me.mnuScheduleActions.Index = 1
        Me.mnuScheduleActions.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnusProduceSpreadsheet, Me.MenuItem4, Me.mnusCreateNewVersion, Me.mnusEditVersion, Me.mnusRemoveVersion, Me.mnuApplyMarkUpsFromPrevVersion})
        Me.mnuScheduleActions.MergeOrder = 6
        Me.mnuScheduleActions.Text = "&Schedule Actions"
        '
        'mnusProduceSpreadsheet
        '
        Me.mnusProduceSpreadsheet.Index = 0
        Me.mnusProduceSpreadsheet.Text = "&Produce Spreadsheet"
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 1
        Me.MenuItem4.Text = "-"
        '
        'mnusCreateNewVersion
        '
        Me.mnusCreateNewVersion.Index = 2
        Me.mnusCreateNewVersion.Text = "&Create New Version"
        '
        'mnusEditVersion
        '
        Me.mnusEditVersion.Index = 3
        Me.mnusEditVersion.Text = "&Edit Version Descr/Dates"
        '
        'mnusRemoveVersion
        '
        Me.mnusRemoveVersion.Index = 4
        Me.mnusRemoveVersion.Text = "&Remove Version"
        '
        'mnuApplyMarkUpsFromPrevVersion
        '
        Me.mnuApplyMarkUpsFromPrevVersion.Index = 5
        Me.mnuApplyMarkUpsFromPrevVersion.Text = "Apply MarkUp/Calculations from Previous Version"
        '
        'pnlPassword
        '
        Me.pnlPassword.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.pnlPassword.Controls.Add(Me.btnPassword)
        Me.pnlPassword.Controls.Add(Me.lblPassword)
        Me.pnlPassword.Controls.Add(Me.txtPassword)
        Me.pnlPassword.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlPassword.Location = New System.Drawing.Point(0, 0)
        Me.pnlPassword.Name = "pnlPassword"
        Me.pnlPassword.Size = New System.Drawing.Size(946, 562)
        Me.pnlPassword.TabIndex = 14
        '
        'btnPassword
        '
        Me.btnPassword.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPassword.Location = New System.Drawing.Point(176, 493)
        Me.btnPassword.Name = "btnPassword"
        Me.btnPassword.Size = New System.Drawing.Size(593, 23)
        Me.btnPassword.TabIndex = 2
        Me.btnPassword.Text = "Let me in"
        '
        'lblPassword
        '
        Me.lblPassword.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblPassword.Location = New System.Drawing.Point(16, 80)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(914, 23)
        Me.lblPassword.TabIndex = 1
        Me.lblPassword.Text = "Enter Password to access this screen."
        '
        'txtPassword
        '
        Me.txtPassword.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPassword.Location = New System.Drawing.Point(16, 120)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(914, 20)
        Me.txtPassword.TabIndex = 0
        '
        'pnlMain
        '
        Me.pnlMain.Controls.Add(Me.scGridsAndMarkup)
        Me.pnlMain.Controls.Add(Me.Panel1)
        Me.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMain.Location = New System.Drawing.Point(0, 0)
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Size = New System.Drawing.Size(946, 562)
        Me.pnlMain.TabIndex = 15
        '
        'scGridsAndMarkup
        '
        Me.scGridsAndMarkup.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.scGridsAndMarkup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.scGridsAndMarkup.Location = New System.Drawing.Point(0, 46)
        Me.scGridsAndMarkup.Name = "scGridsAndMarkup"
        '
        'scGridsAndMarkup.Panel1
        '
        Me.scGridsAndMarkup.Panel1.Controls.Add(Me.DataGrid1)
        Me.scGridsAndMarkup.Panel1.Controls.Add(Me.Splitter2)
        Me.scGridsAndMarkup.Panel1.Controls.Add(Me.DataGrid2)
        '
        'scGridsAndMarkup.Panel2
        '
        Me.scGridsAndMarkup.Panel2.Controls.Add(Me.pnlMarkUps_Affects)
        Me.scGridsAndMarkup.Panel2.Controls.Add(Me.pnlMarkUps_IAmAMarkup)
        Me.scGridsAndMarkup.Panel2.Controls.Add(Me.lblInfo)
        Me.scGridsAndMarkup.Panel2.Controls.Add(Me.splitAffected_AffectedBy)
        Me.scGridsAndMarkup.Panel2.Controls.Add(Me.pnlMarkUps_AffectedBy)
        Me.scGridsAndMarkup.Panel2MinSize = 50
        Me.scGridsAndMarkup.Size = New System.Drawing.Size(946, 516)
        Me.scGridsAndMarkup.SplitterDistance = 619
        Me.scGridsAndMarkup.TabIndex = 10
        '
        'DataGrid1
        '
        Me.DataGrid1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DataGrid1.CaptionText = "Schedule of Rates"
        Me.DataGrid1.ContextMenu = Me.cmuHeads
        Me.DataGrid1.DataMember = ""
        Me.DataGrid1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGrid1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DataGrid1.HeaderFont = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DataGrid1.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.DataGrid1.Location = New System.Drawing.Point(0, 0)
        Me.DataGrid1.Name = "DataGrid1"
        Me.DataGrid1.ReadOnly = True
        Me.DataGrid1.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.DataGrid1.SelectionForeColor = System.Drawing.Color.Red
        Me.DataGrid1.Size = New System.Drawing.Size(615, 250)
        Me.DataGrid1.TabIndex = 15
        '
        'cmuHeads
        '
        Me.cmuHeads.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem2, Me.MenuItem3, Me.mnuPromote, Me.mnuDemote, Me.MenuItem5, Me.mnuCopyCalcMarkupFromPrevRow})
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 0
        Me.MenuItem2.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuMakeMeASeries, Me.mnuMakeMeAHeading, Me.mnuMakeMeASubHeading, Me.mnuMakeMeARateHeading, Me.mnuMakeMeANormalRate})
        Me.MenuItem2.Text = "Make me a ..."
        '
        'mnuMakeMeASeries
        '
        Me.mnuMakeMeASeries.Index = 0
        Me.mnuMakeMeASeries.Text = "Series"
        '
        'mnuMakeMeAHeading
        '
        Me.mnuMakeMeAHeading.Index = 1
        Me.mnuMakeMeAHeading.Text = "Heading"
        '
        'mnuMakeMeASubHeading
        '
        Me.mnuMakeMeASubHeading.Index = 2
        Me.mnuMakeMeASubHeading.Text = "SubHeading"
        '
        'mnuMakeMeARateHeading
        '
        Me.mnuMakeMeARateHeading.Index = 3
        Me.mnuMakeMeARateHeading.Text = "RateHeading"
        '
        'mnuMakeMeANormalRate
        '
        Me.mnuMakeMeANormalRate.Index = 4
        Me.mnuMakeMeANormalRate.Text = "Normal Rate"
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 1
        Me.MenuItem3.Text = "-"
        '
        'mnuPromote
        '
        Me.mnuPromote.Index = 2
        Me.mnuPromote.Text = "Promote a level"
        '
        'mnuDemote
        '
        Me.mnuDemote.Index = 3
        Me.mnuDemote.Text = "Demote a level"
        '
        'Splitter2
        '
        Me.Splitter2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Splitter2.Location = New System.Drawing.Point(0, 250)
        Me.Splitter2.Name = "Splitter2"
        Me.Splitter2.Size = New System.Drawing.Size(615, 10)
        Me.Splitter2.TabIndex = 13
        Me.Splitter2.TabStop = False
        '
        'DataGrid2
        '
        Me.DataGrid2.CaptionText = "Child Rows of Selected"
        Me.DataGrid2.DataMember = ""
        Me.DataGrid2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.DataGrid2.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.DataGrid2.Location = New System.Drawing.Point(0, 260)
        Me.DataGrid2.Name = "DataGrid2"
        Me.DataGrid2.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.DataGrid2.SelectionForeColor = System.Drawing.Color.Red
        Me.DataGrid2.Size = New System.Drawing.Size(615, 252)
        Me.DataGrid2.TabIndex = 12
        '
        'pnlMarkUps_Affects
        '
        Me.pnlMarkUps_Affects.Controls.Add(Me.scMarkUp_Affects)
        Me.pnlMarkUps_Affects.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMarkUps_Affects.Location = New System.Drawing.Point(0, 152)
        Me.pnlMarkUps_Affects.Name = "pnlMarkUps_Affects"
        Me.pnlMarkUps_Affects.Size = New System.Drawing.Size(319, 105)
        Me.pnlMarkUps_Affects.TabIndex = 0
        '
        'scMarkUp_Affects
        '
        Me.scMarkUp_Affects.Dock = System.Windows.Forms.DockStyle.Fill
        Me.scMarkUp_Affects.Location = New System.Drawing.Point(0, 0)
        Me.scMarkUp_Affects.Name = "scMarkUp_Affects"
        '
        'scMarkUp_Affects.Panel1
        '
        Me.scMarkUp_Affects.Panel1.Controls.Add(Me.btnMarkUps_MoveToAffects)
        Me.scMarkUp_Affects.Panel1.Controls.Add(Me.btnMarkUps_MoveToNotAffects)
        Me.scMarkUp_Affects.Panel1.Controls.Add(Me.lbMarkUps_Affects)
        Me.scMarkUp_Affects.Panel1.Controls.Add(Me.lblMarkUps_Affects)
        '
        'scMarkUp_Affects.Panel2
        '
        Me.scMarkUp_Affects.Panel2.Controls.Add(Me.lbMarkUps_NotAffects)
        Me.scMarkUp_Affects.Panel2.Controls.Add(Me.lblMarkUps_NotAffects)
        Me.scMarkUp_Affects.Size = New System.Drawing.Size(319, 105)
        Me.scMarkUp_Affects.SplitterDistance = 186
        Me.scMarkUp_Affects.TabIndex = 6
        '
        'btnMarkUps_MoveToAffects
        '
        Me.btnMarkUps_MoveToAffects.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnMarkUps_MoveToAffects.Location = New System.Drawing.Point(138, 43)
        Me.btnMarkUps_MoveToAffects.Margin = New System.Windows.Forms.Padding(0)
        Me.btnMarkUps_MoveToAffects.Name = "btnMarkUps_MoveToAffects"
        Me.btnMarkUps_MoveToAffects.Size = New System.Drawing.Size(47, 30)
        Me.btnMarkUps_MoveToAffects.TabIndex = 4
        Me.btnMarkUps_MoveToAffects.Text = "<-"
        Me.btnMarkUps_MoveToAffects.UseVisualStyleBackColor = True
        '
        'btnMarkUps_MoveToNotAffects
        '
        Me.btnMarkUps_MoveToNotAffects.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnMarkUps_MoveToNotAffects.Location = New System.Drawing.Point(138, 75)
        Me.btnMarkUps_MoveToNotAffects.Margin = New System.Windows.Forms.Padding(0)
        Me.btnMarkUps_MoveToNotAffects.Name = "btnMarkUps_MoveToNotAffects"
        Me.btnMarkUps_MoveToNotAffects.Size = New System.Drawing.Size(47, 30)
        Me.btnMarkUps_MoveToNotAffects.TabIndex = 5
        Me.btnMarkUps_MoveToNotAffects.Text = "->"
        Me.btnMarkUps_MoveToNotAffects.UseVisualStyleBackColor = True
        '
        'lbMarkUps_Affects
        '
        Me.lbMarkUps_Affects.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbMarkUps_Affects.FormattingEnabled = True
        Me.lbMarkUps_Affects.HorizontalScrollbar = True
        Me.lbMarkUps_Affects.Location = New System.Drawing.Point(0, 43)
        Me.lbMarkUps_Affects.Name = "lbMarkUps_Affects"
        Me.lbMarkUps_Affects.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lbMarkUps_Affects.Size = New System.Drawing.Size(138, 56)
        Me.lbMarkUps_Affects.Sorted = True
        Me.lbMarkUps_Affects.TabIndex = 1
        '
        'lblMarkUps_Affects
        '
        Me.lblMarkUps_Affects.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMarkUps_Affects.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblMarkUps_Affects.Location = New System.Drawing.Point(0, 0)
        Me.lblMarkUps_Affects.Name = "lblMarkUps_Affects"
        Me.lblMarkUps_Affects.Size = New System.Drawing.Size(186, 43)
        Me.lblMarkUps_Affects.TabIndex = 0
        Me.lblMarkUps_Affects.Text = "This rate affects"
        Me.lblMarkUps_Affects.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbMarkUps_NotAffects
        '
        Me.lbMarkUps_NotAffects.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lbMarkUps_NotAffects.FormattingEnabled = True
        Me.lbMarkUps_NotAffects.HorizontalScrollbar = True
        Me.lbMarkUps_NotAffects.Location = New System.Drawing.Point(0, 43)
        Me.lbMarkUps_NotAffects.Name = "lbMarkUps_NotAffects"
        Me.lbMarkUps_NotAffects.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lbMarkUps_NotAffects.Size = New System.Drawing.Size(129, 62)
        Me.lbMarkUps_NotAffects.Sorted = True
        Me.lbMarkUps_NotAffects.TabIndex = 2
        '
        'lblMarkUps_NotAffects
        '
        Me.lblMarkUps_NotAffects.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblMarkUps_NotAffects.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblMarkUps_NotAffects.Location = New System.Drawing.Point(0, 0)
        Me.lblMarkUps_NotAffects.Name = "lblMarkUps_NotAffects"
        Me.lblMarkUps_NotAffects.Size = New System.Drawing.Size(129, 43)
        Me.lblMarkUps_NotAffects.TabIndex = 3
        Me.lblMarkUps_NotAffects.Text = "This rate does not affect"
        Me.lblMarkUps_NotAffects.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlMarkUps_IAmAMarkup
        '
        Me.pnlMarkUps_IAmAMarkup.AutoSize = True
        Me.pnlMarkUps_IAmAMarkup.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.pnlMarkUps_IAmAMarkup.Controls.Add(Me.lblMarkUps_ApplyTo)
        Me.pnlMarkUps_IAmAMarkup.Controls.Add(Me.lblMarkUps_CalcMethod)
        Me.pnlMarkUps_IAmAMarkup.Controls.Add(Me.cboMarkUps_CalcMethod)
        Me.pnlMarkUps_IAmAMarkup.Controls.Add(Me.cboMarkUps_ApplyTo)
        Me.pnlMarkUps_IAmAMarkup.Controls.Add(Me.cboMarkUps_MarkUpGroup)
        Me.pnlMarkUps_IAmAMarkup.Controls.Add(Me.lblMarkUps_ThisRateMarksUpAs)
        Me.pnlMarkUps_IAmAMarkup.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlMarkUps_IAmAMarkup.Location = New System.Drawing.Point(0, 46)
        Me.pnlMarkUps_IAmAMarkup.Name = "pnlMarkUps_IAmAMarkup"
        Me.pnlMarkUps_IAmAMarkup.Size = New System.Drawing.Size(319, 106)
        Me.pnlMarkUps_IAmAMarkup.TabIndex = 0
        '
        'lblMarkUps_ApplyTo
        '
        Me.lblMarkUps_ApplyTo.AutoSize = True
        Me.lblMarkUps_ApplyTo.Location = New System.Drawing.Point(42, 75)
        Me.lblMarkUps_ApplyTo.Name = "lblMarkUps_ApplyTo"
        Me.lblMarkUps_ApplyTo.Size = New System.Drawing.Size(53, 13)
        Me.lblMarkUps_ApplyTo.TabIndex = 5
        Me.lblMarkUps_ApplyTo.Text = "Applies to"
        Me.lblMarkUps_ApplyTo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblMarkUps_CalcMethod
        '
        Me.lblMarkUps_CalcMethod.AutoSize = True
        Me.lblMarkUps_CalcMethod.Location = New System.Drawing.Point(16, 53)
        Me.lblMarkUps_CalcMethod.Name = "lblMarkUps_CalcMethod"
        Me.lblMarkUps_CalcMethod.Size = New System.Drawing.Size(79, 13)
        Me.lblMarkUps_CalcMethod.TabIndex = 4
        Me.lblMarkUps_CalcMethod.Text = "Method to Calc"
        Me.lblMarkUps_CalcMethod.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cboMarkUps_CalcMethod
        '
        Me.cboMarkUps_CalcMethod.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboMarkUps_CalcMethod.FormattingEnabled = True
        Me.cboMarkUps_CalcMethod.Location = New System.Drawing.Point(111, 50)
        Me.cboMarkUps_CalcMethod.Name = "cboMarkUps_CalcMethod"
        Me.cboMarkUps_CalcMethod.Size = New System.Drawing.Size(206, 21)
        Me.cboMarkUps_CalcMethod.TabIndex = 3
        '
        'cboMarkUps_ApplyTo
        '
        Me.cboMarkUps_ApplyTo.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboMarkUps_ApplyTo.FormattingEnabled = True
        Me.cboMarkUps_ApplyTo.Location = New System.Drawing.Point(111, 72)
        Me.cboMarkUps_ApplyTo.Name = "cboMarkUps_ApplyTo"
        Me.cboMarkUps_ApplyTo.Size = New System.Drawing.Size(206, 21)
        Me.cboMarkUps_ApplyTo.TabIndex = 2
        '
        'cboMarkUps_MarkUpGroup
        '
        Me.cboMarkUps_MarkUpGroup.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboMarkUps_MarkUpGroup.FormattingEnabled = True
        Me.cboMarkUps_MarkUpGroup.Location = New System.Drawing.Point(3, 26)
        Me.cboMarkUps_MarkUpGroup.Name = "cboMarkUps_MarkUpGroup"
        Me.cboMarkUps_MarkUpGroup.Size = New System.Drawing.Size(314, 21)
        Me.cboMarkUps_MarkUpGroup.TabIndex = 1
        '
        'lblMarkUps_ThisRateMarksUpAs
        '
        Me.lblMarkUps_ThisRateMarksUpAs.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblMarkUps_ThisRateMarksUpAs.Location = New System.Drawing.Point(0, 0)
        Me.lblMarkUps_ThisRateMarksUpAs.Name = "lblMarkUps_ThisRateMarksUpAs"
        Me.lblMarkUps_ThisRateMarksUpAs.Size = New System.Drawing.Size(319, 23)
        Me.lblMarkUps_ThisRateMarksUpAs.TabIndex = 0
        Me.lblMarkUps_ThisRateMarksUpAs.Text = "Mark Up code for this rate"
        Me.lblMarkUps_ThisRateMarksUpAs.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'splitAffected_AffectedBy
        '
        Me.splitAffected_AffectedBy.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.splitAffected_AffectedBy.Cursor = System.Windows.Forms.Cursors.HSplit
        Me.splitAffected_AffectedBy.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.splitAffected_AffectedBy.Location = New System.Drawing.Point(0, 257)
        Me.splitAffected_AffectedBy.Name = "splitAffected_AffectedBy"
        Me.splitAffected_AffectedBy.Size = New System.Drawing.Size(319, 3)
        Me.splitAffected_AffectedBy.TabIndex = 17
        Me.splitAffected_AffectedBy.TabStop = False
        '
        'pnlMarkUps_AffectedBy
        '
        Me.pnlMarkUps_AffectedBy.Controls.Add(Me.scMarkUp_AffectedBy)
        Me.pnlMarkUps_AffectedBy.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlMarkUps_AffectedBy.Location = New System.Drawing.Point(0, 260)
        Me.pnlMarkUps_AffectedBy.Name = "pnlMarkUps_AffectedBy"
        Me.pnlMarkUps_AffectedBy.Size = New System.Drawing.Size(319, 252)
        Me.pnlMarkUps_AffectedBy.TabIndex = 16
        '
        'scMarkUp_AffectedBy
        '
        Me.scMarkUp_AffectedBy.Dock = System.Windows.Forms.DockStyle.Fill
        Me.scMarkUp_AffectedBy.Location = New System.Drawing.Point(0, 0)
        Me.scMarkUp_AffectedBy.Name = "scMarkUp_AffectedBy"
        '
        'scMarkUp_AffectedBy.Panel1
        '
        Me.scMarkUp_AffectedBy.Panel1.Controls.Add(Me.btnMarkUps_MakeExclusive)
        Me.scMarkUp_AffectedBy.Panel1.Controls.Add(Me.btnMarkUps_MoveToAffectedBy)
        Me.scMarkUp_AffectedBy.Panel1.Controls.Add(Me.btnMarkUps_MoveToNotAffectedBy)
        Me.scMarkUp_AffectedBy.Panel1.Controls.Add(Me.lbMarkUps_AffectedBy)
        Me.scMarkUp_AffectedBy.Panel1.Controls.Add(Me.lblMarkUps_AffectedBy)
        '
        'scMarkUp_AffectedBy.Panel2
        '
        Me.scMarkUp_AffectedBy.Panel2.Controls.Add(Me.lbMarkUps_NotAffectedBy)
        Me.scMarkUp_AffectedBy.Panel2.Controls.Add(Me.lblMarkUps_NotAffectedBy)
        Me.scMarkUp_AffectedBy.Size = New System.Drawing.Size(319, 252)
        Me.scMarkUp_AffectedBy.SplitterDistance = 185
        Me.scMarkUp_AffectedBy.TabIndex = 13
        '
        'btnMarkUps_MakeExclusive
        '
        Me.btnMarkUps_MakeExclusive.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnMarkUps_MakeExclusive.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnMarkUps_MakeExclusive.Image = Global.TenSoR.My.Resources.IMG_Continue
        Me.btnMarkUps_MakeExclusive.Location = New System.Drawing.Point(138, 73)
        Me.btnMarkUps_MakeExclusive.Margin = New System.Windows.Forms.Padding(0)
        Me.btnMarkUps_MakeExclusive.Name = "btnMarkUps_MakeExclusive"
        Me.btnMarkUps_MakeExclusive.Size = New System.Drawing.Size(47, 149)
        Me.btnMarkUps_MakeExclusive.TabIndex = 12
        Me.btnMarkUps_MakeExclusive.UseVisualStyleBackColor = True
        '
        'btnMarkUps_MoveToAffectedBy
        '
        Me.btnMarkUps_MoveToAffectedBy.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnMarkUps_MoveToAffectedBy.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnMarkUps_MoveToAffectedBy.Location = New System.Drawing.Point(138, 43)
        Me.btnMarkUps_MoveToAffectedBy.Margin = New System.Windows.Forms.Padding(0)
        Me.btnMarkUps_MoveToAffectedBy.Name = "btnMarkUps_MoveToAffectedBy"
        Me.btnMarkUps_MoveToAffectedBy.Size = New System.Drawing.Size(47, 30)
        Me.btnMarkUps_MoveToAffectedBy.TabIndex = 10
        Me.btnMarkUps_MoveToAffectedBy.Text = "<-"
        Me.btnMarkUps_MoveToAffectedBy.UseVisualStyleBackColor = True
        '
        'btnMarkUps_MoveToNotAffectedBy
        '
        Me.btnMarkUps_MoveToNotAffectedBy.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnMarkUps_MoveToNotAffectedBy.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnMarkUps_MoveToNotAffectedBy.Location = New System.Drawing.Point(138, 222)
        Me.btnMarkUps_MoveToNotAffectedBy.Margin = New System.Windows.Forms.Padding(0)
        Me.btnMarkUps_MoveToNotAffectedBy.Name = "btnMarkUps_MoveToNotAffectedBy"
        Me.btnMarkUps_MoveToNotAffectedBy.Size = New System.Drawing.Size(47, 30)
        Me.btnMarkUps_MoveToNotAffectedBy.TabIndex = 11
        Me.btnMarkUps_MoveToNotAffectedBy.Text = "->"
        Me.btnMarkUps_MoveToNotAffectedBy.UseVisualStyleBackColor = True
        '
        'lbMarkUps_AffectedBy
        '
        Me.lbMarkUps_AffectedBy.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbMarkUps_AffectedBy.FormattingEnabled = True
        Me.lbMarkUps_AffectedBy.HorizontalScrollbar = True
        Me.lbMarkUps_AffectedBy.Location = New System.Drawing.Point(0, 43)
        Me.lbMarkUps_AffectedBy.Name = "lbMarkUps_AffectedBy"
        Me.lbMarkUps_AffectedBy.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lbMarkUps_AffectedBy.Size = New System.Drawing.Size(138, 199)
        Me.lbMarkUps_AffectedBy.TabIndex = 7
        '
        'lblMarkUps_AffectedBy
        '
        Me.lblMarkUps_AffectedBy.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblMarkUps_AffectedBy.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblMarkUps_AffectedBy.Location = New System.Drawing.Point(0, 0)
        Me.lblMarkUps_AffectedBy.Name = "lblMarkUps_AffectedBy"
        Me.lblMarkUps_AffectedBy.Size = New System.Drawing.Size(185, 43)
        Me.lblMarkUps_AffectedBy.TabIndex = 6
        Me.lblMarkUps_AffectedBy.Text = "This rate affected by"
        Me.lblMarkUps_AffectedBy.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbMarkUps_NotAffectedBy
        '
        Me.lbMarkUps_NotAffectedBy.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lbMarkUps_NotAffectedBy.FormattingEnabled = True
        Me.lbMarkUps_NotAffectedBy.HorizontalScrollbar = True
        Me.lbMarkUps_NotAffectedBy.Location = New System.Drawing.Point(0, 43)
        Me.lbMarkUps_NotAffectedBy.Name = "lbMarkUps_NotAffectedBy"
        Me.lbMarkUps_NotAffectedBy.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lbMarkUps_NotAffectedBy.Size = New System.Drawing.Size(130, 209)
        Me.lbMarkUps_NotAffectedBy.TabIndex = 8
        '
        'lblMarkUps_NotAffectedBy
        '
        Me.lblMarkUps_NotAffectedBy.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblMarkUps_NotAffectedBy.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblMarkUps_NotAffectedBy.Location = New System.Drawing.Point(0, 0)
        Me.lblMarkUps_NotAffectedBy.Name = "lblMarkUps_NotAffectedBy"
        Me.lblMarkUps_NotAffectedBy.Size = New System.Drawing.Size(130, 43)
        Me.lblMarkUps_NotAffectedBy.TabIndex = 9
        Me.lblMarkUps_NotAffectedBy.Text = "This rate is not affected by"
        Me.lblMarkUps_NotAffectedBy.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.cboParent)
        Me.Panel1.Controls.Add(Me.cboCoding)
        Me.Panel1.Controls.Add(Me.cboVersions)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(946, 46)
        Me.Panel1.TabIndex = 14
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(946, 18)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Filter By"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblInfo
        '
        Me.lblInfo.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.lblInfo.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblInfo.Location = New System.Drawing.Point(0, 0)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(319, 46)
        Me.lblInfo.TabIndex = 7
        Me.lblInfo.Text = "Label5"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(442, 18)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(63, 23)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Parent="
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(246, 18)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(63, 23)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Code="
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(5, 18)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(84, 23)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Version="
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboParent
        '
        Me.cboParent.Location = New System.Drawing.Point(511, 18)
        Me.cboParent.Name = "cboParent"
        Me.cboParent.Size = New System.Drawing.Size(121, 21)
        Me.cboParent.TabIndex = 3
        Me.cboParent.Text = "ComboBox3"
        '
        'cboCoding
        '
        Me.cboCoding.Location = New System.Drawing.Point(315, 18)
        Me.cboCoding.Name = "cboCoding"
        Me.cboCoding.Size = New System.Drawing.Size(121, 21)
        Me.cboCoding.TabIndex = 2
        Me.cboCoding.Text = "ComboBox2"
        '
        'cboVersions
        '
        Me.cboVersions.Location = New System.Drawing.Point(101, 18)
        Me.cboVersions.Name = "cboVersions"
        Me.cboVersions.Size = New System.Drawing.Size(121, 21)
        Me.cboVersions.Sorted = True
        Me.cboVersions.TabIndex = 1
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 4
        Me.MenuItem5.Text = "-"
        '
        'mnuCopyCalcMarkupFromPrevRow
        '
        Me.mnuCopyCalcMarkupFromPrevRow.Index = 5
        Me.mnuCopyCalcMarkupFromPrevRow.Text = "Copy Calculation/Markup from previous Row"
        '
        'frmSoR
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(946, 562)
        Me.Controls.Add(Me.pnlMain)
        Me.Controls.Add(Me.pnlPassword)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.MainMenu1
        Me.Name = "frmSoR"
        Me.Text = "Schedule"
        Me.pnlPassword.ResumeLayout(False)
        Me.pnlPassword.PerformLayout()
        Me.pnlMain.ResumeLayout(False)
        Me.scGridsAndMarkup.Panel1.ResumeLayout(False)
        Me.scGridsAndMarkup.Panel2.ResumeLayout(False)
        Me.scGridsAndMarkup.Panel2.PerformLayout()
        Me.scGridsAndMarkup.ResumeLayout(False)
        CType(Me.DataGrid1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGrid2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlMarkUps_Affects.ResumeLayout(False)
        Me.scMarkUp_Affects.Panel1.ResumeLayout(False)
        Me.scMarkUp_Affects.Panel2.ResumeLayout(False)
        Me.scMarkUp_Affects.ResumeLayout(False)
        Me.pnlMarkUps_IAmAMarkup.ResumeLayout(False)
        Me.pnlMarkUps_IAmAMarkup.PerformLayout()
        Me.pnlMarkUps_AffectedBy.ResumeLayout(False)
        Me.scMarkUp_AffectedBy.Panel1.ResumeLayout(False)
        Me.scMarkUp_AffectedBy.Panel2.ResumeLayout(False)
        Me.scMarkUp_AffectedBy.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
