''' <summary>
''' A menu item with an extra string tag, empty by default.
''' </summary>
Class TaggedMenuItem
    Inherits System.Windows.Forms.MenuItem

    Private mTag As String = ""

    Public Property MenuTag() As String
        Get
            Return mTag
        End Get
        Set(ByVal value As String)
            mTag = value
        End Set
    End Property
End Class
