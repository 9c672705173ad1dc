' Holds the POP3 server's settings, which Load reads from an INI file and the constructor calls at
' once. Most keys come from the "pop3" section, while one_domain, domain and connstring come from
' "common", the section the IMAP settings also read. Each value from INIFile.GetValue is converted
' with CInt or CBool, and a fallback is passed as the third argument. Besides the settings the
' IMAP class has, this class adds a read buffer size and a bind address.
Imports BrisaTo.Profile
Imports System.IO

Namespace Config
Public Class POP3
    Private _IniFilePath As String
    Private _LogToText As Boolean = True
    ''' <summary>
    ''' 1024*1024*1 = 1048576 bytes; Load does not touch this public field.
    ''' </summary>
    Public LogMaxSize As Long = 1024 * 1024 * 1
    Private _TempPath As String = Path.GetTempPath
    Private _MaxLoginCount As Integer
    Private _Port As Integer
    Private _ConnStr As String
    Private _MaxThreads As Integer
    Private _LogPath As String
    Private _OneDomain As Boolean
    Private _MaxError As Integer
    Private _MaxWait As Integer
    Private _MAX_CONN_PER_IP As Integer
    Private _Domain As String
    Private _BindIP As String

    Public Property ReadBuffer() As Integer
        Get
            Return _ReadBuffer
        End Get
        Set(ByVal Value As Integer)
            _ReadBuffer = Value
        End Set
    End Property
    Private _ReadBuffer As Integer

    Public Property BindIP() As String
        Get
            ' The bind address is kept as text; the fallback "ALL" is stored as it is, and no
            ' parsing happens here.
            Return _BindIP
        End Get
        Set(ByVal Value As String)
            _BindIP = Value
        End Set
    End Property

    Public Property LogCmds() As Boolean
        Get
            Return _LogCmds
        End Get
        Set(ByVal Value As Boolean)
            _LogCmds = Value
        End Set
    End Property
    Private _LogCmds As Boolean
    ''' <summary>
    ''' Because loading happens inside the constructor, a bad number in the file throws from New
    ''' before the caller gets an instance.
    ''' </summary>
    Public Sub New(ByVal FileName As String)
        Load(FileName)
    End Sub
    Public Property IniFilePath() As String
        Get
            Return _IniFilePath
        End Get
        Set(ByVal Value As String)
            _IniFilePath = Value
        End Set
    End Property
    ''' <summary>
    '''记录文本
    ''' </summary>
    Public Property LogToText() As Boolean
        Get
            Return _LogToText
        End Get
        Set(ByVal Value As Boolean)
            _LogToText = Value
        End Set
    End Property
    ''' <summary>
    ''' 导入
    ''' </summary>
    Public Function Load(ByVal IniFile As String) As Boolean
        ' Recorded before any reading, so IniFilePath matches the file in use even if a later
        ' conversion throws.
        _IniFilePath = IniFile
        Dim INI As New INIFile(_IniFilePath)
        ' The assignments run from top to bottom; if CInt fails on one key, the fields below it
        ' keep their previous values.
        _MaxLoginCount = CInt(INI.GetValue("pop3", "max_login_count", 3))
        _MaxThreads = CInt(INI.GetValue("pop3", "max_threads", 256))
        _MaxError = CInt(INI.GetValue("pop3", "max_error", 10))
        _MaxWait = CInt(INI.GetValue("pop3", "max_wait", 30))
        _MAX_CONN_PER_IP = CInt(INI.GetValue("pop3", "MAX_CONN_PER_IP", 50))
        _LogCmds = CBool(INI.GetValue("pop3", "LogCmds", False))
        ' The fallback 1024 * 640 evaluates to 655360.
        _ReadBuffer = CInt(INI.GetValue("pop3", "readbuffer", 1024 * 640))
        _BindIP = INI.GetValue("pop3", "bindIp", "ALL")
        ' Port falls back to 110 when the key is missing.
        _Port = CInt(INI.GetValue("pop3", "port", 110))
        ' Read from "common", so this flag, the domain and connstring come from the same section
        ' the IMAP settings read.
        _OneDomain = CBool(INI.GetValue("common", "one_domain", True))
        _Domain = INI.GetValue("common", "domain", "ixravik.com")
        ' When the logpath key is absent, the log folder is BinPath followed by "\log".
        _LogPath = INI.GetValue("pop3", "logpath", BinPath & "\log")
        ' CBool turns "0" into False and any other number into True, as well as accepting the
        ' words True and False.
        _LogToText = CBool(INI.GetValue("pop3", "logtotext", True))
        _ConnStr = INI.GetValue("common", "connstring", "user id=sa;password=;data source=127.0.0.1;initial catalog=BrisaTo;persist security info=True;packet size=4096")
        INI = Nothing
        ' The result is True whenever the method finishes; errors come out as exceptions.
        Return True
    End Function
    ''' <summary>
    ''' 保存
    ''' </summary>
    Public Sub Save()
    End Sub

    Public Property Domain() As String
        Get
            Return _Domain
        End Get
        Set(ByVal Value As String)
            _Domain = Value
        End Set
    End Property
    ''' <summary>
    ''' 获取或设置最大登陆次数
    ''' </summary>
    Public Property MaxLoginCount() As Integer
        Get
            ' Read from max_login_count; it is 3 by default.
            Return _MaxLoginCount
        End Get
        Set(ByVal Value As Integer)
            _MaxLoginCount = Value
        End Set
    End Property
    ''' <summary>
    ''' 获取或设置数据库连接字符串
    ''' </summary>
    Public Property ConnStr() As String
        Get
            Return _ConnStr
        End Get
        Set(ByVal Value As String)
            _ConnStr = Value
        End Set
    End Property
    ''' <summary>
    ''' 获取或设置最大线程数量
    ''' </summary>
    Public Property Max_Threads() As Integer
        Get
            ' Read from max_threads; it is 256 by default.
            Return _MaxThreads
        End Get
        Set(ByVal Value As Integer)
            _MaxThreads = Value
        End Set
    End Property
    ''' <summary>
    ''' 获取或设置监听端口
    ''' </summary>
    Public Property Port() As Integer
        Get
            Return _Port
        End Get
        Set(ByVal Value As Integer)
            _Port = Value
        End Set
    End Property
    ''' <summary>
    ''' 获取或设置日志文件路径
    ''' </summary>
    Public Property LogPath() As String
        Get
            Return _LogPath
        End Get
        Set(ByVal Value As String)
            _LogPath = Value
        End Set
    End Property
    ''' <summary>
    ''' 是否一个域
    ''' </summary>
    Public Property One_Domain() As Boolean
        Get
            Return _OneDomain
        End Get
        Set(ByVal Value As Boolean)
            _OneDomain = Value
        End Set
    End Property
    ''' <summary>
    ''' 最大出错次数
    ''' </summary>
    Public Property Max_Err() As Integer
        Get
            ' Read from max_error; it is 10 by default.
            Return _MaxError
        End Get
        Set(ByVal Value As Integer)
            _MaxError = Value
        End Set
    End Property
    ''' <summary>
    ''' 最大等待时间
    ''' </summary>
    Public Property Max_Wait() As Integer
        Get
            ' Read from max_wait; it is 30 by default.
            Return _MaxWait
        End Get
        Set(ByVal Value As Integer)
            _MaxWait = Value
        End Set
    End Property
    ''' <summary>
    ''' 一个IP最大连接线程
    ''' </summary>
    Public Property MAX_CONN_PER_IP() As Integer
        Get
            ' Read from the MAX_CONN_PER_IP key; it is 50 by default.
            Return _MAX_CONN_PER_IP
        End Get
        Set(ByVal Value As Integer)
            _MAX_CONN_PER_IP = Value
        End Set
    End Property
End Class
End Namespace
