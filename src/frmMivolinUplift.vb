Imports System.Convert
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports System

Public Class frmMivolinUplift

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

  ''' <summary>
  ''' Start value only. It is replaced by the chosen version in cboVersOLD_SelectedIndexChanged, and
  ''' every later step works on this version and the one after it.
  ''' </summary>
  Dim iCurrVers As Integer = 7
  ''' <summary>
  ''' This counts the ticked contractors and is kept only through AfterCheck. It must be reset
  ''' whenever the tree is rebuilt.
  ''' </summary>
  Dim iCheckedNodes As Integer = 0

  Private Sub frmMivolinUplift_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetVersions(cboVersOLD)
    End Sub

  Private Sub SetVersions(pCBO As ComboBox)
    Dim t As TenSoR = frmMain.t

    pCBO.Items.Clear()

    Dim dr As DataRow
    Dim iV As Integer
    Dim sl As New SortedList

    For Each dr In t.dsTenSoR.Tables("TheBigTable").Rows
      If dr.RowState <> DataRowState.Deleted And dr.RowState <> DataRowState.Detached Then
        ' Notes holds the version number behind a "þ" prefix. Stripping it lets the rest convert
        ' to an integer, and each version is listed once.
        iV = ToInt32(CStr(dr("Notes")).Replace("þ", String.Empty))
        ' Only versions above 6 are offered. The newer-version branch below therefore always
        ' applies.
        If iV > 6 Then
          If Not sl.ContainsKey(iV) Then
            sl.Add(iV, t.GetVersionText(dr("Notes")))
          End If
        End If
      End If
    Next

    'We've prepopulated the list using the Notes (Versions) with the actual version text
    Dim de As DictionaryEntry
    For Each de In sl
      pCBO.Items.Add(de.Value)
    Next

    ' The newest version is removed next, because it has no version after it. So fewer than two
    ' versions leaves nothing to uplift, and the form closes with Abort.
    If pCBO.Items.Count <= 1 Then
      ' thre are either not enough rates or no rates at all
      MessageBox.Show("You will need " & _
          "to create a version of the Schedule " & _
          "first using the SoR form." & _
          "Then TenSoR can show you a version " & _
          "that can be uplifted.", _
          "TenSoR - Needs SoR.", _
          MessageBoxButtons.OK)
      DialogResult = Windows.Forms.DialogResult.Abort
      Me.Close()
      Exit Sub
    End If

    ' NOT the last one !
    pCBO.Items.RemoveAt(pCBO.Items.Count - 1)

    ' Nothing is selected at start, so the user has to choose and SelectedIndexChanged then fires.
    cboVersOLD.SelectedIndex = -1

  End Sub

  Private Sub LoadUpContractors()
    With tvWhichContr
      .Enabled = True
      .Nodes.Clear()
      .Nodes.Add("Loading Rates...")
      .Invalidate()
      ' Both versions are loaded first because the rates for both are read below and during the
      ' uplift.
      frmMain.t.LoadRatesVersionIfWeNeedTo(iCurrVers)
      frmMain.t.LoadRatesVersionIfWeNeedTo(iCurrVers + 1)

      Dim tn As TreeNode
      Dim dr As DataRow
      .Nodes.Clear()
      ' Nodes.Clear raises no AfterCheck, so the counter is zeroed here to match the empty tree.
      iCheckedNodes = 0
      For Each dr In frmMain.t.dsTenSoR.Tables("Contractors").Rows
        ' get the rates ONLY for contractors that have rates for this version
        If frmMain.t.dsTenSoR.Tables("Rates").Select("Version=" & CStr(iCurrVers) & " AND ContID=" & dr("ContID")).GetLength(0) > 0 Then
          ' Only contractors with rates in the old version get a node. Tag carries ContID for
          ' later Select filters.
          tn = New TreeNode(dr("ContName"))
          tn.Checked = False
          tn.Tag = dr("ContID")
          .Nodes.Add(tn)
        End If
      Next
    End With
  End Sub

  Private Sub LoadUpMivolin()
    'Note : can't combine both ICurrVers and ICurrVers+1 in one grid as 
    'the rates may not be the same for both so ONLY show iCurrVers+1
    ' Will only use the iCurr+1

    With lvUplift
      .Items.Clear()

      Dim drb As DataRow
      Dim aSub As ListViewItem
      ' The uplift table is the new version's, sorted by Banding.
      For Each drb In frmMain.t.dsTenSoR.Tables("Mivolin").Select("Vers=" & (iCurrVers + 1), "Banding ASC")
        aSub = New ListViewItem(drb("Banding").ToString) ' Mivolin WorkType
        ' The "%" format multiplies by 100, so PC 2.5 shows as "2.5%", with up to four decimals.
        ' This text is parsed back as the uplift figure, so any finer precision is lost.
        aSub.SubItems.Add(Format(drb("PC") / 100, "#0.####%"))  ' Mivolin Uplift 
        .Items.Add(aSub)
      Next
    End With
  End Sub

  Private Sub cboVersOLD_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboVersOLD.SelectedIndexChanged
    If cboVersOLD.SelectedIndex > -1 Then
      iCurrVers = frmMain.t.GetVersionNumber(cboVersOLD.SelectedItem)

      LoadUpContractors()
      LoadUpMivolin()
      Label1.Text = "Please select one or more contractors to apply the uplift to"
      ' The tree was just rebuilt with nothing ticked.
      btnUplift.Enabled = False

    Else
      tvWhichContr.Enabled = False
    End If
  End Sub

  Private Sub tvWhichContr_AfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvWhichContr.AfterCheck
    If e.Node.Checked Then
      iCheckedNodes += 1
    Else
      iCheckedNodes -= 1
    End If

    If iCheckedNodes > 0 Then
      btnUplift.Enabled = True
      If iCheckedNodes = 1 Then
        Label1.Text = "When you are ready to uplift this Contractor's Rates, press the Uplift button."
      Else
        Label1.Text = "When you are ready to uplift these Contractor's Rates, press the Uplift button."
      End If
    Else
      btnUplift.Enabled = False
      Label1.Text = "Please select one or more contractors to apply the uplift to"
    End If
  End Sub

  Private Sub lvUplift_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvUplift.DoubleClick
    Dim lvSelectedItem As ListViewItem
    ' Only handle the ListView control if this option has Focus.
    lvSelectedItem = lvUplift.SelectedItems(0)
    If Not lvSelectedItem Is Nothing Then
      'Not : if we allow user to change existing Mivolin table then he will have to Refresh
      Dim fMivolinONE As New frmMivolinONE(iCurrVers + 1, lvSelectedItem.SubItems(0).Text, ToDouble(lvSelectedItem.SubItems(1).Text.Replace("%", String.Empty)))
      Dim dlgRes As DialogResult = fMivolinONE.ShowDialog()
      If dlgRes = DialogResult.OK Then
        ' if he made changes, reload
        LoadUpMivolin()
      End If
    End If
  End Sub

  ''' <summary>
  ''' btnUplift has DialogResult OK, so a modal form closes when this handler returns, whichever
  ''' answer is given.
  ''' </summary>
  Private Sub btnUplift_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUplift.Click
    If MessageBox.Show("TenSoR will now uplift the " & cboVersOLD.SelectedItem.ToString & " to the next version, for the " & iCheckedNodes & " contractor(s) selected. " & _
                "This will use the values for each Work Type as listed here." & vbCrLf & _
                "TenSoR will remove any and all previous Rates for this version (including those Contractors not selected)." & vbCrLf & _
                "Press OK to proceed", _
                "TenSoR - Proceed with Uplift?", _
                MessageBoxButtons.OKCancel) = DialogResult.OK Then
      Dim t As TenSoR = frmMain.t

      'Keep a log of what we do
      'log file - contractor, ticked - FROM, NEW rate
      Dim PathExport As String = t.TenderPath & "\Uplift" & Now.ToString("yyyyMMMddHHmmss") & ".log"
      Dim sw As System.IO.StreamWriter = New System.IO.StreamWriter(PathExport)
      Try

      'The conditions we use to uplift
      ' 1. The Contractors we select
      '      - REMOVE any and all previous rates for that contractor for this new version
      ' 2. The Works Types we select
      ' 3. The uplift % to apply to that Work Type
      '      - IF the previous rate is a Day Dayworks or Day Daywork Qty
      '      keep that, do NOT apply any uplift

      ' if there are previous rates in the Uplift Vers, delete them
      Dim iVersOLD As Integer = iCurrVers
      Dim iVersNEW As Integer = iCurrVers + 1

      sw.WriteLine("Starting Uplift from " & t.GetVersionText(iVersOLD) & " to " & t.GetVersionText(iVersNEW))


      ' This clears every rate of the new version for all contractors, not only the ticked ones,
      ' as the prompt warns.
      Dim drv() As DataRow = t.dsTenSoR.Tables("Rates").Select("Version=" & CStr(iVersNEW))
      Dim iPtr As Integer
      If drv.GetLength(0) > 0 Then
        sw.WriteLine(CStr(drv.GetLength(0)) & " previous rates deleted.")
        For iPtr = drv.GetLength(0) - 1 To 0 Step -1
          drv(iPtr).Delete()
        Next
      End If

      ' for each contractors we've ticked

      Dim drOLD As DataRow
      Dim drBigT() As DataRow
      Dim drBig, drNEW As DataRow
      Dim tn As TreeNode
      Dim s As String

      For Each tn In tvWhichContr.Nodes
        If tn.Checked = True Then
          ' Uplift THIS VERS
          sw.WriteLine("Uplifting " & tn.Text)
          sw.WriteLine("=========================================================================")
          s = "Uplifting " & tn.Text & vbCrLf


          ' find the current Vers rate for that Contractor 
          drv = t.dsTenSoR.Tables("Rates").Select("Version=" & CStr(iVersOLD) & " AND ContID=" & tn.Tag)
          Dim lvItem As ListViewItem
          Dim sNote As String
          For Each drOLD In drv
            'this will update either the mivolin rate, or the code's last rate. Or take as is (non mivolin)

            ' find ths rate in the BigTable with Notes <- this version / Coding <- the codings in the rate we are looking for
            sNote = "NO Work Type specified"
            ' This finds the old-version coding row. A rate whose coding has no row there is
            ' neither copied nor logged.
            drBigT = t.dsTenSoR.Tables("TheBigTable").Select("Notes='þ" & CStr(iVersOLD) & "' AND Coding=" & drOLD("Coding"))
            If drBigT.GetLength(0) > 0 Then
              ' drBigT(0) = last Bigtable Row (last Version) for the coding we are looking for
              'See if we already have a rate for that Coding in iUpliftVers
              ' CASE 3 : if the rate is a Daywork - DON'T change it
              With drBigT(0)

                ' create a new NEW rate for it
                drNEW = t.dsTenSoR.Tables("Rates").NewRow
                drNEW("Coding") = drOLD("Coding")
                drNEW("ContId") = drOLD("ContId")
                drNEW("Version") = iVersNEW
                ' "not set" is a marker. If it survives the loop, no band set a rate and the old
                ' rate is copied.
                drNEW("Rate") = "not set"

                ' update the rate, BASED on the BAX Banding UNLESS it is a Daywork / Qty
                For Each lvItem In lvUplift.Items
                  If Not IsDBNull(drBigT(0)("Mivolin")) Then
                    ' The first band whose text equals the row's Mivolin value is used, and Exit
                    ' For stops the search.
                    If lvItem.Text = .Item("Mivolin") Then

                      ' We know that the next line will cause an Exception
                      ' Conversion from VERSION 5 Rates to VERSION 6 as 5 had
                      '-214748.0 Lab and Mat Qty for ALL codes
                      If IsDBNull(t.Decrypt(drOLD("Rate"))) Then
                        ' Rate not set - no rate given
                      Else
                        ' Here -214748 is copied unchanged. -999 and -1 are copied only for a new
                        ' version below 6, and are otherwise uplifted like any other rate.
                        Select Case CLng(t.Decrypt(drOLD("Rate")))
                          Case -214748
                            ' Lab and PL qty
                            '  leave value USlesr not previously saved in BigTable (Version < 6)
                            '  or Override rate set
                            drNEW("Rate") = drOLD("Rate")
                            sNote = "Work Type: " & lvItem.Text & " = " & lvItem.SubItems(1).Text & "IGNORED as DD/DQ"
                          Case -999, -1
                            'leave value USER overridden rate last time we uplifted or EXCLUDED
                            If iVersNEW < 6 Then

                              ' Version 4 and before
                              ' 1 = Lab QTY
                              ' 2 = PL QTY

                              ' leave Lab QTY alone as nothing more previously saved in BigTable (Version < 6)
                              ' or Override rate set
                              drNEW("Rate") = drOLD("Rate")
                              sNote = "Work Type: " & lvItem.Text & " = " & lvItem.SubItems(1).Text & "IGNORED as DD/DQ"
                            Else
                              ' Version 5 and after : uplift Non DQ Lab AND MAt rates
                              drNEW("Rate") = t.Encrypt(ToInt32((t.Decrypt(drOLD("Rate"))) * (ToDouble(lvItem.SubItems(1).Text.Replace("%", String.Empty)) + 100)) / 100)
                              sNote = "Work Type:" & lvItem.Text & " = " & lvItem.SubItems(1).Text
                            End If
                          Case Else
                            ' Old 1000 at 2.5% gives 1000 × 102.5 = 102500, then / 100 = 1025. Old
                            ' 999 gives 102397.5, which ToInt32 rounds to even as 102398, giving
                            ' 1023.98.
                            drNEW("Rate") = t.Encrypt(ToInt32((t.Decrypt(drOLD("Rate"))) * (ToDouble(lvItem.SubItems(1).Text.Replace("%", String.Empty)) + 100)) / 100)
                            sNote = "Work Type:" & lvItem.Text & " = " & lvItem.SubItems(1).Text
                        End Select
                      End If
                      Exit For
                    End If
                  End If
                Next

                ' get here if no mivolin or if we did not find it or it was daywork and did not change the rate

                If drNEW("Rate") = "not set" Then
                  'leave value as is - not to be uplifted (Mivolin banding for it has been deleted)
                  drNEW("Rate") = drOLD("Rate")
                Else
                  ' Refresh is needed because the loop runs on the UI thread and the label would
                  ' not repaint until it ends.
                  Label1.Text = s & drOLD("Coding") & " from " & t.Decrypt(drOLD("Rate")) & " to " & t.Decrypt(drNEW("Rate"))
                  Label1.Refresh()
                End If

                sw.WriteLine("  " & drOLD("Coding") & " uplifted from " & t.Decrypt(drOLD("Rate")) & " to " & t.Decrypt(drNEW("Rate")) & "(" & sNote & ")")
                drNEW("rcdCreationDate") = Now
                t.dsTenSoR.Tables("Rates").Rows.Add(drNEW)
              End With
            Else
              ' no match in BigTable?
              ' shouldn't happen?
            End If

          Next

          ' These are codings in the new version that this contractor has no rate for yet. The
          ' user supplies each one.
          drBigT = t.dsTenSoR.Tables("TheBigTable").Select("Notes='þ" & CStr(iVersNEW) & "'")

          For Each drBig In drBigT
              If drBig("Heads").ToString.Trim = String.Empty Then
                '  if the NEW coding in the BigTable is not in the Rates then ADD it for that contractor
                'may have been added after a new code was added to the BigTable in the previous version

                If t.dsTenSoR.Tables("Rates").Select("Version=" & CStr(iVersNEW) & " AND Coding=" & drBig("Coding") & " AND ContID=" & tn.Tag).GetLength(0) = 0 Then
                  drNEW = t.dsTenSoR.Tables("Rates").NewRow
                  drNEW("ContID") = tn.Tag
                  drNEW("Coding") = drBig("Coding")
                  drNEW("Version") = iVersNEW
                  ' The rate starts at 0 before the dialog edits it.
                  drNEW("Rate") = t.Encrypt(CInt(0))
                  drNEW("rcdCreationDate") = Now

                  Dim fRate As New frmDLGEditNewRate(drNEW, String.Empty, String.Empty)
                  fRate.ShowDialog()
                  ' The dialog's row is added whatever button closed it.
                  t.dsTenSoR.Tables("Rates").Rows.Add(fRate.myDataRow)

                  sw.WriteLine("  " & drBig("Coding") & " : New Rate supplied : " & t.Decrypt(drNEW("Rate")))
                End If
              End If
          Next
        End If

      Next

      ' Controls are locked during the save so nothing can start a second uplift.
      Cursor = Cursors.WaitCursor
      Label1.Text = "Saving new uplifted rates..."
      Label1.Refresh()
      btnUplift.Enabled = False
      btnCancel.Enabled = False
      cboVersOLD.Enabled = False
      lvUplift.Enabled = False
      tvWhichContr.Enabled = False
      ' This one save writes every delete and addition from all contractors together.
      t.Update()
      sw.WriteLine("Uplift saved")
      sw.Flush()
      sw.Close()
      sw = Nothing
      Cursor = Cursors.Default
      Finally
        If Not sw Is Nothing Then sw.Close()
      End Try

      MessageBox.Show("Uplift done. A log has been created of this uplift : " & PathExport, "TenSoR - Done Uplift", MessageBoxButtons.OK)
    End If

  End Sub

End Class
