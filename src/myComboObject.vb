''' <summary>
''' Pairs an ID with display text for list controls. ToString returns only the text, so a combo box
''' shows the name while the ID stays readable through a property. myComboObjectVersions does the
''' same for a version number and its description.
''' </summary>
Class myComboObject

    Private mContName As String
    Private mContID As Integer

    ''' <summary>
    ''' The argument order is ID first, then name, matching the ContID and ContName properties.
    ''' </summary>
    Public Sub New(ByVal ContID As Integer, ByVal ContName As String)
        mContName = ContName
        mContID = ContID
    End Sub

    Public Overrides Function ToString() As String
        Return mContName
    End Function

    Public ReadOnly Property ContID() As Integer
        Get
            Return mContID
        End Get
    End Property

    Public ReadOnly Property ContName() As String
        Get
            Return mContName
        End Get
    End Property

End Class


Class myComboObjectVersions

    Private mVersDesc As String
    Private mVersNo As Integer

    Public Sub New(ByVal VersNo As Integer, ByVal VersDesc As String)
        mVersDesc = VersDesc
        mVersNo = VersNo
    End Sub

    ''' <summary>
    ''' Only the description is displayed; the version number is kept in VersNo.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return mVersDesc
    End Function

    Public ReadOnly Property VersNo() As Integer
        Get
            Return mVersNo
        End Get
    End Property

    Public ReadOnly Property VersDesc() As String
        Get
            Return mVersDesc
        End Get
    End Property

End Class
