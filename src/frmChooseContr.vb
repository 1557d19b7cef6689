Public Class frmChooseContr

#Region "Global Variables"

    ''' <summary>
    ''' Returned through Contr, and left unset when the combo box has no items.
    ''' </summary>
    Private newJobContr As New JobContr

#End Region

#Region "Read Only Properties"

    Public ReadOnly Property Contr() As JobContr
        Get
            Contr = newJobContr
        End Get
    End Property

#End Region

#Region "Form Events"

    ''' <summary>
    ''' When an owner is passed, its active MDI child must be a frmJobs or the DirectCast throws.
    ''' </summary>
    Private Sub frmChooseContr_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' *** clear combobox ***
        cboContr.Items.Clear()

        ' *** check if we were called by the main form ***
        If Me.Owner Is Nothing Then
            ' *** do main form stuff ***
            ' *** use singleton that holds the table, not the database to populate combobox ***
            Dim dsTenSoR As DataSet = frmMain.t.dsTenSoR
            ' A null ContID or ContName in any row makes CInt or CStr throw.
            For Each myRow As DataRow In dsTenSoR.Tables("Contractors").Rows
                ' *** create new combo object from row values ***
                Dim c As New myComboObject(CInt(myRow.Item("ContID")), CStr(myRow.Item("ContName")))
                ' *** add item to combobox ***
                cboContr.Items.Add(c)
            Next
        Else
            ' *** we were called by job form so combobox will contain only contractors used by the job ***
            Dim f As frmJobs = DirectCast(Me.Owner.ActiveMdiChild, frmJobs)
            ' *** pull contractors from the resulting job table ***
            Dim dsTenSoR As DataSet = f.myTenSorJobs.dsTenSoR
            For Each myRow As DataRow In dsTenSoR.Tables("JobResults").Rows
                ' *** create new combo object from row values ***
                Dim c As New myComboObject(CInt(myRow.Item("ContID")), CStr(myRow.Item("ContName")))
                ' *** add item to combobox ***
                cboContr.Items.Add(c)
            Next
        End If

        ' *** Automatically select first item ***
        If cboContr.Items.Count > 0 Then
            ' Setting SelectedIndex in code does not raise SelectionChangeCommitted, so the first
            ' item is copied into newJobContr by hand.
            cboContr.SelectedIndex = 0
            Dim myCombo As myComboObject = DirectCast(cboContr.Items(0), myComboObject)
            newJobContr.ID = myCombo.ContID
            newJobContr.Name = myCombo.ContName
        End If

    End Sub

#End Region

#Region "Combo Box Events"

    ''' <summary>
    ''' Raised only when the user picks an item, so selection changes made in code never reach
    ''' newJobContr.
    ''' </summary>
    Private Sub cboContr_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboContr.SelectionChangeCommitted

        ' *** create new combo object from combobox ***
        Dim myCombo As myComboObject = DirectCast(cboContr.SelectedItem, myComboObject)
        ' *** retrieve properties from object ***
        newJobContr.ID = myCombo.ContID
        newJobContr.Name = myCombo.ContName

    End Sub

#End Region

End Class
