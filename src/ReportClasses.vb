Imports System.Drawing.Printing

Public Class ReportColumn
    Public Name As String
    Public Field As String
    Public Left As Int32
    Friend Width As Int32
    Friend WidthPercentage As Single

    Friend Sub New()
        ' A value of -1 marks the left and width as not yet set.
        Me.New(String.Empty, String.Empty, -1, -1, -1)
    End Sub
    Friend Sub New(ByVal pName As String, ByVal pField As String, ByVal pLeft As Int32, ByVal pWidth As Int32)
        Me.New(pName, pField, pLeft, pWidth, -1)
    End Sub

    Friend Sub New(ByVal pName As String, ByVal pField As String, ByVal pLeft As Int32, ByVal pWidth As Int32,
               ByVal pWidthPercentage As Single)
        Me.Name = pName
        Me.Field = pField
        Me.Left = pLeft
        Me.Width = pWidth
        Me.WidthPercentage = pWidthPercentage
    End Sub
End Class

Public Class ReportColumnCollection
    Inherits CollectionBase

    Public Sub New()
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As ReportColumn

        Get
            Return CType(List(index), ReportColumn)
        End Get

    End Property



    Overloads Sub Add(ByVal column As ReportColumn)

        List.Add(column)

    End Sub

    Overloads Sub Add(ByVal Field As String)

        Dim rc As New ReportColumn()

        rc.Name = Field
        rc.Field = Field
        Me.Add(rc)

    End Sub
    Overloads Sub Add(ByVal Field As String, ByVal WidthPercentage As Single)

        Dim rc As New ReportColumn()

        rc.Name = Field
        rc.Field = Field
        rc.WidthPercentage = WidthPercentage

        Me.Add(rc)
    End Sub

    Overloads Sub Add(ByVal Field As String, ByVal WidthPercentage As Single, ByVal Left As Int32)

        Dim rc As New ReportColumn()

        rc.Name = Field
        rc.Field = Field
        rc.WidthPercentage = WidthPercentage
        rc.Left = Left

        Me.Add(rc)
    End Sub

    Overloads Sub Add(ByVal Name As String, ByVal Field As String, ByVal WidthPercentage As Single)

        Dim rc As New ReportColumn()

        rc.Name = Name
        rc.Field = Field
        rc.WidthPercentage = WidthPercentage

        Me.Add(rc)
    End Sub

    Overloads Sub Add(ByVal Name As String, ByVal Field As String, ByVal WidthPercentage As Single, ByVal Left As Int32)

        Dim rc As New ReportColumn()

        rc.Name = Name
        rc.Field = Field
        rc.WidthPercentage = WidthPercentage
        rc.Left = Left

        Me.Add(rc)
    End Sub


    Overloads Sub Remove(ByVal column As ReportColumn)

        List.Remove(column)

    End Sub

    Friend Sub SetEvenSpacing(ByVal Width As Int32)

        ' Columns get equal widths starting at 0. A width of 700 over 3 columns rounds to 233,
        ' giving lefts of 0, 233 and 466. With no columns the division yields infinity and the
        ' conversion throws.
        Dim ColWidth As Int32 = CType(Width / List.Count, Int32)
        Dim c As ReportColumn

        For j As Int32 = 0 To List.Count - 1
            c = CType(List(j), ReportColumn)
            c.Left = ColWidth * j
            c.Width = ColWidth
        Next

    End Sub
End Class

