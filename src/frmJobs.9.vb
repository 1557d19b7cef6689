' Builds and drives the schedule-of-rates tree on the jobs form. LoadUpSoRTree reads colour
' preferences, clears TreeView1 and rebuilds it through AddNodes, then reselects a node using the
' numeric code that was held in the old selection's Tag. Node Tags hold numeric codes: a whole
' number marks a heading and a fractional value marks a rate item, and that difference decides
' which context-menu entries appear. The mouse and key handlers set the shared CurrNode.
' popSoR_Popup then reads CurrNode, together with the site selected in tvSites, to choose the
' target subsite for "Add Rate" and to build the delete submenu from JobSheet rows. The two
' FindSelNode overloads and FindAndExpand search the trees recursively, and the closing and resize
' handlers save the window state and keep the splitters in range.
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices

Partial Public Class frmJobs

    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The previous selection's code is captured before the tree is cleared. AddNodes receives the
    ''' sort flag, that code and the source table, and returns the node to reselect, or Nothing.
    ''' </summary>
    Sub LoadUpSoRTree()
        ' Ticks are 100-nanosecond units. The difference is logged at the end as the load time.
        Dim lStartTicks As Long = DateTime.Now.Ticks
        Dim tnSites As TreeNode
        Dim tnJobSheetRates As TreeNode

        Dim currSelCodeVal As Double

        With TreeView1
            If .SelectedNode IsNot Nothing Then
                ' Read before Nodes.Clear discards the node. If nothing is selected, the value
                ' stays 0.
                currSelCodeVal = .SelectedNode.Tag
            End If
            Console.WriteLine("Start LoadUpSoRTree:" & Date.Now)

            'set up Series Colour List

            clrSeries = IIf(M_AppSett.GetSetting(TenSoRPrefs.ColourSeries) Is Nothing, Color.Blue, Color.FromArgb(Val(M_AppSett.GetSetting(TenSoRPrefs.ColourSeries))))
            clrH = IIf(M_AppSett.GetSetting(TenSoRPrefs.ColourHeading) Is Nothing, Color.Red, Color.FromArgb(Val(M_AppSett.GetSetting(TenSoRPrefs.ColourHeading))))
            clrSH = IIf(M_AppSett.GetSetting(TenSoRPrefs.ColourSHeading) Is Nothing, Color.Green, Color.FromArgb(Val(M_AppSett.GetSetting(TenSoRPrefs.ColourSHeading))))
            clrRH = IIf(M_AppSett.GetSetting(TenSoRPrefs.ColourRHeading) Is Nothing, Color.Orange, Color.FromArgb(Val(M_AppSett.GetSetting(TenSoRPrefs.ColourRHeading))))
            clrOther = IIf(M_AppSett.GetSetting(TenSoRPrefs.ColourRate) Is Nothing, Color.Black, Color.FromArgb(Val(M_AppSett.GetSetting(TenSoRPrefs.ColourRate))))
            'set up Series Background Colour 
            clrSeriesB = IIf(M_AppSett.GetSetting(TenSoRPrefs.ColourSeriesB) Is Nothing, .BackColor, Color.FromArgb(Val(M_AppSett.GetSetting(TenSoRPrefs.ColourSeriesB))))
            clrHB = IIf(M_AppSett.GetSetting(TenSoRPrefs.ColourHeadingB) Is Nothing, .BackColor, Color.FromArgb(Val(M_AppSett.GetSetting(TenSoRPrefs.ColourHeadingB))))
            clrSHB = IIf(M_AppSett.GetSetting(TenSoRPrefs.ColourSHeadingB) Is Nothing, .BackColor, Color.FromArgb(Val(M_AppSett.GetSetting(TenSoRPrefs.ColourSHeadingB))))
            clrRHB = IIf(M_AppSett.GetSetting(TenSoRPrefs.ColourRHeadingB) Is Nothing, .BackColor, Color.FromArgb(Val(M_AppSett.GetSetting(TenSoRPrefs.ColourRHeadingB))))
            clrOtherB = IIf(M_AppSett.GetSetting(TenSoRPrefs.ColourRateB) Is Nothing, .BackColor, Color.FromArgb(Val(M_AppSett.GetSetting(TenSoRPrefs.ColourRateB))))

            'set up Series Background Colour for printing
            If M_AppSett.GetSetting(TenSoRPrefs.BackColourJobSheetOnly) = "True" Then
                clrSeriesB = .BackColor
                clrHB = .BackColor
                clrSHB = .BackColor
                clrRHB = .BackColor
                clrOtherB = .BackColor
            End If
            If .Nodes.Count > 0 Then
                .Nodes.Clear()
            End If
            ' A fresh collection is created for each rebuild, before AddNodes runs. It is handed
            ' to the direct code entry box afterwards.
            acNodes = New AutoCompleteStringCollection

            ' The root caption shows the version text for the current job version.
            tnSites = New TreeNode("Schedule of Rates (" & frmMain.t.GetVersionText(myTenSorJobs.iCurrJobVersion) & ")")
            ' The root gets the numeric code 0, so numeric handling of Tags, such as Int() and
            ' Decimal.Round, also works on it.
            tnSites.Tag = 0 'dfor use in finding selected node
            ' The name is built as the code divided by 1000, with seven integer digits and three
            ' decimals. For the root code 0 this gives "tn_0000000.000".
            tnSites.Name = "tn_" & (0 / 1000).ToString("0000000.000")

            .Nodes.Add(tnSites)
            'each job should have its own tenSoRVersion field, so that the correct version is shown for a particular job.

            With ProgressBar1
                .Minimum = 0
                ' The maximum is the row count of TheBigTable plus 5. The bar is reset to 0 at the
                ' end of the load.
                .Maximum = myTenSorJobs.dsTenSoR.Tables("TheBigTable").Rows.Count + 5
                .Value = 0
            End With


            ' BeginUpdate and EndUpdate suppress repainting while the whole tree is added in one
            ' batch.
            .BeginUpdate()
            ' The first argument is True only when the OldSortType preference is the string
            ' "True".
            tnJobSheetRates = AddNodes(M_AppSett.GetSetting(TenSoRPrefs.OldSortType) = "True", currSelCodeVal, myTenSorJobs.dsTenSoR.Tables("TheBigTable"))

            .EndUpdate()

            .Nodes(0).Expand()

            txtDirectCodeEntry.AutoCompleteCustomSource = acNodes

            ' With no node to restore, the selection falls back to the root. The rate-item menus
            ' and the context menu are turned off, in the same state the mouse and key handlers
            ' set when there is no node.
            If tnJobSheetRates Is Nothing Then
                tnJobSheetRates = tnSites
                mnusPriceJobRate.Enabled = False
                mnusPriceJSRItem.Visible = False
                mnusEditJSRItem2.Visible = False
                mnuJSRItemSeparator2.Visible = False
                TreeView1.ContextMenu = Nothing

            End If
            ' EnsureVisible expands the ancestors of the chosen node and scrolls it into view.
            .SelectedNode = tnJobSheetRates
            tnJobSheetRates.EnsureVisible()

            Console.WriteLine("Finish LoadUpSoRTree(Job):" & Date.Now & ". TreeNodeCount=" & .GetNodeCount(True))
            Console.WriteLine("LoadUpSoRTree(Job) took : " & (DateTime.Now.Ticks - lStartTicks) & " and finished at " & Date.Now)
            ProgressBar1.Value = 0
        End With

    End Sub

    ''' <summary>
    ''' Find node by CodingTag (a double)
    ''' If search starts at top, allow lower levels with matching codes 
    ''' because a Job search whould find a job level rate with the same
    ''' code as a site level rate.
    ''' </summary>
    ''' <param name="pNode">The Node to search in </param>
    ''' <param name="pCodingTag">The Coding Tag to search for</param>
    ''' <returns>a treenode</returns>
    ''' <remarks></remarks>
    Friend Function FindSelNode(ByVal pNode As TreeNode, ByVal pCodingTag As Double) As TreeNode
        ' Children are scanned in order, and both sides are rounded to 3 decimals before they are
        ' compared. A non-matching child is descended into only if its next sibling's code is
        ' greater than the target, so siblings are assumed to be in ascending order. For example,
        ' with siblings 3 and 5, target 3.5 is searched under 3. The last sibling is descended
        ' into whenever it has children.
        For Each tn As TreeNode In pNode.Nodes

            ' Tag is an Object and is converted by late binding for Decimal.Round.
            If Convert.ToDouble(Decimal.Round(tn.Tag, 3)) = Math.Round(pCodingTag, 3) Then
                Return tn
            ElseIf tn.NextNode IsNot Nothing Then
                ' This comparison uses the unrounded Tag and target.
                If tn.NextNode.Tag > pCodingTag Then
                    Dim tn2 As TreeNode = FindSelNode(tn, pCodingTag)
                    If tn2 IsNot Nothing Then
                        Return tn2
                    End If
                End If
            ElseIf tn.Nodes.Count > 0 Then
                Dim tn3 As TreeNode = FindSelNode(tn, pCodingTag)
                If tn3 IsNot Nothing Then
                    Return tn3
                End If
            End If

        Next
        ' Nothing means no node in this subtree matched.
        Return Nothing
    End Function

    ''' <summary>
    ''' Find a node with the same text and same level. Used to
    ''' find the QBCode for Markup
    ''' </summary>
    ''' <param name="pNode">The Node to search in </param>
    ''' <param name="pTextOfNode">The text to search for</param>
    ''' <returns>a treenode</returns>
    ''' <remarks></remarks>
    Friend Function FindSelNode(ByVal pNode As TreeNode, ByVal pTextOfNode As String, ByVal pLevel As Integer) As TreeNode
        ' This is a depth-first, pre-order search that returns the first node with the exact text
        ' at the given Level. Level counts from the tree's root, so 2 means a grandchild of a root
        ' node. The search continues into deeper nodes even when they are past pLevel.
        For Each tn As TreeNode In pNode.Nodes
            If tn.Text = pTextOfNode And tn.Level = pLevel Then
                Return tn
            Else
                If tn.Nodes.Count > 0 Then
                    Dim tn2 As TreeNode = FindSelNode(tn, pTextOfNode, pLevel)
                    If tn2 IsNot Nothing Then
                        Return tn2
                    End If
                End If
            End If
        Next
        Return Nothing
    End Function

    Friend Sub frmJobs_FormClosing(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.FormClosing
        Dim fs As FormWindowState = Me.WindowState
        ' The state is saved as "True" or "False", so the maximized state is remembered between
        ' sessions.
        If fs = FormWindowState.Maximized Then
            M_AppSett.SaveSetting(TenSoRPrefs.LoadJobsMaxd, Boolean.TrueString)
        Else
            M_AppSett.SaveSetting(TenSoRPrefs.LoadJobsMaxd, Boolean.FalseString)
        End If
    End Sub


    Friend Sub frmJobs_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Splitter2 has moved above MinExtra. The shortfall is taken off SplitPosition. For
        ' example, Top 80 and MinExtra 100 give a shortfall of 20, so a SplitPosition of 150
        ' becomes 130. If the result would fall below MinSize, the form height is raised instead.
        If Splitter2.Top < Splitter2.MinExtra Then
            If Splitter2.SplitPosition - (Splitter2.MinExtra - Splitter2.Top) < Splitter2.MinSize Then
                Me.Height = Splitter2.MinSize + lblSum3.Top + lblSum3.Height + 10
            Else
                Splitter2.SplitPosition = Splitter2.SplitPosition - (Splitter2.MinExtra - Splitter2.Top)
            End If
        End If
        ' Splitter3 is past Width minus MinExtra. The test subtracts TreeView1.Width, but the
        ' adjustment on the Else branch subtracts only the overshoot. If the test fails, the form
        ' is widened to the total width of the panes plus 10.
        If Splitter3.Left > Me.Width - Splitter3.MinExtra Then
            If Splitter3.SplitPosition - TreeView1.Width < Splitter3.MinSize Then
                Me.Width = tvSites.Width + lblSum1.Width + TreeView1.Width + Splitter1.Width + Splitter3.Width + 10
            Else
                Splitter3.SplitPosition = Splitter3.SplitPosition - (Splitter3.Left - (Me.Width - Splitter3.MinExtra))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Prepare for the key context menu.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>Keyboard and Mouse entry points are required because RightButtonClick
    ''' doesn't respond to the contextmenu key.</remarks>
    Friend Sub TreeView1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TreeView1.KeyDown
        ''---------------------------------------------------------------------------------------
        ''To allow for the contextmenu key, mouse entry point is required.
        ''---------------------------------------------------------------------------------------
        CurrNode = TreeView1.SelectedNode
        ' There is no node when the context-menu key is used on an empty tree, so the menus are
        ' disabled and no context menu is shown.
        If CurrNode Is Nothing Then
            mnusPriceJobRate.Enabled = False
            mnusPriceJSRItem.Visible = False
            mnusEditJSRItem2.Visible = False
            mnuJSRItemSeparator2.Visible = False
            TreeView1.ContextMenu = Nothing
        Else
            ' A fractional code marks a rate item. For example, 3.5 differs from Int(3.5), which
            ' is 3, so the price and edit entries appear. For a whole-number heading code they are
            ' hidden.
            mnusPriceJobRate.Enabled = CurrNode.Tag <> Int(CurrNode.Tag)
            mnusPriceJSRItem.Visible = CurrNode.Tag <> Int(CurrNode.Tag)
            mnusEditJSRItem2.Visible = CurrNode.Tag <> Int(CurrNode.Tag)
            mnuJSRItemSeparator2.Visible = CurrNode.Tag <> Int(CurrNode.Tag)
            ' Assigning popSoR here lets the context-menu key open it.
            TreeView1.ContextMenu = popSoR
        End If
    End Sub

    ''' <summary>
    ''' Ensure that correct node is currently selected, so that the correct 
    ''' selection can be found when the menu item is clicked.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Friend Sub TreeView1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeView1.MouseDown
        ' A right-click first selects the node under the pointer, so the selection matches the
        ' node the menu will act on. Over empty space, GetNodeAt returns Nothing and the selection
        ' is cleared.
        If e.Button = MouseButtons.Right Then
            If TreeView1.SelectedNode Is Nothing OrElse _
                TreeView1.SelectedNode IsNot TreeView1.GetNodeAt(e.X, e.Y) Then
                TreeView1.SelectedNode = TreeView1.GetNodeAt(e.X, e.Y)
            End If
        End If
        ' CurrNode is taken from the pointer position for every button, not from the selection.
        ' Clicking empty space therefore leaves CurrNode as Nothing and removes the context menu.
        Dim mp As New Point(e.X, e.Y)
        CurrNode = TreeView1.GetNodeAt(mp)
        If CurrNode Is Nothing Then
            mnusPriceJobRate.Enabled = False
            mnusPriceJSRItem.Visible = False
            mnusEditJSRItem2.Visible = False
            mnuJSRItemSeparator2.Visible = False
            TreeView1.ContextMenu = Nothing
        Else
            mnusPriceJobRate.Enabled = CurrNode.Tag <> Int(CurrNode.Tag)
            mnusPriceJSRItem.Visible = CurrNode.Tag <> Int(CurrNode.Tag)
            mnusEditJSRItem2.Visible = CurrNode.Tag <> Int(CurrNode.Tag)
            mnuJSRItemSeparator2.Visible = CurrNode.Tag <> Int(CurrNode.Tag)
            TreeView1.ContextMenu = popSoR
        End If
    End Sub

    Friend Sub mnusFindInThisNode_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnusFindInThisNode.Click
        Dim sToFind As String
        sToFind = InputBox("Enter the text you would like to find. If any rate contains that text it will be expanded, and the last selected.", _
                           "TenSoR - Find Rate")
        ' InputBox returns an empty string on Cancel, so nothing is searched. The search covers
        ' CurrNode's descendants but not CurrNode itself.
        If sToFind <> String.Empty Then
            FindAndExpand(CurrNode, sToFind)
        End If
    End Sub

    ''' <summary>
    ''' The default value -999999.0 means that no code was given. The text match ignores case, and
    ''' every match is made visible and expanded. With no code, the selection ends on the last match
    ''' in pre-order. With a code, only matches whose Tag equals that code exactly are selected.
    ''' </summary>
    Public Overridable Sub FindAndExpand(ByVal pNode As TreeNode, ByVal pSToFind As String, Optional ByVal pRateCode As Double = -999999.0)
        Dim yourTn As TreeNode
        For Each yourTn In pNode.Nodes
            If yourTn.Text.ToLower.IndexOf(pSToFind.ToLower) > -1 Then
                yourTn.EnsureVisible()
                yourTn.Expand()

                'if we've not been given a jsritem to find, treat this as a find all
                If pRateCode = -999999.0 Then
                    TreeView1.SelectedNode = yourTn
                Else
                    If yourTn.Tag = pRateCode Then
                        TreeView1.SelectedNode = yourTn
                    End If
                End If
            End If
            ' Recursion happens for every child that has children, whether or not the child
            ' matched.
            If yourTn.GetNodeCount(False) > 0 Then FindAndExpand(yourTn, pSToFind, pRateCode)
        Next
    End Sub


    Friend Sub popSoR_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles popSoR.Popup
        Dim sREF As String
        Dim pdrs() As DataRow
        Dim drs() As DataRow
        Dim drThisJSRI As DataRow
        Dim bOK As Boolean
        Dim bSeries31 As Boolean
        Dim bIsMarkupSSite As Boolean
        Dim bIsJobLevelMarkupSSite As Boolean
        Dim sSSiteID As String

        ' With no node under the menu, every entry that depends on a code is disabled and the
        ' handler stops early.
        If CurrNode Is Nothing Then
            mnusEditJSRItem.Visible = False
            mnuJSRItemSeparator.Visible = False
            mnusDelJSRItem.Visible = False

            mnusAddRate.Text = "Cannot Find All"
            mnusAddRate.Enabled = False
            mnusFindAllRate.Text = "Cannot Find All"
            mnusFindAllRate.Enabled = False
            mnusTotThisRate.Text = "Cannot Total All"
            mnusTotThisRate.Enabled = False

            mnusDelRate.Text = "Cannot Total All"
            mnusDelRate.Enabled = False
            Exit Sub
        End If

        Dim pvDec As Decimal 'Pseudo version of decimal
        ' The Tag is converted to Decimal so it can be rounded and tested for a fraction below.
        pvDec = CurrNode.Tag

        'Find out which Site in Treeview has focus

        Dim stvFocused As TreeNode = tvSites.SelectedNode

        Dim sApplyTo As String

        Dim tn As TreeNode


        ' Looks up the rate row whose Notes are the literal prefix followed by the current job
        ' version number, and whose Coding equals the code rounded to 3 places. ApplyTo is taken
        ' from the first such row. With no row, the value is "X", which no branch below tests for
        ' by name.
        pdrs = myTenSorJobs.dsTenSoR.Tables("TheBigTable").Select("Notes='þ" & myTenSorJobs.iCurrJobVersion & "' AND Coding=" & Decimal.Round(pvDec, 3))
        If pdrs.Length > 0 Then
            sApplyTo = pdrs(0).Item("ApplyTo").ToString.Trim
        Else
            sApplyTo = "X" 'Default
        End If

        ' No site is focused, or the root is focused. From version 15 on, only rates whose ApplyTo
        ' is "J" can be added. They target the job-level markup subsite, found at level 2 anywhere
        ' under the first tvSites root. The entry stays enabled even when that subsite is not
        ' found and the ID is empty.
        If stvFocused Is Nothing OrElse stvFocused.Level = 0 Then
            If myTenSorJobs.iCurrJobVersion > 14 Then
                If sApplyTo = "J" Then
                    sREF = "Add Rate to Job"
                    bOK = True
                    tn = FindSelNode(tvSites.Nodes(0), myTenSorJobs.sNameOfJobLevelMarkupSSite, 2)
                    If tn IsNot Nothing Then
                        sSSiteID = tn.Tag
                    Else
                        sSSiteID = String.Empty
                    End If
                Else
                    sREF = "Add Rate to <<no current SubSite>>"
                    bOK = False
                    sSSiteID = ""
                End If
            Else
                'same for all versions < 15
                sREF = "Add Rate to <<no current SubSite>>"
                bOK = False
                sSSiteID = ""
            End If
        ElseIf stvFocused.Level = 1 Then
            If myTenSorJobs.iCurrJobVersion > 14 Then
                If sApplyTo = "J" Then
                    sREF = "Add Rate to Job"
                    bOK = True
                    tn = FindSelNode(tvSites.Nodes(0), myTenSorJobs.sNameOfJobLevelMarkupSSite, 2)
                    If tn IsNot Nothing Then
                        sSSiteID = tn.Tag
                    Else
                        sSSiteID = String.Empty
                    End If
                ElseIf sApplyTo = "S" Then
                    sREF = "Add Markup Rate to " & stvFocused.Text
                    bOK = True
                    ' Site-level markups go into the site's markup subsite, as from a subsite below.
                    tn = FindSelNode(stvFocused, myTenSorJobs.sNameOfMarkupSSite, 2)
                    sSSiteID = If(tn Is Nothing, String.Empty, CStr(tn.Tag))
                Else
                    sREF = "Add Rate to <<no current SubSite>>"
                    bOK = False
                    sSSiteID = ""
                End If
            Else
                'same for all versions < 15
                sREF = "Add Rate to <<no current SubSite>>"
                bOK = False
                sSSiteID = ""
            End If

        Else
            ' A subsite is focused. Its text is compared with the configured markup and job-level
            ' markup names to decide which rates it accepts.
            Dim sFocusedSSite As String = stvFocused.Text

            bIsMarkupSSite = sFocusedSSite = myTenSorJobs.sNameOfMarkupSSite
            bIsJobLevelMarkupSSite = sFocusedSSite = myTenSorJobs.sNameOfJobLevelMarkupSSite


            Select Case myTenSorJobs.iCurrJobVersion
                Case Is < 13
                    ' Below version 13, the code range alone decides markup. A code such as
                    ' 3100000.5, between 3099999 and 3200000, may only go into a markup subsite,
                    ' and every other code only into a non-markup subsite.
                    bSeries31 = (pvDec > 3099999) And (pvDec < 3200000)
                    If (bSeries31 And bIsMarkupSSite) Or (Not bSeries31 And Not bIsMarkupSSite) Then
                        sREF = "Add Rate to " & stvFocused.Parent.Text & " - " & sFocusedSSite
                        bOK = True
                        sSSiteID = stvFocused.Tag
                    Else
                        sREF = "Series 31 rates can only be added to subsites called " & myTenSorJobs.sNameOfMarkupSSite
                        bOK = False
                        sSSiteID = ""
                    End If
                Case 13, 14
                    ''if line is Markup, then it's added to a markup site.

                    bSeries31 = "JSU".IndexOf(sApplyTo) > 0
                    ' And binds tighter than Or, so this reads as: a markup rate in a markup
                    ' subsite, or a non-markup rate in a non-markup subsite.
                    If bSeries31 And bIsMarkupSSite Or Not bSeries31 And Not bIsMarkupSSite Then
                        sREF = "Add Rate to " & stvFocused.Parent.Text & " - " & sFocusedSSite
                        bOK = True
                        sSSiteID = stvFocused.Tag
                    Else
                        If bSeries31 Then
                            sREF = "Markup rates can only be added to subsites called " & myTenSorJobs.sNameOfMarkupSSite
                        Else
                            sREF = CStr(Decimal.Round(pvDec, 3)) & " can only be added to regular subsites."
                        End If
                        bOK = False
                        sSSiteID = ""
                    End If
                ' From version 15 on, ApplyTo picks the target. "J" rates go to the job-level
                ' markup subsite. "S" rates go to the site's markup subsite. "U" and any other
                ' value go only to regular subsites.
                Case Is > 14
                    If sApplyTo = "J" Then
                        If bIsJobLevelMarkupSSite Then
                            ''Add Rate to subsite "Markup"
                            sREF = "Add Rate to " & stvFocused.Parent.Text & " - " & sFocusedSSite
                            bOK = True
                            sSSiteID = stvFocused.Tag
                        Else
                            sREF = "Add Rate to Job"
                            bOK = True
                            tn = FindSelNode(tvSites.Nodes(0), myTenSorJobs.sNameOfJobLevelMarkupSSite, 2)
                            If tn IsNot Nothing Then
                                sSSiteID = tn.Tag
                            Else
                                sSSiteID = String.Empty
                            End If
                        End If
                    ElseIf sApplyTo = "S" Then
                        If bIsMarkupSSite Then
                            ''Add Rate to subsite "Markup"
                            sREF = "Add Rate to " & stvFocused.Parent.Text & " - " & sFocusedSSite
                            bOK = True
                            sSSiteID = stvFocused.Tag
                        Else
                            ''Add Markup Rate to (site-level markup) to the parent of the subsite that has focus
                            If FindSelNode(stvFocused.Parent, myTenSorJobs.sNameOfMarkupSSite, 2) IsNot Nothing Then
                                sREF = "Add Markup Rate to " & stvFocused.Parent.Text
                                bOK = True
                                tn = FindSelNode(stvFocused.Parent, myTenSorJobs.sNameOfMarkupSSite, 2)
                                If tn IsNot Nothing Then
                                    sSSiteID = tn.Tag
                                Else
                                    sSSiteID = String.Empty
                                End If
                            Else
                                ''No Site-level markup subsite found
                                sREF = "Site-level Markup rates can only be added to subsites called " & myTenSorJobs.sNameOfMarkupSSite
                                bOK = False
                                sSSiteID = ""
                            End If
                        End If
                    ElseIf sApplyTo = "U" Then
                        If Not bIsMarkupSSite And Not bIsJobLevelMarkupSSite Then
                            ''if subsite is not the markup subsite
                            ''Add Rate to subsite this rate appears in 
                            ''
                            sREF = "Add Rate to " & stvFocused.Parent.Text & " - " & sFocusedSSite
                            bOK = True
                            sSSiteID = stvFocused.Tag
                        Else
                            ''This item can only be add to an unspecific subsite (not the markup subsite)
                            sREF = "Subsite-level Markup rates can only be added to regular subsites."
                            bOK = False
                            sSSiteID = ""
                        End If
                    Else
                        If Not bIsMarkupSSite And Not bIsJobLevelMarkupSSite Then
                            ''if subsite is not the markup subsite
                            ''Add Rate to subsite this rate appears in 
                            ''
                            sREF = "Add Rate to " & stvFocused.Parent.Text & " - " & sFocusedSSite
                            bOK = True
                            sSSiteID = stvFocused.Tag
                        Else
                            ''This item can only be add to an unspecific subsite (not the markup subsite)
                            sREF = CStr(Decimal.Round(pvDec, 3)) & " can only be added to regular subsites."
                            bOK = False
                            sSSiteID = ""
                        End If
                    End If
                Case Else
                    sREF = "unknown option"
                    bOK = False
                    sSSiteID = ""
            End Select

        End If

        'Add Rate
        With mnusAddRate
            ' The chosen subsite ID travels in the menu item's Tag. It is an empty string whenever
            ' no target was found.
            .Enabled = bOK
            .Text = sREF
            .Tag = sSSiteID
        End With

        Console.WriteLine("Popup. sSSiteID=" & sSSiteID)

        'populate DelRate menu
        'Edit Rate
        Dim bDecimal As Boolean = pvDec <> Int(pvDec)
        mnusEditJSRItem.Visible = bDecimal
        mnuJSRItemSeparator.Visible = bDecimal
        mnusDelJSRItem.Visible = bDecimal

        'Delete Rate from ...
        mnusDelRate.Text = "Delete This Rate from ..."
        mnusDelRate.Enabled = True

        ' The caption uses the unrounded Decimal code.
        mnusFindAllRate.Text = "Find all " & pvDec.ToString & "'s"
        mnusTotThisRate.Text = "Total all " & pvDec.ToString & "'s"


        Dim mi As MenuItem
        ' Handlers are detached before the items are cleared. Each popup rebuilds the submenu, so
        ' without this step the discarded items would stay wired to DeleteRate_Click.
        For Each mi In mnusDelRate.MenuItems
            RemoveHandler mi.Click, AddressOf DeleteRate_Click
        Next

        mnusDelRate.MenuItems.Clear()
        ' The submenu gets one entry per JobSheet row with this code, rounded to 3 places. Each
        ' entry is labelled Site/Subsite.
        drs = myTenSorJobs.dsTenSoR.Tables("JobSheet").Select("Code=" & Decimal.Round(CurrNode.Tag, 3))

        If drs.Length > 0 Then
            Dim tmi As TaggedMenuItem
            Dim SiteRef() As DataRow
            For Each drThisJSRI In drs
                ' The first matching SubSites row and the first matching Sites row are indexed
                ' directly. Each row's SSiteID must therefore exist in SubSites, and its SiteID in
                ' Sites.
                SiteRef = myTenSorJobs.dsTenSoR.Tables("SubSites").Select("SSiteID='" & drThisJSRI.Item("SSiteID") & "'")

                tmi = New TaggedMenuItem
                With tmi
                    .Text = myTenSorJobs.dsTenSoR.Tables("Sites").Select("SiteID='" & SiteRef(0).Item("SiteID") & "'")(0).Item("SiteName") & "/" & _
                                           SiteRef(0).Item("SSiteName")
                    ' MenuTag records which subsite the entry refers to, as a string ID.
                    .MenuTag = drThisJSRI.Item("SSiteID").ToString
                    AddHandler .Click, AddressOf DeleteRate_Click
                    mnusDelRate.MenuItems.Add(tmi)
                End With

            Next

        End If
        ' This overrides the earlier Enabled = True. The delete menu is disabled when no job-sheet
        ' row uses this code.
        mnusDelRate.Enabled = mnusDelRate.MenuItems.Count > 0
    End Sub
End Class
