Imports System.ComponentModel

Partial Public Class frmAbout
	Inherits Form

#Region "Windows Form Designer generated code "
	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'InitializeComponent() calls may be important
		'Do not place any initialization statements between InitializeComponent() calls.

	End Sub

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As IContainer

	Friend WithEvents Label1 As Label
	Friend WithEvents Label3 As Label
	Friend WithEvents Label4 As Label
	Friend WithEvents LinkLabel1 As LinkLabel
	Friend WithEvents Label2 As Label
	Friend WithEvents TextBox1 As TextBox
	Friend WithEvents lblExpiry As Label
	'NOTE: The following procedure is required by the Windows Form Designer
	<DebuggerStepThrough()>
	Private Sub InitializeComponent()
		Dim resources As ComponentResourceManager = New ComponentResourceManager(GetType(frmAbout))
		Label1 = New Label()
		Label3 = New Label()
		Label4 = New Label()
		LinkLabel1 = New LinkLabel()
		Label2 = New Label()
		TextBox1 = New TextBox()
		lblExpiry = New Label()
		SuspendLayout()
		' 
		' Label1
		' 
		Label1.BackColor = SystemColors.ActiveCaption
		Label1.Dock = DockStyle.Top
		Label1.Font = New Font("Arial", 22F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
		Label1.ForeColor = SystemColors.ActiveCaptionText
		Label1.Location = New Point(0, 0)
		Label1.Name = "Label1"
		Label1.Size = New Size(435, 54)
		Label1.TabIndex = 0
		Label1.Text = "TenSoR"
		Label1.TextAlign = ContentAlignment.MiddleCenter
		' 
		' Label3
		' 
		Label3.Dock = DockStyle.Bottom
		Label3.Location = New Point(0, 118)
		Label3.Name = "Label3"
		Label3.Size = New Size(435, 18)
		Label3.TabIndex = 2
		Label3.Text = "Copyright © 2000 - 2022 GARRADEX"
		Label3.TextAlign = ContentAlignment.MiddleCenter
		' 
		' Label4
		' 
		Label4.Dock = DockStyle.Bottom
		Label4.Location = New Point(0, 205)
		Label4.Name = "Label4"
		Label4.Size = New Size(435, 42)
		Label4.TabIndex = 3
		Label4.Text = "This program is protected by International Law. Any unauthorised reproduction or distribution of this program, or portions of it, may result in severe criminal and/or civil penalties and prosecution."
		' 
		' LinkLabel1
		' 
		LinkLabel1.Dock = DockStyle.Bottom
		LinkLabel1.LinkBehavior = LinkBehavior.HoverUnderline
		LinkLabel1.Location = New Point(0, 247)
		LinkLabel1.Name = "LinkLabel1"
		LinkLabel1.Size = New Size(435, 18)
		LinkLabel1.TabIndex = 4
		LinkLabel1.TabStop = True
		LinkLabel1.Text = "TenSoR on garradex.example"
		LinkLabel1.TextAlign = ContentAlignment.MiddleCenter
		' 
		' Label2
		' 
		Label2.BackColor = SystemColors.ActiveCaption
		Label2.Dock = DockStyle.Fill
		Label2.Font = New Font("Arial", 11F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
		Label2.ForeColor = SystemColors.ActiveCaptionText
		Label2.Location = New Point(0, 54)
		Label2.Name = "Label2"
		Label2.Size = New Size(435, 40)
		Label2.TabIndex = 5
		Label2.Text = "2 beta"
		Label2.TextAlign = ContentAlignment.MiddleCenter
		' 
		' TextBox1
		' 
		TextBox1.BackColor = Color.FromArgb(CByte(255), CByte(255), CByte(192))
		TextBox1.BorderStyle = BorderStyle.FixedSingle
		TextBox1.Dock = DockStyle.Bottom
		TextBox1.Location = New Point(0, 136)
		TextBox1.Multiline = True
		TextBox1.Name = "TextBox1"
		TextBox1.ScrollBars = ScrollBars.Vertical
		TextBox1.Size = New Size(435, 69)
		TextBox1.TabIndex = 6
		TextBox1.Text = "Credits"
		' 
		' lblExpiry
		' 
		lblExpiry.Dock = DockStyle.Bottom
		lblExpiry.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
		lblExpiry.Location = New Point(0, 94)
		lblExpiry.Name = "lblExpiry"
		lblExpiry.Size = New Size(435, 24)
		lblExpiry.TabIndex = 7
		lblExpiry.Text = "Expiry"
		lblExpiry.TextAlign = ContentAlignment.MiddleCenter
		' 
		' frmAbout
		' 
		AutoScaleBaseSize = New Size(5, 13)
		BackColor = Color.FromArgb(CByte(255), CByte(255), CByte(192))
		ClientSize = New Size(435, 265)
		Controls.Add(Label2)
		Controls.Add(lblExpiry)
		Controls.Add(Label3)
		Controls.Add(TextBox1)
		Controls.Add(Label4)
		Controls.Add(LinkLabel1)
		Controls.Add(Label1)
		FormBorderStyle = FormBorderStyle.SizableToolWindow
		Icon = CType(resources.GetObject("$this.Icon"), Icon)
		Name = "frmAbout"
		ShowInTaskbar = False
		Text = "About TenSoR"
		ResumeLayout(False)
		PerformLayout()
	End Sub
#End Region

End Class
