' Part of the jobs window: it handles the F3 shortcut, shows a hover label over the SoR tree,
' restores saved preferences and layout when the form loads, and reopens the last-used job file.
' On load, settings from M_AppSett drive the autosave timer, grid font, site sorting and control
' sizes, each size with a minimum. Reopening sets the data path and file on myTenSorJobs.
' AltPathsCheck must then succeed before ThreadController runs, and the form closes if either
' returns False.
Imports TenSoR.MyBMB
Imports TenSoR.TreeView
Imports TenSoR.utility.IO

Partial Public Class frmJobs
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' F3 moves focus to the direct code box and selects its text so typing replaces it.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Select Case keyData
            Case Keys.F3
                txtDirectCodeEntry.Focus()
                txtDirectCodeEntry.SelectAll()
        End Select
        ' Returning the base result instead of True leaves F3 unconsumed, so normal key handling
        ' still runs.
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    ''' <summary>
    ''' Also logs the new state to the console each time it is toggled.
    ''' </summary>
    Private Sub Set_TenderByRateMenu(ByVal pEnabled As Boolean)
        mnusRptTenderByRate.Enabled = pEnabled
        Console.WriteLine("TbR_Menu=" & pEnabled)
    End Sub

    Public Property JobSheetSort() As String
        Get
            Return mJobSheetSort
        End Get
        Set(ByVal Value As String)
            mJobSheetSort = Value
            ' Applying the sort to dv reorders the grid's rows immediately.
            Me.dv.Sort = Value
            ' Mono's DataGrid repaints on a reset of its list only when the number of rows changes.
            dgJobSheet.Invalidate()
        End Set
    End Property

    Friend Sub TreeView1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeView1.MouseMove
        If TreeView1.GetNodeAt(e.X, e.Y) IsNot Nothing Then
            ' Visibility follows Label1Vis, which MouseEnter sets from the FlyoverLabel1 setting,
            ' so the label stays hidden unless that setting is "True".
            Label1.Visible = Label1Vis
            Label1.Text = TreeView1.GetNodeAt(e.X, e.Y).Tag
            ' The label sits 15 pixels right of and below the cursor, for example cursor at (40,
            ' 60) puts it at Left 55, Top 75.
            Label1.Top = e.Y + 15
            Label1.Left = e.X + 15
        Else
            Label1.Visible = False
        End If
    End Sub
    Friend Sub TreeView1_MouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles TreeView1.MouseEnter
        Label1.Height = 16
        ' The setting is reread on each entry, so a changed preference takes effect the next time
        ' the mouse enters the tree.
        Label1Vis = M_AppSett.GetSetting(TenSoRPrefs.FlyoverLabel1) = "True"
        Label1.Visible = Label1Vis
    End Sub
    Friend Sub TreeView1_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeView1.MouseLeave
        Label1.Visible = False
    End Sub

    Friend Sub frmJobs_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ToolTip1.SetToolTip(lblSum1, " ")
        ToolTip1.SetToolTip(lblSum2, " ")
        ToolTip1.SetToolTip(lblSum3, " ")
        lblSum3.Tag = String.Empty
        lblSum2.Tag = String.Empty

        ToolTip1.SetToolTip(dgJobSheet, " ")
        ToolTip1.SetToolTip(ProgressBar1, " ")

        Label1.Visible = False

        Set_TenderByRateMenu(False)

        mnusSaveJob.Enabled = False

        mnusPasteSite.Enabled = frmMain.SitePasteAvailable

        ' A missing license setting becomes an empty string before ProdCode derives the
        ' ContIDRestriction value stored in ContALL.
        sLic = IIf(M_AppSett.GetSetting(TenSoRPrefs.License) Is Nothing, String.Empty, M_AppSett.GetSetting(TenSoRPrefs.License))
        Dim ctrc As New ProdCode With {.PCode = sLic}
        ContALL = ctrc.ContIDRestriction
        ctrc = Nothing

        ' The setting is in minutes and is converted to milliseconds, for example "10" gives
        ' 600000; without a setting the interval is 300000.
        tmrAutoSave.Interval = IIf(M_AppSett.GetSetting(TenSoRPrefs.AutoSaveInterval) Is Nothing, 300000, Val(M_AppSett.GetSetting(TenSoRPrefs.AutoSaveInterval)) * 60 * 1000)
        tmrAutoSave.Enabled = IIf(M_AppSett.GetSetting(TenSoRPrefs.AutoSaveOn) Is Nothing, False, M_AppSett.GetSetting(TenSoRPrefs.AutoSaveOn) = "True")
        If M_AppSett.GetSetting(TenSoRPrefs.JobsheetFontName) IsNot Nothing Then
            ' The font style setting is stored as a number and cast to FontStyle.
            dgJobSheet.Font = New Font(M_AppSett.GetSetting(TenSoRPrefs.JobsheetFontName), CSng(M_AppSett.GetSetting(TenSoRPrefs.JobsheetFontSize)), CType(M_AppSett.GetSetting(TenSoRPrefs.JobsheetFontStyle), FontStyle), GraphicsUnit.Point)
        End If
        Me.tvSites.Sorted = IIf(M_AppSett.GetSetting(TenSoRPrefs.SortSitesOn) Is Nothing, False, M_AppSett.GetSetting(TenSoRPrefs.SortSitesOn) = "True")
        mnusSortSite.Checked = IIf(M_AppSett.GetSetting(TenSoRPrefs.SortSitesOn) Is Nothing, False, M_AppSett.GetSetting(TenSoRPrefs.SortSitesOn) = "True")

        If tmrAutoSave.Enabled Then
            tmrAutoSave.Start()
        End If
        ' Copies the site menu's items into the site tree's popup menu.
        popSites.MergeMenu(mnumSite)

        ' Cascades child windows 20 pixels apart: with three MDI children open, this form goes to
        ' (40, 40).
        Dim i As Integer = (ParentForm.MdiChildren.GetLength(0) * 20) - 20
        Me.Top = i
        Me.Left = i

        'ORIGINAL SIZE VARIABLES
        Me.Height = CInt(Val(M_AppSett.GetSetting(TenSoRPrefs.FormSizeJobsHeight)))
        ' Saved sizes are clamped to minimums so a missing or zero setting still leaves a usable
        ' form.
        If Me.Height < 100 Then
            Me.Height = 100
        End If
        Me.Width = CInt(Val(M_AppSett.GetSetting(TenSoRPrefs.FormSizeJobsWidth)))
        If Me.Width < 200 Then

            Me.Width = 200
        End If
        dgJobSheet.Height = CInt(M_AppSett.GetSetting(TenSoRPrefs.ControlSizeJobSheetHeight))
        If dgJobSheet.Height < 50 Then
            dgJobSheet.Height = 50
        End If
        tvSites.Width = CInt(M_AppSett.GetSetting(TenSoRPrefs.ControlSizeSiteTreeWidth))
        If tvSites.Width < 25 Then
            tvSites.Width = 25
        End If
        Panel1.Width = CInt(M_AppSett.GetSetting(TenSoRPrefs.ControlSizeSoRTreeWidth))
        If Panel1.Width < 25 Then
            ' Values below 25 reset this panel to 75, not to 25.
            Panel1.Width = 75
        End If
        'ORIGINAL SIZE VARIABLES

    End Sub

    Friend Sub MenuItem1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem1.Click
        Me.Show()
        With ProgressBar1
            ' The bar runs from 0 to 24, and this method advances it only to 3 before loading
            ' continues.
            .Maximum = 24
            .Minimum = 0
            .Value = 1
            .Value += 1

            myTenSorJobs.DataPath = M_AppSett.GetSetting(TenSoRPrefs.LastFilePath)
            myTenSorJobs.JobFile = M_AppSett.GetSetting(TenSoRPrefs.LastFileName)
            ' If neither the saved path nor an alternative path holds the file, the form closes
            ' before any loading starts.
            If Not AltPathsCheck() Then
                MessageBox.Show("File no longer available. Please try another, or use the 'Open Job...' menu to locate available files.", "TenSoR - File Unavailable", MessageBoxButtons.OK)
                Me.Close()
                Exit Sub
            End If

            .Value += 1
            ' A False result means loading did not proceed, so the form closes.
            If Not ThreadController() Then
                Me.Close()
            End If

        End With

    End Sub

End Class