Public Class BaseReportPageEventArgs
    Inherits PrintPageEventArgs

    Friend mFont As Font
    Friend mPageNumber As Int32
    Friend mX As Int32
    Friend mY As Int32
    Friend mFooterLines As Int32
    Friend mLineHeight As Int32
    Friend mBrush As Brush
    Friend mPageBottom As Int32
    Public RcolF As Brush
    Public RcolB As Brush
    Public RcolFont As Font
    Public RGcolF As Brush
    Public RGcolB As Brush
    Public RGcolFont As Font
    Public RHcolF As Brush
    Public RHcolB As Brush
    Public RHcolFont As Font
    Public SHcolF As Brush
    Public SHcolB As Brush
    Public SHcolFont As Font
    Public HcolF As Brush
    Public HcolB As Brush
    Public HcolFont As Font
    Public ScolF As Brush
    Public ScolB As Brush
    Public ScolFont As Font
    Private M_AppSett As AppSettings

    Friend Sub New(ByVal e As PrintPageEventArgs)

        ' HasMorePages and Cancel set on this object are separate from those on e.
        MyBase.New(e.Graphics, e.MarginBounds, e.PageBounds, e.PageSettings)
        ' Each page's args opens the private settings file, which creates the folder and file if
        ' they are absent.
        M_AppSett = New AppSettings(AppSettings.Config.PrivateFile)
    End Sub

    Public Sub Write(ByVal Text As String)

        Graphics.DrawString(Text, mFont, mBrush, mX, mY)
        ' mX moves past the drawn text so that consecutive Writes continue along the same line,
        ' while mY stays unchanged.
        mX += CType(Graphics.MeasureString(Text, mFont).Width, Int32)

    End Sub
    Public Sub Write(ByVal Text As String, ByVal Justification As ReportLineJustification)

        Select Case Justification
            Case ReportLineJustification.Left

                mX = MarginBounds.Left

            Case ReportLineJustification.Centered

                ' Centred x is the left margin plus half the margin width minus half the text
                ' width. A margin starting at 100 and 600 wide, with text 200 wide, gives 300.
                mX = MarginBounds.Left + CType(MarginBounds.Width / 2 _
                - (Graphics.MeasureString(Text, mFont).Width / 2), Int32)

            Case ReportLineJustification.Right

                mX = CType(MarginBounds.Right - Graphics.MeasureString(Text, mFont).Width, Int32)

        End Select


        Write(Text)

    End Sub

    Public Sub WriteLine()

        ' A new line always starts back at the left margin.
        mX = MarginBounds.Left
        mY += mLineHeight

    End Sub
    Public Sub WriteLine(ByVal Text As String)

        Graphics.DrawString(Text, mFont, mBrush, mX, mY)
        WriteLine()

    End Sub
    Public Sub WriteLine(ByVal Text As String, ByVal Justification As ReportLineJustification)

        Dim TempLineHeight As Int32

        Select Case Justification

            Case ReportLineJustification.Left

                mX = MarginBounds.Left

            Case ReportLineJustification.Centered

                mX = MarginBounds.Left + CType(MarginBounds.Width / 2 _
                - (Graphics.MeasureString(Text, mFont).Width / 2), Int32)

            Case ReportLineJustification.Right

                mX = CType(MarginBounds.Right - Graphics.MeasureString(Text, mFont).Width, Int32)
        End Select

        Write(Text)
        TempLineHeight = mLineHeight
        ' The line advances by the measured height of this text, which covers every line of
        ' multi-line text. mLineHeight is then restored so that following lines keep the normal
        ' spacing.
        mLineHeight = CType(Graphics.MeasureString(Text, mFont).Height, Int32)
        WriteLine()
        mLineHeight = TempLineHeight

    End Sub

    Public Sub HorizontalRule(ByVal pThickness As Int32)

        Dim PenY As Int32

        ' A thickness below 1 is raised to 1.
        If pThickness < 1 Then
            pThickness = 1
        ElseIf pThickness > mLineHeight Then
            pThickness = mLineHeight - 2
        End If

        ' Centres the bar vertically in the current line. With mY 100, a line height of 20 and a
        ' thickness of 4, this gives 108.
        PenY = mY + CType(mLineHeight / 2, Int32) - pThickness \ 2

        Graphics.FillRectangle(Brushes.Black, MarginBounds.Left, PenY, MarginBounds.Width, pThickness)
        WriteLine()

    End Sub

    Public Property CurrentX() As Int32

        Get
            Return mX
        End Get
        Set(ByVal value As Int32)
            mX = value
        End Set

    End Property
    Public Property CurrentY() As Int32

        Get
            Return mY
        End Get
        Set(ByVal value As Int32)
            mY = value
        End Set

    End Property

    Public Sub PositionToStart()

        mX = MarginBounds.Left
        mY = MarginBounds.Top

    End Sub

    Public ReadOnly Property PageBottom() As Int32

        Get

            ' Adds one line height back onto mPageBottom. With the same numbers this gives 960,
            ' which is the top of the footer area.
            PageBottom = mPageBottom + mLineHeight
        End Get

    End Property
    Public ReadOnly Property PageNumber() As Int32

        Get

            PageNumber = mPageNumber
        End Get

    End Property
    Public ReadOnly Property EndOfPage() As Boolean

        Get

            ' EndOfPage is true once mY is within one line height of mPageBottom, which already
            ' holds back the footer lines plus one more line. With a bottom margin of 1000, 2
            ' footer lines and a line height of 20, mPageBottom is 940, so EndOfPage turns true at
            ' mY 920.
            EndOfPage = (mY >= (mPageBottom - mLineHeight))
        End Get

    End Property
