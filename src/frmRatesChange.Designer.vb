Partial Class frmRatesChange
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents pnlPassword As System.Windows.Forms.Panel
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents btnPassword As System.Windows.Forms.Button

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmRatesChange))
        Me.pnlPassword = New System.Windows.Forms.Panel
        Me.btnPassword = New System.Windows.Forms.Button
        Me.lblPassword = New System.Windows.Forms.Label
        Me.txtPassword = New System.Windows.Forms.TextBox
        Me.pnlMain = New System.Windows.Forms.Panel
        Me.chkShowDetail = New System.Windows.Forms.CheckBox
        Me.btnDoImport = New System.Windows.Forms.Button
        Me.cboVers = New System.Windows.Forms.ComboBox
        Me.txtSS = New System.Windows.Forms.TextBox
        Me.btnImportSpread = New System.Windows.Forms.Button
        Me.mnuRatesMain = New System.Windows.Forms.MainMenu
        Me.mnuImport = New System.Windows.Forms.MenuItem
        Me.mnusImportSpread = New System.Windows.Forms.MenuItem
        Me.mnusExportSpreadsheet = New System.Windows.Forms.MenuItem
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.mnusCorrectImportData = New System.Windows.Forms.MenuItem
        Me.mnuMivolin = New System.Windows.Forms.MenuItem
        Me.mnusCheckPercentages = New System.Windows.Forms.MenuItem
        Me.mnusDoMivolinUplift = New System.Windows.Forms.MenuItem
        Me.pnlPassword.SuspendLayout()
        Me.pnlMain.SuspendLayout()
        Me.SuspendLayout()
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
        Me.pnlPassword.Size = New System.Drawing.Size(620, 325)
        Me.pnlPassword.TabIndex = 0
        '
        'btnPassword
        '
        Me.btnPassword.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPassword.Location = New System.Drawing.Point(176, 256)
        Me.btnPassword.Name = "btnPassword"
        Me.btnPassword.Size = New System.Drawing.Size(267, 23)
        Me.btnPassword.TabIndex = 2
        Me.btnPassword.Text = "Let me in"
        '
        'lblPassword
        '
        Me.lblPassword.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblPassword.Location = New System.Drawing.Point(16, 80)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(588, 23)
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
        Me.txtPassword.Size = New System.Drawing.Size(588, 20)
        Me.txtPassword.TabIndex = 0
        Me.txtPassword.Text = ""
        '
        'pnlMain
        '
        Me.pnlMain.Controls.Add(Me.chkShowDetail)
        Me.pnlMain.Controls.Add(Me.btnDoImport)
        Me.pnlMain.Controls.Add(Me.cboVers)
        Me.pnlMain.Controls.Add(Me.txtSS)
        Me.pnlMain.Controls.Add(Me.btnImportSpread)
        Me.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMain.Location = New System.Drawing.Point(0, 0)
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Size = New System.Drawing.Size(620, 325)
        Me.pnlMain.TabIndex = 4
        '
        'chkShowDetail
        '
        Me.chkShowDetail.Location = New System.Drawing.Point(172, 8)
        Me.chkShowDetail.Name = "chkShowDetail"
        Me.chkShowDetail.TabIndex = 10
        Me.chkShowDetail.Text = "Show Details"
        '
        'btnDoImport
        '
        Me.btnDoImport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnDoImport.Enabled = False
        Me.btnDoImport.Location = New System.Drawing.Point(216, 300)
        Me.btnDoImport.Name = "btnDoImport"
        Me.btnDoImport.TabIndex = 9
        Me.btnDoImport.Text = "Next >>"
        '
        'cboVers
        '
        Me.cboVers.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cboVers.Enabled = False
        Me.cboVers.Location = New System.Drawing.Point(8, 300)
        Me.cboVers.Name = "cboVers"
        Me.cboVers.Size = New System.Drawing.Size(192, 21)
        Me.cboVers.TabIndex = 8
        Me.cboVers.Text = "ComboBox1"
        '
        'txtSS
        '
        Me.txtSS.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSS.Location = New System.Drawing.Point(4, 40)
        Me.txtSS.Multiline = True
        Me.txtSS.Name = "txtSS"
        Me.txtSS.Size = New System.Drawing.Size(612, 244)
        Me.txtSS.TabIndex = 7
        Me.txtSS.Text = ""
        '
        'btnImportSpread
        '
        Me.btnImportSpread.Location = New System.Drawing.Point(56, 8)
        Me.btnImportSpread.Name = "btnImportSpread"
        Me.btnImportSpread.Size = New System.Drawing.Size(112, 23)
        Me.btnImportSpread.TabIndex = 5
        Me.btnImportSpread.Text = "Import Spreadsheet"
        '
        'mnuRatesMain
        '
        Me.mnuRatesMain.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuImport, Me.mnuMivolin})
        '
        'mnuImport
        '
        Me.mnuImport.Index = 0
        Me.mnuImport.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnusImportSpread, Me.mnusExportSpreadsheet, Me.MenuItem1, Me.mnusCorrectImportData})
        Me.mnuImport.MergeOrder = 6
        Me.mnuImport.Text = "&Spreadsheet"
        Me.mnuImport.Visible = False
        '
        'mnusImportSpread
        '
        Me.mnusImportSpread.Index = 0
        Me.mnusImportSpread.Text = "&Import Spreadsheet"
        '
        'mnusExportSpreadsheet
        '
        Me.mnusExportSpreadsheet.Index = 1
        Me.mnusExportSpreadsheet.Text = "&Export Spreadsheet"
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 2
        Me.MenuItem1.Text = "-"
        '
        'mnusCorrectImportData
        '
        Me.mnusCorrectImportData.Index = 3
        Me.mnusCorrectImportData.Text = "&Correct Import Data"
        '
        'mnuMivolin
        '
        Me.mnuMivolin.Index = 1
        Me.mnuMivolin.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnusCheckPercentages, Me.mnusDoMivolinUplift})
        Me.mnuMivolin.MergeOrder = 6
        Me.mnuMivolin.Text = "&Mivolin"
        Me.mnuMivolin.Visible = False
        '
        'mnusCheckPercentages
        '
        Me.mnusCheckPercentages.Index = 0
        Me.mnusCheckPercentages.Text = "&Check Current Percentages"
        '
        'mnusDoMivolinUplift
        '
        Me.mnusDoMivolinUplift.Index = 1
        Me.mnusDoMivolinUplift.Text = "&Do Mivolin Uplift"
        '
        'frmRatesChange
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(620, 325)
        Me.Controls.Add(Me.pnlMain)
        Me.Controls.Add(Me.pnlPassword)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.mnuRatesMain
        Me.Name = "frmRatesChange"
        Me.Text = "Rates Changes."
        Me.pnlPassword.ResumeLayout(False)
        Me.pnlMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlMain As System.Windows.Forms.Panel
    Friend WithEvents btnImportSpread As System.Windows.Forms.Button
    Friend WithEvents txtSS As System.Windows.Forms.TextBox
    Friend WithEvents cboVers As System.Windows.Forms.ComboBox
    Friend WithEvents btnDoImport As System.Windows.Forms.Button
    Friend WithEvents chkShowDetail As System.Windows.Forms.CheckBox
    Friend WithEvents mnuRatesMain As System.Windows.Forms.MainMenu
    Friend WithEvents mnuImport As System.Windows.Forms.MenuItem
    Friend WithEvents mnusImportSpread As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMivolin As System.Windows.Forms.MenuItem
    Friend WithEvents mnusCheckPercentages As System.Windows.Forms.MenuItem
    Friend WithEvents mnusDoMivolinUplift As System.Windows.Forms.MenuItem
    Friend WithEvents mnusExportSpreadsheet As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnusCorrectImportData As System.Windows.Forms.MenuItem
End Class
