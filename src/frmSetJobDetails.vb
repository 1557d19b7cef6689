''' <summary>
''' Dialog form that edits a job's description, road names and engineer: the Address property builds
''' a new JobDetails from the three text boxes on each read and fills them on write, while the three
''' public fields are copied into labels at Load, so they must be set before showing.
''' </summary>
Public Class frmSetJobDetails
    Public mProjDesc As String
    Public mProjRN As String
    Public mProjEng As String
    Public Property Address() As JobDetails
        Get
            Return New JobDetails With {.Description = txtDescription.Text,
                                        .RoadNames = txtRoadNames.Text,
                                        .Engineer = txtEngineer.Text}
        End Get
        Set(ByVal Value As JobDetails)
            txtDescription.Text = Value.Description
            txtRoadNames.Text = Value.RoadNames
            txtEngineer.Text = Value.Engineer
        End Set
    End Property

    Private Sub frmSetJobDetails_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Label1.Text = mProjDesc
        Label2.Text = mProjRN
        lblEngineer.Text = mProjEng
    End Sub
End Class
