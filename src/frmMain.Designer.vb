Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents mnumFile As System.Windows.Forms.MenuItem
    Friend WithEvents mnusNewJob As System.Windows.Forms.MenuItem
    Friend WithEvents mnumTools As System.Windows.Forms.MenuItem
    Friend WithEvents mnumHelp As System.Windows.Forms.MenuItem
    Friend WithEvents mnusHelpIndex As System.Windows.Forms.MenuItem
    Friend WithEvents mnusAbout As System.Windows.Forms.MenuItem
    Friend WithEvents mnusOptions As System.Windows.Forms.MenuItem
    Friend WithEvents mnusOpenJob As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileSep As System.Windows.Forms.MenuItem
    Friend WithEvents mnumWindow As System.Windows.Forms.MenuItem
    Friend WithEvents mnusSoR As System.Windows.Forms.MenuItem
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents mnusEnterProductCode As System.Windows.Forms.MenuItem
    Friend WithEvents mnusImportJob As MenuItem
    Friend WithEvents mnusRatesChange As MenuItem
    Friend WithEvents ImgLstToolbar As System.Windows.Forms.ImageList
    Friend WithEvents MenuItem6 As MenuItem
    Friend WithEvents mnusExit As MenuItem
    Friend WithEvents mnusEditContractor As MenuItem
    Friend WithEvents tsVersionInformation As System.Windows.Forms.ToolStrip
    Friend WithEvents tsbbNew As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbbOpen As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbbSave As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbbCompare As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbbReports As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbbHelp As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbbSortSiteRate As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbbSortRate As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents mnumDocuments As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents tslblVersionInfo As ToolStripLabel

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.MainMenu1 = New System.Windows.Forms.MainMenu(Me.components)
        Me.mnumFile = New System.Windows.Forms.MenuItem()
        Me.mnusNewJob = New System.Windows.Forms.MenuItem()
        Me.mnusOpenJob = New System.Windows.Forms.MenuItem()
        Me.mnusImportJob = New System.Windows.Forms.MenuItem()
        Me.MenuItem6 = New System.Windows.Forms.MenuItem()
        Me.mnusExit = New System.Windows.Forms.MenuItem()
        Me.mnuFileSep = New System.Windows.Forms.MenuItem()
        Me.mnumTools = New System.Windows.Forms.MenuItem()
        Me.mnusSoR = New System.Windows.Forms.MenuItem()
        Me.mnusRatesChange = New System.Windows.Forms.MenuItem()
        Me.mnusEditContractor = New System.Windows.Forms.MenuItem()
        Me.MenuItem3 = New System.Windows.Forms.MenuItem()
        Me.mnusOptions = New System.Windows.Forms.MenuItem()
        Me.mnumWindow = New System.Windows.Forms.MenuItem()
        Me.mnumHelp = New System.Windows.Forms.MenuItem()
        Me.mnusHelpIndex = New System.Windows.Forms.MenuItem()
        Me.MenuItem4 = New System.Windows.Forms.MenuItem()
        Me.mnusEnterProductCode = New System.Windows.Forms.MenuItem()
        Me.mnusAbout = New System.Windows.Forms.MenuItem()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.ImgLstToolbar = New System.Windows.Forms.ImageList(Me.components)
        Me.tsVersionInformation = New System.Windows.Forms.ToolStrip()
        Me.tslblVersionInfo = New System.Windows.Forms.ToolStripLabel()
        Me.tsbbNew = New System.Windows.Forms.ToolStripButton()
        Me.tsbbOpen = New System.Windows.Forms.ToolStripButton()
        Me.tsbbSave = New System.Windows.Forms.ToolStripButton()
        Me.tsbbCompare = New System.Windows.Forms.ToolStripButton()
        Me.tsbbReports = New System.Windows.Forms.ToolStripButton()
        Me.tsbbHelp = New System.Windows.Forms.ToolStripButton()
        Me.tsbbSortSiteRate = New System.Windows.Forms.ToolStripButton()
        Me.tsbbSortRate = New System.Windows.Forms.ToolStripButton()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.mnumDocuments = New System.Windows.Forms.ToolStripDropDownButton()
        Me.tsVersionInformation.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnumFile, Me.mnumTools, Me.mnumWindow, Me.mnumHelp})
        '
        'mnumFile
        '
        Me.mnumFile.Index = 0
        Me.mnumFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnusNewJob, Me.mnusOpenJob, Me.mnusImportJob, Me.MenuItem6, Me.mnusExit, Me.mnuFileSep})
        Me.mnumFile.MergeType = System.Windows.Forms.MenuMerge.MergeItems
        Me.mnumFile.Text = "&File"
        '
        'mnusNewJob
        '
        Me.mnusNewJob.Index = 0
        Me.mnusNewJob.Shortcut = System.Windows.Forms.Shortcut.CtrlN
        Me.mnusNewJob.Text = "&New Job..."
        '
        'mnusOpenJob
        '
        Me.mnusOpenJob.Index = 1
        Me.mnusOpenJob.Shortcut = System.Windows.Forms.Shortcut.CtrlO
        Me.mnusOpenJob.Text = "&Open Job..."
        '
        'mnusImportJob
        '
        Me.mnusImportJob.Index = 2
        Me.mnusImportJob.Text = "&Import Previous Version Job..."
        '
        'MenuItem6
        '
        Me.MenuItem6.Index = 3
        Me.MenuItem6.Text = "-"
        '
        'mnusExit
        '
        Me.mnusExit.Index = 4
        Me.mnusExit.Text = "E&xit"
        '
        'mnuFileSep
        '
        Me.mnuFileSep.Index = 5
        Me.mnuFileSep.MergeOrder = 2
        Me.mnuFileSep.Text = "-"
        '
        'mnumTools
        '
        Me.mnumTools.Index = 1
        Me.mnumTools.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnusSoR, Me.mnusRatesChange, Me.mnusEditContractor, Me.MenuItem3, Me.mnusOptions})
        Me.mnumTools.MergeOrder = 6
        Me.mnumTools.MergeType = System.Windows.Forms.MenuMerge.MergeItems
        Me.mnumTools.Text = "&Tools"
        '
        'mnusSoR
        '
        Me.mnusSoR.Index = 0
        Me.mnusSoR.MergeOrder = 5
        Me.mnusSoR.Text = "&SoR..."
        '
        'mnusRatesChange
        '
        Me.mnusRatesChange.Index = 1
        Me.mnusRatesChange.MergeOrder = 5
        Me.mnusRatesChange.Text = "&Rates Changes"
        '
        'mnusEditContractor
        '
        Me.mnusEditContractor.Index = 2
        Me.mnusEditContractor.Text = "&Edit Contractor"
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 3
        Me.MenuItem3.MergeOrder = 5
        Me.MenuItem3.Text = "-"
        '
        'mnusOptions
        '
        Me.mnusOptions.Index = 4
        Me.mnusOptions.MergeOrder = 5
        Me.mnusOptions.Text = "&Options"
        '
        'mnumWindow
        '
        Me.mnumWindow.Index = 2
        Me.mnumWindow.MdiList = True
        Me.mnumWindow.MergeOrder = 7
        Me.mnumWindow.Text = "&Window"
        '
        'mnumHelp
        '
        Me.mnumHelp.Index = 3
        Me.mnumHelp.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnusHelpIndex, Me.MenuItem4, Me.mnusEnterProductCode, Me.mnusAbout})
        Me.mnumHelp.MergeOrder = 8
        Me.mnumHelp.Text = "&Help"
        '
        'mnusHelpIndex
        '
        Me.mnusHelpIndex.Index = 0
        Me.mnusHelpIndex.MergeOrder = 7
        Me.mnusHelpIndex.Text = "&Index"
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 1
        Me.MenuItem4.MergeOrder = 7
        Me.MenuItem4.Text = "-"
        '
        'mnusEnterProductCode
        '
        Me.mnusEnterProductCode.Index = 2
        Me.mnusEnterProductCode.MergeOrder = 7
        Me.mnusEnterProductCode.Text = "Enter Product Code..."
        '
        'mnusAbout
        '
        Me.mnusAbout.Index = 3
        Me.mnusAbout.MergeOrder = 7
        Me.mnusAbout.Text = "&About"
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = "tensor.chm"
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
        Me.ImgLstToolbar.Images.SetKeyName(6, "")
        Me.ImgLstToolbar.Images.SetKeyName(7, "")
        Me.ImgLstToolbar.Images.SetKeyName(8, "document-attribute-a.png")
        Me.ImgLstToolbar.Images.SetKeyName(9, "document-attribute-b.png")
        Me.ImgLstToolbar.Images.SetKeyName(10, "document-attribute-c.png")
        Me.ImgLstToolbar.Images.SetKeyName(11, "document-attribute-d.png")
        Me.ImgLstToolbar.Images.SetKeyName(12, "document-attribute-e.png")
        Me.ImgLstToolbar.Images.SetKeyName(13, "document-attribute-f.png")
        Me.ImgLstToolbar.Images.SetKeyName(14, "document-attribute-g.png")
        Me.ImgLstToolbar.Images.SetKeyName(15, "document-attribute-h.png")
        Me.ImgLstToolbar.Images.SetKeyName(16, "document-attribute-i.png")
        Me.ImgLstToolbar.Images.SetKeyName(17, "document-attribute-j.png")
        Me.ImgLstToolbar.Images.SetKeyName(18, "document-attribute-k.png")
        Me.ImgLstToolbar.Images.SetKeyName(19, "document-attribute-l.png")
        Me.ImgLstToolbar.Images.SetKeyName(20, "document-attribute-m.png")
        Me.ImgLstToolbar.Images.SetKeyName(21, "document-attribute-n.png")
        Me.ImgLstToolbar.Images.SetKeyName(22, "document-attribute-o.png")
        Me.ImgLstToolbar.Images.SetKeyName(23, "document-attribute-p.png")
        Me.ImgLstToolbar.Images.SetKeyName(24, "document-attribute-q.png")
        Me.ImgLstToolbar.Images.SetKeyName(25, "document-attribute-r.png")
        Me.ImgLstToolbar.Images.SetKeyName(26, "document-attribute-s.png")
        Me.ImgLstToolbar.Images.SetKeyName(27, "document-attribute-t.png")
        Me.ImgLstToolbar.Images.SetKeyName(28, "document-attribute-u.png")
        Me.ImgLstToolbar.Images.SetKeyName(29, "document-attribute-v.png")
        Me.ImgLstToolbar.Images.SetKeyName(30, "document-attribute-w.png")
        Me.ImgLstToolbar.Images.SetKeyName(31, "document-attribute-x.png")
        Me.ImgLstToolbar.Images.SetKeyName(32, "document-attribute-y.png")
        Me.ImgLstToolbar.Images.SetKeyName(33, "document-attribute-z.png")
        '
        'tsVersionInformation
        '
        Me.tsVersionInformation.CanOverflow = False
        Me.tsVersionInformation.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsVersionInformation.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tslblVersionInfo})
        Me.tsVersionInformation.Location = New System.Drawing.Point(0, 0)
        Me.tsVersionInformation.Name = "tsVersionInformation"
        Me.tsVersionInformation.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.tsVersionInformation.Size = New System.Drawing.Size(742, 25)
        Me.tsVersionInformation.TabIndex = 5
        Me.tsVersionInformation.Text = "ToolStrip2"
        '
        'tslblVersionInfo
        '
        Me.tslblVersionInfo.AutoSize = False
        Me.tslblVersionInfo.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.tslblVersionInfo.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.tslblVersionInfo.Name = "tslblVersionInfo"
        Me.tslblVersionInfo.Size = New System.Drawing.Size(300, 22)
        Me.tslblVersionInfo.Text = "Version Information"
        '
        'tsbbNew
        '
        Me.tsbbNew.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbbNew.Image = CType(resources.GetObject("tsbbNew.Image"), System.Drawing.Image)
        Me.tsbbNew.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbbNew.Name = "tsbbNew"
        Me.tsbbNew.Size = New System.Drawing.Size(23, 22)
        Me.tsbbNew.Text = "New"
        '
        'tsbbOpen
        '
        Me.tsbbOpen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbbOpen.Image = CType(resources.GetObject("tsbbOpen.Image"), System.Drawing.Image)
        Me.tsbbOpen.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbbOpen.Name = "tsbbOpen"
        Me.tsbbOpen.Size = New System.Drawing.Size(23, 22)
        Me.tsbbOpen.Text = "Open"
        '
        'tsbbSave
        '
        Me.tsbbSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbbSave.Image = CType(resources.GetObject("tsbbSave.Image"), System.Drawing.Image)
        Me.tsbbSave.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbbSave.Name = "tsbbSave"
        Me.tsbbSave.Size = New System.Drawing.Size(23, 22)
        Me.tsbbSave.Text = "Save"
        '
        'tsbbCompare
        '
        Me.tsbbCompare.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbbCompare.Image = CType(resources.GetObject("tsbbCompare.Image"), System.Drawing.Image)
        Me.tsbbCompare.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbbCompare.Name = "tsbbCompare"
        Me.tsbbCompare.Size = New System.Drawing.Size(23, 22)
        Me.tsbbCompare.Text = "Compare Rates"
        '
        'tsbbReports
        '
        Me.tsbbReports.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbbReports.Image = CType(resources.GetObject("tsbbReports.Image"), System.Drawing.Image)
        Me.tsbbReports.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbbReports.Name = "tsbbReports"
        Me.tsbbReports.Size = New System.Drawing.Size(23, 22)
        Me.tsbbReports.Text = "Report - Tender by Rate"
        '
        'tsbbHelp
        '
        Me.tsbbHelp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbbHelp.Image = CType(resources.GetObject("tsbbHelp.Image"), System.Drawing.Image)
        Me.tsbbHelp.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbbHelp.Name = "tsbbHelp"
        Me.tsbbHelp.Size = New System.Drawing.Size(23, 22)
        Me.tsbbHelp.Text = "Help"
        '
        'tsbbSortSiteRate
        '
        Me.tsbbSortSiteRate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbbSortSiteRate.Image = CType(resources.GetObject("tsbbSortSiteRate.Image"), System.Drawing.Image)
        Me.tsbbSortSiteRate.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbbSortSiteRate.Name = "tsbbSortSiteRate"
        Me.tsbbSortSiteRate.Size = New System.Drawing.Size(23, 22)
        Me.tsbbSortSiteRate.Text = "Sort Jobsheet by Subsite and then by Rate within Subsite"
        '
        'tsbbSortRate
        '
        Me.tsbbSortRate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbbSortRate.Image = CType(resources.GetObject("tsbbSortRate.Image"), System.Drawing.Image)
        Me.tsbbSortRate.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbbSortRate.Name = "tsbbSortRate"
        Me.tsbbSortRate.Size = New System.Drawing.Size(23, 22)
        Me.tsbbSortRate.Text = "Sort Jobsheet by Rate only"
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbbNew, Me.tsbbOpen, Me.tsbbSave, Me.mnumDocuments, Me.tsbbCompare, Me.tsbbReports, Me.tsbbHelp, Me.tsbbSortSiteRate, Me.tsbbSortRate})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 25)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ToolStrip1.Size = New System.Drawing.Size(742, 25)
        Me.ToolStrip1.TabIndex = 3
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'mnumDocuments
        '
        Me.mnumDocuments.Image = CType(resources.GetObject("mnumDocuments.Image"), System.Drawing.Image)
        Me.mnumDocuments.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnumDocuments.Name = "mnumDocuments"
        Me.mnumDocuments.Size = New System.Drawing.Size(97, 22)
        Me.mnumDocuments.Text = "Documents"
        '
        'frmMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(742, 543)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.tsVersionInformation)
        Me.HelpProvider1.SetHelpKeyword(Me, "Introduction")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.HelpProvider1.SetHelpString(Me, "Click F1 at any time for context-help.")
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.IsMdiContainer = True
        Me.Menu = Me.MainMenu1
        Me.Name = "frmMain"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "TenSoR"
        Me.tsVersionInformation.ResumeLayout(False)
        Me.tsVersionInformation.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
