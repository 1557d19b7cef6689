' A dialog holding a version description and date. The property setters push values into the text
' box and calendar. The TextChanged and DateChanged handlers copy user edits back into the fields,
' so the getters report what is on screen. Load limits the calendar's earliest day.
Imports System.Windows.Forms
Public Class frmDLGEditSoRVersion
    Inherits System.Windows.Forms.Form

    Private mVersDescr As String
    Private mVersDate As Date

    Public Sub New()
        MyBase.New()

        InitializeComponent()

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
            ' Setting both ends selects one day; DateChanged then records its start.
            MonthCalendar1.SelectionStart = Value
            MonthCalendar1.SelectionEnd = Value
        End Set
    End Property

    Private Sub txtVersionDescr_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtVersionDescr.TextChanged
        mVersDescr = txtVersionDescr.Text
    End Sub

    Private Sub MonthCalendar1_DateChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DateRangeEventArgs) Handles MonthCalendar1.DateChanged
        mVersDate = e.Start
    End Sub

    Private Sub frmDLGEditSoRVersion_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The earliest selectable day is one month before today, so older dates cannot be picked.
        MonthCalendar1.MinDate = Date.Now.Date.AddMonths(-1)

    End Sub

End Class