End Class

Public Class ReportPageEventArgs
    Inherits BaseReportPageEventArgs


    Friend Sub New(ByVal e As PrintPageEventArgs, ByVal pageNumber As Int32, ByVal font As Font,
     ByVal brush As Brush, ByVal footerLines As Int32)

        MyBase.New(e)

        mPageNumber = pageNumber
        mFont = font
        mBrush = brush

        PositionToStart()

        mFooterLines = footerLines
        ' The line height is measured for this Graphics, so it is in the same units as the margin
        ' bounds.
        mLineHeight = CType(mFont.GetHeight(Graphics), Int32)

        mPageBottom = MarginBounds.Bottom _
        - (mFooterLines * mLineHeight) _
        - mLineHeight

    End Sub
    Public Function WriteColumn(ByVal Text As String, ByVal column As ReportColumn, Optional ByVal Heads As String = "None") As Int32

        Dim nolines As Integer = 1
        Dim thecolF As Brush
        Dim thecolB As Brush
        Dim theFont As Font
        Dim theX As Integer
        theX = MarginBounds.Left + column.Left
        theFont = mFont

        ' Heads is trimmed before matching, and any code other than S, H, SH, RH or RG (including
        ' the default "None") uses the R style. None of these brushes or fonts are set in this
        ' class, so the caller must assign them before the first call.
        Select Case Heads.Trim
            Case "S"
                thecolF = Me.ScolF
                thecolB = Me.ScolB
                theFont = Me.ScolFont
            Case "H"
                thecolF = Me.HcolF
                thecolB = Me.HcolB
                theFont = Me.HcolFont
            Case "SH"
                thecolF = Me.SHcolF
                thecolB = Me.SHcolB
                theFont = Me.SHcolFont
            Case "RH"
                thecolF = Me.RHcolF
                thecolB = Me.RHcolB
                theFont = Me.RHcolFont
            Case "RG"
                thecolF = Me.RGcolF
                thecolB = Me.RGcolB
                theFont = Me.RGcolFont
            Case Else
                thecolF = Me.RcolF
                thecolB = Me.RcolB
                theFont = Me.RcolFont


        End Select

        ' This overwrites mLineHeight with the height of the chosen style's font. Later WriteLine,
        ' EndOfPage and PageBottom calls then use that height rather than the page font's.
        mLineHeight = CType(theFont.GetHeight(Graphics), Int32)

        'Fit the text to the Width regardless of UOM
        nolines = CType(Int(Int(Graphics.MeasureString(Text, theFont).Width) / column.Width) + 1, Int32)
        ' Output the text into a Rectangle showing we are utilising by writing the lines that we expect
        Dim myRectF As New RectangleF(theX, mY, column.Width, nolines * mLineHeight)

        ' The background is filled for all the expected lines before the text is drawn, so the
        ' text lands on top of it.
        Graphics.FillRectangle(thecolB, myRectF)

        'wrap Text if greater than the width else Trunc

        'Note:mY isn't updated for us if we use the RectangleF
        If Graphics.MeasureString(Text, theFont).Width > column.Width Then
            ' The rectangle overload wraps the text inside the column, while the point overload
            ' below draws a single line. Neither one moves mY, so the caller must advance by the
            ' returned line count times the line height.
            Graphics.DrawString(Text, theFont, thecolF, myRectF)
        Else
            Graphics.DrawString(Text, theFont, thecolF, theX, mY)
        End If

        Return nolines

    End Function

    Public ReadOnly Property SeriesSumWillNotFit() As Boolean

        Get

            ' True when fewer than four line heights remain above mPageBottom.
            SeriesSumWillNotFit = (mY >= (mPageBottom - (mLineHeight * 4)))

        End Get

    End Property

