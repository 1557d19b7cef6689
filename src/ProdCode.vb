''' <summary>
''' Reads a license code held in PCode and turns it into a user count, a department and an expiry
''' date. Each public property returns a fixed default when PCode is empty and otherwise calls its
''' own PCode0x helper. Each helper first runs UnJumble, which uses the code's final letter to pick
''' a ten-position reordering and rebuilds a ten-character string. The helper then reads its own
''' slice: the first two slices are three letters mapped to digits through numCode, and the rest is
''' read as base 62 and turned into a date. On a failure, each helper shows a message box and
''' returns a fallback value.
''' </summary>
Public Class ProdCode

    ''' <summary>
    ''' Starts empty, so every property returns its default until PCode is set.
    ''' </summary>
    Private m_Code As String = String.Empty

    ''' <summary>
    ''' A letter's position in this array is the digit it stands for. A letter not in the array
    ''' gives -1 from Array.IndexOf and is not rejected.
    ''' </summary>
    Private numCode As Char() = {"M", "T", "F", "K", "A", "V", "P", "W", "L", "B", "Y", "N", "G"}

    Public Property PCode() As String
        Get
            Return m_Code
        End Get
        Set(ByVal Value As String)
            m_Code = Value
        End Set
    End Property

    ' Encode Letter
    ' 0 -> M
    ' 1 -> T
    ' 2 -> F
    ' 3 -> K
    ' 4 -> A
    ' 5 -> V
    ' 6 -> P
    ' 7 -> W
    ' 8 -> L
    ' 9 -> B

    ' License Code format:
    '   1 = User Count
    '   2 = Department
    '   3 = Expiry date

    ' Encode :
    '   AA... <- 3 digits    <- User Count 001 -> 999
    '   AA... <- 3 digits    <- Department
    '   AA... <- remaining digits <- Expiry YYYYMMDD

    Public ReadOnly Property ExpiryDate() As DateTime
        Get
            ' With no code, a fixed default expiry date is returned.
            If PCode <> "" Then
                Return PCode03()
            Else
                Return New DateTime(2007, 4, 1, 23, 59, 59)
            End If
        End Get
    End Property

    Public ReadOnly Property ContIDRestriction() As Integer
        Get
            ' Always -999, whatever PCode holds.
            Return -999
        End Get
    End Property

    Public ReadOnly Property Department() As Integer
        Get
            If PCode <> "" Then
                Return Me.PCode02()
            Else
                Return -999
            End If
        End Get
    End Property

    Public ReadOnly Property UserCount() As Integer
        Get
            If PCode <> "" Then
                Return Me.PCode01()
            Else
                Return 6 ' Default
            End If
        End Get
    End Property

    Private Function PCode01() As Integer
        Dim subCode As String
        Dim myVal As Integer

        ' UnJumble returns Nothing for a bad final letter or a short code. The Substring below
        ' then throws inside the Try and ends in the error message.
        subCode = UnJumble(m_Code)

        Try
            subCode = subCode.Substring(0, 3)

            myVal = 0
            ' For example, the letters T, F, K give 1*100 + 2*10 + 3 = 123.
            myVal += Array.IndexOf(numCode, subCode(0)) * 100
            myVal += Array.IndexOf(numCode, subCode(1)) * 10
            myVal += Array.IndexOf(numCode, subCode(2))

            ' Three zero letters are read as 999, so a successful decode never returns 0; 0 comes
            ' only from the failure path.
            If myVal = 0 Then myVal = 999
            Return myVal
        Catch ex As Exception
            MessageBox.Show("The license code is invalid.", "TenSoR - License Code Entry Error", MessageBoxButtons.OK)
            Return 0
        End Try
    End Function


    Private Function PCode02() As Integer
        Dim subCode As String
        Dim myVal As Integer

        subCode = UnJumble(m_Code)

        Try
            subCode = subCode.Substring(3, 3)
            ' A fixed three-letter marker built from entries 11, 10 and 12 returns -999, the same
            ' value as an empty code.
            If subCode = numCode(11) & numCode(10) & numCode(12) Then Return -999

            myVal = 0
            myVal += Array.IndexOf(numCode, subCode(0)) * 100
            myVal += Array.IndexOf(numCode, subCode(1)) * 10
            myVal += Array.IndexOf(numCode, subCode(2))
            Return myVal
        Catch ex As Exception
            MessageBox.Show("The license code is invalid.", "TenSoR - License Code Entry Error", MessageBoxButtons.OK)
            Return -999
        End Try
    End Function

    Private Function PCode03() As DateTime
        Dim subCode As String

        subCode = UnJumble(m_Code)

        Try
            ' UnJumble's output is ten characters, so this takes the last four.
            subCode = subCode.Substring(6)

            ' Adding 10000000 before formatting lets the first eight digits be split as year,
            ' month and day. For example, a decoded 0 becomes "10000000", giving month 0; the
            ' DateTime constructor then throws, and the catch below handles it.
            Dim subVal As String = (UnBase62(subCode) + 10000000).ToString
            Dim year As Integer = CInt(Val(subVal.Substring(0, 4)))
            Dim month As Integer = CInt(Val(subVal.Substring(4, 2)))
            Dim day As Integer = CInt(Val(subVal.Substring(6, 2)))

            Return New DateTime(year, month, day, 23, 59, 59)
        Catch ex As Exception
            MessageBox.Show("The license code is invalid.", "TenSoR - License Code Entry Error", MessageBoxButtons.OK)
            ' The fallback is one day in the past, so a bad code reads as already expired.
            Return Now.AddDays(-1)
        End Try
    End Function


    ''' <summary>
    ''' Rebuilds a ten-character string from the code minus its last character, using a key chosen
    ''' by that last character.
    ''' </summary>
    Private Function UnJumble(ByVal pS As String) As String

        ' The string is coded into 2 parts. The last digit is the key to UnJumble the string.
        Dim subCode As String = pS.Substring(0, pS.Length - 1)
        ' Any position the key does not write keeps this filler letter.
        Dim mArray As Char() = {"A"c, "A"c, "A"c, "A"c, "A"c, "A"c, "A"c, "A"c, "A"c, "A"c}
        Dim lastDigit As Char = pS(pS.Length - 1)

        Dim i As Integer

        Dim keyVal As String
        ' Only uppercase A to Z select a key; any other final character returns Nothing.
        Select Case lastDigit
            Case "A"
                keyVal = "8625039471"
            Case "B"
                keyVal = "3850964271"
            Case "C"
                keyVal = "2705149386"
            Case "D"
                keyVal = "5716390248"
            Case "E"
                keyVal = "3685079241"
            Case "F"
                keyVal = "7250931648"
            Case "G"
                keyVal = "8351742609"
            Case "H"
                keyVal = "9186035742"
            Case "I"
                keyVal = "3916057482"
            Case "J"
                keyVal = "4815270963"
            Case "K"
                keyVal = "2537149086"
            Case "L"
                keyVal = "6247159308"
            Case "M"
                keyVal = "4917368025"
            Case "N"
                keyVal = "9468172503"
            Case "O"
                keyVal = "5728614930"
            Case "P"
                keyVal = "2730695184"
            Case "Q"
                keyVal = "7059162483"
            Case "R"
                keyVal = "4618093725"
            Case "S"
                keyVal = "7384250619"
            Case "T"
                keyVal = "6957138402"
            Case "U"
                keyVal = "7903851642"
            Case "V"
                keyVal = "3706148592"
            Case "W"
                keyVal = "2597318460"
            Case "X"
                keyVal = "3860274915"
            Case "Y"
                keyVal = "4837152690"
            Case "Z"
                keyVal = "8531720946"
            Case Else
                ' Invalid last digit
                Return Nothing
        End Select

        ' Code too short to be valid
        If subCode.Length < keyVal.Length Then Return Nothing

        Dim pos As Char
        ' Character i of the coded part is placed at the position given by digit i of the key.
        ' Characters past the tenth are ignored.
        For i = 0 To keyVal.Length - 1
            pos = keyVal.Chars(i)
            mArray(CInt(Val(pos))) = subCode(i)
        Next

        Dim output As String
        output = ""
        For i = 0 To mArray.Length - 1
            output &= mArray(i)
        Next

        Return output
    End Function

    ''' <summary>
    ''' Reads the string as base 62, most significant character first: 0-9 count 0-9, A-Z count
    ''' 10-35 and a-z count 36-61. For example, "1A" is 1*62 + 10 = 72. Any other character adds
    ''' nothing but still takes up a place.
    ''' </summary>
    Private Function UnBase62(ByVal pVal As String) As Long

        Dim aVal() As Char = pVal.ToCharArray()

        Dim value As Long
        Dim pos As Integer

        Dim highestPos As Integer = aVal.GetUpperBound(0)
        Dim asciinum As Integer
        For pos = 0 To highestPos
            asciinum = Asc(aVal(pos))
            If asciinum >= 48 And asciinum <= 57 Then
                value += (Asc(aVal(pos)) - 48) * (62 ^ (highestPos - pos))
            ElseIf asciinum >= 65 And asciinum <= 90 Then
                value += (Asc(aVal(pos)) - 55) * (62 ^ (highestPos - pos))
            ElseIf asciinum >= 97 And asciinum <= 122 Then
                value += (Asc(aVal(pos)) - 61) * (62 ^ (highestPos - pos))
            End If
        Next

        Return value
    End Function

End Class
