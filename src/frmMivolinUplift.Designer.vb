Partial Class frmMivolinUplift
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
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents cboVersOLD As System.Windows.Forms.ComboBox
    Friend WithEvents lblVersOLD As System.Windows.Forms.Label
    Friend WithEvents tvWhichContr As System.Windows.Forms.TreeView
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents lvUplift As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnUplift As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmMivolinUplift))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblVersOLD = New System.Windows.Forms.Label()
        Me.cboVersOLD = New System.Windows.Forms.ComboBox()
        Me.tvWhichContr = New System.Windows.Forms.TreeView()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.lvUplift = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnUplift = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.lblVersOLD)
        Me.Panel1.Controls.Add(Me.cboVersOLD)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(420, 64)
        Me.Panel1.TabIndex = 0
        '
        'lblVersOLD
        '
        Me.lblVersOLD.Location = New System.Drawing.Point(20, 8)
        Me.lblVersOLD.Name = "lblVersOLD"
        Me.lblVersOLD.Size = New System.Drawing.Size(100, 16)
        Me.lblVersOLD.TabIndex = 3
        Me.lblVersOLD.Text = "From Version:"
        '
        'cboVersOLD
        '
        Me.cboVersOLD.Location = New System.Drawing.Point(16, 28)
        Me.cboVersOLD.Name = "cboVersOLD"
        Me.cboVersOLD.Size = New System.Drawing.Size(268, 21)
        Me.cboVersOLD.TabIndex = 1
        Me.cboVersOLD.Text = "Select Version To Uplift FROM"
        Me.ToolTip1.SetToolTip(Me.cboVersOLD, "Automatic uplift to the Next Version")
        '
        'tvWhichContr
        '
        Me.tvWhichContr.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tvWhichContr.CheckBoxes = True
        Me.tvWhichContr.FullRowSelect = True
        Me.tvWhichContr.HideSelection = False
        Me.tvWhichContr.ImageIndex = -1
        Me.tvWhichContr.Location = New System.Drawing.Point(0, 68)
        Me.tvWhichContr.Name = "tvWhichContr"
        Me.tvWhichContr.SelectedImageIndex = -1
        Me.tvWhichContr.Size = New System.Drawing.Size(420, 84)
        Me.tvWhichContr.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.tvWhichContr, "Select which Contractors to uplift")
        '
        'lvUplift
        '
        Me.lvUplift.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvUplift.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2})
        Me.lvUplift.FullRowSelect = True
        Me.lvUplift.GridLines = True
        Me.lvUplift.HideSelection = False
        Me.lvUplift.Location = New System.Drawing.Point(0, 156)
        Me.lvUplift.Name = "lvUplift"
        Me.lvUplift.Size = New System.Drawing.Size(420, 112)
        Me.lvUplift.TabIndex = 2
        Me.lvUplift.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Works Type"
        Me.ColumnHeader1.Width = 90
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Percent Uplift"
        Me.ColumnHeader2.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.ColumnHeader2.Width = 90
        '
        'Label1
        '
        Me.Label1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.Location = New System.Drawing.Point(4, 272)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(412, 40)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "When you are ready to uplift 1 Contractor's Rates, press the Uplift button."
        '
        'btnUplift
        '
        Me.btnUplift.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnUplift.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnUplift.Location = New System.Drawing.Point(220, 324)
        Me.btnUplift.Name = "btnUplift"
        Me.btnUplift.TabIndex = 4
        Me.btnUplift.Text = "Uplift"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(300, 324)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "Cancel"
        '
        'frmMivolinUplift
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(420, 349)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnUplift)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lvUplift)
        Me.Controls.Add(Me.tvWhichContr)
        Me.Controls.Add(Me.Panel1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMivolinUplift"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Mivolin Uplift"
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