End Class

Public Class ReportPageRSEventArgs
    Inherits BaseReportPageEventArgs
    Public ContLinecolF As Brush
    Public ContLinecolB As Brush
    Public ContLinecolFont As Font
    Public FootercolF As Brush
    Public FootercolB As Brush
    Public FootercolFont As Font
    Public TitlecolF As Brush
    Public TitlecolB As Brush
    Public TitlecolFont As Font


    Friend Sub New(ByVal e As PrintPageEventArgs, ByVal pageNumber As Int32, ByVal font As Font,
     ByVal brush As Brush, ByVal footerLines As Int32)

        MyBase.New(e)

        mPageNumber = pageNumber
        mFont = font
        mBrush = brush

        PositionToStart()

        mFooterLines = footerLines
        mLineHeight = CType(mFont.GetHeight(Graphics), Int32)

        mPageBottom = MarginBounds.Bottom _
        - (mFooterLines * mLineHeight) _
        - mLineHeight

    End Sub
    Public Function WriteColumn(ByVal Text As String, ByVal column As ReportColumn, Optional ByVal pJust As ReportLineJustification = ReportLineJustification.Left) As Int32

        Dim nolines As Integer = 1
        Dim theNewX As Integer
        theNewX = MarginBounds.Left + column.Left
        Dim theFont As Font = mFont
        Dim thecolF As Brush
        Dim thecolB As Brush
        ' This variant always uses the ContLine style, whatever font and brush the page was built
        ' with.
        thecolF = Me.ContLinecolF
        thecolB = Me.ContLinecolB
        theFont = Me.ContLinecolFont

        mLineHeight = CType(theFont.GetHeight(Graphics), Int32)

        'Fit the text to the Width regardless of UOM
        nolines = CType(Int(Int(Graphics.MeasureString(Text, theFont).Width) / column.Width) + 1, Int32)
        ' Output the text into a Rectangle showing we are utilising by writing the lines that we expect
        Dim myRectF As New RectangleF(theNewX, mY, column.Width, nolines * mLineHeight)
        'Create a Rectangle which is going to take up that void
        ' Going to have to assume that it will print 1 row...therefore clear everytime?... or doesn't and you get a mess


        Graphics.FillRectangle(thecolB, myRectF)

        'wrap Text if greater than the width else Trunc
        'Note:mY isn't updated for us if we use the RectangleF
        If Graphics.MeasureString(Text, theFont).Width > column.Width Then
            Graphics.DrawString(Text, theFont, thecolF, myRectF)
        Else

            Select Case pJust
                Case ReportLineJustification.Right
                    ' Right-aligns within the column, for example a column at 300 that is 100 wide
                    ' with text 40 wide draws at 360.
                    Graphics.DrawString(Text, theFont, thecolF, theNewX + (column.Width - Graphics.MeasureString(Text, theFont).Width), mY)
                Case ReportLineJustification.Centered
                    Graphics.DrawString(Text, theFont, thecolF, theNewX + (column.Width - Graphics.MeasureString(Text, theFont).Width) / 2, mY)
                Case ReportLineJustification.Left
                    Graphics.DrawString(Text, theFont, thecolF, theNewX, mY)
            End Select

        End If

        Return nolines


    End Function


End Class

