<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDLGPrinterMargins
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmDLGPrinterMargins))
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.udTop = New System.Windows.Forms.NumericUpDown
        Me.udLeft = New System.Windows.Forms.NumericUpDown
        Me.udRight = New System.Windows.Forms.NumericUpDown
        Me.udBottom = New System.Windows.Forms.NumericUpDown
        Me.lblInfo = New System.Windows.Forms.Label
        CType(Me.udTop, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.udLeft, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.udRight, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.udBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(64, 224)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(148, 224)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancel"
        '
        'PictureBox1
        '
        Me.PictureBox1.Location = New System.Drawing.Point(88, 64)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(120, 120)
        Me.PictureBox1.TabIndex = 2
        Me.PictureBox1.TabStop = False
        '
        'udTop
        '
        Me.udTop.DecimalPlaces = 2
        Me.udTop.Location = New System.Drawing.Point(116, 36)
        Me.udTop.Maximum = New Decimal(New Integer() {150, 0, 0, 0})
        Me.udTop.Name = "udTop"
        Me.udTop.Size = New System.Drawing.Size(68, 20)
        Me.udTop.TabIndex = 3
        Me.udTop.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.udTop.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'udLeft
        '
        Me.udLeft.DecimalPlaces = 2
        Me.udLeft.Location = New System.Drawing.Point(12, 120)
        Me.udLeft.Maximum = New Decimal(New Integer() {150, 0, 0, 0})
        Me.udLeft.Name = "udLeft"
        Me.udLeft.Size = New System.Drawing.Size(68, 20)
        Me.udLeft.TabIndex = 4
        Me.udLeft.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.udLeft.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'udRight
        '
        Me.udRight.DecimalPlaces = 2
        Me.udRight.Location = New System.Drawing.Point(212, 120)
        Me.udRight.Maximum = New Decimal(New Integer() {150, 0, 0, 0})
        Me.udRight.Name = "udRight"
        Me.udRight.Size = New System.Drawing.Size(68, 20)
        Me.udRight.TabIndex = 5
        Me.udRight.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.udRight.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'udBottom
        '
        Me.udBottom.DecimalPlaces = 2
        Me.udBottom.Location = New System.Drawing.Point(116, 192)
        Me.udBottom.Maximum = New Decimal(New Integer() {150, 0, 0, 0})
        Me.udBottom.Name = "udBottom"
        Me.udBottom.Size = New System.Drawing.Size(68, 20)
        Me.udBottom.TabIndex = 6
        Me.udBottom.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.udBottom.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lblInfo
        '
        Me.lblInfo.Location = New System.Drawing.Point(0, 0)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(288, 23)
        Me.lblInfo.TabIndex = 7
        Me.lblInfo.Text = "Label1"
        Me.lblInfo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'frmDLGPrinterMargins
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(292, 254)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.udBottom)
        Me.Controls.Add(Me.udRight)
        Me.Controls.Add(Me.udLeft)
        Me.Controls.Add(Me.udTop)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmDLGPrinterMargins"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Printer Margins"
        CType(Me.udTop, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.udLeft, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.udRight, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.udBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents udTop As System.Windows.Forms.NumericUpDown
    Friend WithEvents udLeft As System.Windows.Forms.NumericUpDown
    Friend WithEvents udRight As System.Windows.Forms.NumericUpDown
    Friend WithEvents udBottom As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblInfo As System.Windows.Forms.Label
End Class
