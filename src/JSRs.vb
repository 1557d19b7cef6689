''' <summary>
''' JSRItem holds one coded item's descriptive text fields alongside its numeric coding, parent code
''' and version, while JSRItemRates pairs a coding and job value with a JSRs collection. JSRs is a
''' typed list of JSR entries, each a contractor ID, name and rate. Its default property reaches an
''' entry either by list position or by searching for a contractor ID.
''' </summary>
Public Class JSRItem
    Private m_Coding As Double
    Private m_Description As String
    Private m_Unit As String
    Private m_English As String
    Private m_Heads As String
    Private m_UserInfo As String
    Private m_Notes As String
    Private m_CodeParent As Double
    ''' <summary>
    ''' Stored as Double but set only through the Integer Version setter, so it always holds a whole
    ''' number and the CInt in the getter loses nothing.
    ''' </summary>
    Private m_Version As Double
    Private _CalcMethod As String
    Private _MarkedUpBy As String

    Public Property Version() As Integer
        Get
            Return CInt(m_Version)
        End Get
        Set(ByVal Value As Integer)
            m_Version = Value
        End Set
    End Property


    Public Property Coding() As Double
        Get
            Return m_Coding
        End Get
        Set(ByVal Value As Double)
            m_Coding = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return m_Description
        End Get
        Set(ByVal Value As String)
            m_Description = Value
        End Set
    End Property

    Public Property Unit() As String
        Get
            Return m_Unit
        End Get
        Set(ByVal Value As String)
            m_Unit = Value
        End Set
    End Property

    Public Property English() As String
        Get
            Return m_English
        End Get
        Set(ByVal Value As String)
            m_English = Value
        End Set
    End Property

    Public Property Heads() As String
        Get
            Return m_Heads
        End Get
        Set(ByVal Value As String)
            m_Heads = Value
        End Set
    End Property

    Public Property UserInfo() As String
        Get
            Return m_UserInfo
        End Get
        Set(ByVal Value As String)
            m_UserInfo = Value
        End Set
    End Property

    Public Property Notes() As String
        Get
            Return m_Notes
        End Get
        Set(ByVal Value As String)
            m_Notes = Value
        End Set
    End Property

    Public Property CodeParent() As Double
        Get
            Return m_CodeParent
        End Get
        Set(ByVal Value As Double)
            m_CodeParent = Value
        End Set
    End Property

    Public Property CalcMethod() As String
        Get
            Return _CalcMethod
        End Get
        Set(ByVal Value As String)
            _CalcMethod = Value
        End Set
    End Property

    Public Property MarkedUpBy() As String
        Get
            Return _MarkedUpBy
        End Get
        Set(ByVal Value As String)
            _MarkedUpBy = Value
        End Set
    End Property

End Class

Public Class JSRItemRates
    Private m_Coding As Double
    Private m_JobValue As Double

    ''' <summary>
    ''' The setter stores the reference it is given, so changes made through the caller's JSRs
    ''' object are seen here too.
    ''' </summary>
    Private m_JSRs As JSRs

    Public Property Coding() As Double
        Get
            Return m_Coding
        End Get
        Set(ByVal Value As Double)
            m_Coding = Value
        End Set
    End Property

    Public Property JobValue() As Double
        Get
            Return m_JobValue
        End Get
        Set(ByVal Value As Double)
            m_JobValue = Value
        End Set
    End Property

    Public Property JSRs() As JSRs
        Get
            Return m_JSRs
        End Get
        Set(ByVal Value As JSRs)
            m_JSRs = Value
        End Set
    End Property
End Class

Public Class JSRs
    Inherits CollectionBase

    Public Sub Add(ByVal aJSR As JSR)
        List.Add(aJSR)
    End Sub

    ''' <summary>
    ''' Builds a new JSR from the three values. Duplicate contractor IDs are not checked, so the
    ''' same ID can be added more than once.
    ''' </summary>
    Public Sub Add(ByVal ContID As Integer, ByVal ContName As String, ByVal RateValue As Double)
        Dim aJSR As New JSR
        aJSR.ContID = ContID
        aJSR.ContName = ContName
        aJSR.Rate = RateValue
        List.Add(aJSR)
    End Sub

    ''' <summary>
    ''' Shadows hides the CollectionBase members, so these versions run only when called through a
    ''' JSRs-typed reference; both act on the same inner list.
    ''' </summary>
    Public Shadows Sub Clear()
        List.Clear()
    End Sub

    Public Shadows Function Count() As Integer
        Return List.Count
    End Function


    ''' <summary>
    ''' When GetContID is True, pContIDorIndex is matched against ContID; otherwise it is a
    ''' zero-based list position. For example, with IDs 7, 3, 7 in that order, Item(7, True) returns
    ''' the entry at index 2, and Item(1, False) returns the entry with ID 3.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal pContIDorIndex As Integer, ByVal GetContID As Boolean) As JSR
        Get
            If GetContID Then
                ' Retrieve rate value using ContractorId
                Dim ReturnIndex As Integer = -999
                ' -999 can never be a real index, so it safely marks "no match" after the loop.
                Dim currentIndex As Integer = 0
                Dim core As JSR

                For Each core In List
                    ' The loop never exits early, so when IDs repeat the last match wins.
                    If core.ContID = pContIDorIndex Then ReturnIndex = currentIndex
                    currentIndex += 1
                Next

                If ReturnIndex = -999 Then ' Specific ContId not found
                    ' A missing ID yields Nothing rather than an exception, so callers must check
                    ' the result.
                    Return Nothing
                Else
                    Return CType(List.Item(ReturnIndex), JSR)
                End If
            Else
                ' Positional access goes straight to the list, so an index outside 0 to Count - 1
                ' throws ArgumentOutOfRangeException.
                Return CType(List.Item(pContIDorIndex), JSR)
            End If
        End Get
    End Property
End Class

''' <summary>
''' Plain public fields with no validation; JSRs.Add fills all three.
''' </summary>
Public Class JSR
    Public ContID As Integer
    Public ContName As String
    Public Rate As Double
End Class
