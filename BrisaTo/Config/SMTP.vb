' Holds the SMTP server's settings, read from an INI file through INIFile, and exposes each one as
' a property. The constructor calls Load. Load records the path and reads keys from the smtp,
' common and delivery sections, passing a fallback value with each read. It also adjusts a few
' values, and if the DNS list is empty it takes the servers from the first IP-enabled network
' adapter via WMI. The properties only wrap the fields, so a change made after loading reaches the
' file only when Save is called, and only for the keys Save writes.
Imports System
Imports System.IO
Imports BrisaTo.Profile
Imports System.Management

Namespace Config
Public Class SMTP
    ''' <summary>
    ''' Groups the six delivery schedule values from the delivery section. Because this is a
    ''' structure, DeliveryInterval returns a copy: read it, change a member, then assign the whole
    ''' value back through the property.
    ''' </summary>
    Public Structure DeliveryIntervalType
        Dim First As Int32
        Dim Second As Int32
        Dim Third As Int32
        Dim Others As Int32
        Dim Warning As Int32
        Dim GiveUp As Int32
    End Structure
    ''' <summary>
    ''' Set by Load even when the file does not exist, and also by Filename. Save throws while it is
    ''' empty.
    ''' </summary>
    Private _IniFilePath As String
    Private _LogToText As Boolean = True
    ''' <summary>
    ''' 1024 * 1024 * 1 is 1048576. Load and Save never touch this field or MAILER_DAEMON, so both
    ''' keep their initial values unless code assigns them.
    ''' </summary>
    Public LogMaxSize As Long = 1024 * 1024 * 1
    Public MAILER_DAEMON As String = "MAILER-DAEMON"

    Public Property ReadBuffer() As Int32
        Get
            Return _ReadBuffer
        End Get
        Set(ByVal Value As Int32)
            _ReadBuffer = Value
        End Set
    End Property
    Public Property DeliveryInterval() As DeliveryIntervalType
        Get
            Return _DeliveryInterval
        End Get
        Set(ByVal Value As DeliveryIntervalType)
            _DeliveryInterval = Value
        End Set
    End Property
    ''' <summary>
    ''' Copies the DNS list into a new string array, so a list of two servers gives a two-element
    ''' array indexed 0 and 1. An empty list gives Nothing rather than an empty array, so callers
    ''' must check for it.
    ''' </summary>
    Public Property DNS2() As String()
        Get
            If _DNS.Count > 0 Then
                Dim _Str(_DNS.Count - 1) As String
                For _I As Int32 = 0 To _DNS.Count - 1
                    _Str(_I) = _DNS.Item(_I)
                Next
                Return _Str
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal Value As String())
            ' Clears and refills the existing list object in place, so any reference obtained
            ' earlier through DNS also sees the new entries.
            _DNS.Clear()
            For _I As Int32 = 0 To UBound(Value)
                _DNS.Add(Value(_I))
            Next
        End Set
    End Property
    Public Property EnableRBL() As Boolean
        Get
            Return _EnableRBL
        End Get
        Set(ByVal Value As Boolean)
            _EnableRBL = Value
        End Set
    End Property
    ''' <summary>
    ''' Stays Nothing unless Load met a non-blank RblHost value. The array itself is stored and
    ''' returned, not a copy of it.
    ''' </summary>
    Public Property RBLHosts() As String()
        Get
            Return _RBLHosts
        End Get
        Set(ByVal Value As String())
            _RBLHosts = Value
        End Set
    End Property
    Public Property RBLAction() As Int32
        Get
            Return _RBLAction
        End Get
        Set(ByVal Value As Int32)
            _RBLAction = Value
        End Set
    End Property
    Public Property EnableSendInterval() As Boolean
        Get
            Return _EnableSendInterval
        End Get
        Set(ByVal Value As Boolean)
            _EnableSendInterval = Value
        End Set
    End Property
    Public Property BindIP() As String
        Get
            Return _BindIP
        End Get
        Set(ByVal Value As String)
            _BindIP = Value
        End Set
    End Property
    Public Property ReturnTemplet() As String
        Get
            Return _ReturnTemplet
        End Get
        Set(ByVal Value As String)
            _ReturnTemplet = Value
        End Set
    End Property
    Public Property VirusTemplet() As String
        Get
            Return _VirusTemplet
        End Get
        Set(ByVal Value As String)
            _VirusTemplet = Value
        End Set
    End Property
    Public Property ErrorPause() As Int32
        Get
            Return _ErrorPause
        End Get
        Set(ByVal Value As Int32)
            _ErrorPause = Value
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
    Public Property Charset() As String
        Get
            Return _Charset
        End Get
        Set(ByVal Value As String)
            _Charset = Value
        End Set
    End Property
    Public Property WarningSubject() As String
        Get
            Return _WarningSubject
        End Get
        Set(ByVal Value As String)
            _WarningSubject = Value
        End Set
    End Property
    Public Property WarningTemplet() As String
        Get
            Return _WarningTemplet
        End Get
        Set(ByVal Value As String)
            _WarningTemplet = Value
        End Set
    End Property
    Public Property ReturnMsgSubject() As String
        Get
            Return _ReturnMsgSubject
        End Get
        Set(ByVal Value As String)
            _ReturnMsgSubject = Value
        End Set
    End Property
    ''' <summary>
    ''' Load uses 6 when the DnsCache key is absent.
    ''' </summary>
    Public Property DNSCache As Int32
        Get
            Return _DNSCache
        End Get
        Set(value As Int32)
            _DNSCache = value
        End Set
    End Property

    ''' <summary>
    ''' Load uses 1 when the TryInterval key is absent.
    ''' </summary>
    Public Property TryInterval() As Int32
        Get
            Return _TryInterval
        End Get
        Set(ByVal Value As Int32)
            _TryInterval = Value
        End Set
    End Property
    Public Property LogExToText() As Boolean
        Get
            Return _LogExToText
        End Get
        Set(ByVal Value As Boolean)
            _LogExToText = True
        End Set
    End Property

    Public Property DebugMode() As Boolean
        Get
            Return _DebugMode
        End Get
        Set(ByVal Value As Boolean)
            _DebugMode = Value
        End Set
    End Property
    Public Property MaxScanSize() As Long
        Get
            Return _MaxScanSize
        End Get
        Set(ByVal Value As Long)
            _MaxScanSize = Value
        End Set
    End Property
    Public Property ScanAttach() As Boolean
        Get
            Return _ScanAttach
        End Get
        Set(ByVal Value As Boolean)
            _ScanAttach = Value
        End Set
    End Property
    Public Property AntiVirusType() As Int32
        Get
            Return _AntiVirusType
        End Get
        Set(ByVal Value As Int32)
            _AntiVirusType = Value
        End Set
    End Property
    Public Property AntiVirusPath() As String
        Get
            Return _AntiVirusPath
        End Get
        Set(ByVal Value As String)
            _AntiVirusPath = Value
        End Set
    End Property
    Public Property MXTimeOut() As Int32
        Get
            Return _MXTimeOut
        End Get
        Set(ByVal Value As Int32)
            _MXTimeOut = Value
        End Set
    End Property
    Public Property HostName() As String
        Get
            Return _HostName
        End Get
        Set(ByVal Value As String)
            _HostName = Value
        End Set
    End Property
    Public Property HostID() As String
        Get
            Return _HostID
        End Get
        Set(ByVal Value As String)
            _HostID = Value
        End Set
    End Property
    Public Property HELO_Domain() As String
        Get
            Return _HELO_Domain
        End Get
        Set(ByVal Value As String)
            _HELO_Domain = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns the live list, so adding or removing entries through it changes what Save joins and
    ''' writes. The setter swaps in another list object, and DNS2 then works on that one.
    ''' </summary>
    Public Property DNS() As ArrayList
        Get
            Return _DNS
        End Get
        Set(ByVal Value As ArrayList)
            _DNS = Value
        End Set
    End Property
    ''' <summary>
    ''' The Boolean from Load is discarded. A missing file therefore gives an object with only the
    ''' path and the field initialisers set, while the DNS exception from Load still propagates to
    ''' the caller.
    ''' </summary>
    Public Sub New(ByVal FileName As String)
        Load(FileName)
    End Sub
    Public Property Filename() As String
        Get
            Return _IniFilePath
        End Get
        Set(ByVal Value As String)
            _IniFilePath = Value
        End Set
    End Property
    Public Property LogToText() As Boolean
        Get
            Return _LogToText
        End Get
        Set(ByVal Value As Boolean)
            _LogToText = Value
        End Set
    End Property
    ''' <summary>
    ''' Load uses 20 * 1024 * 1024 when the key is absent, which is 20971520.
    ''' </summary>
    Public Property Max_Mail_Size() As Long
        Get
            Return _MaxMailSize
        End Get
        Set(ByVal Value As Long)
            _MaxMailSize = Value
        End Set
    End Property
    Public Property Max_Rcpt() As Int32
        Get
            Return _Max_Rcpt
        End Get
        Set(ByVal Value As Int32)
            _Max_Rcpt = Value
        End Set
    End Property
    Public Property Max_SendTimes() As Int32
        Get
            Return _Max_SendTimes
        End Get
        Set(ByVal Value As Int32)
            _Max_SendTimes = Value
        End Set
    End Property
    Public Property MaxSessionSendTimes() As Int32
        Get
            Return _MaxSessionSendTimes
        End Get
        Set(ByVal Value As Int32)
            _MaxSessionSendTimes = Value
        End Set
    End Property
    Public Property Max_Ex_Threads() As Int32
        Get
            Return _Max_Ex_Threads
        End Get
        Set(ByVal Value As Int32)
            _Max_Ex_Threads = Value
        End Set
    End Property
    Public Property NoteSize() As Long
        Get
            Return _NoteSize
        End Get
        Set(ByVal Value As Long)
            _NoteSize = Value
        End Set
    End Property

    Private _MaxLoginCount As Int32
    Private _Port As Int32
    Private _ConnStr As String
    Private _MaxThreads As Int32
    Private _LogPath As String
    Private _OneDomain As Boolean
    Private _MaxError As Int32
    Private _MaxWait As Int32
    Private _MAX_CONN_PER_IP As Int32
    Private _Domain As String
    Private _MaxMailSize As Long
    Private _Max_Rcpt As Int32
    Private _Max_SendTimes As Int32
    Private _MaxSessionSendTimes As Int32
    Private _ExchangePath As String
    Private _NsLookUp As Boolean
    Private _Max_Ex_Threads As Int32
    ''' <summary>
    ''' Starts as an empty list. Load clears it before refilling, so a second Load replaces the
    ''' entries instead of appending to them.
    ''' </summary>
    Private _DNS As New ArrayList
    Private _HELO_Domain As String
    Private _Language As String
    Private _HostName As String
    Private _HostID As String
    Private _NoteSize As Long
    Private _MXTimeOut As Int32
    Private _AntiVirusType As Int32
    Private _AntiVirusPath As String
    Private _ScanAttach As Boolean
    Private _MaxScanSize As Long
    Private _DebugMode As Boolean
    Private _LogExToText As Boolean
    Private _TryInterval As Int32
    Private _DNSCache As Int32
    Private _ReturnMsgSubject As String
    Private _Charset As String
    Private _LogCmds As Boolean
    Private _ErrorPause As Int32
    Private _ReturnTempletFile As String
    Private _ReturnTemplet As String
    Private _VirusTemplet As String
    Private _WarningTemplet As String
    Private _WarningSubject As String
    Private _BindIP As String
    Private _EnableSendInterval As Boolean
    Private _EnableRBL As Boolean
    ''' <summary>
    ''' Nothing until a non-blank RblHost is loaded. A later blank value does not reset it.
    ''' </summary>
    Private _RBLHosts As String() = Nothing
    Private _RBLAction As Int32
    ''' <summary>
    ''' All six members are zero until Load fills them.
    ''' </summary>
    Private _DeliveryInterval As DeliveryIntervalType
    Private _ReadBuffer As Int32
    ''' <summary>
    ''' Returns False as soon as the file is missing, having changed only _IniFilePath. Otherwise it
    ''' reads the settings in order and returns True, or throws when no DNS server can be found.
    ''' Each GetValue call passes its fallback as the third argument, and that argument's type
    ''' matches the field being filled.
    ''' </summary>
    Public Function Load(ByVal IniFileName As String) As Boolean
        _IniFilePath = IniFileName
        If System.IO.File.Exists(_IniFilePath) = False Then
            Return False
        End If

        Dim _IniFile As New INIFile(_IniFilePath)


        _MaxLoginCount = _IniFile.GetValue("smtp", "max_login_count", 3)

        _MaxThreads = _IniFile.GetValue("smtp", "max_threads", 256)
        _MaxError = _IniFile.GetValue("smtp", "max_error", 10)
        _MaxWait = _IniFile.GetValue("smtp", "max_wait", 30)
        _MAX_CONN_PER_IP = _IniFile.GetValue("smtp", "MAX_CONN_PER_IP", 50)
        _Max_Rcpt = _IniFile.GetValue("smtp", "max_rcpt", 50)
        _MaxMailSize = _IniFile.GetValue("smtp", "max_mail_size", 20 * 1024 * 1024)
        _Max_Ex_Threads = _IniFile.GetValue("smtp", "max_ex_threads", 50)
        _Max_SendTimes = _IniFile.GetValue("smtp", "max_sendTimes", 5)
        _MaxSessionSendTimes = _IniFile.GetValue("smtp", "max_SessionSendTimes", 3)
        ' Clamps zero or negative values, so 0 or -3 both become 1 and the stored value is at
        ' least 1.
        If _MaxSessionSendTimes <= 0 Then
            _MaxSessionSendTimes = 1
        End If

        _MXTimeOut = _IniFile.GetValue("smtp", "mxtimeout", 60)
        _LogCmds = _IniFile.GetValue("smtp", "logcmds", False)
        _ErrorPause = _IniFile.GetValue("smtp", "errorPause", 5000)
        _Charset = _IniFile.GetValue("common", "charset", "utf-8")
        _ReturnMsgSubject = _IniFile.GetValue("smtp", "returnmsgsubject", "FAILURE NOTICE")
        _TryInterval = _IniFile.GetValue("smtp", "TryInterval", 1)
        _EnableSendInterval = _IniFile.GetValue("smtp", "EnableSendInterval", True)
        _ReadBuffer = _IniFile.GetValue("smtp", "readbuffer", 655360) '640K buffer size

        _EnableRBL = _IniFile.GetValue("smtp", "EnableRbl", False)
        _RBLAction = _IniFile.GetValue("smtp", "RblAction", 1)

        ' Defaults are 5, 10, 20 and 30, then 240 (60 * 4) for Warning and 1440 (60 * 24) for
        ' GiveUp.
        _DeliveryInterval.First = _IniFile.GetValue("delivery", "first", 5)
        _DeliveryInterval.Second = _IniFile.GetValue("delivery", "second", 10)
        _DeliveryInterval.Third = _IniFile.GetValue("delivery", "third", 20)
        _DeliveryInterval.Others = _IniFile.GetValue("delivery", "others", 30)
        _DeliveryInterval.Warning = _IniFile.GetValue("delivery", "warning", 60 * 4)
        _DeliveryInterval.GiveUp = _IniFile.GetValue("delivery", "giveup", 60 * 24)

        ' Only the whole string is trimmed before splitting on commas, so "x, y" yields "x" and "
        ' y" with the leading space kept. A blank value leaves _RBLHosts as it was.
        Dim _RblHost As String = _IniFile.GetValue("smtp", "RblHost", "")
        If _RblHost.Trim <> "" Then
            _RBLHosts = Split(_RblHost.Trim, ",")
        End If
        ' When the bindIp key is absent the stored value is the text ALL.
        _BindIP = _IniFile.GetValue("smtp", "bindIp", "ALL")

        _ReturnTemplet = _IniFile.GetValue("smtp", "returnTemplet", "")
        ' An empty key selects the built-in text. A configured template may write line breaks as
        ' the two characters \r\n, which become real CRLF pairs, so Line1\r\nLine2 becomes two
        ' lines. Placeholders such as %DOMAIN% and %ERR% are left untouched here.
        If _ReturnTemplet = "" Then
            _ReturnTemplet = "Hi. This is the mailer daemon at %DOMAIN%." + vbCrLf + _
                "I'm afraid I wasn't able to deliver your message to the following addresses." + vbCrLf + _
                "I've given up. Sorry it didn't work out." + vbCrLf + vbCrLf + _
                "%ERR%" + vbCrLf + vbCrLf + _
                "Attachment is a copy of the message." + vbCrLf + vbCrLf + _
                "****************************************" + vbCrLf + _
                "*         BrisaTo Mail Server 6.0         *" + vbCrLf + _
                "*          http://www.BrisaTo.cn          *" + vbCrLf + _
                "****************************************"
        Else
            ''''''ReturnTemplet''''''
            _ReturnTemplet = _ReturnTemplet.Replace("\r\n", vbCrLf)
        End If
        _WarningSubject = _IniFile.GetValue("smtp", "warningsubject", "MAIL-DELIVERY WARNING")
        _WarningTemplet = _IniFile.GetValue("smtp", "WarningTemplet", "")
        ' Follows the same rule as the return template: empty selects the built-in text, otherwise
        ' \r\n becomes CRLF. The %RECEIVETIME%, %PASSEDTIME% and %GIVEUPTIME% placeholders stay as
        ' written.
        If _WarningTemplet = "" Then
            _WarningTemplet = "Hi. This is the mailer daemon at %DOMAIN%." + vbCrLf + vbCrLf + _
                        "The orginal message was received at %RECEIVETIME%" + vbCrLf + _
                        "Warning: message still undelivered after %PASSEDTIME%" + vbCrLf + _
                        "Will keep trying until message is %GIVEUPTIME% old" + vbCrLf + vbCrLf + _
                        "%ERR%" + vbCrLf + vbCrLf + _
                        "Attachment is a copy of the message." + vbCrLf + vbCrLf + _
                        "****************************************" + vbCrLf + _
                        "*         BrisaTo Mail Server 6.0         *" + vbCrLf + _
                        "*          http://www.BrisaTo.cn          *" + vbCrLf + _
                        "****************************************"
        Else
            ''''''WarningTemplet''''''
            _WarningTemplet = _WarningTemplet.Replace("\r\n", vbCrLf)
        End If

        _VirusTemplet = _IniFile.GetValue("smtp", "virusTemplet", "")
        ' Follows the same empty-or-\r\n rule. %FROM%, %SUBJECT% and %VIRUSNAME% are kept in the
        ' text as written.
        If _VirusTemplet = "" Then
            _VirusTemplet = "Because i found a virus in your received email, so i deleted it。" + vbCrLf + vbCrLf + _
                    "From: %FROM%, Subject: %SUBJECT% " + vbCrLf + vbCrLf + _
                    "Virus name: %VIRUSNAME%" + vbCrLf + vbCrLf + vbCrLf + vbCrLf + _
                    "****************************************" + vbCrLf + _
                    "*         BrisaTo Mail Server 6.0         *" + vbCrLf + _
                    "*          http://www.BrisaTo.cn          *" + vbCrLf + _
                    "****************************************"
        Else
            ''''''VirusTemplet''''''
            _VirusTemplet = _VirusTemplet.Replace("\r\n", vbCrLf)
        End If

        _NsLookUp = _IniFile.GetValue("smtp", "nslookup", False)
        _LogToText = _IniFile.GetValue("smtp", "logtotext", True)
        _LogExToText = _IniFile.GetValue("smtp", "LogExToText", False)
        _DNSCache = _IniFile.GetValue("smtp", "DnsCache", 6)

        ' The dns key is a comma-separated list. Entries are added untrimmed, in the order given.
        Dim _DnsStr As String = _IniFile.GetValue("smtp", "dns", "202.96.128.68")
        Dim _ArrDns As String() = Split(_DnsStr, ",")
        _DNS.Clear()
        For _I As Int32 = 0 To UBound(_ArrDns)
            _DNS.Add(_ArrDns(_I))
        Next
        ' If the list is empty, the first IP-enabled adapter's DNS servers are used instead. If
        ' that also yields nothing, Load throws rather than return with an empty list.
        If _DNS.Count = 0 Then
            _DNS = GetDefaultDns()
        End If
        If _DNS.Count = 0 Then
            Throw New Exception("No found any DNS server, please config it!")
        End If
        _HELO_Domain = _IniFile.GetValue("smtp", "helo_domain", "ixravik.com")

        _Port = _IniFile.GetValue("smtp", "port", 25)
        _OneDomain = _IniFile.GetValue("common", "one_domain", True)
        _Domain = _IniFile.GetValue("common", "domain", "ixravik.com")
        ' Lower-cased on load, so a value of EN is stored as en.
        _Language = _IniFile.GetValue("common", "language", "").ToLower
        _HostName = _IniFile.GetValue("common", "hostname", "localhost")
        _HostID = _IniFile.GetValue("common", "hostid", "S051980.1980MHD")
        ' Load uses 1024 * 1024 when the key is absent, which is 1048576.
        _NoteSize = _IniFile.GetValue("common", "note_size", 1024 * 1024)
        _AntiVirusType = _IniFile.GetValue("common", "antivirustype", 0)
        _AntiVirusPath = _IniFile.GetValue("common", "antiviruspath", "")
        _ScanAttach = _IniFile.GetValue("common", "scanattachment", True)
        ' The fallback 1024 * 1240 evaluates to 1269760.
        _MaxScanSize = _IniFile.GetValue("common", "maxScanSize", 1024 * 1240)
        _DebugMode = _IniFile.GetValue("common", "debugmode", False)

        ' The fallback is BinPath followed by \log.
        _LogPath = _IniFile.GetValue("smtp", "logpath", BinPath & "\log")
        _ConnStr = _IniFile.GetValue("common", "connstring", "user id=sa;password=;data source=127.0.0.1;initial catalog=BrisaTo;persist security info=True;packet size=4096")

        _IniFile = Nothing
        Return True
    End Function
    ''' <summary>
    ''' Enumerates the Win32_NetworkAdapterConfiguration instances from MC.GetInstances. It copies
    ''' the DNSServerSearchOrder entries of the first instance whose IPEnabled is true, then stops.
    ''' If no adapter is IP-enabled it returns an empty list.
    ''' </summary>
    Private Function GetDefaultDns() As ArrayList
        Dim mySearcher As New ManagementObjectSearcher("SELECT * FROM Win32_NetworkAdapterConfiguration")
        Dim Ret As New ArrayList
        Dim MC As New ManagementClass("Win32_NetworkAdapterConfiguration")
        Dim MOC As ManagementObjectCollection = MC.GetInstances
        For Each MO As ManagementObject In MOC
            If MO("IPEnabled") Then
                Dim _DNS() As String
                _DNS = MO("DNSServerSearchOrder")
                For _I As Integer = 0 To UBound(_DNS)
                    Ret.Add(_DNS(_I))
                Next
                Exit For
            End If
        Next
        Return Ret

    End Function
    ''' <summary>
    ''' Writes fields back to the file at _IniFilePath, calling SetValue for each and SaveFile once
    ''' at the end. Several keys are read by Load but never written here, so property changes to
    ''' them are not persisted. These are the templates and subjects, delivery intervals, RBL
    ''' settings, bind IP, read buffer, session send times, error pause, log commands, charset and
    ''' send interval.
    ''' </summary>
    Public Sub Save()
        If _IniFilePath = "" Then
            Throw New Exception("no inifilename")
        End If
        Dim _IniFile As New INIFile(_IniFilePath)

        _IniFile.SetValue("smtp", "max_login_count", _MaxLoginCount)

        _IniFile.SetValue("smtp", "max_threads", _MaxThreads)
        _IniFile.SetValue("smtp", "max_error", _MaxError)
        _IniFile.SetValue("smtp", "max_wait", _MaxWait)
        _IniFile.SetValue("smtp", "MAX_CONN_PER_IP", _MAX_CONN_PER_IP)
        _IniFile.SetValue("smtp", "max_rcpt", _Max_Rcpt)
        _IniFile.SetValue("smtp", "max_mail_size", _MaxMailSize)
        _IniFile.SetValue("smtp", "max_ex_threads", _Max_Ex_Threads)
        _IniFile.SetValue("smtp", "max_sendTimes", _Max_SendTimes)
        _IniFile.SetValue("smtp", "mxtimeout", _MXTimeOut)
        _IniFile.SetValue("smtp", "TryInterval", _TryInterval)

        _IniFile.SetValue("smtp", "nslookup", _NsLookUp)
        _IniFile.SetValue("smtp", "logtotext", _LogToText)
        _IniFile.SetValue("smtp", "LogExToText", _LogExToText)
        _IniFile.SetValue("smtp", "DnsCache", _DNSCache)

        ' Join turns the list back into the comma-separated form that Load splits, so entries A
        ' and B are stored as A,B.
        _IniFile.SetValue("smtp", "dns", Join(_DNS.ToArray, ","))
        _IniFile.SetValue("smtp", "helo_domain", _HELO_Domain)

        _IniFile.SetValue("smtp", "port", _Port)
        _IniFile.SetValue("common", "one_domain", _OneDomain)
        _IniFile.SetValue("common", "domain", _Domain)
        ' Writes the value as held, which is lower case after Load unless Language was set since.
        _IniFile.SetValue("common", "language", _Language)
        _IniFile.SetValue("common", "hostname", _HostName)
        _IniFile.SetValue("common", "hostid", _HostID)
        _IniFile.SetValue("common", "note_size", _NoteSize)
        _IniFile.SetValue("common", "antivirustype", _AntiVirusType)
        _IniFile.SetValue("common", "antiviruspath", _AntiVirusPath)
        _IniFile.SetValue("common", "scanattachment", _ScanAttach)
        _IniFile.SetValue("common", "maxScanSize", _MaxScanSize)
        _IniFile.SetValue("common", "debugmode", _DebugMode)

        _IniFile.SetValue("smtp", "logpath", _LogPath)
        _IniFile.SetValue("common", "connstring", _ConnStr)
        _IniFile.SaveFile()

        _IniFile = Nothing
    End Sub
    Public Property Domain() As String
        Get
            Return _Domain
        End Get
        Set(ByVal Value As String)
            _Domain = Value
        End Set
    End Property
    Public Property Language() As String
        Get
            Return _Language
        End Get
        Set(ByVal Value As String)
            _Language = Value
        End Set
    End Property
    ''' <summary>
    ''' Backed by the max_login_count key, with a fallback of 3.
    ''' </summary>
    Public Property MaxLoginCount() As Int32
        Get
            Return _MaxLoginCount
        End Get
        Set(ByVal Value As Int32)
            _MaxLoginCount = Value
        End Set
    End Property
    Public Property ConnStr() As String
        Get
            Return _ConnStr
        End Get
        Set(ByVal Value As String)
            _ConnStr = Value
        End Set
    End Property
    ''' <summary>
    ''' Backed by the max_threads key, with a fallback of 256.
    ''' </summary>
    Public Property Max_Threads() As Int32
        Get
            Return _MaxThreads
        End Get
        Set(ByVal Value As Int32)
            _MaxThreads = Value
        End Set
    End Property
    Public Property Port() As Int32
        Get
            Return _Port
        End Get
        Set(ByVal Value As Int32)
            _Port = Value
        End Set
    End Property
    Public Property LogPath() As String
        Get
            Return _LogPath
        End Get
        Set(ByVal Value As String)
            _LogPath = Value
        End Set
    End Property
    ''' <summary>
    ''' Backed by one_domain in the common section, with a fallback of True.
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
    ''' Backed by the max_error key, with a fallback of 10.
    ''' </summary>
    Public Property Max_Err() As Int32
        Get
            Return _MaxError
        End Get
        Set(ByVal Value As Int32)
            _MaxError = Value
        End Set
    End Property
    ''' <summary>
    ''' Backed by the max_wait key, with a fallback of 30.
    ''' </summary>
    Public Property Max_Wait() As Int32
        Get
            Return _MaxWait
        End Get
        Set(ByVal Value As Int32)
            _MaxWait = Value
        End Set
    End Property
    ''' <summary>
    ''' Backed by the MAX_CONN_PER_IP key, with a fallback of 50.
    ''' </summary>
    Public Property MAX_CONN_PER_IP() As Int32
        Get
            Return _MAX_CONN_PER_IP
        End Get
        Set(ByVal Value As Int32)
            _MAX_CONN_PER_IP = Value
        End Set
    End Property
End Class
End Namespace
