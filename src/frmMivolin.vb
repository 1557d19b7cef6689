''' <summary>
''' A dialog for editing the percentage of each band within one schedule version of the Mivolin
''' table. On load it takes the shared TenSoR from frmMain and fills the version combo. Choosing a
''' version rebuilds the panel with one cMivolinItem per band. OK copies each control's percentage
''' back into its Mivolin row and calls Update on the TenSoR, while Cancel closes without writing.
''' Version picks the preselected entry, so it must be set before the form loads.
''' </summary>
Public Class frmMivolin
    Inherits System.Windows.Forms.Form

    Private _CurrVersion As Integer = 7
    Private myT As TenSoR

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public Property Version() As Integer
        Get
            Return _CurrVersion
        End Get
        Set(ByVal Value As Integer)

            _CurrVersion = Value

        End Set
    End Property


    Private Sub SetVersions()
        Dim t As TenSoR = frmMain.T
        Dim dr As DataRow
        Dim v As Integer

        cboVersions.Items.Clear()
        ' Need to get a list of Versions from the TheBigTable Table.
        Dim sl As New SortedList
        Dim de As DictionaryEntry

        ' Limit Versions to be those > 6
        For Each dr In t.dsTenSoR.Tables("TheBigTable").Rows
            If Not (dr.RowState = DataRowState.Deleted) And Not (dr.RowState = DataRowState.Detached) Then
                ' Notes holds the version number, with any ChrW(254) characters stripped first; a
                ' value that is still not numeric throws here.
                v = Convert.ToInt32(CStr(dr.Item("Notes")).Replace(CStr(ChrW(254)), ""))

                If v > 6 Then
                    ' Keying the SortedList by version number lists the combo in ascending order
                    ' and keeps only one entry when several rows share a version.
                    If Not sl.ContainsKey(v) Then
                        sl.Add(v, t.GetVersionText(dr.Item("Notes")))
                    End If
                End If
            End If

        Next
        For Each de In sl
            cboVersions.Items.Add(de.Value)
        Next
        If cboVersions.Items.Count > 0 Then
            ' If the current version is not listed, FindStringExact gives -1 and the next line
            ' falls back to the first entry.
            cboVersions.SelectedIndex = cboVersions.FindStringExact(t.GetVersionText(_CurrVersion.ToString.Trim))
            If cboVersions.SelectedIndex = -1 Then cboVersions.SelectedIndex = 0
        Else

            MessageBox.Show("You will need to create a version of the Schedule first using the SoR form.Then TenSoR can show you a version for which the percentages can be added.", "TenSoR - Needs SoR.", MessageBoxButtons.OK)
            ' Abort tells the caller there was nothing to edit.
            Me.DialogResult = DialogResult.Abort
            Me.Close()
        End If


    End Sub

    Private Sub frmMivolin_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        myT = frmMain.T
        SetVersions()
    End Sub

    Private Sub cboVersions_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboVersions.SelectedIndexChanged


        Dim myFrmSor As New frmSoR
        myFrmSor.UpdateMivolinIndices(myT.GetVersionNumber(cboVersions.SelectedItem), myT)

        Dim d As DataTable = myT.dsTenSoR.Tables.Item("Mivolin")
        ' With Top docking the last-added control sits highest, so sorting descending shows bands
        ' ascending from the top.
        Dim sels() As DataRow = d.Select("Vers=" & myT.GetVersionNumber(cboVersions.SelectedItem), "Banding DESC")

        Dim i As Integer
        Dim dr As DataRow
        Dim ctl As cMivolinItem
        For i = 0 To sels.GetLength(0) - 1
            dr = sels(i)
            ' Existing controls are reused by position: with 3 controls and 5 rows, indices 0 to 2
            ' are refilled and 3 and 4 are created.
            If (i + 1) > pnlItems.Controls.Count Then
                'Add the control
                ctl = New cMivolinItem(dr.Item("Banding"), dr.Item("PC"), 3)
                ctl.Dock = DockStyle.Top
                ' For 5 rows, i=0 gets 6 and i=4 gets 2, so tab order runs from the top control
                ' down.
                ctl.TabIndex = sels.GetLength(0) - i + 1
                pnlItems.Controls.Add(ctl)
            Else
                ctl = pnlItems.Controls(i)
                ctl.SuspendUpdate()
                ctl.Band = dr.Item("Banding")
                ctl.Percentage = dr.Item("PC")
                ctl.ResumeUpdate()
            End If
        Next
        ' Remove row controls left over from a version with more bands.
        While pnlItems.Controls.Count > sels.GetLength(0)
            ctl = pnlItems.Controls(pnlItems.Controls.Count - 1)
            pnlItems.Controls.Remove(ctl)
            ctl.Dispose()
        End While


    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' go through the items in the controls on te panel, and update the dataset changes.
        Dim ctl As cMivolinItem
        Dim sels() As DataRow
        For Each ctl In pnlItems.Controls
            Dim d As DataTable = myT.dsTenSoR.Tables.Item("Mivolin")
            ' Single quotes in the band are doubled for the Select filter; only the first match is
            ' updated, and a band with no row is skipped.
            sels = d.Select("Vers=" & myT.GetVersionNumber(cboVersions.SelectedItem) & " AND Banding='" & Replace(ctl.Band, "'", "''") & "'")
            If sels.GetLength(0) > 0 Then
                sels(0).Item("PC") = ctl.Percentage
            End If
        Next

        myT.Update()
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub
End Class
