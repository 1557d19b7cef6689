<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCompareRates
  Inherits System.Windows.Forms.Form

  'Form overrides dispose to clean up the component list.
  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing AndAlso components IsNot Nothing Then
      components.Dispose()
    End If
    MyBase.Dispose(disposing)
  End Sub
  Friend WithEvents btnExit As System.Windows.Forms.Button
  Friend WithEvents dgJobResults As System.Windows.Forms.DataGrid
  Friend WithEvents btnChooseThis As System.Windows.Forms.Button
  Friend WithEvents btnAwardJob As System.Windows.Forms.Button
  Friend WithEvents popDrillDown As System.Windows.Forms.ContextMenu

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCompareRates))
    Me.btnExit = New System.Windows.Forms.Button()
    Me.dgJobResults = New System.Windows.Forms.DataGrid()
    Me.popDrillDown = New System.Windows.Forms.ContextMenu()
    Me.btnChooseThis = New System.Windows.Forms.Button()
    Me.btnAwardJob = New System.Windows.Forms.Button()
    CType(Me.dgJobResults, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'btnExit
    '
    Me.btnExit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.btnExit.Location = New System.Drawing.Point(397, 255)
    Me.btnExit.Name = "btnExit"
    Me.btnExit.Size = New System.Drawing.Size(126, 23)
    Me.btnExit.TabIndex = 0
    Me.btnExit.Text = "E&xit"
    '
    'dgJobResults
    '
    Me.dgJobResults.AlternatingBackColor = System.Drawing.SystemColors.InactiveBorder
    Me.dgJobResults.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.dgJobResults.ContextMenu = Me.popDrillDown
    Me.dgJobResults.DataMember = ""
    Me.dgJobResults.HeaderForeColor = System.Drawing.SystemColors.ControlText
    Me.dgJobResults.Location = New System.Drawing.Point(0, 0)
    Me.dgJobResults.Name = "dgJobResults"
    Me.dgJobResults.Size = New System.Drawing.Size(529, 249)
    Me.dgJobResults.TabIndex = 1
    '
    'btnChooseThis
    '
    Me.btnChooseThis.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.btnChooseThis.Location = New System.Drawing.Point(6, 255)
    Me.btnChooseThis.Name = "btnChooseThis"
    Me.btnChooseThis.Size = New System.Drawing.Size(126, 23)
    Me.btnChooseThis.TabIndex = 2
    Me.btnChooseThis.Text = "Produce Spreadsheet"
    '
    'btnAwardJob
    '
    Me.btnAwardJob.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.btnAwardJob.Location = New System.Drawing.Point(138, 255)
    Me.btnAwardJob.Name = "btnAwardJob"
    Me.btnAwardJob.Size = New System.Drawing.Size(126, 23)
    Me.btnAwardJob.TabIndex = 3
    Me.btnAwardJob.Text = "&Award Job"
    '
    'frmCompareRates
    '
    Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
    Me.ClientSize = New System.Drawing.Size(533, 288)
    Me.Controls.Add(Me.btnAwardJob)
    Me.Controls.Add(Me.btnChooseThis)
    Me.Controls.Add(Me.dgJobResults)
    Me.Controls.Add(Me.btnExit)
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.Name = "frmCompareRates"
    Me.Text = "Compare Rates"
    CType(Me.dgJobResults, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)

  End Sub
End Class
