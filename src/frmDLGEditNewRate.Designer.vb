Partial Class frmDLGEditNewRate
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents lblContractor As System.Windows.Forms.Label
    Friend WithEvents lblCode As System.Windows.Forms.Label
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents udRate As System.Windows.Forms.NumericUpDown
    Friend WithEvents btnDQ As System.Windows.Forms.Button
    Friend WithEvents btnDD As System.Windows.Forms.Button
    Friend WithEvents lblInfo As System.Windows.Forms.Label

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmDLGEditNewRate))
        Me.btnOK = New System.Windows.Forms.Button
        Me.lblContractor = New System.Windows.Forms.Label
        Me.lblCode = New System.Windows.Forms.Label
        Me.lblDescription = New System.Windows.Forms.Label
        Me.udRate = New System.Windows.Forms.NumericUpDown
        Me.btnDQ = New System.Windows.Forms.Button
        Me.btnDD = New System.Windows.Forms.Button
        Me.lblInfo = New System.Windows.Forms.Label
        CType(Me.udRate, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(84, 152)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.TabIndex = 6
        Me.btnOK.Text = "OK"
        '
        'lblContractor
        '
        Me.lblContractor.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblContractor.Location = New System.Drawing.Point(0, 36)
        Me.lblContractor.Name = "lblContractor"
        Me.lblContractor.Size = New System.Drawing.Size(396, 23)
        Me.lblContractor.TabIndex = 2
        Me.lblContractor.Text = "Contractor"
        Me.lblContractor.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCode
        '
        Me.lblCode.Location = New System.Drawing.Point(0, 72)
        Me.lblCode.Name = "lblCode"
        Me.lblCode.Size = New System.Drawing.Size(80, 23)
        Me.lblCode.TabIndex = 3
        Me.lblCode.Text = "Code"
        Me.lblCode.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblDescription
        '
        Me.lblDescription.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDescription.Location = New System.Drawing.Point(0, 100)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(392, 44)
        Me.lblDescription.TabIndex = 4
        Me.lblDescription.Text = "Description"
        '
        'udRate
        '
        Me.udRate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.udRate.DecimalPlaces = 2
        Me.udRate.Increment = New Decimal(New Integer() {5, 0, 0, 65536})
        Me.udRate.Location = New System.Drawing.Point(4, 152)
        Me.udRate.Maximum = New Decimal(New Integer() {99999, 0, 0, 0})
        Me.udRate.Minimum = New Decimal(New Integer() {215000, 0, 0, -2147483648})
        Me.udRate.Name = "udRate"
        Me.udRate.Size = New System.Drawing.Size(80, 20)
        Me.udRate.TabIndex = 5
        Me.udRate.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'btnDQ
        '
        Me.btnDQ.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnDQ.Location = New System.Drawing.Point(160, 152)
        Me.btnDQ.Name = "btnDQ"
        Me.btnDQ.TabIndex = 7
        Me.btnDQ.Text = "Disqualified"
        '
        'btnDD
        '
        Me.btnDD.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnDD.Location = New System.Drawing.Point(236, 152)
        Me.btnDD.Name = "btnDD"
        Me.btnDD.Size = New System.Drawing.Size(156, 23)
        Me.btnDD.TabIndex = 8
        Me.btnDD.Text = "Doesn't Do(not Disqualified)"
        '
        'lblInfo
        '
        Me.lblInfo.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblInfo.Location = New System.Drawing.Point(0, 0)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(396, 36)
        Me.lblInfo.TabIndex = 1
        Me.lblInfo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'frmDLGEditNewRate
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(396, 181)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnDD)
        Me.Controls.Add(Me.btnDQ)
        Me.Controls.Add(Me.udRate)
        Me.Controls.Add(Me.lblDescription)
        Me.Controls.Add(Me.lblCode)
        Me.Controls.Add(Me.lblContractor)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.btnOK)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmDLGEditNewRate"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "New Rate for this Version"
        CType(Me.udRate, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
