' Lets the user view and change the program's stored preferences: data folders, display options,
' job-sheet and report colours and fonts, and the running-total contractor. On load, each control
' is filled from the AppSettings store. Any missing colour or font setting is written back with a
' built-in default, so opening the form also seeds the store. Change events enable the Apply
' button. Apply runs an overloaded CheckAndUpdateSetting for each control type, saves the values,
' and then pushes the changes into every open job and valuation child window of the main form. OK,
' Cancel and the Closing handler share three flags that decide whether the window may close.
Option Strict Off
Option Explicit On
Public Class frmOptions
    ''' <summary>
    ''' Single settings store used by every read and write in this form; all keys are TenSoRPrefs
    ''' members or a TenSoRPrefs member joined with a slot number.
    ''' </summary>
    Private M_AppSett As New AppSettings(AppSettings.Config.PrivateFile)
    ''' <summary>
    ''' Set by Apply (true, then cleared by any failed path check) and by OK and Cancel; the Closing
    ''' handler reads it to decide whether closing may proceed.
    ''' </summary>
    Private OKToClose As Boolean = False
    ''' <summary>
    ''' Set only by OK, so the restart prompt inside Apply appears only when OK triggered the apply,
    ''' never when Apply is clicked on its own.
    ''' </summary>
    Private WantedToClose As Boolean = False
    ''' <summary>
    ''' Once OK or Cancel has been pressed, a close must also have OKToClose set; before that,
    ''' closing from the window frame is never blocked.
    ''' </summary>
    Private OKCancelBtnUsed As Boolean = False
    Public Shared Thr As Threading.Thread
    ''' <summary>
    ''' The root of the system folder, for example "C:\".
    ''' </summary>
    Private RootDrive As String = IO.Path.GetPathRoot(System.Environment.GetFolderPath(Environment.SpecialFolder.System) & IO.Path.DirectorySeparatorChar)
    ''' <summary>
    ''' Result of each CheckAndUpdateSetting overload: AllSaved means a value was written, NoChange
    ''' means the stored value already matched, and ErrorOccurred means a path check failed and
    ''' nothing was written.
    ''' </summary>
    Enum FunctionReturns
        AllSaved
        NoChange
        ErrorOccurred
    End Enum

    ''' <summary>
    ''' Saves every setting in a fixed order: Jobs path, then Tenders and Audit paths, then, only
    ''' when path information is not still required, all display options with live updates to open
    ''' child windows. OK and Cancel stay disabled while this runs, so they cannot be pressed in the
    ''' middle of saving.
    ''' </summary>
    Private Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApply.Click

        ' Combined with OKToClose using And, so a single failed path check leaves OKToClose false
        ' for the rest of this click.
        Dim FuncRetTrue As Boolean = True
        Dim FuncRetFalse As Boolean = False
        OKToClose = True
        Me.Cursor = Cursors.WaitCursor
        btnOK.Enabled = False
        btnCancel.Enabled = False

        ' The textbox overload shows its own error message and focuses the box when the check
        ' fails, so this branch only has to restore the cursor and the buttons.
        Select Case CheckAndUpdateSetting(TenSoRPrefs.JobPath, txtJobs)
            Case FunctionReturns.AllSaved, FunctionReturns.NoChange
                ' The Jobs path is written again with a trailing backslash even on NoChange, so
                ' the stored form always ends in a separator.
                M_AppSett.SaveSetting(TenSoRPrefs.JobPath, txtJobs.Text & IIf(txtJobs.Text.EndsWith("\"), "", "\"))
                OKToClose = OKToClose And FuncRetTrue
            Case FunctionReturns.ErrorOccurred
                OKToClose = OKToClose And FuncRetFalse
                Me.Cursor = Cursors.Default
                btnOK.Enabled = True
                btnCancel.Enabled = True
        End Select

        ' Audit folder handling sits inside the AllSaved case, so the Audit path is created and
        ' saved only when the Tenders path actually changed.
        Select Case CheckAndUpdateSetting(TenSoRPrefs.TenderPath, txtTenders)
            Case FunctionReturns.AllSaved
                Dim dirinfo As System.IO.DirectoryInfo
                dirinfo = New System.IO.DirectoryInfo(txtAudit.Text)
                ' A failure to create the folder shows a message, but the Audit and Tenders paths
                ' below are saved anyway.
                If Not dirinfo.Exists Then
                    Try
                        dirinfo.Create()
                    Catch
                        MessageBox.Show("Error creating required folders. Please contact GARRADEX for further assistance.", "TenSoR - Fatal error", MessageBoxButtons.OK)
                    End Try
                End If
                M_AppSett.SaveSetting(TenSoRPrefs.AuditPath, txtAudit.Text & IIf(txtAudit.Text.EndsWith("\"), "", "\"))
                M_AppSett.SaveSetting(TenSoRPrefs.TenderPath, txtTenders.Text & IIf(txtTenders.Text.EndsWith("\"), "", "\"))
                OKToClose = OKToClose And FuncRetTrue
                Me.Refresh()
                ' Restart is offered only on the OK route; Apply is disabled first so the same
                ' changes cannot be applied a second time while the prompt is open.
                If WantedToClose Then
                    btnApply.Enabled = False
                    If MessageBox.Show("TenSoR will now re-start to correctly load, and check these new settings.", "TenSoR", MessageBoxButtons.OKCancel) = DialogResult.OK Then
                        ' The window and panel sizes are seeded only when no site-tree width has
                        ' been stored yet. On a 1920x1080 screen this gives a main window of 712.8
                        ' by 1267.2, a jobs window of 605.88 by 1077.12, a job-sheet height of
                        ' 605.88 - 160 = 445.88, and two tree widths of 1077.12 * 0.33 = 355.4496.
                        If M_AppSett.GetSetting(TenSoRPrefs.ControlSizeSiteTreeWidth) Is Nothing Then
                            M_AppSett.SaveSetting(TenSoRPrefs.FormSizeMainHeight, CStr(Screen.PrimaryScreen.Bounds.Height * 0.66))
                            M_AppSett.SaveSetting(TenSoRPrefs.FormSizeMainWidth, CStr(Screen.PrimaryScreen.Bounds.Width * 0.66))
                            M_AppSett.SaveSetting(TenSoRPrefs.FormSizeJobsHeight, CStr((Screen.PrimaryScreen.Bounds.Height * 0.66) * 0.85))
                            M_AppSett.SaveSetting(TenSoRPrefs.FormSizeJobsWidth, CStr((Screen.PrimaryScreen.Bounds.Width * 0.66) * 0.85))
                            M_AppSett.SaveSetting(TenSoRPrefs.ControlSizeJobSheetHeight, CStr(((Screen.PrimaryScreen.Bounds.Height * 0.66) * 0.85) - 160))
                            M_AppSett.SaveSetting(TenSoRPrefs.ControlSizeSoRTreeWidth, CStr(((Screen.PrimaryScreen.Bounds.Width * 0.66) * 0.85) * 0.33))
                            M_AppSett.SaveSetting(TenSoRPrefs.ControlSizeSiteTreeWidth, CStr(((Screen.PrimaryScreen.Bounds.Width * 0.66) * 0.85) * 0.33))
                        End If
                        ' Starts a new copy of the same executable with the /ReLoading argument,
                        ' then closes the main form, so the new paths are loaded from scratch.
                        Shell("""" & Application.ExecutablePath & """" & " /ReLoading", AppWinStyle.NormalFocus)
                        frmMain.FrmMain.Close()
                    End If
                End If
            Case FunctionReturns.NoChange
                OKToClose = OKToClose And FuncRetTrue
            Case FunctionReturns.ErrorOccurred
                OKToClose = OKToClose And FuncRetFalse
                Me.Cursor = Cursors.Default
                btnOK.Enabled = True
                btnCancel.Enabled = True
        End Select

        ' When the main form still needs path information, the option controls were disabled at
        ' load and hold no loaded values, so only the paths are processed.
        If Not frmMain.bNeedsPathInfo Then
            ' Return values are ignored here: these settings are simply read the next time they
            ' are needed, and no open window has to be refreshed.
            CheckAndUpdateSetting(TenSoRPrefs.MaxFilesToRemember, udMaxFilesToRemember)
            CheckAndUpdateSetting(TenSoRPrefs.RunningTotNumber, udNoOfRunningTots)

            CheckAndUpdateSetting(TenSoRPrefs.ReopenLastFile, cbReopenLastFile)
            CheckAndUpdateSetting(TenSoRPrefs.FlyoverLabel1, cbFlyoverRateCode)
            CheckAndUpdateSetting(TenSoRPrefs.RptBackColoursOff, cbShowBackColoursInReport)

            ' The interval is saved unconditionally, but running timers are updated only when the
            ' auto-save checkbox itself changed.
            M_AppSett.SaveSetting(TenSoRPrefs.AutoSaveInterval, udSaveInterval.Value.ToString)
            If CheckAndUpdateSetting(TenSoRPrefs.AutoSaveOn, cbAutoSave) = FunctionReturns.AllSaved Then
                For Each thisForm As Form In frmMain.FrmMain.MdiChildren
                    If TypeOf thisForm Is frmJobs Then
                        ' The up-down holds minutes and the timer needs milliseconds: 5 minutes
                        ' becomes 5 * 60 * 1000 = 300000.
                        DirectCast(thisForm, frmJobs).tmrAutoSave.Interval = CInt(udSaveInterval.Value * 60 * 1000)
                        DirectCast(thisForm, frmJobs).tmrAutoSave.Enabled = cbAutoSave.Checked
                    End If
                Next
            End If
            ' Each block of this kind walks the main form's MDI children and refreshes only
            ' frmValuations and frmJobs windows; other child types are skipped.
            If CheckAndUpdateSetting(TenSoRPrefs.SubSiteNameShow, cbSubSiteNameShow) = FunctionReturns.AllSaved Then
                For Each thisForm As Form In frmMain.FrmMain.MdiChildren
                    If TypeOf thisForm Is frmValuations Then
                        DirectCast(thisForm, frmValuations).SetSiteNameCol()
                    ElseIf TypeOf thisForm Is frmJobs Then
                        DirectCast(thisForm, frmJobs).SetSiteNameCol()
                    End If
                Next
            End If
            If CheckAndUpdateSetting(TenSoRPrefs.SeeHeadingCodes, cbSeeHeadingCodes) = FunctionReturns.AllSaved Then
                For Each thisForm As Form In frmMain.FrmMain.MdiChildren
                    If TypeOf thisForm Is frmValuations Then
                        DirectCast(thisForm, frmValuations).SetRateCodeVis()
                    ElseIf TypeOf thisForm Is frmJobs Then
                        DirectCast(thisForm, frmJobs).SetRateCodeVis()
                    End If
                Next
            End If
            If CheckAndUpdateSetting(TenSoRPrefs.SortSitesOn, cbSortSites) = FunctionReturns.AllSaved Then
                For Each thisForm As Form In frmMain.FrmMain.MdiChildren
                    If TypeOf thisForm Is frmValuations Then
                        DirectCast(thisForm, frmValuations).tvSites.Sorted = cbSortSites.Checked
                        DirectCast(thisForm, frmValuations).mnusSortSite.Checked = cbSortSites.Checked
                        ' Setting Sorted alone does not rebuild the tree, so the sites tree is
                        ' reloaded; the menu tick is kept in step with the checkbox.
                        DirectCast(thisForm, frmValuations).LoadUpSitesTree("", "")
                    ElseIf TypeOf thisForm Is frmJobs Then
                        DirectCast(thisForm, frmJobs).tvSites.Sorted = cbSortSites.Checked
                        DirectCast(thisForm, frmJobs).mnusSortSite.Checked = cbSortSites.Checked
                        DirectCast(thisForm, frmJobs).LoadUpSitesTree("", "")
                    End If
                Next
            End If

            ' Or, not OrElse, is used, so all four saves run every time. The two tree overloads
            ' always return AllSaved, so the reload below runs on every apply that reaches this
            ' point.
            If CheckAndUpdateSetting(TenSoRPrefs.BackColourJobSheetOnly, cbBackColours4JobsheetOnly) = FunctionReturns.AllSaved Or CheckAndUpdateSetting(TenSoRPrefs.EnglishDescriptions, chkEnglish) = FunctionReturns.AllSaved Or CheckAndUpdateSetting(TreeView1) = FunctionReturns.AllSaved Or CheckAndUpdateSettingOftvReportColours() = FunctionReturns.AllSaved Then
                For Each thisForm As Form In frmMain.FrmMain.MdiChildren
                    If TypeOf thisForm Is frmValuations Then
                        DirectCast(thisForm, frmValuations).LoadUpSoRTree()
                        DirectCast(thisForm, frmValuations).ReLoadJobSheetStyles()
                    ElseIf TypeOf thisForm Is frmJobs Then
                        DirectCast(thisForm, frmJobs).LoadUpSoRTree()
                        DirectCast(thisForm, frmJobs).ReLoadJobSheetStyles()
                    End If
                Next
            End If
            ' A disabled combo means no tenders path is set and the list holds only its first
            ' entry, so the contractor choice is not saved.
            If cboChooseRunTots.Enabled Then CheckAndUpdateSetting(TenSoRPrefs.WhichContrToShow, cboChooseRunTots)
            ' The font save always returns AllSaved, so every open job sheet is given a font
            ' rebuilt from the values just stored; the size goes through Val and the style through
            ' an integer cast.
            If CheckAndUpdateSettingJobsheetFont() = FunctionReturns.AllSaved Then
                For Each thisForm As Form In frmMain.FrmMain.MdiChildren
                    If TypeOf thisForm Is frmValuations Then
                        DirectCast(thisForm, frmValuations).dgJobSheet.Font = New Font(M_AppSett.GetSetting(TenSoRPrefs.JobsheetFontName), Val(M_AppSett.GetSetting(TenSoRPrefs.JobsheetFontSize)), CType(M_AppSett.GetSetting(TenSoRPrefs.JobsheetFontStyle), FontStyle), GraphicsUnit.Point)
                    ElseIf TypeOf thisForm Is frmJobs Then
                        DirectCast(thisForm, frmJobs).dgJobSheet.Font = New Font(M_AppSett.GetSetting(TenSoRPrefs.JobsheetFontName), Val(M_AppSett.GetSetting(TenSoRPrefs.JobsheetFontSize)), CType(M_AppSett.GetSetting(TenSoRPrefs.JobsheetFontStyle), FontStyle), GraphicsUnit.Point)
                    End If
                Next
            End If
            ' Clearing Apply here means the next click of OK closes directly without applying
            ' again.
            btnApply.Enabled = False
        Else
            ' On the path-only route, Apply stays enabled when a path failed, so OK will retry the
            ' apply instead of closing.
            If OKToClose Then btnApply.Enabled = False
        End If
        frmMain.t.Update()

        Me.Cursor = Cursors.Default
        btnOK.Enabled = True
        btnCancel.Enabled = True

    End Sub

    ''' <summary>
    ''' Validates a folder path from a textbox and stores it with a trailing backslash. An empty box
    ''' or a folder that does not exist shows an error naming the box (its name without the first
    ''' three characters), selects the text and returns ErrorOccurred without saving.
    ''' </summary>
    Private Function CheckAndUpdateSetting(ByVal pSettingName As String, ByVal pSettingTB As TextBox) As FunctionReturns

        Dim vSetting As String = M_AppSett.GetSetting(pSettingName)
        Dim vEntry As String = pSettingTB.Text
        ' Example: "D:\Jobs" becomes "D:\Jobs\" before the existence check and before it is saved.
        If vEntry.Length = 0 Then
            MessageBox.Show("The " & pSettingTB.Name.Substring(3) & " box is Empty. Please enter a valid path.", "TenSoR Path Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            pSettingTB.Focus()
            pSettingTB.SelectAll()
            Return FunctionReturns.ErrorOccurred
        ElseIf Not vEntry.EndsWith("\") Then
            vEntry = vEntry & "\"
        End If

        Dim InfoCheckFolder = New System.IO.DirectoryInfo(vEntry)
        If Not InfoCheckFolder.Exists Then
            MessageBox.Show("The path shown in the " & pSettingTB.Name.Substring(3) & " box cannot be found. Please re-enter.", "TenSoR Path Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            pSettingTB.Focus()
            pSettingTB.SelectAll()
            Return FunctionReturns.ErrorOccurred
        ElseIf vSetting IsNot Nothing Then
            ' The stored value is compared with the raw box text, not with the version that has
            ' the backslash added; a match returns NoChange without writing.
            If vSetting.Equals(pSettingTB.Text) Then
                Return FunctionReturns.NoChange
            End If
        End If
        'If we've got this far without exiting - then save the setting
        M_AppSett.SaveSetting(pSettingName, vEntry)
        Return FunctionReturns.AllSaved

    End Function

    ''' <summary>
    ''' Stores the face name, point size and style of the sample label's font; it always reports
    ''' AllSaved because it does no comparison.
    ''' </summary>
    Private Function CheckAndUpdateSettingJobsheetFont() As FunctionReturns

        M_AppSett.SaveSetting(TenSoRPrefs.JobsheetFontName, lblJobsheetFont.Font.FontFamily.Name)
        M_AppSett.SaveSetting(TenSoRPrefs.JobsheetFontSize, CStr(lblJobsheetFont.Font.Size))
        M_AppSett.SaveSetting(TenSoRPrefs.JobsheetFontStyle, CStr(lblJobsheetFont.Font.Style))
        Return FunctionReturns.AllSaved

    End Function

    ''' <summary>
    ''' Boolean.ToString gives "True" or "False", which is compared with the stored string. A
    ''' missing setting never matches, so the first apply always writes it and returns AllSaved.
    ''' </summary>
    Private Function CheckAndUpdateSetting(ByVal pSettingName As String, ByVal pSettingCB As CheckBox) As FunctionReturns

        Dim vEntry As Boolean = pSettingCB.Checked
        If vEntry.ToString.Equals(M_AppSett.GetSetting(pSettingName)) Then
            Return FunctionReturns.NoChange
        Else
            'Save the Setting
            M_AppSett.SaveSetting(pSettingName, vEntry.ToString)
            Return FunctionReturns.AllSaved
        End If

    End Function

    ''' <summary>
    ''' Saves the ContID of the selected myComboObject and always returns AllSaved. The caller uses
    ''' it only when the combo is enabled, which is when the list was filled and given a selection.
    ''' </summary>
    Private Function CheckAndUpdateSetting(ByVal pSettingName As String, ByVal pSettingCBO As ComboBox) As FunctionReturns

        Dim vSelectedItem As myComboObject = CType(pSettingCBO.SelectedItem, myComboObject)
        Console.WriteLine("Saving ContID=" & vSelectedItem.ContID)
        M_AppSett.SaveSetting(pSettingName, vSelectedItem.ContID)
        Return FunctionReturns.AllSaved

    End Function

    ''' <summary>
    ''' Walks the job-sheet colour tree in the same shape that the load code colours it: root, then
    ''' first child down four levels (Series, Heading, SHeading, RHeading, Rate), then three next
    ''' siblings of Rate (JSR, UnderV, OverV). Each colour is stored as its ARGB integer text and
    ''' can be read back with Color.FromArgb.
    ''' </summary>
    Private Function CheckAndUpdateSetting(ByVal pSettingTV As TreeView) As FunctionReturns

        Dim vNode As TreeNode = pSettingTV.Nodes(0).FirstNode

        Dim vColor As Color = vNode.ForeColor
        M_AppSett.SaveSetting(TenSoRPrefs.ColourSeries, vColor.ToArgb.ToString)
        vColor = vNode.BackColor
        M_AppSett.SaveSetting(TenSoRPrefs.ColourSeriesB, vColor.ToArgb.ToString)

        vNode = vNode.FirstNode
        vColor = vNode.ForeColor
        M_AppSett.SaveSetting(TenSoRPrefs.ColourHeading, vColor.ToArgb.ToString)
        vColor = vNode.BackColor
        M_AppSett.SaveSetting(TenSoRPrefs.ColourHeadingB, vColor.ToArgb.ToString)

        vNode = vNode.FirstNode
        vColor = vNode.ForeColor
        M_AppSett.SaveSetting(TenSoRPrefs.ColourSHeading, vColor.ToArgb.ToString)
        vColor = vNode.BackColor
        M_AppSett.SaveSetting(TenSoRPrefs.ColourSHeadingB, vColor.ToArgb.ToString)

        vNode = vNode.FirstNode
        vColor = vNode.ForeColor
        M_AppSett.SaveSetting(TenSoRPrefs.ColourRHeading, vColor.ToArgb.ToString)
        vColor = vNode.BackColor
        M_AppSett.SaveSetting(TenSoRPrefs.ColourRHeadingB, vColor.ToArgb.ToString)

        vNode = vNode.FirstNode
        vColor = vNode.ForeColor
        M_AppSett.SaveSetting(TenSoRPrefs.ColourRate, vColor.ToArgb.ToString)
        vColor = vNode.BackColor
        M_AppSett.SaveSetting(TenSoRPrefs.ColourRateB, vColor.ToArgb.ToString)


        vNode = vNode.NextNode
        vColor = vNode.ForeColor
        ' Unlike the other keys, this one passes the integer itself; with Option Strict Off it is
        ' converted implicitly for SaveSetting.
        M_AppSett.SaveSetting(TenSoRPrefs.ColourJSR, CInt(vColor.ToArgb))
        vColor = vNode.BackColor
        M_AppSett.SaveSetting(TenSoRPrefs.ColourJSRB, vColor.ToArgb.ToString)

        vNode = vNode.NextNode
        vColor = vNode.ForeColor
        M_AppSett.SaveSetting(TenSoRPrefs.ColourUnderV, vColor.ToArgb.ToString)
        vColor = vNode.BackColor
        M_AppSett.SaveSetting(TenSoRPrefs.ColourUnderVB, vColor.ToArgb.ToString)

        vNode = vNode.NextNode
        vColor = vNode.ForeColor
        M_AppSett.SaveSetting(TenSoRPrefs.ColourOverV, vColor.ToArgb.ToString)
        vColor = vNode.BackColor
        M_AppSett.SaveSetting(TenSoRPrefs.ColourOverVB, vColor.ToArgb.ToString)

        Return FunctionReturns.AllSaved

    End Function

    ''' <summary>
    ''' Mirrors the report-tree layout built at load: a first-child chain under the root (Series to
    ''' JSR), then the root's children at indexes 1, 2 and 3. For each node it stores the foreground
    ''' and background ARGB, plus the font name, size and numeric style. Every node must already
    ''' have a NodeFont, which the load code assigns to each one.
    ''' </summary>
    Private Function CheckAndUpdateSettingOftvReportColours() As FunctionReturns

        Dim vNode As TreeNode = tvReportColours.Nodes(0) 'should be Reports node
        vNode = vNode.FirstNode
        Dim vColor As Color = vNode.ForeColor
        M_AppSett.SaveSetting(TenSoRPrefs.RptSeriesColour, vColor.ToArgb.ToString)
        vColor = vNode.BackColor
        M_AppSett.SaveSetting(TenSoRPrefs.RptSeriesColourB, vColor.ToArgb.ToString)
        M_AppSett.SaveSetting(TenSoRPrefs.RptSeriesFontName, vNode.NodeFont.Name)
        M_AppSett.SaveSetting(TenSoRPrefs.RptSeriesFontSize, CStr(vNode.NodeFont.Size))
        M_AppSett.SaveSetting(TenSoRPrefs.RptSeriesFontStyle, CStr(vNode.NodeFont.Style))

        vNode = vNode.FirstNode
        vColor = vNode.ForeColor
        M_AppSett.SaveSetting(TenSoRPrefs.RptheadingColour, vColor.ToArgb.ToString)
        vColor = vNode.BackColor
        M_AppSett.SaveSetting(TenSoRPrefs.RptHeadingColourB, vColor.ToArgb.ToString)
        M_AppSett.SaveSetting(TenSoRPrefs.RptHeadingFontName, vNode.NodeFont.Name)
        M_AppSett.SaveSetting(TenSoRPrefs.RptHeadingFontSize, CStr(vNode.NodeFont.Size))
        M_AppSett.SaveSetting(TenSoRPrefs.RptHeadingFontStyle, CStr(vNode.NodeFont.Style))

        vNode = vNode.FirstNode
        vColor = vNode.ForeColor
        M_AppSett.SaveSetting(TenSoRPrefs.RptSHeadingColour, vColor.ToArgb.ToString)
        vColor = vNode.BackColor
        M_AppSett.SaveSetting(TenSoRPrefs.RptSHeadingColourB, vColor.ToArgb.ToString)
        M_AppSett.SaveSetting(TenSoRPrefs.RptSHeadingFontName, vNode.NodeFont.Name)
        M_AppSett.SaveSetting(TenSoRPrefs.RptSHeadingFontSize, CStr(vNode.NodeFont.Size))
        M_AppSett.SaveSetting(TenSoRPrefs.RptSHeadingFontStyle, CStr(vNode.NodeFont.Style))

        vNode = vNode.FirstNode
        vColor = vNode.ForeColor
        M_AppSett.SaveSetting(TenSoRPrefs.RptRHeadingColour, vColor.ToArgb.ToString)
        vColor = vNode.BackColor
        M_AppSett.SaveSetting(TenSoRPrefs.RptRHeadingColourB, vColor.ToArgb.ToString)
        M_AppSett.SaveSetting(TenSoRPrefs.RptRHeadingFontName, vNode.NodeFont.Name)
        M_AppSett.SaveSetting(TenSoRPrefs.RptRHeadingFontSize, CStr(vNode.NodeFont.Size))
        M_AppSett.SaveSetting(TenSoRPrefs.RptRHeadingFontStyle, CStr(vNode.NodeFont.Style))

        vNode = vNode.FirstNode
        vColor = vNode.ForeColor
        M_AppSett.SaveSetting(TenSoRPrefs.RptRateColour, vColor.ToArgb.ToString)
        vColor = vNode.BackColor
        M_AppSett.SaveSetting(TenSoRPrefs.RptRateColourB, vColor.ToArgb.ToString)
        M_AppSett.SaveSetting(TenSoRPrefs.RptRateFontName, vNode.NodeFont.Name)
        M_AppSett.SaveSetting(TenSoRPrefs.RptRateFontSize, CStr(vNode.NodeFont.Size))
        M_AppSett.SaveSetting(TenSoRPrefs.RptRateFontStyle, CStr(vNode.NodeFont.Style))

        vNode = vNode.FirstNode 'should be JSR node
        vColor = vNode.ForeColor
        M_AppSett.SaveSetting(TenSoRPrefs.RptJSRColour, vColor.ToArgb.ToString)
        vColor = vNode.BackColor
        M_AppSett.SaveSetting(TenSoRPrefs.RptJSRColourB, vColor.ToArgb.ToString)
        M_AppSett.SaveSetting(TenSoRPrefs.RptJSRFontName, vNode.NodeFont.Name)
        M_AppSett.SaveSetting(TenSoRPrefs.RptJSRFontSize, CStr(vNode.NodeFont.Size))
        M_AppSett.SaveSetting(TenSoRPrefs.RptJSRFontStyle, CStr(vNode.NodeFont.Style))

        ' These three nodes are reached by index under the root, because they are siblings of the
        ' Series node, not part of its first-child chain.
        vNode = tvReportColours.Nodes(0).Nodes(1) 'should be Report Headings node
        vColor = vNode.ForeColor
        M_AppSett.SaveSetting(TenSoRPrefs.RptHeaderColour, vColor.ToArgb.ToString)
        vColor = vNode.BackColor
        M_AppSett.SaveSetting(TenSoRPrefs.RptHeaderColourB, vColor.ToArgb.ToString)
        M_AppSett.SaveSetting(TenSoRPrefs.RptHeaderFontName, vNode.NodeFont.Name)
        M_AppSett.SaveSetting(TenSoRPrefs.RptHeaderFontSize, CStr(vNode.NodeFont.Size))
        M_AppSett.SaveSetting(TenSoRPrefs.RptHeaderFontStyle, CStr(vNode.NodeFont.Style))

        vNode = tvReportColours.Nodes(0).Nodes(2) 'should be Report Footer node
        vColor = vNode.ForeColor
        M_AppSett.SaveSetting(TenSoRPrefs.RptFooterColour, vColor.ToArgb.ToString)
        vColor = vNode.BackColor
        M_AppSett.SaveSetting(TenSoRPrefs.RptFooterColourB, vColor.ToArgb.ToString)
        M_AppSett.SaveSetting(TenSoRPrefs.RptFooterFontName, vNode.NodeFont.Name)
        M_AppSett.SaveSetting(TenSoRPrefs.RptFooterFontSize, CStr(vNode.NodeFont.Size))
        M_AppSett.SaveSetting(TenSoRPrefs.RptFooterFontStyle, CStr(vNode.NodeFont.Style))

        vNode = tvReportColours.Nodes(0).Nodes(3) 'should be Watermark node
        vColor = vNode.ForeColor
        M_AppSett.SaveSetting(TenSoRPrefs.RptWatermarkColour, vColor.ToArgb.ToString)
        vColor = vNode.BackColor
        M_AppSett.SaveSetting(TenSoRPrefs.RptWatermarkColourB, vColor.ToArgb.ToString)
        M_AppSett.SaveSetting(TenSoRPrefs.RptWatermarkFontName, vNode.NodeFont.Name)
        M_AppSett.SaveSetting(TenSoRPrefs.RptWatermarkFontSize, CStr(vNode.NodeFont.Size))
        M_AppSett.SaveSetting(TenSoRPrefs.RptWatermarkFontStyle, CStr(vNode.NodeFont.Style))

        Return FunctionReturns.AllSaved

    End Function

    ''' <summary>
    ''' Compares the whole-number value of the up-down with the stored number; only a difference is
    ''' saved and reported as AllSaved.
    ''' </summary>
    Private Function CheckAndUpdateSetting(ByVal pSettingName As String, ByVal pSettingUD As NumericUpDown) As FunctionReturns

        Dim vEntry As Integer = CInt(pSettingUD.Value)
        If vEntry <> CDbl(M_AppSett.GetSetting(pSettingName)) Then
            'Save the Setting
            M_AppSett.SaveSetting(pSettingName, vEntry.ToString)
            ' For the recent-files count, slots 1 to the new count are created empty where
            ' missing. Raising the count from 10 to 12 adds FileName11, JobDescr11, JobDetail11
            ' and the same three keys for 12, and leaves existing slots untouched.
            If pSettingName = TenSoRPrefs.MaxFilesToRemember Then
                Dim vFileNo As Integer
                For vFileNo = 1 To vEntry
                    If M_AppSett.GetSetting(TenSoRPrefs.FileName & vFileNo.ToString) Is Nothing Then
                        M_AppSett.SaveSetting(TenSoRPrefs.FileName & vFileNo.ToString, String.Empty)
                    End If
                    If M_AppSett.GetSetting(TenSoRPrefs.JobDescr & vFileNo.ToString) Is Nothing Then
                        M_AppSett.SaveSetting(TenSoRPrefs.JobDescr & vFileNo.ToString, String.Empty)
                    End If
                    If M_AppSett.GetSetting(TenSoRPrefs.JobDetail & vFileNo.ToString) Is Nothing Then
                        M_AppSett.SaveSetting(TenSoRPrefs.JobDetail & vFileNo.ToString, String.Empty)
                    End If
                Next
            End If
            Return FunctionReturns.AllSaved
        End If
        Return FunctionReturns.NoChange

    End Function

    ''' <summary>
    ''' With Apply enabled, PerformClick runs the whole apply synchronously before OKToClose is
    ''' checked, so a failed path check keeps the window open. With Apply disabled there is nothing
    ''' pending, and the window closes at once.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        OKCancelBtnUsed = True
        WantedToClose = True
        If btnApply.Enabled Then
            btnApply.PerformClick()
        Else
            OKToClose = True
        End If

        If OKToClose Then Me.Close()

    End Sub

    ''' <summary>
    ''' Sets both flags so the Closing handler lets the window close; changes not yet applied are
    ''' left unsaved.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        OKCancelBtnUsed = True
        OKToClose = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Fills the controls from the store while supplying defaults for missing values, and finally
    ''' disables Apply, because filling the controls fires the change handlers that enable it.
    ''' </summary>
    Private Sub frmOptions_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Load Form with required Settings
        If OnMono Then btnJobsheetFont.Height = 23 : btnRptMargins.Height = 23 ' Mono leaves out a button's text when it doesn't fit, as at 20 pixels
        ' The path boxes are always filled, even when path information is still needed, since they
        ' are the only fields usable in that state.
        txtTenders.Text = M_AppSett.GetSetting(TenSoRPrefs.TenderPath)
        txtJobs.Text = M_AppSett.GetSetting(TenSoRPrefs.JobPath)
        txtAudit.Text = M_AppSett.GetSetting(TenSoRPrefs.AuditPath)
        Dim SettingCheck As String
        If Not frmMain.bNeedsPathInfo Then
            ' For these checkboxes, only the exact text "True" gives a tick, so a missing value
            ' leaves the box unchecked.
            cbReopenLastFile.Checked = M_AppSett.GetSetting(TenSoRPrefs.ReopenLastFile) = "True"

            ' Unlike the plain checkboxes, this three-way test ticks the box for any value other
            ' than "False", so a missing setting starts out checked; the same pattern is used for
            ' the sub-site name and sort-sites options.
            SettingCheck = M_AppSett.GetSetting(TenSoRPrefs.FlyoverLabel1)
            If SettingCheck = "True" Then
                cbFlyoverRateCode.Checked = True
            ElseIf SettingCheck = "False" Then
                cbFlyoverRateCode.Checked = False
            Else
                cbFlyoverRateCode.Checked = True
            End If

            chkEnglish.Checked = CType(M_AppSett.GetSetting(TenSoRPrefs.EnglishDescriptions), String) = "True"

            SettingCheck = M_AppSett.GetSetting(TenSoRPrefs.SubSiteNameShow)
            If SettingCheck = "True" Then
                cbSubSiteNameShow.Checked = True
            ElseIf SettingCheck = "False" Then
                cbSubSiteNameShow.Checked = False
            Else
                cbSubSiteNameShow.Checked = True
            End If

            cbSeeHeadingCodes.Checked = CType(M_AppSett.GetSetting(TenSoRPrefs.SeeHeadingCodes), String) = "True"

            cbAutoSave.Checked = CType(M_AppSett.GetSetting(TenSoRPrefs.AutoSaveOn), String) = "True"

            cbBackColours4JobsheetOnly.Checked = CType(M_AppSett.GetSetting(TenSoRPrefs.BackColourJobSheetOnly), String) = "True"

            SettingCheck = M_AppSett.GetSetting(TenSoRPrefs.SortSitesOn)
            If SettingCheck = "True" Then
                cbSortSites.Checked = True
            ElseIf SettingCheck = "False" Then
                cbSortSites.Checked = False
            Else
                cbSortSites.Checked = True
            End If

            cbShowBackColoursInReport.Checked = CType(M_AppSett.GetSetting(TenSoRPrefs.RptBackColoursOff), String) = "True"

            ' Val of a missing or non-numeric setting is 0; anything below the control's Minimum
            ' is raised to that Minimum instead of being assigned, which the up-down would reject.
            udSaveInterval.Value = CDec(IIf((Val(M_AppSett.GetSetting(TenSoRPrefs.AutoSaveInterval)) < udSaveInterval.Minimum), udSaveInterval.Minimum, Val(M_AppSett.GetSetting(TenSoRPrefs.AutoSaveInterval))))

            Dim MaxMRU As String = CType(M_AppSett.GetSetting(TenSoRPrefs.MaxFilesToRemember), String)

            ' A missing or blank recent-files count is stored as 10 at once, so it exists before
            ' the first apply compares against it.
            If MaxMRU Is Nothing OrElse MaxMRU.Trim.Length = 0 Then
                M_AppSett.SaveSetting(TenSoRPrefs.MaxFilesToRemember, CStr(10))
                udMaxFilesToRemember.Value = CDec(10)
            Else
                udMaxFilesToRemember.Value = CDec(Val(MaxMRU))
            End If

            Dim NoOfTots As String = CType(M_AppSett.GetSetting(TenSoRPrefs.RunningTotNumber), String)

            ' The running-total count defaults to 3 in the same way.
            If NoOfTots Is Nothing OrElse NoOfTots.Trim.Length = 0 Then
                M_AppSett.SaveSetting(TenSoRPrefs.RunningTotNumber, CStr(3))
                udNoOfRunningTots.Value = CDec(3)
            Else
                udNoOfRunningTots.Value = CDec(Val(NoOfTots))
            End If


            ' Each colour below comes from SetWhichColour: the stored ARGB value if present,
            ' otherwise the literal default shown, which is then written to the store. The
            ' navigation order must match the walk in the TreeView overload of
            ' CheckAndUpdateSetting.
            TreeView1.ExpandAll()
            Dim tn As TreeNode = TreeView1.Nodes(0)
            tn = tn.FirstNode
            With tn
                .ForeColor = SetWhichColour(Color.FromArgb(-16776961), TenSoRPrefs.ColourSeries)
                .BackColor = SetWhichColour(Color.FromArgb(-1), TenSoRPrefs.ColourSeriesB)
            End With

            tn = tn.FirstNode 'should be Heading node
            With tn
                .ForeColor = SetWhichColour(Color.FromArgb(-65536), TenSoRPrefs.ColourHeading)
                .BackColor = SetWhichColour(Color.FromArgb(-256), TenSoRPrefs.ColourHeadingB)
            End With
            tn = tn.FirstNode 'should be SHeading node
            With tn
                .ForeColor = SetWhichColour(Color.FromArgb(-16777216), TenSoRPrefs.ColourSHeading)
                .BackColor = SetWhichColour(Color.FromArgb(-8355585), TenSoRPrefs.ColourSHeadingB)
            End With
            tn = tn.FirstNode 'should be RHeading node
            With tn
                .ForeColor = SetWhichColour(Color.FromArgb(-23296), TenSoRPrefs.ColourRHeading)
                .BackColor = SetWhichColour(Color.FromArgb(-16776961), TenSoRPrefs.ColourRHeadingB)
            End With
            tn = tn.FirstNode 'should be Rate node
            With tn
                .ForeColor = SetWhichColour(Color.FromArgb(-16777216), TenSoRPrefs.ColourRate)
                .BackColor = SetWhichColour(Color.FromArgb(-1), TenSoRPrefs.ColourRateB)
            End With
            tn = tn.NextNode 'should be JSR node
            With tn
                .ForeColor = SetWhichColour(Color.FromArgb(-16777216), TenSoRPrefs.ColourJSR)
                .BackColor = SetWhichColour(Color.FromArgb(-256), TenSoRPrefs.ColourJSRB)
            End With
            tn = tn.NextNode 'should be UndVal node
            With tn
                .ForeColor = SetWhichColour(Color.FromArgb(-16777216), TenSoRPrefs.ColourUnderV)
                .BackColor = SetWhichColour(Color.FromArgb(-16744448), TenSoRPrefs.ColourUnderVB)
            End With
            tn = tn.NextNode 'should be OverVal node
            With tn
                .ForeColor = SetWhichColour(Color.FromArgb(-16777216), TenSoRPrefs.ColourOverV)
                .BackColor = SetWhichColour(Color.FromArgb(-65536), TenSoRPrefs.ColourOverVB)
            End With

            ' Each report node also gets a font built from stored or default name, size and style;
            ' CheckNodeSize then grows the tree's own font when this node font is larger.
            tvReportColours.ExpandAll()
            tn = tvReportColours.Nodes(0) 'Reports Node
            tn = tn.FirstNode
            With tn
                .ForeColor = SetWhichColour(Color.FromArgb(-16776961), TenSoRPrefs.RptSeriesColour)
                .BackColor = SetWhichColour(Color.FromArgb(-1), TenSoRPrefs.RptSeriesColourB)
                Dim vFontName As String = SetFontName("Arial", TenSoRPrefs.RptSeriesFontName)
                Dim vFontSize As Integer = SetFontSize(12, TenSoRPrefs.RptSeriesFontSize)
                Dim vFontStyle As FontStyle = SetFontstyle(FontStyle.Bold, TenSoRPrefs.RptSeriesFontStyle)
                .NodeFont = New Font(vFontName, vFontSize, vFontStyle, GraphicsUnit.Point)
                CheckNodeSize(tn, .NodeFont)
            End With
            tn = tn.FirstNode
            With tn
                .ForeColor = SetWhichColour(Color.FromArgb(-65536), TenSoRPrefs.RptHeadingColour)
                .BackColor = SetWhichColour(Color.FromArgb(-256), TenSoRPrefs.RptHeadingColourB)
                Dim vFontName As String = SetFontName("Arial", TenSoRPrefs.RptHeadingFontName)
                Dim vFontSize As Integer = SetFontSize(12, TenSoRPrefs.RptHeadingFontSize)
                Dim vFontStyle As FontStyle = SetFontstyle(FontStyle.Regular, TenSoRPrefs.RptHeadingFontStyle)
                .NodeFont = New Font(vFontName, vFontSize, vFontStyle, GraphicsUnit.Point)
                CheckNodeSize(tn, .NodeFont)
            End With
            tn = tn.FirstNode
            With tn
                .ForeColor = SetWhichColour(Color.FromArgb(-16777216), TenSoRPrefs.RptSHeadingColour)
                .BackColor = SetWhichColour(Color.FromArgb(-8355585), TenSoRPrefs.RptSHeadingColourB)
                Dim vFontName As String = SetFontName("Arial", TenSoRPrefs.RptSHeadingFontName)
                Dim vFontSize As Integer = SetFontSize(11, TenSoRPrefs.RptSHeadingFontSize)
                Dim vFontStyle As FontStyle = SetFontstyle(FontStyle.Regular, TenSoRPrefs.RptSHeadingFontStyle)
                .NodeFont = New Font(vFontName, vFontSize, vFontStyle, GraphicsUnit.Point)
                CheckNodeSize(tn, .NodeFont)
            End With
            tn = tn.FirstNode
            With tn
                .ForeColor = SetWhichColour(Color.FromArgb(-23296), TenSoRPrefs.RptRHeadingColour)
                .BackColor = SetWhichColour(Color.FromArgb(-16776961), TenSoRPrefs.RptRHeadingColourB)
                Dim vFontName As String = SetFontName("Arial", TenSoRPrefs.RptRHeadingFontName)
                Dim vFontSize As Integer = SetFontSize(12, TenSoRPrefs.RptRHeadingFontSize)
                Dim vFontStyle As FontStyle = SetFontstyle(FontStyle.Regular, TenSoRPrefs.RptRHeadingFontStyle)
                .NodeFont = New Font(vFontName, vFontSize, vFontStyle, GraphicsUnit.Point)
                CheckNodeSize(tn, .NodeFont)
            End With
            tn = tn.FirstNode
            With tn
                .ForeColor = SetWhichColour(Color.FromArgb(-16777216), TenSoRPrefs.RptRateColour)
                .BackColor = SetWhichColour(Color.FromArgb(-1), TenSoRPrefs.RptRateColourB)
                Dim vFontName As String = SetFontName("Arial", TenSoRPrefs.RptRateFontName)
                Dim vFontSize As Integer = SetFontSize(10, TenSoRPrefs.RptRateFontSize)
                Dim vFontStyle As FontStyle = SetFontstyle(FontStyle.Regular, TenSoRPrefs.RptRateFontStyle)
                .NodeFont = New Font(vFontName, vFontSize, vFontStyle, GraphicsUnit.Point)
                CheckNodeSize(tn, .NodeFont)
            End With
            tn = tn.FirstNode
            With tn
                .ForeColor = SetWhichColour(Color.FromArgb(-16777216), TenSoRPrefs.RptJSRColour)
                .BackColor = SetWhichColour(Color.FromArgb(-2396013), TenSoRPrefs.RptJSRColourB)
                Dim vFontName As String = SetFontName("Arial", TenSoRPrefs.RptJSRFontName)
                Dim vFontSize As Integer = SetFontSize(10, TenSoRPrefs.RptJSRFontSize)
                Dim vFontStyle As FontStyle = SetFontstyle(FontStyle.Regular, TenSoRPrefs.RptJSRFontStyle)
                .NodeFont = New Font(vFontName, vFontSize, vFontStyle, GraphicsUnit.Point)
                CheckNodeSize(tn, .NodeFont)
            End With

            'Then Level 2
            tn = tvReportColours.Nodes(0).Nodes(1)
            With tn
                .ForeColor = SetWhichColour(Color.FromArgb(-16777216), TenSoRPrefs.RptHeaderColour)
                .BackColor = SetWhichColour(Color.FromArgb(-1), TenSoRPrefs.RptHeaderColourB)
                Dim vFontName As String = SetFontName("Arial", TenSoRPrefs.RptHeaderFontName)
                Dim vFontSize As Integer = SetFontSize(18, TenSoRPrefs.RptHeaderFontSize)
                Dim vFontStyle As FontStyle = SetFontstyle(FontStyle.Bold, TenSoRPrefs.RptHeaderFontStyle)
                .NodeFont = New Font(vFontName, vFontSize, vFontStyle, GraphicsUnit.Point)
                CheckNodeSize(tn, .NodeFont)
            End With

            tn = tvReportColours.Nodes(0).Nodes(2)
            With tn
                .ForeColor = SetWhichColour(Color.FromArgb(-16777216), TenSoRPrefs.RptFooterColour)
                .BackColor = SetWhichColour(Color.FromArgb(-1), TenSoRPrefs.RptFooterColourB)
                Dim vFontName As String = SetFontName("Tahoma", TenSoRPrefs.RptFooterFontName)
                Dim vFontSize As Integer = SetFontSize(10, TenSoRPrefs.RptFooterFontSize)
                Dim vFontStyle As FontStyle = SetFontstyle(FontStyle.Bold, TenSoRPrefs.RptFooterFontStyle)
                .NodeFont = New Font(vFontName, vFontSize, vFontStyle, GraphicsUnit.Point)
                CheckNodeSize(tn, .NodeFont)
            End With

            tn = tvReportColours.Nodes(0).Nodes(3)
            With tn
                .ForeColor = SetWhichColour(Color.FromArgb(-16777216), TenSoRPrefs.RptWatermarkColour)
                .BackColor = SetWhichColour(Color.FromArgb(-1), TenSoRPrefs.RptWatermarkColourB)
                Dim vFontName As String = SetFontName("Arial", TenSoRPrefs.RptWatermarkFontName)
                Dim vFontSize As Integer = SetFontSize(20, TenSoRPrefs.RptWatermarkFontSize)
                Dim vFontStyle As FontStyle = SetFontstyle(FontStyle.Bold, TenSoRPrefs.RptWatermarkFontStyle)
                .NodeFont = New Font(vFontName, vFontSize, vFontStyle, GraphicsUnit.Point)
                CheckNodeSize(tn, .NodeFont)
            End With

            ' The job-sheet font follows the same stored-or-default rule, and the label shows it
            ' as name, size and style, for example "Arial,11pt,Regular".
            Dim FaceName As String = SetFontName("Arial", TenSoRPrefs.JobsheetFontName)
            Dim Size As Integer = SetFontSize(11, TenSoRPrefs.JobsheetFontSize)
            Dim Style As FontStyle = SetFontstyle(FontStyle.Regular, TenSoRPrefs.JobsheetFontStyle)
            lblJobsheetFont.Font = New Font(FaceName, Size, Style, GraphicsUnit.Point)
            lblJobsheetFont.Text = FaceName & "," & CStr(Size) & "pt," & Style.ToString

            ' Versions must be loaded before contractors, because LoadUpContr reads the selected
            ' version from cboFiltContr.
            LoadUpVersions()
            LoadUpContr(cboFiltContr.SelectedIndex)
        Else
            'disable all controls - need to specifiy that paths and data connection must be updated before use of application is possible.
            cbReopenLastFile.Enabled = False
            cbFlyoverRateCode.Enabled = False
            chkEnglish.Enabled = False
            cbSubSiteNameShow.Enabled = False
            cbSeeHeadingCodes.Enabled = False
            cbAutoSave.Enabled = False
            cbBackColours4JobsheetOnly.Enabled = False
            cbShowBackColoursInReport.Enabled = False
            udSaveInterval.Enabled = False
            udMaxFilesToRemember.Enabled = False
            udNoOfRunningTots.Enabled = False
            TreeView1.Enabled = False
            tvReportColours.Enabled = False
            cboChooseRunTots.Enabled = False
            btnChangeBackColour.Enabled = False
            btnChangeColour.Enabled = False
            btnClearRememberedJobs.Enabled = False
            btnRptBackColour.Enabled = False
            btnRptFont.Enabled = False
            btnRptForeColour.Enabled = False
            btnJobsheetFont.Enabled = False
        End If
        btnApply.Enabled = False

    End Sub

    ''' <summary>
    ''' Fills the version filter with an "All Versions" entry carrying -999, followed by one entry
    ''' per row of the VersDates table in ascending Vers order. When that table is absent, only the
    ''' first entry is present.
    ''' </summary>
    Private Sub LoadUpVersions()

        Dim cboQuery As myComboObjectVersions
        With cboFiltContr
            .Items.Clear()
            cboQuery = New myComboObjectVersions(-999, "All Versions")
            .Items.Add(cboQuery)

            If frmMain.t.dsTenSoR.Tables.Contains("VersDates") Then
                Dim DR As DataRow
                For Each DR In frmMain.t.dsTenSoR.Tables("VersDates").Select(String.Empty, "Vers ASC")
                    cboQuery = New myComboObjectVersions(CType(DR("Vers"), Integer), CType(DR("Descr"), String))
                    .Items.Add(cboQuery)
                Next
            End If
        End With

    End Sub

    ''' <summary>
    ''' Fills the running-total contractor list and selects the stored choice. The first entry is
    ''' either the "best contractors" item with ContID -999 or, when the licence gives a contractor
    ''' restriction other than -999, a single item for that contractor; a restricted list gets no
    ''' further entries.
    ''' </summary>
    Private Sub LoadUpContr(ByVal pIdxOfcboFiltVersions As Integer)

        'Load up Contractors for running total. BUT filter depending on version selected
        Dim vProdCode As String = M_AppSett.GetSetting(TenSoRPrefs.License)
        Dim vContIDRestriction As Integer = (New ProdCode With {.PCode = vProdCode}).ContIDRestriction

        Dim cboQuery As myComboObject = New myComboObject(-999, "Best Contractors (as number to left>>)")
        ' A stored value of 0, which Val also gives for a missing setting, means the first entry;
        ' for example, nothing stored gives -999 and selects the "Best Contractors" text.
        Dim vSelContID As Integer = CInt(IIf(Val(M_AppSett.GetSetting(TenSoRPrefs.WhichContrToShow)) = 0, -999, Val(M_AppSett.GetSetting(TenSoRPrefs.WhichContrToShow))))
        Dim vBestContDisplayStr As String = CStr(IIf(vSelContID = -999, cboQuery.ToString(), ""))
        If vContIDRestriction <> -999 Then
            cboQuery = New myComboObject(vContIDRestriction, "Only Your figures available")
            vSelContID = CInt(IIf(Val(M_AppSett.GetSetting(TenSoRPrefs.WhichContrToShow)) = 0, vContIDRestriction, Val(M_AppSett.GetSetting(TenSoRPrefs.WhichContrToShow))))
            vBestContDisplayStr = CStr(IIf(vSelContID = vContIDRestriction, cboQuery.ToString(), ""))
        End If
        With cboChooseRunTots
            .Items.Clear()
            .Items.Add(cboQuery)
            'If Versions narrowed selection further, show total by lowest contractor No
            'Need data connection strings to be set before checking if a Tenders file exists...
            If frmMain.t.TenderPath Is Nothing Then
                .Enabled = False
                Exit Sub
            ElseIf frmMain.t.TenderPath = String.Empty Then
                .Enabled = False
                Exit Sub
            End If
            If vContIDRestriction = -999 Then
                Dim strWhere As String
                ' With version 3 selected, the filter becomes "Version=3 AND ContID=7" for
                ' contractor 7; with "All Versions" or no selection it is just "ContID=7".
                If cboFiltContr.SelectedIndex > -1 Then
                    If DirectCast(cboFiltContr.SelectedItem, myComboObjectVersions).VersNo = -999 Then
                        strWhere = String.Empty
                    Else
                        strWhere = "Version=" & DirectCast(cboFiltContr.SelectedItem, myComboObjectVersions).VersNo & " AND "
                    End If
                Else
                    strWhere = String.Empty
                End If
                For Each DR As DataRow In frmMain.t.dsTenSoR.Tables("Contractors").Rows
                    ' A contractor is listed only when it has at least one Rates row matching the
                    ' filter.
                    If frmMain.t.dsTenSoR.Tables("Rates").Select(strWhere & "ContID=" & DR("ContID")).Length > 0 Then
                        cboQuery = New myComboObject(CType(DR("ContID"), Integer), CType(DR("ContName"), String))
                        If cboQuery.ContID = vSelContID Then vBestContDisplayStr = cboQuery.ToString()
                        .Items.Add(cboQuery)
                    End If
                Next
            End If
            ' FindString matches by the start of an item's display text, so the selection is found
            ' from the text remembered above rather than by ContID.
            .SelectedIndex = .FindString(vBestContDisplayStr)
        End With
    End Sub

    ''' <summary>
    ''' Tree row height follows the control's font, so when a node font is larger than the tree's
    ''' font, the whole tree takes a copy of the node font and is redrawn; a smaller node font
    ''' changes nothing.
    ''' </summary>
    Private Sub CheckNodeSize(ByVal pNode As TreeNode, ByVal pFont As Font)

        If pFont.Size > pNode.TreeView.Font.Size Then
            'Need to increase the size of the tree default font
            pNode.TreeView.Font = New Font(pFont, pFont.Style)
            pNode.TreeView.Invalidate() 'forces treeview to be redrawn
        End If

    End Sub

    ''' <summary>
    ''' Returns the stored ARGB colour, parsed with Val and converted to an integer, or the default.
    ''' A missing setting is also written with the default so that later reads find it.
    ''' </summary>
    Private Function SetWhichColour(ByVal DefaultColour As Color, ByVal CheckThisSetting As TenSoRPrefs) As Color

        Dim ReturnedColour As Color
        If M_AppSett.GetSetting(CheckThisSetting) Is Nothing Then
            ReturnedColour = DefaultColour
            M_AppSett.SaveSetting(CheckThisSetting, DefaultColour.ToArgb.ToString)
        Else
            ReturnedColour = Color.FromArgb(CInt(Val(M_AppSett.GetSetting(CheckThisSetting))))
        End If

        Return ReturnedColour

    End Function

    ''' <summary>
    ''' Returns the stored font face name, or saves and returns the given default when no value is
    ''' stored.
    ''' </summary>
    Private Function SetFontName(ByVal DefaultFontName As String, ByVal CheckThisSetting As TenSoRPrefs) As String

        Dim ReturnedText As String
        If M_AppSett.GetSetting(CheckThisSetting) Is Nothing Then
            ReturnedText = DefaultFontName
            M_AppSett.SaveSetting(CheckThisSetting, DefaultFontName)
        Else
            ReturnedText = M_AppSett.GetSetting(CheckThisSetting)
        End If

        Return ReturnedText

    End Function

    ''' <summary>
    ''' Stored sizes go through Val and CInt, so "10.5" comes back as 10 and non-numeric text as 0.
    ''' </summary>
    Private Function SetFontSize(ByVal DefaultFontSize As Integer, ByVal CheckThisSetting As TenSoRPrefs) As Integer

        Dim ReturnedNumber As Integer
        If M_AppSett.GetSetting(CheckThisSetting) Is Nothing Then
            ReturnedNumber = DefaultFontSize
            M_AppSett.SaveSetting(CheckThisSetting, CStr(DefaultFontSize))
        Else
            ReturnedNumber = CInt(Val(M_AppSett.GetSetting(CheckThisSetting)))
        End If

        Return ReturnedNumber

    End Function

    ''' <summary>
    ''' Styles are stored as numbers because CStr of an enum gives its integer value; FontStyle.Bold
    ''' is written as "1" and converted back here with CInt.
    ''' </summary>
    Private Function SetFontstyle(ByVal DefaultFontStyle As FontStyle, ByVal CheckThisSetting As TenSoRPrefs) As FontStyle

        Dim ReturnedStyle As FontStyle
        If M_AppSett.GetSetting(CheckThisSetting) Is Nothing Then
            ReturnedStyle = DefaultFontStyle
            M_AppSett.SaveSetting(CheckThisSetting, CStr(DefaultFontStyle))
        Else
            ReturnedStyle = CInt(M_AppSett.GetSetting(CheckThisSetting))
        End If

        Return ReturnedStyle

    End Function

    ''' <summary>
    ''' A single handler for every text, checkbox and up-down change; it only enables Apply and
    ''' saves nothing.
    ''' </summary>
    Private Sub FormDataChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAudit.TextChanged, txtJobs.TextChanged, txtTenders.TextChanged, cbReopenLastFile.CheckedChanged, udMaxFilesToRemember.ValueChanged, chkEnglish.CheckedChanged, cbFlyoverRateCode.CheckedChanged, cbSubSiteNameShow.CheckedChanged, cbSeeHeadingCodes.CheckedChanged, cbAutoSave.CheckedChanged, udSaveInterval.ValueChanged, cbBackColours4JobsheetOnly.CheckedChanged, cbShowBackColoursInReport.CheckedChanged, cbSortSites.CheckedChanged, udNoOfRunningTots.ValueChanged
        btnApply.Enabled = True
    End Sub

    Private Sub SelectedContractorForRunningTotChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboChooseRunTots.TextChanged
        btnApply.Enabled = True
        ' The running-total count can be edited only while the first list entry (best contractors
        ' or the restricted contractor) is selected.
        udNoOfRunningTots.Enabled = IIf(cboChooseRunTots.SelectedIndex = 0, True, False)
    End Sub

    ''' <summary>
    ''' Blanks the file name, description and detail of slot 1, 2, 3 and so on, stopping at the
    ''' first slot with no stored file name, then has the main form remove its recent-file links. It
    ''' writes to the store directly and does not depend on Apply.
    ''' </summary>
    Private Sub btnClearRememberedJobs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClearRememberedJobs.Click
        Dim vFileNo As Integer = 1
        While Not M_AppSett.GetSetting(TenSoRPrefs.FileName & vFileNo.ToString) Is Nothing
            M_AppSett.SaveSetting(TenSoRPrefs.FileName & vFileNo.ToString, "")
            M_AppSett.SaveSetting(TenSoRPrefs.JobDescr & vFileNo.ToString, "")
            M_AppSett.SaveSetting(TenSoRPrefs.JobDetail & vFileNo.ToString, "")
            vFileNo += 1
        End While
        frmMain.RemovePrevFileLinks()
    End Sub

    ''' <summary>
    ''' One handler serves both colour buttons: the sender decides whether the selected node's
    ''' foreground or background colour is edited. Nothing happens when no node is selected or the
    ''' dialog is cancelled.
    ''' </summary>
    Private Sub btnChangeColour_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChangeColour.Click, btnChangeBackColour.Click

        Dim tn As TreeNode = TreeView1.SelectedNode
        If tn IsNot Nothing Then
            ColorDialog1.Color = CType(IIf(sender Is btnChangeColour, tn.ForeColor, tn.BackColor), Color)
            If ColorDialog1.ShowDialog() = DialogResult.OK Then
                If sender Is btnChangeColour Then
                    tn.ForeColor = ColorDialog1.Color
                Else
                    tn.BackColor = ColorDialog1.Color
                End If
                btnApply.Enabled = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same pattern as the job-sheet colour buttons, but acting on the report tree.
    ''' </summary>
    Private Sub btnRptForeColour_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRptForeColour.Click, btnRptBackColour.Click

        Dim tn As TreeNode = tvReportColours.SelectedNode
        If tn IsNot Nothing Then
            ColorDialog1.Color = CType(IIf(sender Is btnRptForeColour, tn.ForeColor, tn.BackColor), Color)
            If ColorDialog1.ShowDialog() = DialogResult.OK Then
                If sender Is btnRptForeColour Then
                    tn.ForeColor = ColorDialog1.Color
                Else
                    tn.BackColor = ColorDialog1.Color
                End If
                btnApply.Enabled = True
            End If
        End If

    End Sub

    Private Sub btnRptFont_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRptFont.Click
        Dim tn As TreeNode = tvReportColours.SelectedNode
        If tn IsNot Nothing Then
            ' The dialog starts from the node's current font; a new font is applied to the node
            ' and can enlarge the tree font through CheckNodeSize.
            FontDialog1.Font = tn.NodeFont
            If FontDialog1.ShowDialog() = DialogResult.OK Then
                tn.NodeFont = FontDialog1.Font
                CheckNodeSize(tn, tn.NodeFont)
                btnApply.Enabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Closing is cancelled only when OK or Cancel has been used and OKToClose is false, which is
    ''' after an apply whose path check failed; closing from the window frame is always allowed.
    ''' </summary>
    Private Sub frmOptions_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        If Not (OKToClose Or Not OKCancelBtnUsed) Then e.Cancel = True

    End Sub

    ''' <summary>
    ''' Shared by the Tenders and Jobs browse buttons and told apart by the button's Name. The
    ''' dialog starts at the stored folder, or at the system drive root when none is stored.
    ''' </summary>
    Private Sub btnFolderChange_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTendersFolder.Click, btnJobsFolder.Click
        Dim vBtn As Button = CType(sender, Button)
        With FolderDlg
            .RootFolder = System.Environment.SpecialFolder.Desktop 'this applied to browse dialog, but needed as well as specific Path for correct working
            Select Case vBtn.Name
                Case "btnTendersFolder"
                    .Description = "Please locate the Tenders folder."
                    If (M_AppSett.GetSetting(TenSoRPrefs.TenderPath) = "") Then
                        .SelectedPath = RootDrive
                    Else
                        .SelectedPath = M_AppSett.GetSetting(TenSoRPrefs.TenderPath)
                    End If
                Case "btnJobsFolder"
                    .Description = "Please locate the Jobs Folder."
                    If (M_AppSett.GetSetting(TenSoRPrefs.JobPath) = "") Then
                        .SelectedPath = RootDrive
                    Else
                        .SelectedPath = M_AppSett.GetSetting(TenSoRPrefs.JobPath)
                    End If
            End Select
            .ShowNewFolderButton = True
            If .ShowDialog() = DialogResult.OK Then
                Dim vPath As String = .SelectedPath
                Select Case vBtn.Name
                    Case "btnTendersFolder"
                        ' Choosing a Tenders folder also sets the Audit folder to a sibling named
                        ' "Audit": "C:\Data\Tenders" keeps everything up to its last separator,
                        ' "C:\Data\", and adds "Audit\"; "C:\" gives "C:\Audit\".
                        txtTenders.Text = vPath & IIf(vPath.EndsWith("\"), "", "\")
                        txtAudit.Text = vPath.Remove(vPath.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1, vPath.Length - vPath.LastIndexOf(IO.Path.DirectorySeparatorChar) - 1) & "Audit\"
                    Case "btnJobsFolder"
                        txtJobs.Text = vPath & IIf(vPath.EndsWith("\"), "", "\")
                End Select
            End If
        End With
    End Sub

    ''' <summary>
    ''' The chosen font is kept only on the sample label and its caption until Apply saves it
    ''' through CheckAndUpdateSettingJobsheetFont.
    ''' </summary>
    Private Sub btnJobsheetFont_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnJobsheetFont.Click
        FontDialog1.Font = lblJobsheetFont.Font
        If FontDialog1.ShowDialog = DialogResult.OK Then
            lblJobsheetFont.Font = FontDialog1.Font
            lblJobsheetFont.Text = FontDialog1.Font.FontFamily.Name & "," & CStr(FontDialog1.Font.Size) & "pt," & FontDialog1.Font.Style.ToString
            btnApply.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Each version change rebuilds the contractor list for that version; clearing the items in
    ''' LoadUpVersions also fires this event, which the count check skips.
    ''' </summary>
    Private Sub cboFiltContr_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboFiltContr.SelectedIndexChanged
        If cboFiltContr.Items.Count > 0 Then LoadUpContr(cboFiltContr.SelectedIndex)
    End Sub

    ''' <summary>
    ''' Opens the printer margins dialog modally; it does not change any field of this form and does
    ''' not enable Apply.
    ''' </summary>
    Private Sub btnRptMargins_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRptMargins.Click
        Dim tfrmDLGPrinterMargins As New frmDLGPrinterMargins
        tfrmDLGPrinterMargins.ShowDialog()
    End Sub

End Class
