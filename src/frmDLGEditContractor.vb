''' <summary>
''' Edits the shared Contractors table through a grid. On load it fills a MaxVersion column for each
''' contractor, builds a default Rankings string for rows that lack one, then binds the table's
''' DefaultView. Selecting exactly one row rebuilds pnlRankings from that row's "#versionþvalue"
''' string, and a changed item writes back into the string and rebuilds the panel. Delete loads
''' every rates version, asks which version to remove, and marks rows deleted in the dataset; Cancel
''' rejects pending changes on both tables. lSelRows links the selection handler, delete and ranking
''' code.
''' </summary>
Public Class frmDLGEditContractor

    ''' <summary>
    ''' Set once at load, false while any frmJobs MDI child is open; the selection handler reads it
    ''' again so reselecting cannot re-enable deletion.
    ''' </summary>
    Private AllowDeleteOfContractor As Boolean = False
    ''' <summary>
    ''' Keeps the rates-loading message to one showing per instance of this dialog.
    ''' </summary>
    Private ShownLoadingRatesMessage As Boolean = False

    Private Sub frmDLGEditContractor_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' The dataset outlives this dialog, so the column is added only on the first opening;
        ' adding a duplicate column name would throw.
        If Not frmMain.t.dsTenSoR.Tables("Contractors").Columns.Contains("MaxVersion") Then
            frmMain.t.dsTenSoR.Tables("Contractors").Columns.Add("MaxVersion", GetType(Integer))
        End If
        Dim rContr As DataRow
        Dim rCol As DataRow
        Dim sRank As String
        For Each rContr In frmMain.t.dsTenSoR.Tables("Contractors").Rows
            ' Recomputed on every load for every contractor, so it reflects rates loaded since the
            ' last opening.
            rContr("MaxVersion") = frmMain.t.GetMaxVersionForContractor(CType(rContr("ContID"), Integer))
            ' An existing Rankings string is kept; only null ones are built here.
            If IsDBNull(rContr("Rankings")) Then
                sRank = String.Empty
                For Each rCol In frmMain.t.dsTenSoR.Tables("VersDates").Rows
                    ' Only versions 15 and up get an entry. With VersDates holding 14, 15 and 16
                    ' and Rank null, the result is "#15þ999#16þ999"; with Rank 3 it is
                    ' "#15þ3#16þ3".
                    If rCol("Vers") >= 15 Then
                        If IsDBNull(rContr("Rank")) Then
                            sRank += "#" & rCol("Vers").ToString().Trim() & "þ" & (999).ToString().Trim
                        Else
                            sRank += "#" + rCol("Vers").ToString().Trim() & "þ" & rContr("Rank").ToString().Trim()
                        End If

                    End If
                Next
                rContr("Rankings") = sRank
            End If
        Next

        dgvContractors.DataSource = frmMain.t.dsTenSoR.Tables("Contractors").DefaultView()

        ' DefaultView is the table's shared view, so a filter set elsewhere is cleared before
        ' display.
        CType(dgvContractors.DataSource, DataView).RowFilter = String.Empty
        dgvContractors.Sort(dgvContractors.Columns("MaxVersion"), System.ComponentModel.ListSortDirection.Descending)
        dgvContractors.AllowUserToAddRows = False
        dgvContractors.AllowUserToDeleteRows = False

        ' Checked only here, so opening jobs after this dialog does not disable deletion.
        AllowDeleteOfContractor = True
        For Each frm As Form In frmMain.MdiChildren
            If TypeOf frm Is frmJobs Then
                AllowDeleteOfContractor = False
            End If
        Next

        If AllowDeleteOfContractor = True Then
            btnDeleteContractor.Text = "Delete contractor"
        Else
            btnDeleteContractor.Text = "Jobs open-Cannot delete Contractor"
            btnDeleteContractor.Enabled = False
        End If


    End Sub

    Private Sub btnCancel_Click(sender As System.Object, e As System.EventArgs) Handles btnCancel.Click
        ' RejectChanges also reverts the MaxVersion and Rankings values written during load and
        ' any deletions made by the delete button, unless something accepted them in between.
        frmMain.t.dsTenSoR.Tables("Contractors").RejectChanges()
        frmMain.t.dsTenSoR.Tables("Rates").RejectChanges()
    End Sub

    Private Sub btnOK_Click(sender As System.Object, e As System.EventArgs) Handles btnOK.Click
    End Sub

    ''' <summary>
    ''' Needs the MaxVersion column added in load before binding; a missing column makes the With
    ''' blocks fail. The fill weights 35, 30, 10 and 25 sum to 100, so in Fill mode each is a share
    ''' of the grid width.
    ''' </summary>
    Private Sub dgvDocumentShortcuts_DataBindingComplete(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewBindingCompleteEventArgs) Handles dgvContractors.DataBindingComplete
        dgvContractors.Columns("ContID").Visible = False
        dgvContractors.Columns("Rank").Visible = False

        With dgvContractors.Columns("Rankings")
            .HeaderText = "Ranking"
            .FillWeight = 25
            .DisplayIndex = 3
        End With

        With dgvContractors.Columns("MaxVersion")
            .HeaderText = "Highest Version done."
            .FillWeight = 10
            .DisplayIndex = 2
        End With

        With dgvContractors.Columns("MinThreshold")
            .HeaderText = "Minimum Threshold before interested"
            .FillWeight = 30
            .DisplayIndex = 1
        End With

        With dgvContractors.Columns("ContName")
            .HeaderText = "Name of Contractor"
            .FillWeight = 35
            .DisplayIndex = 0
        End With

        dgvContractors.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

    End Sub

    Private Sub btnDeleteContractor_Click(sender As System.Object, e As System.EventArgs) Handles btnDeleteContractor.Click
        Dim rRates() As DataRow
        Dim rRow As DataRow
        Dim rDataView As DataRowView

        ' lSelRows holds grid row indexes, used directly as positions in the bound DataView.
        If lSelRows.Count = 1 Then
            rDataView = CType(dgvContractors.DataSource, DataView)(lSelRows(0))
            btnDeleteContractor.Text = "Loading Rates..."
            btnDeleteContractor.Refresh()

            Me.UseWaitCursor = True
            Me.Cursor = Cursors.WaitCursor
            If ShownLoadingRatesMessage = False Then
                MessageBox.Show("In order to delete Contractors and Rates, TenSoR needs to load in ALL the Rates. This will just take a moment or three...")
                ShownLoadingRatesMessage = True
            End If

            'Do we need to load this version of rates?
            'Need to get all VERSIONS of Rates based upon CONTID and if we need to load (or remove :-) for the versions.
            Dim lVersName As New List(Of String)
            ' Placeholder kept first, so a count of 1 after the loop means this contractor has no
            ' current rates.
            lVersName.Add("All Versions")
            Dim rLoadVersion As DataView = frmMain.t.dsTenSoR.Tables("Rates").DefaultView()
            rLoadVersion.RowFilter = String.Empty
            ' Distinct versions are taken from rates already in the table, and each is loaded if
            ' needed before it is checked.
            For Each rRow In rLoadVersion.ToTable(True, "Version").Rows
                btnDeleteContractor.Text = "Loading Version " & rRow("Version").ToString
                btnDeleteContractor.Refresh()
                Call frmMain.t.LoadRatesVersionIfWeNeedTo(CType(rRow("Version"), Integer))
                ' Only versions with at least one current rate row for this contractor are offered
                ' in the dialog.
                If frmMain.t.dsTenSoR.Tables("Rates").Select("ContID=" & rDataView("ContID") & " AND Version=" & rRow("Version"), String.Empty, DataViewRowState.CurrentRows).Length > 0 Then
                    ' A version's VersDates description is shown when found, otherwise its raw
                    ' number.
                    Dim r() As DataRow = frmMain.t.dsTenSoR.Tables("VersDates").Select("Vers=" & rRow("Version"))
                    If r.Length > 0 Then
                        lVersName.Add(r(0)("Descr"))
                    Else
                        lVersName.Add(rRow("Version"))
                    End If
                End If
            Next

            Me.Cursor = Cursors.Default
            Me.UseWaitCursor = False

            btnDeleteContractor.Text = "Delete Contractor"
            btnDeleteContractor.Refresh()

            ' With no rates, the contractor rows are deleted without asking.
            If lVersName.Count = 1 Then
                'No Rates. Nothing, delete cont. rows
                rRates = frmMain.t.dsTenSoR.Tables("Contractors").Select("ContID=" & rDataView("ContID"), String.Empty, DataViewRowState.CurrentRows)
                For Each rRow In rRates
                    rRow.Delete()
                Next
                Exit Sub
            End If
            Dim frmVers As New frmDLGRemoveVersion(lVersName.ToArray)
            frmVers.Label3.Text = "Select Version of Rates to remove for " & rDataView("ContName")
            With frmVers
                .Width *= 2
            End With
            ' Focusing Cancel means Enter does not confirm a removal by default.
            frmVers.btnCancel.Select()
            If frmVers.ShowDialog = Windows.Forms.DialogResult.OK Then
                Select Case frmVers.VersionToRemove
                    Case "All Versions"
                        'Delete all rate versions and the contractor
                        rRates = frmMain.t.dsTenSoR.Tables("Contractors").Select("ContID=" & rDataView("ContID"))
                        For Each rRow In rRates
                            rRow.Delete()
                        Next
                        rRates = frmMain.t.dsTenSoR.Tables("Rates").Select("ContID=" & rDataView("ContID"), String.Empty, DataViewRowState.CurrentRows)
                    Case Else
                        'Only delete the rates. Contractor may have other versions also...
                        If lVersName.Count = 2 Then
                            rRates = frmMain.t.dsTenSoR.Tables("Contractors").Select("ContID=" & rDataView("ContID"))
                            For Each rRow In rRates
                                rRow.Delete()
                            Next
                        End If
                        'need to find the 'real' version number, not descriptive from the combo.
                        Dim r() As DataRow = frmMain.t.dsTenSoR.Tables("VersDates").Select("Descr='" & frmVers.VersionToRemove.Replace("'", "''") & "'")
                        If r.Length > 0 Then
                            rRow = r(0)
                            rRates = frmMain.t.dsTenSoR.Tables("Rates").Select("Version=" & rRow("Vers") & " AND ContID=" & rDataView("ContID"), String.Empty, DataViewRowState.CurrentRows)
                        Else
                            ' Used when the entry was a raw version number with no description.
                            rRates = frmMain.t.dsTenSoR.Tables("Rates").Select("Version=" & frmVers.VersionToRemove & " AND ContID=" & rDataView("ContID"), String.Empty, DataViewRowState.CurrentRows)
                        End If

                End Select

                ' Rows are only marked deleted in the dataset, so Cancel can still restore them.
                For Each rRow In rRates
                    rRow.Delete()
                Next

            End If
            frmVers.Dispose()

        End If

    End Sub
    ''' <summary>
    ''' Distinct row indexes of the selected cells, rebuilt on every selection change.
    ''' </summary>
    Private lSelRows As New System.Collections.Generic.List(Of Integer)

    Private Sub dgvContractors_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvContractors.SelectionChanged
        lSelRows.Clear()

        ' Several cells in one row collapse to one index. Selecting columns 0 and 1 of row 2 gives
        ' {2}, which still counts as one row.
        Select Case dgvContractors.SelectedCells.Count
            Case 0
                btnDeleteContractor.Enabled = False
            Case 1
                btnDeleteContractor.Enabled = True
                If Not lSelRows.Contains(dgvContractors.SelectedCells(0).RowIndex) Then
                    lSelRows.Add(dgvContractors.SelectedCells(0).RowIndex)
                End If
            Case Else
                For Each r As DataGridViewCell In dgvContractors.SelectedCells
                    If Not lSelRows.Contains(r.RowIndex) Then
                        lSelRows.Add(r.RowIndex)
                    End If
                Next

        End Select

        ' Overrides the enabling above: delete is allowed only for one row and only when no jobs
        ' window was open at load.
        Select Case lSelRows.Count
            Case 1
                If AllowDeleteOfContractor = True Then
                    btnDeleteContractor.Enabled = True
                Else
                    btnDeleteContractor.Enabled = False
                End If
                SetRankings()
            Case Else
                btnDeleteContractor.Enabled = False
        End Select

    End Sub

    Private Sub SetRankings()

        If lSelRows.Count = 1 Then
            ' Splitting on '#' with empty entries removed turns "#15þ3#16þ3" into "15þ3" and
            ' "16þ3".
            Dim sRank() As String = CType(dgvContractors.DataSource, DataView)(lSelRows.Item(0)).Item("Rankings").ToString.Split(New Char() {"#"c}, StringSplitOptions.RemoveEmptyEntries)
            'Do we care if there are 4 or not? Should.
            Dim sOne As String
            Dim nValue As cMivolinItem
            ' Handlers come off first so the controls being replaced cannot call AlteredRanking.
            UnhookMivolinControls()
            pnlRankings.SuspendLayout()
            ' SetRankings can run inside a cMivolinItem's own Percentage_Changed event through
            ' AlteredRanking, so old controls are disposed later via BeginInvoke rather than while
            ' their event is still running.
            Dim oldItems(pnlRankings.Controls.Count - 1) As Control
            pnlRankings.Controls.CopyTo(oldItems, 0)
            pnlRankings.Controls.Clear()
            ' The old items are disposed after the current event has finished with them.
            Me.BeginInvoke(New MethodInvoker(Sub()
                                                 For Each oldItem As Control In oldItems
                                                     oldItem.Dispose()
                                                 Next
                                             End Sub))
            For Each sOne In sRank
                If sOne.Contains("þ") Then
                    ' The band is the text before þ; the rest is converted to Double, so a
                    ' non-numeric value throws here.
                    nValue = New cMivolinItem(sOne.Substring(0, sOne.IndexOf("þ")), CType(sOne.Substring(sOne.IndexOf("þ") + 1), Double), 0)
                    nValue.Dock = DockStyle.Top
                    pnlRankings.Controls.Add(nValue)
                    ' Moving each new control to child index 0 with top docking keeps the entries
                    ' in the string's order from top to bottom.
                    pnlRankings.Controls.SetChildIndex(nValue, 0)
                Else
                    ' Entries without þ are skipped, breaking into an attached debugger.
                    If Debugger.IsAttached Then
                        Debugger.Break()
                    End If
                End If
            Next
            pnlRankings.ResumeLayout(True)
            RehookMivolinControls()
        End If

    End Sub

    Private Sub UnhookMivolinControls()
        For Each r As Control In pnlRankings.Controls
            If TypeOf r Is cMivolinItem Then
                RemoveHandler CType(r, cMivolinItem).Percentage_Changed, AddressOf AlteredRanking
            End If
        Next
    End Sub

    Private Sub RehookMivolinControls()
        For Each r As Control In pnlRankings.Controls
            If TypeOf r Is cMivolinItem Then
                AddHandler CType(r, cMivolinItem).Percentage_Changed, AddressOf AlteredRanking
            End If
        Next
    End Sub

    ''' <summary>
    ''' Values are formatted as whole numbers, so band "15" going from 999 to 50 replaces "#15þ999"
    ''' with "#15þ50"; a stored value with decimals does not match and nothing changes.
    ''' </summary>
    Private Sub AlteredRanking(ByVal sender As cMivolinItem, ByVal NewValue As Double, ByVal OldValue As Double)

        Dim rDataView As DataRowView = CType(dgvContractors.DataSource, DataView)(lSelRows.Item(0))
        Dim sRank As String = rDataView("Rankings").ToString()
        Dim sOldValue As String = "#" & sender.Band.Trim & "þ" & OldValue.ToString("#0")
        Dim sNewValue As String = "#" & sender.Band.Trim & "þ" & NewValue.ToString("#0")

        If sRank.Contains(sOldValue) Then
            '#1þ0#2þ40#3þ30#4þ40#999þ15
            sRank = sRank.Replace(sOldValue, sNewValue)
            rDataView("Rankings") = sRank
            ' Rebuilds the panel from the updated string, which is why SetRankings defers disposal
            ' of the old controls.
            SetRankings()
        End If

    End Sub

End Class
