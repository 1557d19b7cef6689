''' <summary>
''' Holds a job's description, road names and engineer as plain text, and only Engineer changes what
''' it is given.
''' </summary>
Public Class JobDetails
    Private m_Description As String
    Private m_RoadNames As String
    Private m_Engineer As String
    Public Property Description() As String
        Get
            Return m_Description
        End Get
        Set(ByVal value As String)
            m_Description = value
        End Set
    End Property

    Public Property RoadNames() As String
        Get
            Return m_RoadNames
        End Get
        Set(ByVal value As String)
            m_RoadNames = value
        End Set
    End Property


    ''' <summary>
    ''' Reads return the stored value, which may have been shortened, so values of three characters
    ''' or fewer come back unchanged.
    ''' </summary>
    Public Property Engineer() As String
        Get
            Return m_Engineer
        End Get
        Set(ByVal value As String)
            ' The value must not be Nothing. Longer values keep only their first three characters,
            ' so "ABCDE" is stored as "ABC".
            If value.Length > 3 Then
                m_Engineer = value.Substring(0, 3)
            Else
                m_Engineer = value
            End If

        End Set
    End Property


End Class

''' <summary>
''' Pairs a numeric ID with a name, keeping the ID in a String field.
''' </summary>
Public Class JobContr
    Private m_ID As String
    Private m_Name As String

    ''' <summary>
    ''' Setting 42 stores the text "42", and reading converts that text back to the Integer 42 by
    ''' implicit conversion.
    ''' </summary>
    Public Property ID() As Integer
        Get
            Return m_ID
        End Get
        Set(ByVal value As Integer)
            m_ID = value
        End Set
    End Property
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
        End Set
    End Property
End Class
