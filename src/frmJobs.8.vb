' Fills and maintains the job sheet's derived columns and the form's two tree views from the job
' dataset. Rate values are decrypted from each row's RateDescs child into the JobSheet Rate
' column. Rows with no child have their codes remapped through TBTChanges, and the decryption pass
' then runs again. The mCode and SiteName display columns are rewritten from settings, parent rows
' and measured text widths, and the grid's Quantity column drives row stepping through the
' PositionChanged handler. LoadUpSitesTree rebuilds the site tree, while AddNodes attaches each
' coded node under the node named by its formatted parent code, so parents must be added before
' their children.
Partial Public Class frmJobs
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' While the current grid column's header is Quantity and the current row is not a rate row
    ''' (Item starting RATE- or RATERG), the binding position moves on by intIncrement and wraps
    ''' with Mod Count; with 10 rows at position 9, the next position is 0.
    ''' </summary>
    Public Overridable Sub myBMB_PosChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles myBMB.PositionChanged
		Console.WriteLine("myBMB_PosChanged")
		' Static locals keep their values between calls. Setting Position raises PositionChanged
		' again, so the handler re-enters itself, and intEntryCount counts the consecutive
		' advances in that chain.
		Static intIncrement As Integer = 1
		Static intEntryCount As Int32 = 0
		Dim sColumnName As String

		sColumnName = "Quantity"
		If dgJobSheet.TableStyles("JobSheet").GridColumnStyles(dgJobSheet.CurrentCell.ColumnNumber).HeaderText = sColumnName Then
			Dim r As DataRowView = CType(myBMB.Current, DataRowView)
			Dim pos As Integer = (myBMB.Position + intIncrement) Mod myBMB.Count
			If r("Item").ToString.StartsWith("RATE-") = False And r("Item").ToString.StartsWith("RATERG") = False Then
				intEntryCount += 1
				' After more than three times the row count of consecutive advances (31 with 10
				' rows), the counter resets and the current cell moves one column left, off
				' Quantity, which ends the chain.
				If intEntryCount > (myBMB.Count * 3) Then
					intEntryCount = 0
					dgJobSheet.CurrentCell = New DataGridCell(dgJobSheet.CurrentCell.RowNumber, dgJobSheet.CurrentCell.ColumnNumber - 1)
					Exit Sub
				Else
					myBMB.Position = pos
				End If
			End If
		End If
		' Reached for rate rows and for other columns, so the next chain starts counting from
		' zero.
		intEntryCount = 0
	End Sub
	Friend Overridable Sub UpdateSumBoxes()
		' Val gives 0 for a non-numeric setting, and any value below 1 falls back to ContALL
		' before the totals are recomputed.
		Dim intContALL As Integer = Val(M_AppSett.GetSetting(TenSoRPrefs.WhichContrToShow))
		If intContALL < 1 Then intContALL = ContALL
		RateSumRoutine(intContALL)
	End Sub
	''' <summary>
	''' Copies each live JobSheet row's Rate from its first RateDescs child. The value is decrypted,
	''' or set to DBNull when that child's Rate is null.
	''' </summary>
	Friend Sub SetRateColtoDec()
		Dim iStart As Long = Now.Ticks
		Dim drCJobSheets() As DataRow
		Dim dr As DataRow

		Dim Alist As New Collection
		For Each dr In myTenSorJobs.dsTenSoR.Tables("JobSheet").Rows
			If dr.RowState <> DataRowState.Deleted Then
				drCJobSheets = dr.GetChildRows("RateDescs")
				' A row with no RateDescs child gets no rate; its Code is collected for remapping
				' instead.
				If drCJobSheets.GetLength(0) = 0 Then
					Alist.Add(dr("Code"))
				ElseIf IsDBNull(drCJobSheets(0)("Rate")) Then
					dr("Rate") = DBNull.Value
				Else
					dr("Rate") = myTenSorJobs.Decrypt(drCJobSheets(0)("Rate"))
				End If
				Array.Clear(drCJobSheets, 0, drCJobSheets.Length)
			End If
		Next
		' When every collected code had a mapping, the codes have been rewritten, so the whole
		' pass repeats to fetch rates for the new codes.
		If Alist.Count > 0 Then If ProcessCodingUpdates(Alist) = True Then SetRateColtoDec()

		' The elapsed figure is in 100-nanosecond ticks.
		Console.WriteLine("SetRateColtoDec took : " & Now.Ticks - iStart & " and finished at " & Date.Now)
	End Sub
	''' <summary>
	''' Returns True only when every code in pCol has at least one TBTChanges row with that
	''' CodeFrom. The first such row, ordered by DD, supplies CodeTo and the descriptive text.
	''' </summary>
	Private Function ProcessCodingUpdates(ByVal pCol As Collection) As Boolean
		Dim drTBT() As DataRow
		Dim drJS() As DataRow, dr As DataRow
		Dim sMessage As String = "TenSoR has identified the following Rates with incorrect or invalid codes. They have been corrected as shown." & vbCrLf
		Dim iTested As Integer, i As Integer
		Dim bReturn As Boolean = True

		' Collection items are indexed from 1.
		For i = 1 To pCol.Count
			drTBT = frmMain.t.dsTenSoR.Tables("TBTChanges").Select("CodeFrom=" & pCol.Item(i), "DD")
			If drTBT.GetLength(0) > 0 Then
				drJS = myTenSorJobs.dsTenSoR.Tables("JobSheet").Select("Code=" & pCol.Item(i))
				iTested = 0
				For Each dr In drJS
					' Every JobSheet row holding the old code gets the new one, and the message
					' line records the count, for example "3 of Code : ...".
					dr("Code") = drTBT(0)("CodeTo")
					iTested += 1
				Next dr
				sMessage &= iTested & " of Code : " & drTBT(0)("CodeFrom") & "(" & drTBT(0)("DescFrom") & ")   changed to  Code : " & drTBT(0)("CodeTo") & vbCrLf
			Else
				' A missing mapping makes the result False. Rows already remapped for other codes
				' in this loop keep their new codes in memory.
				bReturn = False
			End If
		Next
		' The message is shown and myTenSorJobs.Update is called only when every code was mapped.
		If bReturn = True Then
			MessageBox.Show(sMessage, "TenSoR - Job File Update", MessageBoxButtons.OK)
			myTenSorJobs.Update()
		End If
		Return bReturn
	End Function
	Friend Sub SetRateCodeVis()
		Dim dr As DataRow
		Dim iStart As Long = Now.Ticks
		' Every row shows its Code when the SeeHeadingCodes setting is the string True. Otherwise
		' only rate rows keep their code and all other rows get DBNull.
		Dim bShowCode As Boolean = M_AppSett.GetSetting(TenSoRPrefs.SeeHeadingCodes) = "True"

		For Each dr In myTenSorJobs.dsTenSoR.Tables("JobSheet").Rows
			If dr.RowState <> DataRowState.Deleted Then
				If bShowCode = True Then
					dr("mCode") = dr("Code")
				ElseIf dr("Item").ToString.StartsWith("RATE-") = False And dr("Item").ToString.StartsWith("RATERG") = False Then
					dr("mCode") = DBNull.Value
				Else
					dr("mCode") = dr("Code")
				End If
			End If
		Next dr
		Console.WriteLine("SetRateCodeVis took : " & Now.Ticks - iStart & " and finished at " & Date.Now)
	End Sub
	''' <summary>
	''' Writes a combined site/sub-site label into each row's SiteName column, shortened to fit the
	''' grid column's width.
	''' </summary>
	Public Sub SetSiteNameCol()
		Dim iStart As Long = Now.Ticks
		Dim sSiteName As String
		Dim sSubSiteName As String
		Dim sPreviousRow As String = String.Empty
		Dim iColWidth As Integer = dgJobSheet.TableStyles("JobSheet").GridColumnStyles("SiteName").Width
		' When the SubSiteNameShow setting is absent, the default is True, which turns repeated
		' labels into ditto marks.
		Dim bShowSiteNameInSnoCol As Boolean = IIf(M_AppSett.GetSetting(TenSoRPrefs.SubSiteNameShow) Is Nothing, True, M_AppSett.GetSetting(TenSoRPrefs.SubSiteNameShow) = "True")
		Dim sFilter As String
        Dim sOrder As String

        ' With a bound grid, only rows passing the view's current filter are labelled. Ordering by
        ' SSiteID then Code keeps rows of one sub-site next to each other, so repeats are
        ' adjacent.
        If dgJobSheet.DataSource Is Nothing Then
            sFilter = String.Empty
            sOrder = "SSiteID , Code"
        Else
            sFilter = dv.RowFilter
            sOrder = "SSiteID , Code"
        End If

        Dim dr() As DataRow = myTenSorJobs.dsTenSoR.Tables("JobSheet").Select(sFilter, sOrder)
        Dim odr As DataRow
        Dim fmtDash As New Font(dgJobSheet.Font.FontFamily, dgJobSheet.Font.Size, dgJobSheet.Font.Style, dgJobSheet.Font.Unit)

        Dim drawingArea As Graphics = Me.CreateGraphics
		' The slash's width is reserved before the column space is divided between the two names.
		Dim dashWidth As Integer = drawingArea.MeasureString("/", fmtDash).Width

		For Each odr In dr
			If odr.RowState = DataRowState.Deleted Then Continue For
			' The site name is reached through two relations: from the row to its sub-site, then
			' from the sub-site to its site.
			sSiteName = odr.GetParentRow("rSSites").GetParentRow("rSites")("SiteName")
			sSubSiteName = odr.GetParentRow("rSSites")("SSiteName")
			' A new label is built only when the site/sub-site pair differs from the previous row,
			' or for every row when the setting is off. A repeated pair clears sSubSiteName, which
			' later yields a ditto mark.
			If (sPreviousRow <> (sSiteName & "/" & sSubSiteName)) Or Not bShowSiteNameInSnoCol Then
				sSubSiteName = sSubSiteName
				sPreviousRow = sSiteName & "/" & sSubSiteName

				Dim siteString As String = sSiteName
				Dim subSiteString As String = sSubSiteName

				Dim siteLength As Integer = drawingArea.MeasureString(siteString, fmtDash).Width
				Dim SubsiteLength As Integer = drawingArea.MeasureString(subSiteString, fmtDash).Width

				If siteLength + SubsiteLength > iColWidth Then
					' The width left after the slash is split in proportion to the measured
					' widths. For example, widths 120 and 60 in a 100-wide column with a 6-wide
					' slash give shares of 63 and 31.
					Dim siteNameWidth As Integer = ((iColWidth - dashWidth)) * (siteLength / (siteLength + SubsiteLength))
					Dim subsiteNameWidth As Integer = ((iColWidth - dashWidth)) * (SubsiteLength / (siteLength + SubsiteLength))

					' Characters are removed from the end until the text fits its share or only
					' one character is left.
					While drawingArea.MeasureString(siteString, fmtDash).Width > siteNameWidth And siteString.Length > 1
						siteString = siteString.Remove(siteString.Length - 1, 1)
					End While
					' When trimming was needed, one more character is replaced by two dots to mark
					' the cut. An untrimmed name keeps its full text.
					If siteLength > siteNameWidth Then
						sSiteName = siteString.Remove(siteString.Length - 1, 1) & ".."
					End If



					While drawingArea.MeasureString(subSiteString, fmtDash).Width > subsiteNameWidth And subSiteString.Length > 1
						subSiteString = subSiteString.Remove(subSiteString.Length - 1, 1)
					End While
					If SubsiteLength > subsiteNameWidth Then
						sSubSiteName = subSiteString.Remove(subSiteString.Length - 1, 1) & ".."
					End If
				End If
				siteString = Nothing : subSiteString = Nothing


			Else
				sSubSiteName = String.Empty
			End If
			' Repeated rows get a lone double-quote character as a ditto mark; an empty sub-site
			' name also ends up here.
			If sSubSiteName.Equals(String.Empty) Then
				odr("SiteName") = """"c
			Else
				odr("SiteName") = sSiteName & "/" & sSubSiteName
			End If
		Next odr
		drawingArea.Dispose()
		fmtDash.Dispose()
		Console.WriteLine("SetSiteNameCol took : " & Now.Ticks - iStart & " and finished at " & Date.Now)
	End Sub
	''' <summary>
	''' Rebuilds the sites tree under a single job node. It then reselects the node whose text and
	''' tag match the previous selection, or match sFindMe and sFindMeTag when both are given.
	''' </summary>
	Friend Sub LoadUpSitesTree(Optional ByVal sFindMe As String = "", Optional ByVal sFindMeTag As String = "")
		Dim Fount As TreeNode = Nothing
		Dim sCompText As String = String.Empty
		Dim sCompTag As String = String.Empty
		With tvSites
			.BeginUpdate()
			If tvSites.SelectedNode IsNot Nothing Then
				sCompText = tvSites.SelectedNode.Text
				sCompTag = tvSites.SelectedNode.Tag
			End If
			If sFindMe <> String.Empty And sFindMeTag <> String.Empty Then
				sCompText = sFindMe
				sCompTag = sFindMeTag
			End If
			If .Nodes.Count > 0 Then .Nodes.Clear()
			Dim sNodeName As String
			If (myTenSorJobs.dsTenSoR.Tables("JobDetails").Rows.Count >= 1) Then
				Dim sRoadNames As String = myTenSorJobs.dsTenSoR.Tables("JobDetails").Rows(0)("RoadNames")
				Dim sDesc As String = myTenSorJobs.dsTenSoR.Tables("JobDetails").Rows(0)("Description")
				sNodeName = String.Concat(sRoadNames, " - ", sDesc)
			Else
				sNodeName = "Job:Description"
			End If
			If sNodeName = sNOTSETYET Then sNodeName = "Job : Job No. Awaited"
			' The form caption gets the same job label, with the highest ValuationNo appended when
			' any valuation rows exist.
			Text = sNodeName
			If (myTenSorJobs.dsTenSoR.Tables("ValDetail").Rows.Count > 0) Then Text &= String.Concat(" - Valuation #", myTenSorJobs.dsTenSoR.Tables("ValDetail").Compute("Max(ValuationNo)", String.Empty))
			Dim tnmain As New TreeNode(sNodeName)
			.Nodes.Add(tnmain)
			' The bar's maximum counts every Sites row, deleted ones included, because the value
			' is stepped before the deleted check.
			ProgressBar1.Minimum = 0 : ProgressBar1.Maximum = myTenSorJobs.dsTenSoR.Tables("Sites").Rows.Count : ProgressBar1.Value = 0
			Dim odr As DataRow
			Dim ndr As DataRow
			Dim tnSite As TreeNode, tnSubSite As TreeNode
			For Each ndr In myTenSorJobs.dsTenSoR.Tables("Sites").Rows
				ProgressBar1.Value += 1
				If ndr.RowState = DataRowState.Deleted Then Continue For
				tnSite = New TreeNode(CStr(ndr("SiteName")))
				tnSite.ImageIndex = 5 : tnSite.Tag = ndr("SiteID")
				tnmain.Nodes.Add(tnSite)
				If sCompText = tnSite.Text And sCompTag = tnSite.Tag Then Fount = tnSite
				' Every SubSites row is scanned for every site and matched on SiteID. Site nodes
				' use image 5 and sub-site nodes image 6.
				For Each odr In myTenSorJobs.dsTenSoR.Tables("SubSites").Rows
					If odr.RowState = DataRowState.Deleted Then Continue For
					If odr("SiteID") = ndr("SiteID") Then
						tnSubSite = New TreeNode(CStr(odr("SSiteName")))
						tnSubSite.ImageIndex = 6 : tnSubSite.Tag = odr("SSiteID")
						tnSite.Nodes.Add(tnSubSite)
						If sCompText = tnSubSite.Text And sCompTag = tnSubSite.Tag Then Fount = tnSubSite
					End If
				Next
			Next
			' With no match the job root is selected. Expanding and selecting happen after
			' EndUpdate.
			If Fount Is Nothing Then Fount = tnmain
			.EndUpdate()
			Fount.Expand()
			.SelectedNode = Fount
		End With
		ProgressBar1.Value = 0
	End Sub

    ''' <summary>
    ''' Builds nodes from pDT rows whose Notes contain the þ marker followed by the current job
    ''' version, ordered by CodeParent then Coding. It returns the node whose Tag equals pSelTag,
    ''' otherwise TreeView1's first root.
    ''' </summary>
    Friend Function AddNodes(ByVal pEngPlease As Boolean, ByVal pSelTag As Double, ByVal pDT As DataTable) As TreeNode
        Dim i As Integer = -1
        Dim bkGndChgVal As Integer = 23

        Dim dr As DataRow
        Dim FndNode As TreeNode = Nothing

        Try
            For Each dr In pDT.Select("Notes LIKE '*þ" & myTenSorJobs.iCurrJobVersion & "*'", "CodeParent,Coding")
                i += 1
                ' The progress bar is set only on rows 0, 23, 46 and so on.
                If i Mod bkGndChgVal = 0 Then
                    ProgressBar1.Value = i
                End If
                ' With pEngPlease set, the English text is used, falling back to Description when
                ' English is null.
                If pEngPlease Then
                    If IsDBNull(dr("English")) Then
                        an_tvwDesc = dr("Description")
                    Else
                        an_tvwDesc = dr("English")
                    End If
                Else
                    an_tvwDesc = dr("Description")
                End If
                an_TN = New TreeNode(an_tvwDesc)
                With an_TN
                    Dim formCoding As Decimal = CDec(dr("Coding"))
                    Dim formParent As Decimal = CDec(dr("CodeParent"))
                    .Tag = formCoding
                    ' The node Name is the key FindParentNode looks up: Coding 12.5 gives
                    ' tn_0000012.500, and a child with CodeParent 12.5 finds it.
                    .Name = GetFormattedCode(formCoding)
                    an_ParentNode = FindParentNode(GetFormattedCode(formParent))

                    If .Tag = pSelTag Then FndNode = an_TN
                    ' Heads selects the icon and colours. RG rows and unmatched rows also add
                    ' "code : text" entries to acNodes, plus a zero-padded form for codes below
                    ' 1000000; Coding 1234.5 adds both "1234.5 : text" and "0001234.5 : text".
                    Select Case dr("Heads").ToString
                        Case "S"
                            .ImageIndex = 0
                            .ForeColor = clrSeries
                            .BackColor = clrSeriesB
                        Case "H"
                            .ImageIndex = 1
                            .ForeColor = clrH
                            .BackColor = clrHB
                        Case "SH"
                            .ImageIndex = 2
                            .ForeColor = clrSH
                            .BackColor = clrSHB
                        Case "RH"
                            .ImageIndex = 3
                            .ForeColor = clrRH
                            .BackColor = clrRHB
                        Case "RG"
                            .ImageIndex = 3
                            .ForeColor = clrOtherB
                            .BackColor = clrOther

                            acNodes.Add(formCoding & " : " & an_tvwDesc)
                            If formCoding < 1000000 Then
                                acNodes.Add(Math.Round(formCoding, 3).ToString("0000000.###") & " : " & an_tvwDesc)
                            End If
                        Case Else
                            .ImageIndex = 9
                            .ForeColor = clrOther
                            .BackColor = clrOtherB

                            acNodes.Add(formCoding & " : " & an_tvwDesc)
                            If formCoding < 1000000 Then
                                acNodes.Add(Math.Round(formCoding, 3).ToString("0000000.###") & " : " & an_tvwDesc)
                            End If
                    End Select
                End With
                ' A node whose parent key has no single match is not placed in the tree, although
                ' it can still be returned as FndNode.
                If an_ParentNode IsNot Nothing Then an_ParentNode.Nodes.Add(an_TN)

            Next
        Catch ex As Exception
            ' Errors are passed on to the caller; nodes added before the failure stay in the tree.
            If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Break()
            Throw
        End Try
        ' TreeView1 must already hold a root node for this fallback.
        If FndNode Is Nothing Then FndNode = Me.TreeView1.Nodes.Item(0)
        Return FndNode
    End Function
    Private Function GetFormattedCode(ByVal pCoding As Decimal) As String
        Return GetFormattedCode("tn_", pCoding, "0000000.000")
    End Function
    Private Function GetFormattedCode(ByVal sPrefix As String, ByVal pCoding As Decimal, ByVal pFormat As String) As String
        ' Rounding to three places before formatting makes child and parent keys built from the
        ' same value identical.
        Return sPrefix & Math.Round(pCoding, 3).ToString(pFormat)
    End Function
	Private Function FindParentNode(ByVal pTNName As String) As TreeNode
		' Searches all levels of TreeView1 by node Name. A single match is returned, and both no
		' match and several matches give Nothing.
		Dim ptns() As TreeNode = TreeView1.Nodes.Find(pTNName, True)
		Dim i As Integer = ptns.Length
		If i = 1 Then
			Return ptns(0)
		Else
			Return Nothing
		End If
	End Function
End Class
