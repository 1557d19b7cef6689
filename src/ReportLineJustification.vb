' Lists the three report-line alignments with fixed integer values 0, 1 and 2.
Option Strict Off
Option Explicit On

Imports System


#Region "ReportLineJustification enum"
Public Enum ReportLineJustification
    Left = 0
    Centered = 1
    Right = 2
End Enum
#End Region
