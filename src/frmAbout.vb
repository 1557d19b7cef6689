Public Class frmAbout

	Private Sub frmAbout_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Dim formatVersion As String
		Dim arrArticle() As String
		' Update the various labels in line with the Application's values.
		Label1.Text = System.Windows.Forms.Application.ProductName
		arrArticle = System.Windows.Forms.Application.ProductVersion.Split(".")
		Dim majVersion As Integer = Val(arrArticle(0))
		Dim minVersion As Integer = Val(arrArticle(1))
		Dim rev As Integer = Val(arrArticle(2))


		formatVersion = "Version " & Format(majVersion, "##0") & "." & Format(minVersion, "00") & "." & Format(rev, "00")
		Label2.Text = formatVersion
		Label3.Text = "Copyright © 2000 - " & Year(Now) & " " & System.Windows.Forms.Application.CompanyName
		Dim ac As New AppSettings(AppSettings.Config.PrivateFile)
		' are we valid ?
		Dim p As New ProdCode
		' PCode is assigned before the expiry, user count and department are read from it.
		p.PCode = ac.GetSetting(TenSoRPrefs.License)
		Dim expiry As Date = p.ExpiryDate
		Dim usercount As Integer = p.UserCount
		Dim department As Integer = p.Department
		' An expiry equal to or earlier than the current time counts as expired.
		If expiry > Now Then
			' A count of 1 gives "1 user" and a count of 3 gives "3 users".
			lblExpiry.Text = "This copy is licensed for " & usercount & " user" & IIf(usercount = 1, String.Empty, "s")
			Select Case department
				Case 222
					lblExpiry.Text &= " in Engineering Consultancy"
				Case 223
					lblExpiry.Text &= " in Engineering Design"
				Case 333
					lblExpiry.Text &= " in Road Safety and Local Engineering"
				Case 111
					lblExpiry.Text &= " in Traffic Management"
				Case 112
					lblExpiry.Text &= " in Highways"
				' -999 adds no department phrase, while any other unlisted value adds "in unknown
				' dept".
				Case -999
				Case Else
					lblExpiry.Text &= " in unknown dept"
			End Select

			lblExpiry.Text &= " until : " & expiry.ToLongDateString
		Else

			lblExpiry.Text = "The license for this copy has expired.Please contact GARRADEX for a new license code"
		End If

		TextBox1.Text = "Credits to:" & vbCrLf _
& "UserSettingsCode: user called 'vbhelper' at http://www.visualbasicforum.com/t131671.html (details correct 25/2/2004)" & vbCrLf _
& "DataGrid Formatting : Retrieved from help ms-help://MS.VSCC.2003/MS.MSDNQTR.2003FEB.1033/enu_kbwebdatanetkb/en-us/webdatanetkb/Q319082.htm but modified by Sam" & vbCrLf _
& "Report Creation : based on code from MSDN : http://msdn.microsoft.com/vbasic/using/building/windows/printing/default.aspx?pull=/library/en-us/dnadvnet/html/vbnet01282003.asp (correct at 07/2004)"
		' The click handler only opens link data that starts with "www", which this value does.
		LinkLabel1.Links(0).LinkData = "www.garradex.example/tensor/"
	End Sub

	Private Sub LinkLabel1_LinkClicked(ByVal sender As Object, _
	 ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked

		LinkLabel1.Links(LinkLabel1.Links.IndexOf(e.Link)).Visited = True
		Dim target As String = CType(e.Link.LinkData, String)
		' Other link data is ignored.
		If (Nothing <> target) And target.StartsWith("www") Then
			' Mono's shell cannot open links itself; the desktop's opener does.
			If Environment.OSVersion.Platform = PlatformID.Unix Then Process.Start("xdg-open", target) Else System.Diagnostics.Process.Start(target)
		End If
	End Sub

End Class
