' Declares public enums for the tender, job and audit file kinds, and five Versions members
' numbered 0 to 4.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.FileIO
Imports System.Windows.Forms

#Region "WhichTensor Enum"
Public Enum WhichTensor

    TenderFile = 0

    JobFile = 1

    AuditFile = 2

End Enum
#End Region

#Region "versions Enum"
Public Enum Versions
    All = 0
    SOnly = 1
    SHOnly = 2
    SHSHOnly = 3

    SHSHRHOnly = 4

End Enum
#End Region
