<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDLGEditDocumentShortcut
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDLGEditDocumentShortcut))
        Me.dgvDocumentShortcuts = New System.Windows.Forms.DataGridView
        Me.cmsDocumentsPath = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SetPathForThisRowToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        CType(Me.dgvDocumentShortcuts, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsDocumentsPath.SuspendLayout()
        Me.SuspendLayout()
        '
        'dgvDocumentShortcuts
        '
        Me.dgvDocumentShortcuts.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvDocumentShortcuts.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvDocumentShortcuts.ContextMenuStrip = Me.cmsDocumentsPath
        Me.dgvDocumentShortcuts.Location = New System.Drawing.Point(12, 12)
        Me.dgvDocumentShortcuts.Name = "dgvDocumentShortcuts"
        Me.dgvDocumentShortcuts.Size = New System.Drawing.Size(531, 223)
        Me.dgvDocumentShortcuts.TabIndex = 0
        '
        'cmsDocumentsPath
        '
        Me.cmsDocumentsPath.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SetPathForThisRowToolStripMenuItem})
        Me.cmsDocumentsPath.Name = "cmsDocumentsPath"
        Me.cmsDocumentsPath.Size = New System.Drawing.Size(181, 48)
        '
        'SetPathForThisRowToolStripMenuItem
        '
        Me.SetPathForThisRowToolStripMenuItem.Name = "SetPathForThisRowToolStripMenuItem"
        Me.SetPathForThisRowToolStripMenuItem.Size = New System.Drawing.Size(180, 22)
        Me.SetPathForThisRowToolStripMenuItem.Text = "Set Path for this row"
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(387, 249)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 1
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(468, 249)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'frmDLGEditDocumentShortcut
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(555, 284)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.dgvDocumentShortcuts)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmDLGEditDocumentShortcut"
        Me.Text = "Edit Document Shortcuts"
        CType(Me.dgvDocumentShortcuts, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsDocumentsPath.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents dgvDocumentShortcuts As System.Windows.Forms.DataGridView
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents cmsDocumentsPath As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents SetPathForThisRowToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
