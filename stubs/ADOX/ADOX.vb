' Stand-in for the ADOX and ADODB COM libraries, which exist only on Windows. It is compiled in
' only off Windows (see src/TenSoR.vbproj). Catalog.Create makes a new, empty database file through
' the OleDb stand-in; ActiveConnection is the connection that Create opened.

Namespace Global.ADOX
    Public Class Catalog
        Public ActiveConnection As Object

        Public Function Create(ByVal pConnectionString As String) As Object
            Dim conn As New System.Data.OleDb.OleDbConnection(pConnectionString)
            conn.CreateDatabase()
            ActiveConnection = New Global.ADODB.Connection(conn)
            Return ActiveConnection
        End Function
    End Class
End Namespace

Namespace Global.ADODB
    Public Class Connection
        Private ReadOnly m_Conn As System.Data.OleDb.OleDbConnection

        Friend Sub New(ByVal pConn As System.Data.OleDb.OleDbConnection)
            m_Conn = pConn
        End Sub

        Public Sub Close()
            m_Conn.Close()
        End Sub
    End Class
End Namespace
