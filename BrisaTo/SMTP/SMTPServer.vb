' Holds the settings for one SMTP server as plain read/write properties: host name, port, timeout,
' account, password and an authentication mode. No setter validates or transforms its value. Port
' defaults to 25, Timeout to 10 and AuthMode to None, so setting only Name leaves those defaults
' in place.
Namespace SMTP
    Public Class SMTPServer

        ''' <summary>
        ''' Only two modes exist here, and this enum is separate from the top-level AuthType enum.
        ''' </summary>
        Public Enum AuthModeEnum
            None
            AuthLogin
        End Enum

        ''' <summary>
        ''' Name, Account and Password stay Nothing until a caller assigns them.
        ''' </summary>
        Private _Name As String
        Private _Account As String
        Private _Password As String
        ''' <summary>
        ''' Port 25 is the standard SMTP port; the setter accepts any integer without a range check.
        ''' </summary>
        Private _Port As Integer = 25
        ''' <summary>
        ''' The setter stores any integer unchanged, including zero or negative values.
        ''' </summary>
        Private _Timeout As Integer = 10
        Private _AuthMode As AuthModeEnum = AuthModeEnum.None
        Public Property AuthMode() As AuthModeEnum
            Get
                Return _AuthMode
            End Get
            Set(ByVal value As AuthModeEnum)
                _AuthMode = value
            End Set
        End Property

        ''' <summary>
        ''' SMTP服务器名称
        ''' </summary>
        Public Property Name() As String
            Get
                Return _Name
            End Get
            Set(ByVal value As String)
                _Name = value
            End Set
        End Property

        ''' <summary>
        ''' SMTP Authentication Account
        ''' </summary>
        Public Property Account() As String
            Get
                Return _Account
            End Get
            Set(ByVal value As String)
                _Account = value
            End Set
        End Property

        ''' <summary>
        ''' SMTP Authentication password
        ''' </summary>
        Public Property Password() As String
            Get
                ' The password is returned exactly as it was stored, with no encoding or masking
                ' in this class.
                Return _Password
            End Get
            Set(ByVal value As String)
                _Password = value
            End Set
        End Property

        ''' <summary>
        ''' SMTP服务器的端口
        ''' </summary>
        Public Property Port() As Integer
            Get
                Return _Port
            End Get
            Set(ByVal value As Integer)
                _Port = value
            End Set
        End Property

        ''' <summary>
        ''' 超时
        ''' </summary>
        Public Property Timeout() As Integer
            Get
                Return _Timeout
            End Get
            Set(ByVal value As Integer)
                _Timeout = value
            End Set
        End Property
    End Class
End Namespace
