<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSetJSRItem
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.cboCalcMethods = New System.Windows.Forms.ComboBox
        Me.txtCodeParent = New Global.TenSoR.TextBoxHint
        Me.txtNotes = New Global.TenSoR.TextBoxHint
        Me.txtUserInfo = New Global.TenSoR.TextBoxHint
        Me.txtEnglish = New Global.TenSoR.TextBoxHint
        Me.txtHeads = New Global.TenSoR.TextBoxHint
        Me.txtUnit = New Global.TenSoR.TextBoxHint
        Me.txtDescription = New Global.TenSoR.TextBoxHint
        Me.txtCoding = New Global.TenSoR.TextBoxHint
        Me.cboMarkedUpBy = New System.Windows.Forms.ComboBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.txtMarkedUpBy_Desc = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(24, 18)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(100, 23)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Coding"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(24, 91)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(100, 23)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Description"
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(144, 341)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 10
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(288, 341)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 11
        Me.btnCancel.Text = "Cancel"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(288, 18)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(100, 23)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Heads"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(288, 45)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(100, 23)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Unit"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(24, 223)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(100, 23)
        Me.Label5.TabIndex = 12
        Me.Label5.Text = "UserInfo"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(24, 153)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(100, 23)
        Me.Label6.TabIndex = 10
        Me.Label6.Text = "English"
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(24, 45)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(100, 23)
        Me.Label7.TabIndex = 16
        Me.Label7.Text = "CodeParent"
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(24, 198)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(100, 23)
        Me.Label8.TabIndex = 14
        Me.Label8.Text = "Notes"
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(24, 254)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(100, 23)
        Me.Label9.TabIndex = 15
        Me.Label9.Text = "Calculation Method"
        '
        'cboCalcMethods
        '
        Me.cboCalcMethods.FormattingEnabled = True
        Me.cboCalcMethods.Location = New System.Drawing.Point(132, 254)
        Me.cboCalcMethods.Name = "cboCalcMethods"
        Me.cboCalcMethods.Size = New System.Drawing.Size(363, 21)
        Me.cboCalcMethods.TabIndex = 8
        '
        'txtCodeParent
        '
        Me.txtCodeParent.HintDetails.HintText = "Parent rate code"
        Me.txtCodeParent.Location = New System.Drawing.Point(132, 45)
        Me.txtCodeParent.Name = "txtCodeParent"
        Me.txtCodeParent.Size = New System.Drawing.Size(100, 20)
        Me.txtCodeParent.TabIndex = 2
        Me.txtCodeParent.Text = "TextBox2"
        '
        'txtNotes
        '
        Me.txtNotes.Enabled = False
        Me.txtNotes.HintDetails.HintText = "Notes"
        Me.txtNotes.Location = New System.Drawing.Point(132, 198)
        Me.txtNotes.Name = "txtNotes"
        Me.txtNotes.Size = New System.Drawing.Size(363, 20)
        Me.txtNotes.TabIndex = 6
        Me.txtNotes.Text = "TextBox1"
        '
        'txtUserInfo
        '
        Me.txtUserInfo.HintDetails.HintText = "Extra information"
        Me.txtUserInfo.Location = New System.Drawing.Point(132, 226)
        Me.txtUserInfo.Name = "txtUserInfo"
        Me.txtUserInfo.Size = New System.Drawing.Size(363, 20)
        Me.txtUserInfo.TabIndex = 7
        Me.txtUserInfo.Text = "TextBox2"
        '
        'txtEnglish
        '
        Me.txtEnglish.HintDetails.HintText = "English or shortened version"
        Me.txtEnglish.Location = New System.Drawing.Point(132, 136)
        Me.txtEnglish.Multiline = True
        Me.txtEnglish.Name = "txtEnglish"
        Me.txtEnglish.Size = New System.Drawing.Size(363, 54)
        Me.txtEnglish.TabIndex = 5
        Me.txtEnglish.Text = "TextBox1"
        '
        'txtHeads
        '
        Me.txtHeads.HintDetails.HintText = "Indicates that Rate is a Job-Specific rate"
        Me.txtHeads.Location = New System.Drawing.Point(396, 18)
        Me.txtHeads.Name = "txtHeads"
        Me.txtHeads.ReadOnly = True
        Me.txtHeads.Size = New System.Drawing.Size(100, 20)
        Me.txtHeads.TabIndex = 1
        Me.txtHeads.TabStop = False
        Me.txtHeads.Text = "TextBox2"
        '
        'txtUnit
        '
        Me.txtUnit.HintDetails.HintText = "Unit of measure"
        Me.txtUnit.Location = New System.Drawing.Point(396, 45)
        Me.txtUnit.Name = "txtUnit"
        Me.txtUnit.Size = New System.Drawing.Size(100, 20)
        Me.txtUnit.TabIndex = 3
        Me.txtUnit.Text = "TextBox1"
        '
        'txtDescription
        '
        Me.txtDescription.HintDetails.HintText = "Description of this Rate"
        Me.txtDescription.Location = New System.Drawing.Point(132, 74)
        Me.txtDescription.Multiline = True
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.Size = New System.Drawing.Size(363, 54)
        Me.txtDescription.TabIndex = 4
        Me.txtDescription.Text = "TextBox2"
        '
        'txtCoding
        '
        Me.txtCoding.HintDetails.HintText = "Code for this Rate"
        Me.txtCoding.Location = New System.Drawing.Point(132, 18)
        Me.txtCoding.Name = "txtCoding"
        Me.txtCoding.ReadOnly = True
        Me.txtCoding.Size = New System.Drawing.Size(100, 20)
        Me.txtCoding.TabIndex = 0
        Me.txtCoding.TabStop = False
        Me.txtCoding.Text = "TextBox1"
        '
        'cboMarkedUpBy
        '
        Me.cboMarkedUpBy.FormattingEnabled = True
        Me.cboMarkedUpBy.Location = New System.Drawing.Point(132, 297)
        Me.cboMarkedUpBy.Name = "cboMarkedUpBy"
        Me.cboMarkedUpBy.Size = New System.Drawing.Size(100, 21)
        Me.cboMarkedUpBy.TabIndex = 9
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(24, 297)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(100, 23)
        Me.Label10.TabIndex = 18
        Me.Label10.Text = "Marked Up By"
        '
        'txtMarkedUpBy_Desc
        '
        Me.txtMarkedUpBy_Desc.Location = New System.Drawing.Point(238, 281)
        Me.txtMarkedUpBy_Desc.Multiline = True
        Me.txtMarkedUpBy_Desc.Name = "txtMarkedUpBy_Desc"
        Me.txtMarkedUpBy_Desc.ReadOnly = True
        Me.txtMarkedUpBy_Desc.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtMarkedUpBy_Desc.Size = New System.Drawing.Size(257, 54)
        Me.txtMarkedUpBy_Desc.TabIndex = 20
        '
        'frmSetJSRItem
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(532, 376)
        Me.Controls.Add(Me.txtMarkedUpBy_Desc)
        Me.Controls.Add(Me.cboMarkedUpBy)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.cboCalcMethods)
        Me.Controls.Add(Me.txtCodeParent)
        Me.Controls.Add(Me.txtNotes)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.txtUserInfo)
        Me.Controls.Add(Me.txtEnglish)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txtHeads)
        Me.Controls.Add(Me.txtUnit)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.txtCoding)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSetJSRItem"
        Me.Text = "JSR Items"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtCoding As Global.TenSoR.TextBoxHint
    Friend WithEvents txtDescription As Global.TenSoR.TextBoxHint
    Friend WithEvents txtHeads As Global.TenSoR.TextBoxHint
    Friend WithEvents txtUnit As Global.TenSoR.TextBoxHint
    Friend WithEvents txtUserInfo As Global.TenSoR.TextBoxHint
    Friend WithEvents txtEnglish As Global.TenSoR.TextBoxHint
    Friend WithEvents txtCodeParent As Global.TenSoR.TextBoxHint
    Friend WithEvents txtNotes As Global.TenSoR.TextBoxHint
    Friend WithEvents cboCalcMethods As System.Windows.Forms.ComboBox
    Friend WithEvents cboMarkedUpBy As System.Windows.Forms.ComboBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtMarkedUpBy_Desc As System.Windows.Forms.TextBox
End Class
