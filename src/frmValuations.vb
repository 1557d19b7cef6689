''' <summary>
''' Lets the user record valuation quantities for a job, one row per rate item, in a grid alongside
''' each item's original quantity. LoadUpJobSheet adds working columns to the JobSheet table once,
''' then builds the grid style and calls SetThisRateCol and SetValuationVis. SetValuationVis loads
''' the latest valuation's quantities, and SaveValuationsData writes the grid's Valuation column
''' back into the Valuations table under iCurrValNo. Choosing a node in tvSites rebinds the shared
''' DataView dv and its binding manager myBMB, then starts UpdateSumBoxes on the thread held in thr.
''' Closing and the Ranked Summary report wait on thr before they read totals.
''' </summary>
Public Class frmValuations
    ''' <summary>
    ''' On closing, RoadNames is compared with this text; when they match, the job file name is
    ''' shown in the save prompt instead.
    ''' </summary>
    Private Const sNOTSETYET As String = "<not set yet>"

    ''' <summary>
    ''' SetValuationVis sets this to the highest ValuationNo, or to 1 when there are no valuations;
    ''' SaveValuationsData files every grid quantity under this number.
    ''' </summary>
    Friend iCurrValNo As Integer = 0
    ''' <summary>
    ''' Selects the contractor whose rates fill the rate column, which is named from it: with 12 the
    ''' column is "Col12". It must be set before LoadUpJobSheet, because the column name is built
    ''' from it there.
    ''' </summary>
    Friend iContID As Integer

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    ''' <summary>
    ''' Replaces the base class's handling of list changes; only ItemChanged is matched, and no
    ''' action is taken for it.
    ''' </summary>
    Public Overrides Sub dv_ListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs)
        Select Case e.ListChangedType
            Case System.ComponentModel.ListChangedType.ItemChanged

        End Select

    End Sub

    Public Overrides Sub tvSites_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs)
        Dim gs As DataGridColumnStyle
        ' Hides each column's edit box before the grid is rebound. The cast requires every column
        ' style to be a RateColourTextBoxColumn or a subclass, as all the styles
        ' ReLoadJobSheetStyles builds are.
        For Each gs In dgJobSheet.TableStyles("JobSheet").GridColumnStyles
            CType(gs, RateColourTextBoxColumn).HideEdit()
        Next gs

        mnusEditProjectName.Enabled = True
        ' The root node, Nodes(0), cannot take subsites or be renamed.
        mnusNewSubSite.Enabled = (tvSites.SelectedNode IsNot tvSites.Nodes(0))
        mnusRenameSite.Enabled = (tvSites.SelectedNode IsNot tvSites.Nodes(0))
        ' Cut and copy need a node other than the root that also has ImageIndex 6. Because And
        ' does not short-circuit, ImageIndex is read even when the root is selected.
        mnusCutSite.Enabled = (tvSites.SelectedNode IsNot tvSites.Nodes(0)) And tvSites.SelectedNode.ImageIndex = 6
        mnusDeleteSite.Enabled = True
        mnusCopySite.Enabled = (tvSites.SelectedNode IsNot tvSites.Nodes(0)) And tvSites.SelectedNode.ImageIndex = 6
        If Not tvSites.SelectedNode.Tag Is Nothing Then

            Dim strSSiteIDs As String = "("
            ' For a node with ImageIndex 5, the Tag holds a SiteID, and the filter lists all of
            ' that site's subsites. With subsites A1 and A2 the loop builds "( 'A1' , 'A2' ," and
            ' the Remove below drops the final comma, giving "( 'A1' , 'A2' )".
            If tvSites.SelectedNode.ImageIndex = 5 Then
                Dim drV As DataRow
                For Each drV In myTenSorJobs.dsTenSoR.Tables("SubSites").Select("SiteID = '" & tvSites.SelectedNode.Tag & "'")
                    strSSiteIDs &= " '" & drV("SSiteID").ToString & "' ,"
                Next drV
                strSSiteIDs = strSSiteIDs.Remove(strSSiteIDs.Length - 1, 1) 'remove the last comma.
                strSSiteIDs &= ")"
            Else
                strSSiteIDs = "('" & tvSites.SelectedNode.Tag & "')"
            End If
            ' With no subsites, "(" loses its only character to the Remove and gains ")". A
            ' placeholder value is put in so the IN list still parses, and it matches only rows
            ' with that SSiteID.
            If strSSiteIDs = ")" Then
                strSSiteIDs = "( 'NoNameSupplied')"
                Console.WriteLine("checking for NoNameSupplied in tvSites_AfterSelect")
            End If

            ' Shows only the chosen subsites' rows, ordered by subsite and then rate code. The
            ' grid cannot add or delete rows through this view.
            Me.dv = New DataView(myTenSorJobs.dsTenSoR.Tables("JobSheet"), "SSiteID IN " & strSSiteIDs, "SSiteID, Code", DataViewRowState.CurrentRows)
            Me.dv.AllowNew = False
            Me.dv.AllowDelete = False

            dgJobSheet.SetDataBinding(Me.dv, "")
            ' myBMB must track the new view, because dgJobSheet_CurrentCellChanged and
            ' myBMB_PosChanged read Current and Position from it.
            Me.myBMB = Me.BindingContext(Me.dv)
            ' The flag makes the site name column refresh once, on the first rebind after it is
            ' set, and removes the grid's context menu at the same time.
            If Me.NeedsToReDoSiteShow Then
                Me.NeedsToReDoSiteShow = False
                Me.SetSiteNameCol()
                dgJobSheet.ContextMenu = Nothing
            End If
        Else
            'must be the 0th node (the non-site....)
            Me.dv = New DataView(myTenSorJobs.dsTenSoR.Tables("JobSheet"), "", "SSiteID, Code", DataViewRowState.CurrentRows)
            Me.dv.AllowNew = False
            Me.dv.AllowDelete = False

            dgJobSheet.SetDataBinding(Me.dv, "")
            Me.myBMB = Me.BindingContext(Me.dv)
            If Me.NeedsToReDoSiteShow Then
                Me.NeedsToReDoSiteShow = False
                Me.SetSiteNameCol()
                dgJobSheet.ContextMenu = Nothing
            End If
        End If
        ' Totals are worked out off the UI thread. A previous thread that is still in the Running
        ' state is aborted first, so only the latest selection's totals are computed. Closing and
        ' mnusRankedSummary_Click loop on thr.IsAlive until it finishes.
        If thr Is Nothing Then
            thr = New System.Threading.Thread(AddressOf UpdateSumBoxes)
            thr.Name = "UpdateSumBoxes"
            thr.Start()
        Else
            If thr.ThreadState = Threading.ThreadState.Running Then
                thr.Abort()
            End If
            thr = New System.Threading.Thread(AddressOf UpdateSumBoxes)
            thr.Name = "UpdateSumBoxes"
            thr.Start()
        End If
    End Sub


    ''' <summary>
    ''' The first call adds the working columns and builds the styles, which is detected by the
    ''' "JobSheet" table style being absent. Later calls only rebind the grid to a fresh, unfiltered
    ''' view.
    ''' </summary>
    Public Overrides Sub LoadUpJobSheet()
        If Not dgJobSheet.TableStyles.Contains("JobSheet") Then
            ' Left empty here; SetSiteNameCol fills it later in this method.
            myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns.Add("SiteName", GetType(String))
            ' An expression column that reads SiteID through the JobSheet table's parent relation,
            ' so that relation must already exist.
            myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns.Add("SiteID", GetType(String), "Parent.SiteID")
            myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns.Add("mCode", GetType(Double))
            ' The description column is named "English" or "Description" depending on a setting.
            ' ReLoadJobSheetStyles and the width saving on closing make the same choice.
            Dim mLang As String = IIf(M_AppSett.GetSetting(TenSoRPrefs.EnglishDescriptions) = "True", "English", "Description")

            myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns.Add(mLang, GetType(String))
            myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns.Add("Unit", GetType(String))
            myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns.Add("Col" & Me.iContID.ToString, Type.GetType("System.Decimal"))
            myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns.Add("Rate", Type.GetType("System.Decimal"))
            myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns.Add("LastValuation", Type.GetType("System.Decimal"))
            myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns.Add("Valuation", Type.GetType("System.Decimal"))
            ' Both branches differ only in the ISNULL fallback. A null ThisRate becomes -1 (or
            ' -214747.77), fails the ">= 0" test and so gives ThismRate 0 and ThisSum 0; a
            ' negative rate also gives 0. With ThisRate 12.5 and Valuation 4, ThismRate is 12.5
            ' and ThisSum is 50.
            If myTenSorJobs.iCurrJobVersion < 6 Then
                myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns.Add("ThisRate", Type.GetType("System.Decimal"))
                myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns.Add("ThismRate", Type.GetType("System.Decimal"), "iif(ISNULL(ThisRate," & CStr(-1.0) & ")<0,0,ThisRate)")
                myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns.Add("ThisSum", Type.GetType("System.Decimal"), "ThismRate * Valuation")
            Else
                myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns.Add("ThisRate", Type.GetType("System.Decimal"))
                myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns.Add("ThismRate", Type.GetType("System.Decimal"), "iif(ISNULL(ThisRate," & CStr(-214747.77) & ")<0,0,ThisRate)")
                myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns.Add("ThisSum", Type.GetType("System.Decimal"), "ThismRate * Valuation")
            End If
            ' The markup columns are added only when TheBigTable has a Markup column.
            If myTenSorJobs.dsTenSoR.Tables("TheBigTable").Columns.Contains("Markup") Then
                'New To handle adding Marked up rates
                myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns.Add("MarkUp", GetType(Integer))
                myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns.Add("MarkedUpBy", GetType(String))
                myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns.Add("CalcMethod", GetType(String))
                myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns.Add("ApplyTo", GetType(String))
            End If
            ' Progress moves in sevenths using integer division: with Maximum 100 it steps 14, 28
            ' and so on up to 84, then jumps to 100.
            Me.ProgressBar1.Value = Me.ProgressBar1.Maximum \ 7
            Me.ReLoadJobSheetStyles()
            Me.ProgressBar1.Value = (Me.ProgressBar1.Maximum \ 7) * 2
            Me.SetRateColtoDec()
            Me.ProgressBar1.Value = (Me.ProgressBar1.Maximum \ 7) * 3
            Me.SetRateCodeVis()
            Me.ProgressBar1.Value = (Me.ProgressBar1.Maximum \ 7) * 4
            Me.SetSiteNameCol()
            Me.ProgressBar1.Value = (Me.ProgressBar1.Maximum \ 7) * 5
            Me.SetThisRateCol()
            Me.ProgressBar1.Value = (Me.ProgressBar1.Maximum \ 7) * 6
            Me.SetThisMarkUp_CalcMethods()
            ' The latest valuation's number and quantities, which Save writes back under that number.
            Me.SetValuationVis()
            Me.ProgressBar1.Value = (Me.ProgressBar1.Maximum)
        End If
        Me.dgJobSheet.AllowNavigation = False
        ' Unlike the handler for site selection, this view leaves AllowDelete at its default.
        Me.dv = New DataView(myTenSorJobs.dsTenSoR.Tables("JobSheet"), "", "SSiteID, Code", DataViewRowState.CurrentRows)
        Me.dv.AllowNew = False

        dgJobSheet.SetDataBinding(Me.dv, "")
        Me.myBMB = Me.BindingContext(Me.dv)
        Me.ProgressBar1.Value = 0
    End Sub
    ''' <summary>
    ''' Hides the base class's method of the same name. It removes any existing "JobSheet" style
    ''' after passing it to EndStyleEdit, then builds a new one with seven columns: site name, code,
    ''' description, unit, original quantity, valuation and comments.
    ''' </summary>
    Public Shadows Sub ReLoadJobSheetStyles()
        If dgJobSheet.TableStyles.Contains("JobSheet") Then
            Dim tsLoadedBig As DataGridTableStyle = dgJobSheet.TableStyles("JobSheet")
            EndStyleEdit(dgJobSheet, tsLoadedBig)
            dgJobSheet.TableStyles.Remove(tsLoadedBig)
        End If
        Dim TextTS As New DataGridTableStyle
        TextTS.MappingName = "JobSheet"
        Dim tc As RateColourTextBoxColumn
        tc = New RateColourTextBoxColumn("RateDescs")
        tc.Alignment = HorizontalAlignment.Right
        tc.HeaderText = "Site/SSite " 'this name bit wont work
        tc.MappingName = "SiteName" 'This could work if the JobSheet has a SiteName column.....
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        ' to stop only Name on first row.....
        tc.NullText = String.Empty
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        tc.ReadOnly = True
        tc.TextBox.WordWrap = True
        ' A stored width below 15 falls back to the default. A missing or non-numeric setting
        ' gives Val 0 and so 95, "10" also gives 95, and "120" gives 120. The other columns follow
        ' the same rule with their own defaults.
        tc.Width = IIf(Val(M_AppSett.GetSetting(TenSoRPrefs.ControlSizeJobSheetColSiteName)) < 15, 95, Val(M_AppSett.GetSetting(TenSoRPrefs.ControlSizeJobSheetColSiteName)))

        ' Changes to this column's width are reported to SiteNameWidthChange.
        AddHandler tc.WidthChanged, AddressOf Me.SiteNameWidthChange
        TextTS.GridColumnStyles.Add(tc)

        tc = New RateColourTextBoxColumn("RateDescs")
        tc.Alignment = HorizontalAlignment.Right
        tc.HeaderText = "Rate Code " 'and this name bit wont work
        tc.MappingName = "mCode" 'This could work if the JobSheet has a Rate column.....
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        ' to allow full code with dec places.....
        tc.NullText = String.Empty
        ' Pads the whole part to seven digits and shows up to three decimals, so 12.5 is shown as
        ' "0000012.5".
        tc.Format = "0000000.###"
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        tc.ReadOnly = True
        tc.TextBox.WordWrap = True
        tc.Width = IIf(Val(M_AppSett.GetSetting(TenSoRPrefs.ControlSizeJobSheetColRateCode)) < 15, 65, Val(M_AppSett.GetSetting(TenSoRPrefs.ControlSizeJobSheetColRateCode)))
        TextTS.GridColumnStyles.Add(tc)

        Dim mLang As String = IIf(M_AppSett.GetSetting(TenSoRPrefs.EnglishDescriptions) = "True", "English", "Description")
        'Warning the next may be adding an extra column

        If Not (myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns.Contains(mLang)) Then
            myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns.Add(mLang, GetType(String))
        End If
        ' Built with TheBigTable's column of the same name as its source.
        tc = New JoinChildTextBoxColumn("RateDescs", myTenSorJobs.dsTenSoR.Tables("TheBigTable").Columns(mLang), "")
        tc.Alignment = HorizontalAlignment.Left
        tc.HeaderText = "Rate Description "  'this one?
        tc.MappingName = mLang
        tc.TextBox.WordWrap = True
        If mLang = "English" Then
            tc.Width = IIf(Val(M_AppSett.GetSetting(TenSoRPrefs.ControlSizeJobSheetColRateDescsE)) < 15, 250, Val(M_AppSett.GetSetting(TenSoRPrefs.ControlSizeJobSheetColRateDescsE)))
        Else
            tc.Width = IIf(Val(M_AppSett.GetSetting(TenSoRPrefs.ControlSizeJobSheetColRateDescsC)) < 15, 250, Val(M_AppSett.GetSetting(TenSoRPrefs.ControlSizeJobSheetColRateDescsC)))
        End If

        TextTS.GridColumnStyles.Add(tc)

        tc = New JoinChildTextBoxColumn("RateDescs", myTenSorJobs.dsTenSoR.Tables("TheBigTable").Columns("Unit"), "")
        tc.Alignment = HorizontalAlignment.Right
        tc.HeaderText = "Unit"
        tc.MappingName = "Unit" 'This could work if the JobSheet has a Rate column.....
        tc.Width = IIf(Val(M_AppSett.GetSetting(TenSoRPrefs.ControlSizeJobSheetColUnit)) < 15, 65, Val(M_AppSett.GetSetting(TenSoRPrefs.ControlSizeJobSheetColUnit)))
        TextTS.GridColumnStyles.Add(tc)

        ' The original quantity is read-only. Its edit box still reports Enter and TextChanged to
        ' the shared handlers.
        tc = New RateColourTextBoxColumn("RateDescs")
        tc.Alignment = HorizontalAlignment.Right
        tc.Format = "n4"
        tc.HeaderText = "Original "
        tc.MappingName = "Quantity"
        tc.NullText = String.Empty
        tc.ReadOnly = True
        tc.TextBox.WordWrap = True
        tc.Width = IIf(Val(M_AppSett.GetSetting(TenSoRPrefs.ControlSizeJobSheetColQuantity)) < 15, 60, Val(M_AppSett.GetSetting(TenSoRPrefs.ControlSizeJobSheetColQuantity)))

        TextTS.GridColumnStyles.Add(tc)
        AddHandler tc.TextBox.Enter, AddressOf Me.dgJobSheetTB_Enter
        AddHandler tc.TextBox.TextChanged, AddressOf Me.dgJobSheetTB_TextChanged

        ' The only column styles the user can edit are the valuation quantity and the comments.
        ' The header is built from the creation date of the current ValDetail row with the highest
        ' ValuationNo, so at least one such row must exist.
        tc = New ValColourTextBoxColumn("RateDescs")
        tc.Alignment = HorizontalAlignment.Right
        tc.Format = "n4"
        Dim drVFs() As DataRow = myTenSorJobs.dsTenSoR.Tables("ValDetail").Select("", "ValuationNo DESC", DataViewRowState.CurrentRows)
        tc.HeaderText = CDate(drVFs(0)("rcdCreationDate")).ToShortDateString & "Valn "
        drVFs = Nothing
        tc.MappingName = "Valuation"
        tc.NullText = String.Empty
        tc.ReadOnly = False
        tc.TextBox.WordWrap = True
        tc.Width = IIf(Val(M_AppSett.GetSetting(TenSoRPrefs.ControlSizeJobSheetColValuation)) < 15, 60, Val(M_AppSett.GetSetting(TenSoRPrefs.ControlSizeJobSheetColValuation)))
        TextTS.GridColumnStyles.Add(tc)
        AddHandler tc.TextBox.Enter, AddressOf Me.dgJobSheetTB_Enter
        ' Valuation edits go to their own TextChanged handler instead of dgJobSheetTB_TextChanged.
        AddHandler tc.TextBox.TextChanged, AddressOf Me.dgJobSheetVTB_TextChanged


        tc = New RateColourTextBoxColumn("RateDescs")
        tc.Alignment = HorizontalAlignment.Left
        tc.HeaderText = "Comments"
        tc.MappingName = "Comments"
        tc.NullText = String.Empty
        tc.ReadOnly = False
        tc.TextBox.WordWrap = True
        tc.TextBox.ScrollBars = ScrollBars.Vertical
        tc.Width = IIf(Val(M_AppSett.GetSetting(TenSoRPrefs.ControlSizeJobSheetColComments)) < 15, 250, Val(M_AppSett.GetSetting(TenSoRPrefs.ControlSizeJobSheetColComments)))
        TextTS.GridColumnStyles.Add(tc)
        AddHandler tc.TextBox.Enter, AddressOf Me.dgJobSheetTB_Enter
        AddHandler tc.TextBox.TextChanged, AddressOf Me.dgJobSheetTB_TextChanged


        dgJobSheet.TableStyles.Add(TextTS)
        dgJobSheet.AllowNavigation = False

    End Sub
    ''' <summary>
    ''' Acts only while mEnteredTextBox is set, then clears it. As a result, only the first text
    ''' change after it was set enables Save.
    ''' </summary>
    Friend Sub dgJobSheetVTB_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        If Not mEnteredTextBox Is Nothing Then
            mnusSaveJob.Enabled = True
            mEnteredTextBox = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Fills Valuation and LastValuation on every live JobSheet row from the Valuations table, and
    ''' sets iCurrValNo, which SaveValuationsData later uses.
    ''' </summary>
    Friend Sub SetValuationVis()
        Dim liTicks As Long = DateTime.Now.Ticks
        ' Max over an empty table returns DBNull, which sends control to the fresh-start branch.
        Dim iLatestValNo As Object = myTenSorJobs.dsTenSoR.Tables("ValDetail").Compute("Max(ValuationNo)", "")
        If Not IsDBNull(iLatestValNo) Then
            iCurrValNo = CInt(iLatestValNo)
            For Each drJS As DataRow In myTenSorJobs.dsTenSoR.Tables("JobSheet").Rows
                If Not drJS.RowState = DataRowState.Deleted Then
                    ' With a latest number of 3, Valuation comes from the item's row for valuation
                    ' 3 and LastValuation from its row for valuation 2. When there is no row for
                    ' 3, both are cleared, even if a row for 2 exists.
                    Dim drVAL() As DataRow = myTenSorJobs.dsTenSoR.Tables("Valuations").Select("ValuationNo=" & iLatestValNo & " AND " & "Item='" & drJS("Item") & "'")
                    Dim drVALPrev() As DataRow = myTenSorJobs.dsTenSoR.Tables("Valuations").Select("ValuationNo=" & iLatestValNo - 1 & " AND " & "Item='" & drJS("Item") & "'")
                    If drVAL.GetLength(0) = 0 Then
                        drJS("Valuation") = DBNull.Value
                        drJS("LastValuation") = DBNull.Value
                    Else
                        drJS("Valuation") = drVAL(0)("Qty")
                        If drVALPrev.GetLength(0) = 0 Then
                            drJS("LastValuation") = DBNull.Value
                        Else
                            drJS("LastValuation") = drVALPrev(0)("Qty")
                            Console.WriteLine("LastValuation set to " & drJS("LastValuation") & " for ValNo #" & iLatestValNo)
                        End If
                    End If

                End If
            Next drJS
        Else
            ' Starting at 1 means the first save creates the item rows for valuation 1.
            iCurrValNo = 1 'we are starting with a fresh valuations table and it is probably the first valuation
            For Each drJS As DataRow In myTenSorJobs.dsTenSoR.Tables("JobSheet").Rows
                If Not drJS.RowState = DataRowState.Deleted Then
                    drJS("Valuation") = DBNull.Value
                    drJS("LastValuation") = DBNull.Value
                End If
            Next drJS
        End If
        Console.WriteLine("SetValuationVis took : " & DateTime.Now.Ticks - liTicks & " and finished at " & DateTime.Now)
    End Sub

    ''' <summary>
    ''' For each current row whose Item starts with "RATE-" or "RATERG", finds the Rates row for its
    ''' Code and iContID and decrypts its Rate into that contractor's column. At least one matching
    ''' Rates row must exist.
    ''' </summary>
    Friend Overrides Sub SetThisRateCol()
        Dim liTicks As Long = DateTime.Now.Ticks
        Dim strChangeCol As String
        Dim drRates() As DataRow 'moved it up here (still local)
        For Each drV As DataRow In myTenSorJobs.dsTenSoR.Tables("JobSheet").Select("Item Like 'RATE-*' OR Item Like 'RATERG*'", "", DataViewRowState.CurrentRows)
            ' Code is inserted without quotes, so Coding is matched as a number.
            drRates = myTenSorJobs.dsTenSoR.Tables("Rates").Select("Coding = " & drV("Code") & " AND ContID=" & iContID)
            strChangeCol = "Col" & iContID.ToString
            drV(strChangeCol) = Me.myTenSorJobs.Decrypt(CStr(drRates(0)("Rate")))
            ' If the column ends up null after decryption, a version-dependent negative value is
            ' stored instead.
            If IsDBNull(drV(strChangeCol)) Then
                If Me.myTenSorJobs.iCurrJobVersion < 6 Then
                    drV(strChangeCol) = -999.0
                Else
                    drV(strChangeCol) = -214747.99
                End If
            End If
        Next drV
        Console.WriteLine("SetThisRateCol took : " & DateTime.Now.Ticks - liTicks & " and finished at " & DateTime.Now)
    End Sub
    ''' <summary>
    ''' Copies the grid's Valuation quantities into the Valuations table under iCurrValNo. It does
    ''' not persist them; mnusSaveJob_Click does that through myTenSorJobs.Update.
    ''' </summary>
    Private Sub SaveValuationsData()
        Dim cc As DataGridCell = Me.dgJobSheet.CurrentCell
        ' Moving the current cell to another row and back ends any edit in progress, so its text
        ' reaches the row before it is copied. When the grid has only one row, focus goes to the
        ' tree instead.
        If cc.RowNumber = 0 Then
            If dv.Count > 1 Then
                Me.dgJobSheet.CurrentCell = New DataGridCell(1, 0)
            Else
                Me.tvSites.Select()
            End If
        Else
            Me.dgJobSheet.CurrentCell = New DataGridCell(0, 0)
        End If
        Me.dgJobSheet.Select()
        Me.dgJobSheet.CurrentCell = cc

        For Each drJS As DataRow In myTenSorJobs.dsTenSoR.Tables("JobSheet").Rows
            ' Only rows that have an original Quantity are filed. An existing row for this
            ' valuation number is updated; otherwise a new row is created, stamped with the
            ' current time. A null Valuation is stored as a null Qty.
            If drJS.RowState <> DataRowState.Deleted AndAlso Not IsDBNull(drJS("Quantity")) Then
                Dim drVAL() As DataRow = myTenSorJobs.dsTenSoR.Tables("Valuations").Select("ValuationNo=" & CStr(iCurrValNo) & " AND " & "Item='" & drJS("Item") & "'")
                If drVAL.GetLength(0) = 0 Then
                    Dim drThis As DataRow = myTenSorJobs.dsTenSoR.Tables("Valuations").NewRow
                    drThis("Item") = drJS("Item")
                    drThis("ValuationNo") = iCurrValNo
                    drThis("Qty") = drJS("Valuation")
                    drThis("rcdCreationDate") = Date.Now
                    myTenSorJobs.dsTenSoR.Tables("Valuations").Rows.Add(drThis)
                Else
                    drVAL(0)("Qty") = drJS("Valuation")
                End If

            End If
        Next drJS

    End Sub

    Public Overrides Sub frmJobs_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        ' Whether Save is enabled serves as the unsaved-changes flag.
        If mnusSaveJob.Enabled() Then
            Dim JobName As String
            JobName = CStr(myTenSorJobs.dsTenSoR.Tables("JobDetails").Rows(0)("RoadNames"))
            If JobName = sNOTSETYET Then JobName = myTenSorJobs.JobFile

            Dim rslt As DialogResult = MessageBox.Show("There have been changes to this valuation (" & JobName & "). Do you want to save them? Pressing No will revert the file to its previous state.", "TenSoR Save Enquiry", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
            Select Case rslt
                Case DialogResult.Yes
                    ' PerformClick runs mnusSaveJob_Click, which copies the quantities again
                    ' before calling Update. Choosing No closes without either step, and Cancel
                    ' stops the form from closing.
                    SaveValuationsData()
                    mnusSaveJob.PerformClick()
                Case DialogResult.Cancel
                    e.Cancel = True
            End Select
        End If

        If Not e.Cancel Then
            ' Selecting the root runs tvSites_AfterSelect, which starts a new UpdateSumBoxes
            ' thread. Tender By Rate is disabled here, and RateSumRoutine turns it back on.
            If tvSites.SelectedNode IsNot tvSites.Nodes(0) Then
                mnusRptTenderByRate.Enabled = False
                tvSites.SelectedNode = tvSites.Nodes(0)
                ' This waits until the UpdateSumBoxes thread started by selecting the root node
                ' has ended, so the totals cover the whole job before CurrJobValue is read below.
                Do
                    Application.DoEvents()
                Loop While thr IsNot Nothing AndAlso thr.IsAlive
            End If
            ' CurrJobValue is updated from JobResults.
            Dim drJ() As DataRow = frmMain.tAud.dsTenSoR.Tables("Jobs").Select("JobFileName='" & myTenSorJobs.JobFile.Replace("'", "''") & "'")
            Dim drV() As DataRow
            ' Jobs on version 13 are priced from Price2; all others use Price. Sorting by
            ' cntDisqual, then cntDoesntDo, then price puts first the contractor with the fewest
            ' disqualifications, then the fewest items not done, then the cheapest.
            If myTenSorJobs.iCurrJobVersion = 13 Then
                drV = myTenSorJobs.dsTenSoR.Tables("JobResults").Select("", "cntDisqual , cntDoesntDo , Price2")
            Else
                drV = myTenSorJobs.dsTenSoR.Tables("JobResults").Select("", "cntDisqual , cntDoesntDo , Price")
            End If

            ' With no results, the audit value is set to 0. With no ContID on the job, the
            ' top-ranked price is used; otherwise that contractor's own result row is used.
            If drV.GetLength(0) = 0 Then
                UpdateAudit("CurrJobValue", 0)
            Else
                If IsDBNull(drJ(0)("ContID")) Then
                    If myTenSorJobs.iCurrJobVersion = 13 Then
                        UpdateAudit("CurrJobValue", drV(0)("Price2"))
                    Else
                        UpdateAudit("CurrJobValue", drV(0)("Price"))
                    End If
                Else
                    If myTenSorJobs.iCurrJobVersion = 13 Then
                        drV = myTenSorJobs.dsTenSoR.Tables("JobResults").Select("ContID=" & drJ(0)("ContID"), "cntDisqual , cntDoesntDo , Price2")
                        UpdateAudit("CurrJobValue", drV(0)("Price2"))
                    Else
                        drV = myTenSorJobs.dsTenSoR.Tables("JobResults").Select("ContID=" & drJ(0)("ContID"), "cntDisqual , cntDoesntDo , Price")
                        UpdateAudit("CurrJobValue", drV(0)("Price"))
                    End If
                End If
            End If

            ' These sizes are read back as the column widths in ReLoadJobSheetStyles, where any
            ' value below 15 falls back to the default.
            M_AppSett.SaveSetting(TenSoRPrefs.FormSizeJobsHeight, CStr(Me.Height))
            M_AppSett.SaveSetting(TenSoRPrefs.FormSizeJobsWidth, CStr(Me.Width))
            M_AppSett.SaveSetting(TenSoRPrefs.ControlSizeJobSheetHeight, dgJobSheet.Height)

            M_AppSett.SaveSetting(TenSoRPrefs.ControlSizeSiteTreeWidth, CStr(Me.tvSites.Width))
            M_AppSett.SaveSetting(TenSoRPrefs.ControlSizeSoRTreeWidth, CStr(Me.TreeView1.Width))

            M_AppSett.SaveSetting(TenSoRPrefs.ControlSizeJobSheetColComments, CStr(dgJobSheet.TableStyles(0).GridColumnStyles.Item("Comments").Width))
            M_AppSett.SaveSetting(TenSoRPrefs.ControlSizeJobSheetColQuantity, CStr(dgJobSheet.TableStyles(0).GridColumnStyles.Item("Quantity").Width))
            M_AppSett.SaveSetting(TenSoRPrefs.ControlSizeJobSheetColRateCode, CStr(dgJobSheet.TableStyles(0).GridColumnStyles.Item("mCode").Width))
            ' The style holds only one of "Description" and "English", so looking up the other one
            ' fails, and the Try discards that failure.
            Try
                M_AppSett.SaveSetting(TenSoRPrefs.ControlSizeJobSheetColRateDescsC, CStr(dgJobSheet.TableStyles(0).GridColumnStyles.Item("Description").Width))
            Catch
            End Try
            Try
                M_AppSett.SaveSetting(TenSoRPrefs.ControlSizeJobSheetColRateDescsE, CStr(dgJobSheet.TableStyles(0).GridColumnStyles.Item("English").Width))
            Catch
            End Try
            Try
                M_AppSett.SaveSetting(TenSoRPrefs.ControlSizeJobSheetColValuation, CStr(dgJobSheet.TableStyles(0).GridColumnStyles.Item("Valuation").Width))
            Catch
            End Try
            M_AppSett.SaveSetting(TenSoRPrefs.ControlSizeJobSheetColSiteName, CStr(dgJobSheet.TableStyles(0).GridColumnStyles.Item("SiteName").Width))
            M_AppSett.SaveSetting(TenSoRPrefs.ControlSizeJobSheetColUnit, CStr(dgJobSheet.TableStyles(0).GridColumnStyles.Item("Unit").Width))
        End If
    End Sub
    ''' <summary>
    ''' Only rows whose Item starts with "RATE-" or "RATERG" accept a valuation. On other rows the
    ''' Valuation column is made read-only as the current cell moves.
    ''' </summary>
    Public Overrides Sub dgJobSheet_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim rowV As DataRowView 'This will dramatically improve performance:
        rowV = Me.myBMB.Current
        Try
            dgJobSheet.TableStyles("JobSheet").GridColumnStyles.Item("Valuation").ReadOnly = Not rowV.Item("Item").ToString.StartsWith("RATE-") And Not rowV.Item("Item").ToString.StartsWith("RATERG")
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("Error in Valuation content.Please contact GARRADEX with details of this Job and the error code: VALccg001.", "TenSoR - Error", MessageBoxButtons.OK)
        End Try
        If dgJobSheet.TableStyles("JobSheet").GridColumnStyles.Item(dgJobSheet.CurrentCell.ColumnNumber).HeaderText = "Valuation" Then
            ' Maps the position into the range 0 to Count-1. A position already in range is
            ' unchanged: position 3 of 10 rows gives 13 Mod 10, which is 3.
            Me.myBMB.Position = (Me.myBMB.Position + Me.myBMB.Count) Mod Me.myBMB.Count
        End If
    End Sub

    ''' <summary>
    ''' Uses the count of deleted rows in the table to mark the job as changed. When the count grows
    ''' past miCountDelRows, Save is enabled and the count is stored. The totals are then recomputed
    ''' on the UI thread.
    ''' </summary>
    Public Overrides Sub myBMB_PosChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        'OK, this is a slight performance issue. Putting in checks when Positions change and reviewing all the total jobsheet rows.
        If Not mnusSaveJob.Enabled Then
            Dim iCountNewRows As Integer = CType(dgJobSheet.DataSource, DataView).Table.Select("", "", DataViewRowState.Deleted).Length
            If iCountNewRows > miCountDelRows Then
                mnusSaveJob.Enabled = True 'changes have been made
                miCountDelRows = iCountNewRows
            End If
        End If
        Me.UpdateSumBoxes()

    End Sub

    ''' <summary>
    ''' The order matters: grid quantities go into Valuations first, then the whole dataset is
    ''' persisted, and only then is the changed flag cleared.
    ''' </summary>
    Public Overrides Sub mnusSaveJob_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.SaveValuationsData()
        Me.Cursor = Cursors.WaitCursor
        myTenSorJobs.Update()
        Me.mnusSaveJob.Enabled = False
        Me.Cursor = Cursors.Default
    End Sub

    Public Overrides Sub mnusRptTenderByRate_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If myTenSorJobs.dsTenSoR.Tables("JobSheet").Rows.Count > 0 Then

            Dim tbr As New TenSoRTenderByRateReport
            With Me.ProgressBar1
                ' One progress step per job sheet row plus fixed steps, so 40 rows give a maximum
                ' of 58.
                .Maximum = (13 + myTenSorJobs.dsTenSoR.Tables("JobSheet").Rows.Count + 5)
                .Value = 0
            End With
            Dim iRateCont As Integer = iContID

            ' The report needs rates from the contractor for the current job version; without them
            ' the user is told why and the method exits.
            If myTenSorJobs.dsTenSoR.Tables("Rates").Select("Version=" & myTenSorJobs.iCurrJobVersion & " AND ContID=" & iRateCont).Length > 0 Then
                ' Turns ThisRate into a copy of the contractor's column (for example "Col7"), so
                ' ThismRate and ThisSum follow that contractor's rates. The expression stays on
                ' the table after the report.
                myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns("ThisRate").Expression = "Col" & iRateCont.ToString
                tbr.ContID = New TensPrintDoc.TBRrptObj(iRateCont)

                Dim drCs() As DataRow = myTenSorJobs.dsTenSoR.Tables("Contractors").Select("ContID=" & iRateCont)
                tbr.ContName = New TensPrintDoc.TBRrptObj(CStr(drCs(0)("ContName")))
                ' The job's value before range markups, as the job window's pricing of every contractor keeps it.
                For Each c As ContractorJobCalc2017 In myTenSorJobs.CalculateJobValue()
                    ' If no contractor in the calculation matches, JobValue is not set here.
                    If c.ContID = iRateCont Then tbr.JobValue = c.JobValueExcRanges
                Next
                tbr.JobVersion = myTenSorJobs.iCurrJobVersion
                ' The same handler serves both menu items; the no-values report is recognised by
                ' matching the menu item's text.
                tbr.IsNoValues = (CType(sender, MenuItem).Text = mnusRptTenderByRateNoValues.Text)
                With Me.ProgressBar1
                    .Value += 1
                End With
            Else
                MessageBox.Show("Your favourite Contractor has not submitted rates for this Job Version. Thus TenSoR cannot show this report, as the rates are needed.", "TenSoR - Cannot Show Report", MessageBoxButtons.OK)
                Exit Sub
            End If
            DoTenderByRateReport(tbr, Me.ProgressBar1)

        End If
    End Sub

    Public Overrides Sub mnusRankedSummary_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Needs the root node to have at least one child node.
        tvSites.SelectedNode = tvSites.Nodes(0).Nodes(0)
        ' Waits for the UpdateSumBoxes thread started by that selection to end before the next
        ' selection starts another, handling its calls back to this window meanwhile.
        Do While Me.thr.IsAlive : Application.DoEvents() : Loop
        tvSites.SelectedNode = tvSites.Nodes(0)
        Do While Me.thr.IsAlive : Application.DoEvents() : Loop
        Dim rptRS As New TenSoRRankedSummaryReport
        With Me.ProgressBar1
            ' One progress step per JobResults row plus fixed steps.
            .Maximum = (13 + myTenSorJobs.dsTenSoR.Tables("JobResults").Rows.Count + 5)
            .Value = 0
        End With
        rptRS.colTitle = New TensPrintDoc.TBRrptObj("Ranked Summary Report", True, New Font("Arial", 24, FontStyle.Bold, GraphicsUnit.Point), New SolidBrush(Color.Blue), New SolidBrush(Color.Transparent), TensPrintDoc.TenSoRAlign.Left, True)
        With Me.ProgressBar1
            .Value += 1
        End With
        Dim drJS As DataRow = myTenSorJobs.dsTenSoR.Tables("JobDetails").Rows(0)
        Dim sFooterVal As String = DateTime.Now.ToShortDateString & " - " & drJS("RoadNames") & Chr(13) & Chr(10) & drJS("Description")
        rptRS.colFooter = New TensPrintDoc.TBRrptObj(sFooterVal, True, New Font("Arial", 10, FontStyle.Regular, GraphicsUnit.Point), New SolidBrush(Color.Blue), New SolidBrush(Color.Transparent), TensPrintDoc.TenSoRAlign.Left, True)
        With Me.ProgressBar1
            .Value += 1
        End With

        rptRS.colContLine = New TensPrintDoc.TBRrptObj("ContLine", True, New Font("Arial", 10, FontStyle.Regular, GraphicsUnit.Point), New SolidBrush(Color.Black), New SolidBrush(Color.Transparent), TensPrintDoc.TenSoRAlign.Left, True)
        With Me.ProgressBar1
            .Value += 1
        End With

        ' A working table holding the current JobResults rows in ranked order, with the version-13
        ' price copied into a single Price column.
        Dim dtRpt As New DataTable("TemprptDT")
        dtRpt.Columns.Add("ContName", GetType(String))
        dtRpt.Columns.Add("Price", GetType(Double))
        dtRpt.Columns.Add("cntDoesntDo", GetType(Integer))
        dtRpt.Columns.Add("cntDisQual", GetType(Integer))
        Dim drV() As DataRow
        If myTenSorJobs.iCurrJobVersion = 13 Then
            drV = myTenSorJobs.dsTenSoR.Tables("JobResults").Select("", "cntDisQual , cntDoesntDo , Price2", DataViewRowState.CurrentRows)
        Else
            drV = myTenSorJobs.dsTenSoR.Tables("JobResults").Select("", "cntDisQual , cntDoesntDo , Price", DataViewRowState.CurrentRows)
        End If

        Dim drDT As DataRow
        For i As Integer = 0 To drV.GetLength(0) - 1
            drDT = drV(i)
            Dim drNDT As DataRow = dtRpt.NewRow
            drNDT("ContName") = drDT("ContName")
            If myTenSorJobs.iCurrJobVersion = 13 Then
                drNDT("Price") = drDT("Price2")
            Else
                drNDT("Price") = drDT("Price")
            End If

            drNDT("cntDoesntDo") = drDT("cntDoesntDo")
            drNDT("cntDisQual") = drDT("cntDisQual")
            dtRpt.Rows.Add(drNDT)
            With Me.ProgressBar1
                .Value += 1
            End With
        Next i

        Console.WriteLine("Report Table has " & dtRpt.Rows.Count & " rows")
        rptRS.DataTable = dtRpt
        ' The third argument is the horizontal offset of each report column; each is as wide as the
        ' gap to the next, and the last takes the reports' usual width of 75.
        rptRS.Columns.Add(New ReportColumn("Contractor", "ContName", 0, 250))
        rptRS.Columns.Add(New ReportColumn("Price", "Price", 250, 85))
        rptRS.Columns.Add(New ReportColumn("No Rate", "cntDoesntDo", 335, 90))
        rptRS.Columns.Add(New ReportColumn("Nulls", "cntDisQual", 425, 75))

        Console.WriteLine("Completed setup for RankedSummary report")


        ' PrintFromPreview is given the dialog before it is shown. Printer errors and other errors
        ' get separate messages, and the dialog is closed whatever happens.
        Dim dlgPre As New PrintPreviewDialog
        Try
            dlgPre.Document = rptRS
            PrintFromPreview(dlgPre)
            dlgPre.WindowState = FormWindowState.Maximized
            dlgPre.ShowDialog()
        Catch pex As System.Drawing.Printing.InvalidPrinterException
            MessageBox.Show("Printer error caused TenSoR to fail in printing this report.", "TenSoR - Printer problem", MessageBoxButtons.OK)
        Catch ex As System.Exception
            MessageBox.Show("Non-printer related error caused TenSoR to fail in printing this report.", "TenSoR - Print problem", MessageBoxButtons.OK)
        Finally
            dlgPre.Close()
        End Try

        rptRS = Nothing

        With Me.ProgressBar1
            .Value = 0
        End With

    End Sub
    Private Sub MenuItem5_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem5.Click
        ' Passes this form's contractor to ValuationStart.
        ValuationStart(Me.iContID)
    End Sub

    ''' <summary>
    ''' Runs on the thread started in tvSites_AfterSelect and directly from myBMB_PosChanged. The
    ''' original total comes from the audit Jobs row for this file, such as "Original Total:"
    ''' followed by its value.
    ''' </summary>
    Friend Overrides Sub UpdateSumBoxes()
        Me.lblSum2.Tag = "Original Total:" & frmMain.tAud.dsTenSoR.Tables("Jobs").Select("JobFileName='" & myTenSorJobs.JobFile.Replace("'", "''") & "'")(0)("JobValueAtOrderDate")
        Me.lblSum3.Tag = "Valuation Tot:"

        Me.RateSumRoutine(iContID)
    End Sub
    Private Sub frmValuations_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' The EndsWith check stops repeated activations from adding the marker again.
        If Not Me.Text.EndsWith("(v)") Then Me.Text &= "(v)"
    End Sub

    Private Sub frmValuations_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Rate comparison and rate deletion are hidden on this form, and both reports start
        ' enabled.
        Me.mnusCompareRates.Visible = False
        Me.mnusRptTenderByRate.Enabled = True
        Me.mnusRankedSummary.Enabled = True
        Me.mnusDelRate.Visible = False

    End Sub
    ''' <summary>
    ''' Runs the base routine, then re-enables Tender By Rate, which the closing handler disables
    ''' before it selects the root node.
    ''' </summary>
    Public Overrides Sub RateSumRoutine(ByVal WhichContrToShow As Integer)
        Console.WriteLine("frmValuations.RateSumRoutine extender")
        MyBase.RateSumRoutine(WhichContrToShow)
        Me.mnusRptTenderByRate.Enabled = True
    End Sub

End Class
