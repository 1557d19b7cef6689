' Defines a shared log timestamp format and a combinable set of log reset reasons.
Namespace GARRADEX

    Public Class Constants

        Public Shared GARRADEXLogTimeFormat As String = "yyyy-MM-dd HH:mm:ss.fff"

    End Class

    Public Class Enums

        Public Class Logs

            <Flags()>
            Public Enum ResetReasons
                Nothin = &H0
                Size = &H1
                Age = &H2
                Force = &H4
            End Enum

        End Class

    End Class

End Namespace
