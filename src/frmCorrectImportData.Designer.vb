<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCorrectImportData
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents pnlPassword As System.Windows.Forms.Panel
    Friend WithEvents btnPassword As System.Windows.Forms.Button
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents pnlMain As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cboRate As System.Windows.Forms.ComboBox
    Friend WithEvents cboContractor As System.Windows.Forms.ComboBox
    Friend WithEvents cboVersion As System.Windows.Forms.ComboBox
    Friend WithEvents gbOptionChosen As System.Windows.Forms.GroupBox
    Friend WithEvents rbValue As System.Windows.Forms.RadioButton
    Friend WithEvents rbDQ As System.Windows.Forms.RadioButton
    Friend WithEvents rbDD As System.Windows.Forms.RadioButton
    Friend WithEvents lblDescOfCode As System.Windows.Forms.Label
    Friend WithEvents udValue As System.Windows.Forms.NumericUpDown
    Friend WithEvents btnApply As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCorrectImportData))
        Me.pnlPassword = New System.Windows.Forms.Panel()
        Me.btnPassword = New System.Windows.Forms.Button()
        Me.lblPassword = New System.Windows.Forms.Label()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.pnlMain = New System.Windows.Forms.Panel()
        Me.lblDescOfCode = New System.Windows.Forms.Label()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnApply = New System.Windows.Forms.Button()
        Me.cboVersion = New System.Windows.Forms.ComboBox()
        Me.cboContractor = New System.Windows.Forms.ComboBox()
        Me.cboRate = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.gbOptionChosen = New System.Windows.Forms.GroupBox()
        Me.udValue = New System.Windows.Forms.NumericUpDown()
        Me.rbDD = New System.Windows.Forms.RadioButton()
        Me.rbDQ = New System.Windows.Forms.RadioButton()
        Me.rbValue = New System.Windows.Forms.RadioButton()
        Me.pnlPassword.SuspendLayout()
        Me.pnlMain.SuspendLayout()
        Me.gbOptionChosen.SuspendLayout()
        CType(Me.udValue, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.pnlPassword.Size = New System.Drawing.Size(408, 326)
        Me.pnlPassword.TabIndex = 1
        '
        'btnPassword
        '
        Me.btnPassword.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPassword.Location = New System.Drawing.Point(152, 257)
        Me.btnPassword.Name = "btnPassword"
        Me.btnPassword.Size = New System.Drawing.Size(120, 23)
        Me.btnPassword.TabIndex = 2
        Me.btnPassword.Text = "Let me in"
        '
        'lblPassword
        '
        Me.lblPassword.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblPassword.Location = New System.Drawing.Point(16, 80)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(376, 23)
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
        Me.txtPassword.Size = New System.Drawing.Size(376, 20)
        Me.txtPassword.TabIndex = 0
        '
        'pnlMain
        '
        Me.pnlMain.BackColor = System.Drawing.SystemColors.Control
        Me.pnlMain.Controls.Add(Me.lblDescOfCode)
        Me.pnlMain.Controls.Add(Me.btnOK)
        Me.pnlMain.Controls.Add(Me.btnApply)
        Me.pnlMain.Controls.Add(Me.cboVersion)
        Me.pnlMain.Controls.Add(Me.cboContractor)
        Me.pnlMain.Controls.Add(Me.cboRate)
        Me.pnlMain.Controls.Add(Me.Label3)
        Me.pnlMain.Controls.Add(Me.Label2)
        Me.pnlMain.Controls.Add(Me.Label1)
        Me.pnlMain.Controls.Add(Me.gbOptionChosen)
        Me.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMain.Location = New System.Drawing.Point(0, 0)
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Size = New System.Drawing.Size(408, 326)
        Me.pnlMain.TabIndex = 3
        '
        'lblDescOfCode
        '
        Me.lblDescOfCode.Location = New System.Drawing.Point(8, 104)
        Me.lblDescOfCode.Name = "lblDescOfCode"
        Me.lblDescOfCode.Size = New System.Drawing.Size(384, 40)
        Me.lblDescOfCode.TabIndex = 11
        Me.lblDescOfCode.Text = "Description of Code"
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(320, 296)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 8
        Me.btnOK.Text = "Close"
        '
        'btnApply
        '
        Me.btnApply.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnApply.Location = New System.Drawing.Point(16, 296)
        Me.btnApply.Name = "btnApply"
        Me.btnApply.Size = New System.Drawing.Size(75, 23)
        Me.btnApply.TabIndex = 7
        Me.btnApply.Text = "Apply"
        '
        'cboVersion
        '
        Me.cboVersion.Location = New System.Drawing.Point(128, 8)
        Me.cboVersion.Name = "cboVersion"
        Me.cboVersion.Size = New System.Drawing.Size(264, 21)
        Me.cboVersion.TabIndex = 0
        '
        'cboContractor
        '
        Me.cboContractor.Location = New System.Drawing.Point(128, 40)
        Me.cboContractor.Name = "cboContractor"
        Me.cboContractor.Size = New System.Drawing.Size(264, 21)
        Me.cboContractor.TabIndex = 1
        '
        'cboRate
        '
        Me.cboRate.Location = New System.Drawing.Point(128, 72)
        Me.cboRate.Name = "cboRate"
        Me.cboRate.Size = New System.Drawing.Size(264, 21)
        Me.cboRate.TabIndex = 2
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(8, 72)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(100, 23)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Select Rate"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 40)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(100, 23)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Select Contractor"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(100, 23)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Select Version"
        '
        'gbOptionChosen
        '
        Me.gbOptionChosen.Controls.Add(Me.udValue)
        Me.gbOptionChosen.Controls.Add(Me.rbDD)
        Me.gbOptionChosen.Controls.Add(Me.rbDQ)
        Me.gbOptionChosen.Controls.Add(Me.rbValue)
        Me.gbOptionChosen.Location = New System.Drawing.Point(16, 152)
        Me.gbOptionChosen.Name = "gbOptionChosen"
        Me.gbOptionChosen.Size = New System.Drawing.Size(376, 120)
        Me.gbOptionChosen.TabIndex = 4
        Me.gbOptionChosen.TabStop = False
        Me.gbOptionChosen.Text = "Choose one of the following"
        '
        'udValue
        '
        Me.udValue.DecimalPlaces = 2
        Me.udValue.Location = New System.Drawing.Point(40, 16)
        Me.udValue.Maximum = New Decimal(New Integer() {999999999, 0, 0, 131072})
        Me.udValue.Minimum = New Decimal(New Integer() {999999999, 0, 0, -2147352576})
        Me.udValue.Name = "udValue"
        Me.udValue.Size = New System.Drawing.Size(160, 20)
        Me.udValue.TabIndex = 4
        Me.udValue.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'rbDD
        '
        Me.rbDD.Location = New System.Drawing.Point(16, 88)
        Me.rbDD.Name = "rbDD"
        Me.rbDD.Size = New System.Drawing.Size(354, 24)
        Me.rbDD.TabIndex = 6
        Me.rbDD.Text = "No value (not Disqualified but Doesn't Do)"
        '
        'rbDQ
        '
        Me.rbDQ.Location = New System.Drawing.Point(16, 48)
        Me.rbDQ.Name = "rbDQ"
        Me.rbDQ.Size = New System.Drawing.Size(354, 24)
        Me.rbDQ.TabIndex = 5
        Me.rbDQ.Text = "Disqualified"
        '
        'rbValue
        '
        Me.rbValue.Location = New System.Drawing.Point(16, 16)
        Me.rbValue.Name = "rbValue"
        Me.rbValue.Size = New System.Drawing.Size(16, 24)
        Me.rbValue.TabIndex = 3
        '
        'frmCorrectImportData
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(408, 326)
        Me.Controls.Add(Me.pnlMain)
        Me.Controls.Add(Me.pnlPassword)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmCorrectImportData"
        Me.Text = "Correcting Tendered Rates"
        Me.pnlPassword.ResumeLayout(False)
        Me.pnlPassword.PerformLayout()
        Me.pnlMain.ResumeLayout(False)
        Me.gbOptionChosen.ResumeLayout(False)
        CType(Me.udValue, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
