''' <summary>
''' Holds process-wide settings: BinPath is the root that the mailbox and queue folder paths are
''' built from, and setting ConnString also copies it into Conn.SQLConn.ConnectionString.
''' </summary>
Public Module [Global]

    Dim gBinPath As String
    Dim gConnString As String
    Property BinPath() As String
        Get
            Return gBinPath
        End Get
        Set(ByVal Value As String)
            gBinPath = Value
        End Set
    End Property
    Property ConnString() As String
        Get
            Return gConnString
        End Get
        Set(ByVal Value As String)
            gConnString = Value
            Conn.SQLConn.ConnectionString = gConnString
        End Set
    End Property

End Module
