''' <summary>
''' A dialog that gathers a description, date and level for a new version, plus an optional earlier
''' version to base it on. Setting the properties writes the value into its control as well. The
''' change handlers copy user edits back into the fields, so the getters return what the user last
''' entered.
''' </summary>
Public Class frmDLGNewSoRVersion

    Private mVersDescr As String
    Private mVersDate As Date

    ''' <summary>
    ''' Kept private so outside code must pass a version list; the public constructor chains here to
    ''' build the controls first.
    ''' </summary>
    Private Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub New(ByVal pListOfVersions As String())
        'Added later to allow copy from list

        Me.New()

        ' Clearing first leaves the combo box holding exactly the supplied list.
        cboPrevVersions.Items.Clear()

        For Each lListValue As String In pListOfVersions

            Call cboPrevVersions.Items.Add(lListValue)

        Next

        Return

    End Sub

    Public Property VersionDescription() As String
        Get
            Return mVersDescr
        End Get

        Set(ByVal Value As String)
            mVersDescr = Value
            txtVersionDescr.Text = Value
        End Set

    End Property

    Public Property VersionDate() As Date
        Get
            Return mVersDate
        End Get
        Set(ByVal Value As Date)
            mVersDate = Value

            ' Equal start and end select a single day.
            MonthCalendar1.SelectionStart = Value
            MonthCalendar1.SelectionEnd = Value
        End Set
    End Property

    Public ReadOnly Property VersionLevel() As Versions

        Get
            Dim lVersLevl As Versions

            ' The first checked button wins; with none checked, the level is All.
            If RadioButton1.Checked Then
                lVersLevl = Versions.SOnly
            ElseIf RadioButton2.Checked Then
                lVersLevl = Versions.SHOnly
            ElseIf RadioButton3.Checked Then
                lVersLevl = Versions.SHSHOnly
            ElseIf RadioButton4.Checked Then
                lVersLevl = Versions.SHSHRHOnly
            Else
                lVersLevl = Versions.All
            End If

            Return lVersLevl

        End Get

    End Property


    Private Sub txtVersionDescr_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVersionDescr.TextChanged
        mVersDescr = txtVersionDescr.Text
    End Sub

    Private Sub MonthCalendar1_DateChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DateRangeEventArgs) Handles MonthCalendar1.DateChanged
        ' For a multi-day selection only the first day is kept.
        mVersDate = e.Start
    End Sub

    Public VersionToBaseOn As String

    Private Sub cboPrevVersions_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboPrevVersions.SelectedIndexChanged
        ' Picking an earlier version enables OK and records that version's text.
        btnOK.Enabled = True
        VersionToBaseOn = CStr(cboPrevVersions.SelectedItem)
    End Sub
End Class