Public Class AppSettings
    Private _configFileName As String
    Private _configFileType As Config
    ''' <summary>
    ''' Taken for each read and write of the file, so that a job window's worker thread reading the
    ''' settings never meets the file half written by another thread (it would take it for an empty
    ''' file, and re-create it with no settings).
    ''' </summary>
    Private Shared ReadOnly FileLock As New Object

    ''' <summary>The config file type</summary>
    Public Enum Config
        SharedFile = 0
        PrivateFile = 1
    End Enum

    ''' <summary>Constructor, pass in the desired config file type</summary>
    Public Sub New(ByVal ConfigFileType As Config)

        _configFileType = ConfigFileType
        InitializeConfigFile()

    End Sub

    ''' <summary>Sets the config file up for use</summary>
    Private Sub InitializeConfigFile()

        Dim PathSB As New System.Text.StringBuilder

        Select Case _configFileType
            Case Config.SharedFile
                PathSB.Append(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData))
            Case Config.PrivateFile
                PathSB.Append(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData))
        End Select

        'Create the App_Data directory path
        PathSB.Append("\")
        ' Settings live in a folder named after the product, under either the all-users or the
        ' per-user application-data folder.
        PathSB.Append(Application.ProductName)

        'Check that the App_Data directory exists
        If (Not System.IO.Directory.Exists(PathSB.ToString())) Then
            System.IO.Directory.CreateDirectory(PathSB.ToString())
        End If

        'Set the full path of the config file
        PathSB.Append("\")
        PathSB.Append(Application.ProductName)
        PathSB.Append(".config")
        _configFileName = PathSB.ToString()

        'Check for the existance of the config file in App_Data directory, create if necessary
        If (Not System.IO.File.Exists(_configFileName)) Then
            ' The file is seeded with an empty appSettings section so that lookups and saves find
            ' the section straight away.
            Dim sw As New System.IO.StreamWriter(System.IO.File.Open(_configFileName, System.IO.FileMode.Create))
            sw.WriteLine("<?xml version=""1.0"" encoding=""utf-8""?>")
            sw.WriteLine("<configuration>")
            sw.WriteLine("  <appSettings>")
            sw.WriteLine("    <!--   User application and configured property settings go here.-->")
            sw.WriteLine("    <!--   Example: <add key=""settingName"" value=""settingValue"" KeyRelates=""Description"" /> -->")
            sw.WriteLine("  </appSettings>")
            sw.WriteLine("</configuration>")
            sw.Close()
        End If

    End Sub

    ''' <summary>Get the given keyed setting. Returns nothing if not present</summary>
    ''' <param name="key">The key to retrieve</param>
    ''' <remarks>Polling runs the risk of a race condition with the app trying to read
    '''   while your test harness is trying to write</remarks>
    Public Function GetSetting(ByVal key As String) As String

        Dim xdoc As New System.Xml.XmlDocument()
        Dim LoadOK As Boolean

        'Windows is giving this an exclusive lock so we hang on until we can get and write
        Do
            LoadOK = False
            Try
                SyncLock FileLock : xdoc.Load(_configFileName) : End SyncLock
                LoadOK = True
            Catch xmlx As Xml.XmlException
                ' An empty or unreadable file is deleted and re-created, and the loop then loads
                ' the fresh copy.
                ' Have seen this occur when values aren't saving - just delete and re-create the config file 
                System.IO.File.Delete(_configFileName)
                InitializeConfigFile()
            Catch IEx As IO.IOException
                ' A locked file is retried immediately and with no limit, so this call blocks
                ' until the lock is released.
                LoadOK = False
                Console.WriteLine("Config file in use,looping to retry get")
            End Try
        Loop Until LoadOK

        Dim node As System.Xml.XmlNode = xdoc.DocumentElement.SelectSingleNode("/configuration/appSettings/add[@key=""" & key & """]")

        If (Not node Is Nothing) Then
            Return node.Attributes.GetNamedItem("value").Value
        End If

        ' Nothing is returned when no add element has this key.
        Return Nothing
    End Function

    ''' <summary>Set a given key with the given value. Will overwrite if pre-existing</summary>
    ''' <param name="key">The key to set the value for</param>
    ''' <param name="value">The value of the key</param>
    ''' <remarks>Polling runs the risk of a race condition with the app trying to read
    '''   while your test harness is trying to write</remarks>
    ''' <exception cref="Exception">Exceptions will be thrown if this doesn't work</exception>
    Public Sub SaveSetting(ByVal key As String, ByVal value As String)
        Dim Flag As Type = GetType(TenSoRPrefs)
        'Create the XmlDocument
        Dim xdoc As New System.Xml.XmlDocument()
        Dim LoadOK As Boolean

        'Windows is giving this an exclusive lock so we hang on until we can get and write
        Do
            LoadOK = False
            Try
                SyncLock FileLock : xdoc.Load(_configFileName) : End SyncLock
                LoadOK = True
            Catch IEx As IO.IOException
                LoadOK = False
                Console.WriteLine("Config file in use,looping to retry save")
            End Try
        Loop Until LoadOK

        'Get the element that contains the matching key (if it exists)
        Dim el As System.Xml.XmlElement = DirectCast(xdoc.DocumentElement.SelectSingleNode("/configuration/appSettings/add[@key=""" & key & """]"), System.Xml.XmlElement)

        'If this key is found, update the value
        If (Not el Is Nothing) Then
            el.Attributes.GetNamedItem("value").Value = value
            ' CInt(key) throws for a key that is not numeric, and because this happens before the
            ' save nothing is written. KeyRelates is rewritten from the TenSoRPrefs member with
            ' that value each time.
            el.SetAttribute("KeyRelates", [Enum].GetName(Flag, CInt(key)))
        Else
            'Othewise setup the element
            el = xdoc.CreateElement("add")
            el.SetAttribute("key", key)
            el.SetAttribute("value", value)
            el.SetAttribute("KeyRelates", [Enum].GetName(Flag, CInt(key)))
            'and find the appSettings section to add it to
            Dim node As System.Xml.XmlNode = xdoc.DocumentElement.SelectSingleNode("/configuration/appSettings")
            If (Not node Is Nothing) Then
                node.AppendChild(el)
            Else
                Try
                    'in the unlikely event the section is missing, set up that and add the element 
                    node = xdoc.DocumentElement.SelectSingleNode("/configuration")
                    node.AppendChild(xdoc.CreateElement("appSettings"))
                    node = xdoc.DocumentElement.SelectSingleNode("/configuration/appSettings")
                    node.AppendChild(el)
                Catch ex As Exception
                    Throw New System.Exception("Could not set value", ex)
                End Try
            End If
        End If

        'Save the file
        Do
            ' The save is retried without limit while another process holds the file.
            LoadOK = False
            Try
                SyncLock FileLock : xdoc.Save(_configFileName) : End SyncLock
                LoadOK = True
            Catch IEx As IO.IOException
                LoadOK = False
                Console.WriteLine("Config file in use,looping to retry save")
            End Try
        Loop Until LoadOK
    End Sub

End Class
Public Class TenSoRQuery
    Public Name As String
    Public SQLs As String
    Public SQLi As String
    Public SQLu As String
    Public SQLd As String
    Public IsJobFile As Boolean
    Public Sub New()
    End Sub
End Class

Public Class TenSoRQueries
    Inherits CollectionBase

    Public Sub New()
    End Sub

    Overloads Sub Add(ByVal aQuery As TenSoRQuery)

        List.Add(aQuery)

    End Sub

    Overloads Sub Add(ByVal pName As String, ByVal pSQLs As String, ByVal pSQLi As String, ByVal pSQLu As String, ByVal pSQLd As String, ByVal pIsJob As Boolean)

        Dim q As New TenSoRQuery

        q.Name = pName
        q.SQLs = pSQLs
        q.SQLi = pSQLi
        q.SQLu = pSQLu
        q.SQLd = pSQLd
        q.IsJobFile = pIsJob
        List.Add(q)

    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As TenSoRQuery

        Get

            Return CType(List(index), TenSoRQuery)
        End Get

    End Property

    Default Public ReadOnly Property Item(ByVal pName As String) As TenSoRQuery
        Get

            Dim FoundAt As Int32 = -999
            Dim i As Int32 = 0

            ' The loop does not stop at the first match, so when names repeat the last query with
            ' that name is returned.
            For Each q As TenSoRQuery In List
                If q.Name = pName Then
                    FoundAt = i
                End If
                i = i + 1
            Next q

            ' The -999 sentinel means no query had the name, and Nothing is returned.
            If FoundAt = -999 Then
                Return Nothing
            Else
                Return CType(List(FoundAt), TenSoRQuery)
            End If

        End Get

    End Property


End Class
