' Assigns a fixed integer key to each named setting: file history and paths, screen colours, form
' and column sizes, and report fonts, colours and margins. Every member carries an explicit value,
' and the values are neither sequential nor in declaration order, so a key is identified by its
' number and not by its position.
#Region "TAPrefs enum"
Friend Enum TenSoRPrefs
    ReopenLastFile = 0
    LastFileName = 1
    ''' <summary>
    ''' This member sits between 1 and 2 in the listing but takes 34. Any new member must use a
    ''' number that no other member uses, because Visual Basic accepts duplicate enum values
    ''' silently and two such members would then compare equal.
    ''' </summary>
    AlternatePaths = 34

    MaxFilesToRemember = 2
    SubSiteNameShow = 3
    TenderPath = 4
    JobPath = 5
    AuditPath = 6
    EnglishDescriptions = 7
    FlyoverLabel1 = 8

    ColourJSR = 9
    ''' <summary>
    ''' Each B member pairs with the colour above it but has its own unrelated number, e.g.
    ''' ColourJSR is 9 and ColourJSRB is 35.
    ''' </summary>
    ColourJSRB = 35
    ColourSeries = 10
    ColourSeriesB = 26
    ColourHeading = 11
    ColourHeadingB = 27
    ColourSHeading = 12
    ColourSHeadingB = 28
    ColourRHeading = 13
    ColourRHeadingB = 29
    ColourRate = 14
    ColourRateB = 30
    ColourOverV = 37
    ColourOverVB = 38
    ColourUnderV = 39
    ColourUnderVB = 40
    BackColourJobSheetOnly = 31

    LastFilePath = 42
    LastFileDescr = 33
    LastFileDetail = 48

    FilePath = 43
    ''' <summary>
    ''' These three count down from 999, well clear of the low range.
    ''' </summary>
    FileName = 999
    JobDescr = 998
    JobDetail = 997

    WhichContrToShow = 32

    LastSSPath = 41

    SortSitesOn = 200
    License = 201

    LoadJobsMaxd = 15
    AutoSaveOn = 16
    AutoSaveInterval = 17
    RunningTotNumber = 49

    SeeHeadingCodes = 18

    LicensedTo = 36

#Region "Main Form size"
    FormSizeMainWidth = 19
    FormSizeMainHeight = 20

#End Region

#Region "Jobsheets Form size"
    FormSizeJobsWidth = 21
    FormSizeJobsHeight = 22

#End Region

#Region "Tree splitter location"
    ControlSizeSoRTreeWidth = 23
    ControlSizeSiteTreeWidth = 24

#End Region

    ControlSizeJobSheetHeight = 25

    ''' <summary>
    ''' The column width keys run from 9001 to 9010 in declaration order.
    ''' </summary>
    ControlSizeJobSheetColSiteName = 9001
    ControlSizeJobSheetColRateCode = 9002
    ControlSizeJobSheetColRateDescsC = 9003
    ControlSizeJobSheetColUnit = 9004
    ControlSizeJobSheetColQuantity = 9005
    ControlSizeJobSheetColRate = 9006
    ControlSizeJobSheetColRateSum = 9007
    ControlSizeJobSheetColComments = 9008
    ControlSizeJobSheetColRateDescsE = 9009
    ControlSizeJobSheetColValuation = 9010

    UseJETProvider = 50

    ''' <summary>
    ''' Each report style takes a block of ten starting at a multiple of ten, with offsets 0 for
    ''' colour, 1 for B colour, 2 for font name, 3 for size and 4 for style; e.g. RptRateFontSize is
    ''' 140 + 3 = 143.
    ''' </summary>
    RptSeriesColour = 100
    RptSeriesColourB = 101
    RptSeriesFontName = 102
    RptSeriesFontSize = 103
    RptSeriesFontStyle = 104

    RptHeadingColour = 110
    RptHeadingColourB = 111
    RptHeadingFontName = 112
    RptHeadingFontSize = 113
    RptHeadingFontStyle = 114

    RptSHeadingColour = 120
    RptSHeadingColourB = 121
    RptSHeadingFontName = 122
    RptSHeadingFontSize = 123
    RptSHeadingFontStyle = 124

    RptRHeadingColour = 130
    RptRHeadingColourB = 131
    RptRHeadingFontName = 132
    RptRHeadingFontSize = 133
    RptRHeadingFontStyle = 134

    RptRateColour = 140
    RptRateColourB = 141
    RptRateFontName = 142
    RptRateFontSize = 143
    RptRateFontStyle = 144

    RptHeaderColour = 150
    RptHeaderColourB = 151
    RptHeaderFontName = 152
    RptHeaderFontSize = 153
    RptHeaderFontStyle = 154

    RptFooterColour = 160
    RptFooterColourB = 161
    RptFooterFontName = 162
    RptFooterFontSize = 163
    RptFooterFontStyle = 164

    RptWatermarkColour = 170
    RptWatermarkColourB = 171
    RptWatermarkFontName = 172
    RptWatermarkFontSize = 173
    RptWatermarkFontStyle = 174

    RptJSRColour = 180
    RptJSRColourB = 181
    RptJSRFontName = 182
    RptJSRFontSize = 183
    RptJSRFontStyle = 184


    JobsheetFontName = 45
    JobsheetFontSize = 46
    JobsheetFontStyle = 47
    OpenImportFontSize = 44

    RptBackColoursOff = 199
    RptMarginsLeft = 202
    RptMarginsRight = 203
    RptMarginsTop = 204
    RptMarginsBottom = 205

    OpenFileColumnSizes = 206
    ImportFileColumnSizes = 207

    ImportPath = 51
    OldSortType = 52
    NewRegKeyTimeFrom2007 = 53

End Enum
#End Region
