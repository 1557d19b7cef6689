' Prepares the job's DataSet and its job-sheet grid after a job file loads. LoadUpRelationships
' links the rate, valuation, site and subsite tables. Before linking, it adds placeholder parent
' rows for child keys that have no parent, and it logs and reports any keys it cannot repair.
' LoadUpJobSheet then adds lookup, rate and computed columns to JobSheet, builds the grid style
' and fills those columns through the Set routines. It also lets the user recode or delete lines
' whose code has no rate description, and binds the grid to a sorted view. The relations must
' exist before LoadUpJobSheet runs, because its expression column and child-row lookups go through
' rSSites and RateDescs.
Imports System.Windows.Forms

Partial Public Class frmJobs
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region

#Region " Variables "

#End Region

#Region " basic Row Handling Support "



#End Region

#Region " JobSheet Load/Assoc&Lookups "

    ''' <summary>
    ''' Adds five relations to dsTenSoR. The three rate relations are made without constraints, so
    ''' codes with no match are allowed. The two site relations are made with constraints, and each
    ''' is preceded by a check that adds missing parent rows, because adding a foreign-key
    ''' constraint over orphaned child rows throws. Returns True only when both checks pass. Once a
    ''' check fails, result stays False and every later constrained relation is skipped too, while
    ''' repairs are summed up in one message at the end.
    ''' </summary>
    Friend Function LoadUpRelationships() As Boolean

        Dim result As Boolean = True
        Dim myDR As DataRelation
        Dim str2Add As String = String.Empty

        'First one is a is it needed as nested dataset as it has a one to many showing where the Rates for a rate can be found in the valuations table
        myDR = New DataRelation("ContrRates",
                                myTenSorJobs.dsTenSoR.Tables("TheBigTable").Columns("Coding"),
                                myTenSorJobs.dsTenSoR.Tables("Rates").Columns("Coding"), False)
        myTenSorJobs.dsTenSoR.Relations.Add(myDR)

        'Second one is a NO NO NO- needs to be nested as it relates Rates data (BigTable) to relevant JobSheet Line
        myDR = New DataRelation("RateDescs",
                                myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns("Code"),
                                myTenSorJobs.dsTenSoR.Tables("TheBigTable").Columns("Coding"), False)
        ' RateDescs makes JobSheet the parent of TheBigTable rows on Code = Coding; LoadUpJobSheet
        ' and SetThisMarkUp_CalcMethods reach a line's rate data through GetChildRows of this
        ' relation.
        myTenSorJobs.dsTenSoR.Relations.Add(myDR)

        'Third one is a NO NO NO- needs to be nested as it relates Rates data (BigTable) to relevant JobSheet Line
        myDR = New DataRelation("RateValus",
                                myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns("Item"),
                                myTenSorJobs.dsTenSoR.Tables("Valuations").Columns("Item"), False)
        myTenSorJobs.dsTenSoR.Relations.Add(myDR)

        'Now trying the A and A' tables.A=SubSites B=SubSites' , B' = JobSheet. BUT Version 5 & 6 Where A could be Sites

        Select Case LoadUpRelationships_Verify(myTenSorJobs.dsTenSoR.Tables("SubSites"), myTenSorJobs.dsTenSoR.Tables("JobSheet"), "SSiteID")
            Case VerificationResult.CouldntVerify
                ' Both tables are cut down to their distinct key values with ToTable(True, key),
                ' so column 0 of each table the handler receives is the key column.
                LoadUpRelationships_HandleFailedDatarelation(myTenSorJobs.dsTenSoR.Tables("SubSites").DefaultView.ToTable(True, "SSiteID"), myTenSorJobs.dsTenSoR.Tables("JobSheet").DefaultView.ToTable(True, "SSiteID"))
                result = False
            Case VerificationResult.VerifiedAfterCorrection
                str2Add &= "Add Subsite(s) to fix some orphaned JobSheet rows."
        End Select
        ' A failed check leaves JobSheet without rSSites, and its orphaned rows stay unlinked.
        If result = True Then
            myDR = New DataRelation("rSSites",
                                    myTenSorJobs.dsTenSoR.Tables("SubSites").Columns("SSiteID"),
                                    myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns("SSiteID"), True)
            myTenSorJobs.dsTenSoR.Relations.Add(myDR)
        End If

        ' The same check one level up: Sites must hold every SiteID used by SubSites, including
        ' placeholder SubSites rows just added. If SiteID is a String column, such a row carries
        ' "#*SiteID_AutoCreatedByTenSoR", and this check then adds that key to Sites.
        Select Case LoadUpRelationships_Verify(myTenSorJobs.dsTenSoR.Tables("Sites"), myTenSorJobs.dsTenSoR.Tables("SubSites"), "SiteID")
            Case VerificationResult.CouldntVerify
                LoadUpRelationships_HandleFailedDatarelation(myTenSorJobs.dsTenSoR.Tables("Sites").DefaultView.ToTable(True, "SiteID"), myTenSorJobs.dsTenSoR.Tables("SubSites").DefaultView.ToTable(True, "SiteID"))
                result = False
            Case VerificationResult.VerifiedAfterCorrection
                str2Add &= "Add Site(s) to fix some orphaned Subsite rows."
        End Select

        ' Tested after both checks, so a failure in the SubSites check also keeps rSites from
        ' being made.
        If result = True Then
            myDR = New DataRelation("rSites",
                                    myTenSorJobs.dsTenSoR.Tables("Sites").Columns("SiteID"),
                                    myTenSorJobs.dsTenSoR.Tables("SubSites").Columns("SiteID"), True)
            myTenSorJobs.dsTenSoR.Relations.Add(myDR)
        End If

        If String.IsNullOrEmpty(str2Add) = False Then
            MsgBox("In loading this file, TenSoR had to make the following additions to correct errors:" & str2Add, MsgBoxStyle.OkOnly, "Slight errors in File auto-corrected")
        End If

        Return result
    End Function

    ''' <summary>
    ''' Compares key values as strings, and every child key the parent lacks gets a new parent row.
    ''' In that row the key is set, String columns get a marker text and DateTime columns get the
    ''' current time. Example: parent SSiteIDs {1,2} and child {2,3,3} leave {3}, so one SubSites
    ''' row with SSiteID 3 is added. A parent column of any other type makes every such row
    ''' unaddable, and the value set for the last missing key is the one returned.
    ''' </summary>
    Private Function LoadUpRelationships_Verify(ByRef pDT_Parent As DataTable, ByRef pDT_Child As DataTable, sKeyFieldName As String) As VerificationResult
        Dim returnValue As VerificationResult = VerificationResult.VerifiedOK
        Try
            Dim hsParent As HashSet(Of String) = GetHashSetOfKeyFieldName(pDT_Parent, sKeyFieldName)
            Dim hsChild As HashSet(Of String) = GetHashSetOfKeyFieldName(pDT_Child, sKeyFieldName)
            ' ExceptWith leaves only the child keys with no parent; repeats were already collapsed
            ' by the HashSet, so each missing key gets one new row.
            hsChild.ExceptWith(hsParent)
            If hsChild.Count > 0 Then
                For Each sSSiteinJobSheetNotInSubSites As String In hsChild
                    Dim drNewRow As DataRow = pDT_Parent.NewRow()
                    Dim bExceptionRaised As Boolean = False
                    For Each dcSS As DataColumn In pDT_Parent.Columns
                        ' The key column takes the missing value itself, so the orphaned child
                        ' rows match once the row is added.
                        If dcSS.ColumnName = sKeyFieldName Then
                            drNewRow(dcSS.ColumnName) = sSSiteinJobSheetNotInSubSites
                        Else 'all other fields are text at present as as solely used to report correct location back to user
                            Select Case (dcSS.DataType.Name)
                                Case "String"
                                    ' A column named Area, for example, receives
                                    ' "#*Area_AutoCreatedByTenSoR".
                                    drNewRow(dcSS.ColumnName) = "#*" & dcSS.ColumnName & "_AutoCreatedByTenSoR"
                                Case "DateTime"
                                    drNewRow(dcSS.ColumnName) = System.DateTime.Now
                                Case Else
                                    ' Any other column type is left unfilled, and the flag stops
                                    ' this row from being added.
                                    Console.WriteLine("LoadUpRelationships_Verify DataType to add to Case:" & dcSS.DataType.Name)
                                    bExceptionRaised = True
                            End Select
                        End If
                    Next
                    If bExceptionRaised = False Then
                        pDT_Parent.Rows.Add(drNewRow)
                        returnValue = VerificationResult.VerifiedAfterCorrection
                    Else
                        returnValue = VerificationResult.CouldntVerify
                    End If
                Next
            End If
        Catch ex As Exception
            ' Any exception breaks into an attached debugger if one is present, and otherwise is
            ' dropped, so the function returns the result reached before it.
            If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Break()
        End Try
        Return returnValue
    End Function

    ''' <summary>
    ''' Keys are compared through ToString, so a DBNull key becomes an empty string, and repeated
    ''' keys count once.
    ''' </summary>
    Private Function GetHashSetOfKeyFieldName(ByVal pDT As DataTable, sKeyFieldName As String) As HashSet(Of String)
        Dim returnValue As New HashSet(Of String)
        For Each dr As DataRow In pDT.Rows
            returnValue.Add(dr(sKeyFieldName).ToString)
        Next
        Return returnValue
    End Function
    ''' <summary>
    ''' Collects each secondary key with no match in the primary table. It then writes every full
    ''' row of the dataset table holding that key to a log file beside the job, and alerts the user.
    ''' Nothing is written when no key is orphaned.
    ''' </summary>
    Private Sub LoadUpRelationships_HandleFailedDatarelation(ByVal pPrimaryDT As DataTable, ByVal pSecondaryDT As DataTable)
        Dim drError As DataRow
        Dim lstAbnormalities As New List(Of String)
        Try
            For Each drError In pSecondaryDT.Rows
                ' Single quotes are doubled so a key such as A'B stays one string literal in the
                ' Select filter; the list check keeps each key only once.
                If pPrimaryDT.Select(pPrimaryDT.Columns.Item(0).ColumnName & "='" & drError.Item(0).ToString.Replace("'", "''") & "'").Length = 0 AndAlso lstAbnormalities.Contains(drError.Item(0).ToString) = False Then
                    lstAbnormalities.Add(drError.Item(0).ToString)
                End If
            Next

            If lstAbnormalities.Count > 0 Then
                ' The file name is DataPath plus the JobPath setting plus ".log";
                ' StreamWriter(path) overwrites any earlier log of that name.
                Dim sw As New System.IO.StreamWriter(myTenSorJobs.DataPath & M_AppSett.GetSetting(TenSoRPrefs.JobPath) & ".log")

                sw.WriteLine("Table: " & pSecondaryDT.TableName)
                ' The header and rows come from the full dataset table, not from the one-column
                ' distinct table passed in, so the log shows every field of the orphaned rows.
                For Each dcLog As DataColumn In myTenSorJobs.dsTenSoR.Tables(pSecondaryDT.TableName).Columns
                    sw.Write(dcLog.ColumnName & ", ")
                Next
                sw.WriteLine()

                For Each sAbnormality As String In lstAbnormalities
                    ' Filtering the full table by the primary key column's name works because both
                    ' distinct tables were built on the same key name.
                    For Each drError In myTenSorJobs.dsTenSoR.Tables(pSecondaryDT.TableName).Select(pPrimaryDT.Columns.Item(0).ColumnName & "='" & sAbnormality.Replace("'", "''") & "'")
                        For Each oWriteVal As Object In drError.ItemArray
                            sw.Write(oWriteVal.ToString & ", ")
                        Next
                        sw.WriteLine()
                    Next
                Next

                sw.Flush()
                sw.Close()

                MsgBox("[LUR -Error] This is a failure to link between the " & pPrimaryDT.TableName & " and the " & pSecondaryDT.TableName & ". Details are in a newly created error file, with the job file.", MsgBoxStyle.Critical, "TenSoR - Error in Relationships")
            End If
        Catch ex As Exception
            If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Break()
        End Try

    End Sub

    ''' <summary>
    ''' The column set-up runs only while the grid has no JobSheet style. ReLoadJobSheetStyles adds
    ''' that style, so later calls go straight to rebuilding the view, and the columns are never
    ''' added a second time, which would throw.
    ''' </summary>
    Public Overridable Sub LoadUpJobSheet()

        If dgJobSheet.TableStyles.Contains("JobSheet") = False Then
            'New Methodology of JobSheet Usage- Jan2005
            '
            'ALL Jobsheet related operational Lookups done through the JobSheet table of the DataSet.
            'Benefits: 
            '   - All added columns done through a reference to the Jobsheet table. A call to say the Rates table would be unnec.
            '   - Needed columns from the Rates table only add to the memory hog as there needs to be a Row from Rates table for every call to JobSheet to lookup that item
            '   - Should aid calculations. ie use SQL-like command to sum all in a Jobsheet that match a criteria
            '
            'Uses:
            '   - Initially for populating 'This Rates' column in Jobsheet (previously dgThisJobSheet Datagrid Show
            '   - Lookups: Will be to aid Rates Descriptions...
            '   - Lookups: will be on SSites: ie which jobsheet rows are linked with which subsites
            '
            'Methodology:
            '   - JobSheet table columns CAN be added. NOT the heavy-weight columns

            myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns.Add("SiteName", GetType(String))
            ' Expression column: Parent with no relation name needs JobSheet to have exactly one
            ' parent relation, which rSSites supplies, so SiteID follows the line's subsite.
            myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns.Add("SiteID", GetType(String), "Parent.SiteID")
            myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns.Add("mCode", GetType(Double))
            ' The description column is titled English or Description from a setting;
            ' ReLoadJobSheetStyles reads the same setting when it maps the grid column.
            Dim sRateDescColTitle As String = CStr(IIf(M_AppSett.GetSetting(TenSoRPrefs.EnglishDescriptions) = "True", "English", "Description"))
            myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns.Add(sRateDescColTitle, GetType(String))
            myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns.Add("Unit", GetType(String))

            myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns.Add("Rate", Type.GetType("System.Decimal"))
            ' RateSum is recomputed by the DataTable whenever Rate or Quantity changes; for
            ' example, Rate 12.50 and Quantity 4 give 50.00.
            myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns.Add("RateSum", Type.GetType("System.Decimal"), "Rate * Quantity")

            'Have to create the dynamic columns that hold the contractor estimate at applicable version:

            For Each drContr As DataRow In myTenSorJobs.dsTenSoR.Tables("Contractors").Rows
                ' A Col<ContID> column is added only for contractors with at least one Rates row
                ' at the job's current version; ContID 7, for example, gives Col7. SetThisRateCol
                ' fills only columns that exist.
                If myTenSorJobs.dsTenSoR.Tables("Rates").Select("Version=" & myTenSorJobs.iCurrJobVersion & " AND ContID=" & drContr.Item("ContID")).Length > 0 Then
                    myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns.Add("Col" & drContr.Item("ContID").ToString, Type.GetType("System.Decimal"))
                End If
            Next

            ' ThismRate is ThisRate with some values counted as 0, and ThisSum multiplies it by
            ' Quantity. Before version 6, a null or any negative rate counts as 0, because null is
            ' replaced by -1, which is below 0. So 12.5 stays 12.5 while -999 becomes 0.
            If myTenSorJobs.iCurrJobVersion < 6 Then
                myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns.Add("ThisRate", Type.GetType("System.Decimal"))
                myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns.Add("ThismRate", Type.GetType("System.Decimal"), "iif(ISNULL(ThisRate,-1)<0,0,ThisRate)")
                myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns.Add("ThisSum", Type.GetType("System.Decimal"), "ThismRate * Quantity")
            Else
                ' From version 6, only null, -214747.77 and -214747.99 become 0, because null
                ' takes the ISNULL default and so matches. Any other negative value, such as -5,
                ' passes through unchanged.
                myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns.Add("ThisRate", Type.GetType("System.Decimal"))
                myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns.Add("ThismRate", Type.GetType("System.Decimal"), "iif((ISNULL(ThisRate,-214747.77)=-214747.77 OR ISNULL(ThisRate,-214747.99)=-214747.99),0,ThisRate)")
                myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns.Add("ThisSum", Type.GetType("System.Decimal"), "ThismRate * Quantity")
            End If

            ' The four mark-up columns exist only when TheBigTable has a Markup column;
            ' SetThisMarkUp_CalcMethods copies their values from there.
            If myTenSorJobs.dsTenSoR.Tables("TheBigTable").Columns.Contains("Markup") = True Then
                myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns.Add("MarkUp", GetType(System.Int32))
                myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns.Add("MarkedUpBy", GetType(System.String))
                myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns.Add("CalcMethod", GetType(System.String))
                myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns.Add("ApplyTo", GetType(System.String))
            End If

            'Goal now is to populate this column in a speedy way....


            ProgressBar1.Value = ProgressBar1.Maximum \ 7
            ' The bar advances in sevenths by integer division; with Maximum 100 the steps are 14,
            ' 28, 42, 56, 70, 84, then 100.
            ReLoadJobSheetStyles()

            ProgressBar1.Value = ProgressBar1.Maximum \ 7 * 2
            SetRateColtoDec()

            ProgressBar1.Value = ProgressBar1.Maximum \ 7 * 3
            SetRateCodeVis()

            ProgressBar1.Value = ProgressBar1.Maximum \ 7 * 4
            SetSiteNameCol()

            ProgressBar1.Value = ProgressBar1.Maximum \ 7 * 5
            SetThisRateCol()

            ProgressBar1.Value = ProgressBar1.Maximum \ 7 * 6
            SetThisMarkUp_CalcMethods()

            ProgressBar1.Value = ProgressBar1.Maximum

        End If


        dgJobSheet.AllowNavigation = False
        ' A new view over current rows, sorted by JobSheetSort; setting AllowNew to False stops
        ' the grid from offering a blank new line.
        dv = New DataView(myTenSorJobs.dsTenSoR.Tables("JobSheet"), String.Empty, JobSheetSort, DataViewRowState.CurrentRows)
        dv.AllowNew = False

        'Check for Missing Descriptions:
        Dim dr As DataRow
        Dim ProblemWithRelationships As Boolean = False
        Dim NeedToMakeNewDescriptions As String = String.Empty
        ' A line with no RateDescs child has a Code with no TheBigTable row; such codes are
        ' gathered into a comma-separated list for an IN filter.
        For Each dr In myTenSorJobs.dsTenSoR.Tables("JobSheet").Select(String.Empty, String.Empty, DataViewRowState.CurrentRows)
            If dr.GetChildRows("RateDescs").Length = 0 Then
                ProblemWithRelationships = True
                NeedToMakeNewDescriptions &= dr.Item("Code") & ","
            End If
        Next
        If ProblemWithRelationships = True Then
            'fish out rows that are problems
            Dim rateCodeTrails As New Dictionary(Of Double, Double)
            ' Each pass rebuilds the filtered view and handles only its first line; deleting or
            ' recoding that line drops it from the filter, so the loop ends when no line is left.
            ' rateCodeTrails records the choice per original code, so the dialog appears once per
            ' code. For example, with three lines of code 1234 where the first is recoded to 1235,
            ' the other two take 1235 without asking.
            While True
                Dim dvDescs As New DataView(myTenSorJobs.dsTenSoR.Tables("JobSheet"), "Code in (" & NeedToMakeNewDescriptions & ")", JobSheetSort, DataViewRowState.CurrentRows)
                If dvDescs.Count > 0 Then
                    dvDescs.AllowEdit = True
                    Dim rvDescLine As DataRowView = dvDescs(0)

                    Dim myDescProbForm As New frmRateNudge(dvDescs, myTenSorJobs.iCurrJobVersion)
                    Dim thisCode As Double = CDbl(rvDescLine.Item("Code"))
                    Dim theResult As frmRateNudge.NudgeResult
                    Dim NewValue As Double
                    If rateCodeTrails.ContainsKey(thisCode) Then
                        ' -9876 is the value this loop stores for a delete choice; any other
                        ' stored value is the replacement code.
                        If rateCodeTrails(thisCode) = -9876 Then
                            theResult = frmRateNudge.NudgeResult.DeleteRow
                        Else
                            theResult = frmRateNudge.NudgeResult.ChangeNumber
                            NewValue = rateCodeTrails(thisCode)
                        End If
                    Else
                        myDescProbForm.ShowDialog()
                        theResult = myDescProbForm.Result
                        NewValue = myDescProbForm.NewRateCode
                    End If
                    Select Case theResult
                        ' NotSetYet is handled like a delete and recorded as one, so later lines
                        ' with the same code are deleted too.
                        Case frmRateNudge.NudgeResult.NotSetYet, frmRateNudge.NudgeResult.DeleteRow
                            If Not rateCodeTrails.ContainsKey(thisCode) Then rateCodeTrails.Add(thisCode, -9876)
                            rvDescLine.Delete()

                        Case frmRateNudge.NudgeResult.ChangeNumber
                            If Not rateCodeTrails.ContainsKey(thisCode) Then rateCodeTrails.Add(thisCode, NewValue)
                            rvDescLine.Item("Code") = NewValue

                    End Select
                Else
                    Exit While

                End If

            End While
            ' The re-coded lines take their new codes' rates, shown codes and mark-ups, as the
            ' lines did above.
            SetRateColtoDec()
            SetRateCodeVis()
            SetThisRateCol()
            SetThisMarkUp_CalcMethods()
            myTenSorJobs.Update()
            NeedsToReDoSiteShow = True
            SetSiteNameCol()

        End If

        ' The grid shows dv under the JobSheet style, whose MappingName is the table name; myBMB
        ' is the binding manager for that same view.
        dgJobSheet.SetDataBinding(dv, String.Empty)
        myBMB = Me.BindingContext(dv, "")

        ProgressBar1.Value = 0
    End Sub

    ''' <summary>
    ''' Replaces the grid's JobSheet style with a freshly built one of six columns: site name, rate
    ''' code, description, unit, quantity and comments. Any earlier style is ended and removed
    ''' first, since a grid's style collection rejects a second style with the same mapping name.
    ''' </summary>
    Public Overridable Sub ReLoadJobSheetStyles()
        'JobSheet Styles
        '
        'ONLY call when grid has AllowNav=False
        'Past Hitch: In changing NavType it lost vis data for some columns. 
        ' Now: Created dgFloatingSheetHasNoBinding as boolean in dg_JobSheet-CurrencyChanged Event
        ' Now: only incomingly setting vis for cols (when floating) that are not laid out in this non short-circuited sub.
        ' Conclusion: The actual dg_DrillSheet gets into such a state that DC table styles reset on
        '             a .Set = bmB.

        If dgJobSheet.TableStyles.Contains("JobSheet") = True Then
            Dim TS1 As DataGridTableStyle = dgJobSheet.TableStyles("JobSheet")
            EndStyleEdit(dgJobSheet, TS1)
            dgJobSheet.TableStyles.Remove(TS1)
        End If

        Dim dgTableStyle As New DataGridTableStyle()
        Dim dgTextColumn As RateColourTextBoxColumn

        dgTableStyle.MappingName = "JobSheet"
        dgTableStyle.AllowSorting = False

        dgTextColumn = New RateColourTextBoxColumn("RateDescs")
        dgTextColumn.Alignment = System.Windows.Forms.HorizontalAlignment.Right
        dgTextColumn.HeaderText = "Site/SSite"
        dgTextColumn.MappingName = "SiteName"
        dgTextColumn.NullText = String.Empty
        dgTextColumn.ReadOnly = True
        dgTextColumn.TextBox.WordWrap = True
        ' A stored width below 15 falls back to the default, including an empty setting that Val
        ' reads as 0; for example, "" gives 95 and "120" gives 120.
        dgTextColumn.Width = IIf(Val(M_AppSett.GetSetting(TenSoRPrefs.ControlSizeJobSheetColSiteName)) < 15, 95, Val(M_AppSett.GetSetting(TenSoRPrefs.ControlSizeJobSheetColSiteName)))
        AddHandler dgTextColumn.WidthChanged, AddressOf SiteNameWidthChange
        dgTableStyle.GridColumnStyles.Add(dgTextColumn)

        dgTextColumn = New RateColourTextBoxColumn("RateDescs")
        dgTextColumn.Alignment = System.Windows.Forms.HorizontalAlignment.Right
        dgTextColumn.HeaderText = "Rate Code"
        dgTextColumn.MappingName = "mCode"
        dgTextColumn.NullText = String.Empty
        ' Pads the code to seven integer digits with up to three decimals, so 1234.5 shows as
        ' 0001234.5.
        dgTextColumn.Format = "0000000.###"
        dgTextColumn.ReadOnly = True
        dgTextColumn.TextBox.WordWrap = True
        dgTextColumn.Width = IIf(Val(M_AppSett.GetSetting(TenSoRPrefs.ControlSizeJobSheetColRateCode)) < 15, 65, Val(M_AppSett.GetSetting(TenSoRPrefs.ControlSizeJobSheetColRateCode)))
        dgTableStyle.GridColumnStyles.Add(dgTextColumn)

        Dim mRateCodeColTitle As String = CStr(IIf(M_AppSett.GetSetting(TenSoRPrefs.EnglishDescriptions) = "True", "English", "Description"))

        ' LoadUpJobSheet adds only the title chosen when the columns were first built. If the
        ' setting has changed since then, the other title's column is added here, so the mapping
        ' below has a column to bind.
        If myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns.Contains(mRateCodeColTitle) = False Then
            myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns.Add(mRateCodeColTitle, GetType(String))
        End If

        dgTextColumn = New JoinChildTextBoxColumn("RateDescs", myTenSorJobs.dsTenSoR.Tables("TheBigTable").Columns(mRateCodeColTitle), "")
        dgTextColumn.Alignment = System.Windows.Forms.HorizontalAlignment.Left
        dgTextColumn.HeaderText = "Rate Description"
        dgTextColumn.MappingName = mRateCodeColTitle 'TBL-Header "Description"
        dgTextColumn.TextBox.WordWrap = True
        If mRateCodeColTitle = "English" Then
            dgTextColumn.Width = IIf(Val(M_AppSett.GetSetting(TenSoRPrefs.ControlSizeJobSheetColRateDescsE)) < 15, 250, Val(M_AppSett.GetSetting(TenSoRPrefs.ControlSizeJobSheetColRateDescsE)))
        Else
            dgTextColumn.Width = IIf(Val(M_AppSett.GetSetting(TenSoRPrefs.ControlSizeJobSheetColRateDescsC)) < 15, 250, Val(M_AppSett.GetSetting(TenSoRPrefs.ControlSizeJobSheetColRateDescsC)))
        End If
        dgTableStyle.GridColumnStyles.Add(dgTextColumn)


        dgTextColumn = New JoinChildTextBoxColumn("RateDescs", myTenSorJobs.dsTenSoR.Tables("TheBigTable").Columns("Unit"), "")
        dgTextColumn.Alignment = System.Windows.Forms.HorizontalAlignment.Right
        dgTextColumn.HeaderText = "Unit"
        dgTextColumn.MappingName = "Unit"
        dgTextColumn.ReadOnly = True
        dgTextColumn.Width = IIf(Val(M_AppSett.GetSetting(TenSoRPrefs.ControlSizeJobSheetColUnit)) < 15, 65, Val(M_AppSett.GetSetting(TenSoRPrefs.ControlSizeJobSheetColUnit)))
        dgTableStyle.GridColumnStyles.Add(dgTextColumn)

        'This one is special is it is the crux of the Area/BQ task
        dgTextColumn = New RateColourTextBoxColumn("RateDescs")
        dgTextColumn.Alignment = System.Windows.Forms.HorizontalAlignment.Right
        ' The n4 format shows four decimals with group separators, so 1234.5 appears as 1,234.5000
        ' under an English culture.
        dgTextColumn.Format = "n4"
        dgTextColumn.HeaderText = "Quantity"
        dgTextColumn.MappingName = "Quantity"
        dgTextColumn.NullText = String.Empty
        dgTextColumn.ReadOnly = False
        dgTextColumn.TextBox.WordWrap = True
        dgTextColumn.Width = IIf(Val(M_AppSett.GetSetting(TenSoRPrefs.ControlSizeJobSheetColQuantity)) < 15, 60, Val(M_AppSett.GetSetting(TenSoRPrefs.ControlSizeJobSheetColQuantity)))
        dgTableStyle.GridColumnStyles.Add(dgTextColumn)
        ' Only the two editable columns, Quantity and Comments, get these handlers, so typing in
        ' them is what turns on saving.
        AddHandler dgTextColumn.TextBox.Enter, AddressOf Me.dgJobSheetTB_Enter
        AddHandler dgTextColumn.TextBox.TextChanged, AddressOf Me.dgJobSheetTB_TextChanged

        dgTextColumn = New RateColourTextBoxColumn("RateDescs")
        dgTextColumn.Alignment = System.Windows.Forms.HorizontalAlignment.Left
        dgTextColumn.HeaderText = "Comments"
        dgTextColumn.MappingName = "Comments"
        dgTextColumn.NullText = String.Empty
        dgTextColumn.ReadOnly = False
        dgTextColumn.TextBox.WordWrap = True
        dgTextColumn.TextBox.ScrollBars = ScrollBars.Vertical
        dgTextColumn.Width = IIf(Val(M_AppSett.GetSetting(TenSoRPrefs.ControlSizeJobSheetColComments)) < 15, 250, Val(M_AppSett.GetSetting(TenSoRPrefs.ControlSizeJobSheetColComments)))
        dgTableStyle.GridColumnStyles.Add(dgTextColumn)
        AddHandler dgTextColumn.TextBox.Enter, AddressOf Me.dgJobSheetTB_Enter
        AddHandler dgTextColumn.TextBox.TextChanged, AddressOf Me.dgJobSheetTB_TextChanged

        dgJobSheet.TableStyles.Add(dgTableStyle)
        dgJobSheet.AllowNavigation = False

    End Sub
    ''' <summary>
    ''' Enables saving only once some job-sheet text box has been entered, so text set before any
    ''' Enter, as during binding, leaves the menu unchanged. mEnteredTextBox is not cleared here, so
    ''' after the first Enter every later change counts.
    ''' </summary>
    Friend Sub dgJobSheetTB_TextChanged(sender As Object, e As EventArgs)
        If mEnteredTextBox Is Nothing = False Then
            mnusSaveJob.Enabled = True
        End If
    End Sub

    Friend Sub dgJobSheetTB_Enter(sender As Object, e As System.EventArgs)
        mEnteredTextBox = CType(sender, TextBox)
    End Sub

    ''' <summary>
    ''' Copies MarkUp, MarkedUpBy, CalcMethod and ApplyTo from each line's TheBigTable row. Only a
    ''' line with exactly one RateDescs child is copied, and lines with none or several keep their
    ''' values. Deleted rows are skipped because reading their values or child rows throws. Any
    ''' exception ends the whole pass, breaking into an attached debugger if one is present.
    ''' </summary>
    Friend Overridable Sub SetThisMarkUp_CalcMethods()
        Dim Start As Long = DateTime.Now.Ticks
        Dim dr As DataRow, drc() As DataRow, field As String
        Dim MarkUpFieldList() As String

        Try
            MarkUpFieldList = New String() {"MarkUp", "MarkedUpBy", "CalcMethod", "ApplyTo"}

            For Each dr In myTenSorJobs.dsTenSoR.Tables("JobSheet").Rows
                Select Case dr.RowState
                    Case DataRowState.Deleted
                        Continue For
                End Select
                drc = dr.GetChildRows("RateDescs")
                For Each field In MarkUpFieldList
                    If drc.Length = 1 Then
                        dr(field) = drc(0).Item(field)
                    End If
                Next
            Next
        Catch ex As Exception
            If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Break()
        End Try
        ' Elapsed time is given in ticks of 100 nanoseconds, so 10,000 is one millisecond.
        Console.WriteLine("SetThisMarkUp_CalcMethods took : " & CStr(DateTime.Now.Ticks - Start) & " and finished at " & CStr(DateTime.Now))
    End Sub
    ''' <summary>
    ''' Fills Col&lt;ContID&gt; for lines whose Item starts with "RATE-" or "RATERG". Only Rates rows
    ''' at the current job version are read, so rates from other versions are not used. A null
    ''' decrypted rate becomes -999.0 before version 6, or -214747.99
    ''' from version 6.
    ''' </summary>
    Friend Overridable Sub SetThisRateCol()
        Dim drJobSheetSummary() As DataRow, sThisRateColName As String
        Dim drRate() As DataRow, drJS As DataRow
        Dim iJS As Int32, iRate As Int32
        Dim Start As Long = DateTime.Now.Ticks

        ' Only current rows are scanned; Like with a trailing * matches any Item starting with the
        ' text, so RATE-5 and RATERG2 match while RATE5 does not.
        drJobSheetSummary = myTenSorJobs.dsTenSoR.Tables("JobSheet").Select("Item Like 'RATE-*' OR Item Like 'RATERG*'", String.Empty, DataViewRowState.CurrentRows)

        For iJS = 0 To drJobSheetSummary.Length - 1
            drJS = drJobSheetSummary(iJS)
            ' The Code value is joined into the filter as text, so a Code of 1234.5 under job
            ' version 5 gives "Coding = 1234.5 AND Version=5".
            drRate = myTenSorJobs.dsTenSoR.Tables("Rates").Select("Coding = " & drJS.Item("Code") & " AND Version=" & myTenSorJobs.iCurrJobVersion)
            For iRate = 0 To drRate.Length - 1
                sThisRateColName = "Col" & drRate(iRate).Item("ContID").ToString
                ' Rates rows whose contractor got no column in LoadUpJobSheet are skipped here.
                If myTenSorJobs.dsTenSoR.Tables("JobSheet").Columns.Contains(sThisRateColName) = True Then
                    drJS.Item(sThisRateColName) = myTenSorJobs.Decrypt(CStr(drRate(iRate).Item("Rate")))
                    If IsDBNull(drJS.Item(sThisRateColName)) Then
                        If myTenSorJobs.iCurrJobVersion < 6 Then
                            drJS.Item(sThisRateColName) = -999.0
                        Else
                            drJS.Item(sThisRateColName) = -214747.99
                        End If
                    End If
                End If
            Next
        Next

        Console.WriteLine("SetThisRateCol took : " & CStr(DateTime.Now.Ticks - Start) & " and finished at " & CStr(DateTime.Now))
    End Sub

#End Region

End Class
