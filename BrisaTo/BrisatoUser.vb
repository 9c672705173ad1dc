Imports System.IO
Imports BrisaTo.Conn
Public Class BrisatoUser
    ''' <summary>
    ''' Fields are filled from the tblUser row by LoadUser; the profile fields (name text, gender,
    ''' birthday, phone, fax, address parts and similar), Create_Date, Web_Login, Rule and the
    ''' ChangePass and SetForward flags are not set there, so they keep their defaults unless
    ''' assigned through their properties.
    ''' </summary>
    Private _Id As Integer
    Private _Email As String
    Private _User As String
    Private _Domain As String
    ''' <summary>
    ''' Holds the stored password value that ValidPass compares against; no property exposes it.
    ''' </summary>
    Private _Pass As String
    Private _Path As String
    Private _Size As Long
    Private _Used As Long
    Private _Enabled As Boolean
    Private _User_Name As String
    Private _Signature As String
    Private _Id_no As String
    Private _Gender As Boolean
    Private _Birthday As Date
    Private _Marital As String
    Private _Country As String
    Private _Province As String
    Private _Education As String
    Private _Phone As String
    Private _Mobile As String
    Private _Fax As String
    Private _Pager As String
    Private _Dept As String
    Private _Pos As String
    Private _Addr As String
    Private _Postal As String
    Private _Forward As String
    Private _Enable_Forward As Boolean
    Private _Save_Forward As Boolean
    Private _Enable_Web As Boolean
    Private _Enable_ChangePass As Boolean
    Private _Enable_SetForward As Boolean
    Private _Auto_Reply As Boolean
    Private _Reply_Text As String
    Private _Last_Login As Date
    Private _Web_Login As Date
    Private _SendLimit As Boolean
    Private _SendLimitDefault As Boolean
    Private _ReceiveLimit As Boolean
    Private _ReceiveLimitDefault As Boolean
    Private _Create_Date As Date
    Private _Rule As Data.Rule
    Private _OutDate As Date
    Private _MaxMessages As Integer

    ''' <summary>
    ''' Alternate addresses built by CheckCNames as name@cname, one for each alias of the user's
    ''' domain; it is Nothing rather than an empty list when the domain has no aliases.
    ''' </summary>
    Private _CNames As ArrayList

    ''' <summary>
    ''' Address the user was reached by. The email constructor sets it to the requested address,
    ''' which may be an alias, before loading. LoadUser falls back to the stored email only when it
    ''' is still empty.
    ''' </summary>
    Private _UseAddress As String = ""
    ''' <summary>
    ''' Message for a disabled user or domain; CheckReturnError expands %USER% and %DOMAIN% in it
    ''' once loading has finished.
    ''' </summary>
    Private _ReturnError As String = ""
    Public Property ReturnError() As String
        Get
            Return _ReturnError
        End Get
        Set(ByVal Value As String)
            _ReturnError = Value
        End Set
    End Property
    Public Property UseAddress() As String
        Get
            Return _UseAddress
        End Get
        Set(ByVal Value As String)
            _UseAddress = Value
        End Set
    End Property
    Public Property CNames() As ArrayList
        Get
            Return _CNames
        End Get
        Set(ByVal Value As ArrayList)
            _CNames = Value
        End Set
    End Property
    Public Property OutDate() As Date
        Get
            Return _OutDate
        End Get
        Set(ByVal Value As Date)
            _OutDate = Value
        End Set
    End Property
    Public Property MaxMessages() As Integer
        Get
            Return _MaxMessages
        End Get
        Set(ByVal Value As Integer)
            _MaxMessages = Value
        End Set
    End Property
    Public Property Id() As Integer
        Get
            Return _Id
        End Get
        Set(ByVal Value As Integer)
            _Id = Value
        End Set
    End Property
    Public Property Email() As String
        Get
            Return _Email
        End Get
        Set(ByVal Value As String)
            _Email = Value
        End Set
    End Property
    Public Property User() As String
        Get
            Return _User
        End Get
        Set(ByVal Value As String)
            _User = Value
        End Set
    End Property
    Public Property Domain() As String
        Get
            Return _Domain
        End Get
        Set(ByVal Value As String)
            _Domain = Value
        End Set
    End Property
    Public Property Path() As String
        Get
            Return _Path
        End Get
        Set(ByVal Value As String)
            _Path = Value
        End Set
    End Property
    Public Property Size() As Long
        Get
            Return _Size
        End Get
        Set(ByVal Value As Long)
            _Size = Value
        End Set
    End Property
    Public Property Used() As Long
        Get
            Return _Used
        End Get
        Set(ByVal Value As Long)
            _Used = Value
        End Set
    End Property
    Public Property Enabled() As Boolean
        Get
            Return _Enabled
        End Get
        Set(ByVal Value As Boolean)
            _Enabled = Value
        End Set
    End Property
    Public Property User_Name() As String
        Get
            Return _User_Name
        End Get
        Set(ByVal Value As String)
            _User_Name = Value
        End Set
    End Property
    Public Property Signature() As String
        Get
            Return _Signature
        End Get
        Set(ByVal Value As String)
            _Signature = Value
        End Set
    End Property
    Public Property Id_no() As String
        Get
            Return _Id_no
        End Get
        Set(ByVal Value As String)
            _Id_no = Value
        End Set
    End Property
    Public Property Gender() As Boolean
        Get
            Return _Gender
        End Get
        Set(ByVal Value As Boolean)
            _Gender = Value
        End Set
    End Property
    Public Property Birthday() As Date
        Get
            Return _Birthday
        End Get
        Set(ByVal Value As Date)
            _Birthday = Value
        End Set
    End Property
    Public Property Marital() As String
        Get
            Return _Marital
        End Get
        Set(ByVal Value As String)
            _Marital = Value
        End Set
    End Property
    Public Property Country() As String
        Get
            Return _Country
        End Get
        Set(ByVal Value As String)
            _Country = Value
        End Set
    End Property
    Public Property Province() As String
        Get
            Return _Province
        End Get
        Set(ByVal Value As String)
            _Province = Value
        End Set
    End Property
    Public Property Education() As String
        Get
            Return _Education
        End Get
        Set(ByVal Value As String)
            _Education = Value
        End Set
    End Property
    Public Property Phone() As String
        Get
            Return _Phone
        End Get
        Set(ByVal Value As String)
            _Phone = Value
        End Set
    End Property
    Public Property Mobile() As String
        Get
            Return _Mobile
        End Get
        Set(ByVal Value As String)
            _Mobile = Value
        End Set
    End Property
    Public Property Fax() As String
        Get
            Return _Fax
        End Get
        Set(ByVal Value As String)
            _Fax = Value
        End Set
    End Property
    Public Property Pager() As String
        Get
            Return _Pager
        End Get
        Set(ByVal Value As String)
            _Pager = Value
        End Set
    End Property
    Public Property Dept() As String
        Get
            Return _Dept
        End Get
        Set(ByVal Value As String)
            _Dept = Value
        End Set
    End Property
    Public Property Pos() As String
        Get
            Return _Pos
        End Get
        Set(ByVal Value As String)
            _Pos = Value
        End Set
    End Property
    ''' <summary>
    ''' Reads and writes the same _Email field as Email, but setting it also recomputes _Domain
    ''' through Fun.GetDomain, or clears _Domain for a null or empty value; the Email setter leaves
    ''' _Domain unchanged.
    ''' </summary>
    Public Property Addr() As String
        Get
            Return _Email
        End Get
        Set(ByVal Value As String)
            _Email = Value
            If Not String.IsNullOrEmpty(_Email) Then
                _Domain = Fun.GetDomain(_Email)
            Else
                _Domain = ""
            End If
        End Set
    End Property
    ''' <summary>
    ''' Goes through Addr in both directions, so setting Address also refreshes _Domain.
    ''' </summary>
    Public Property Address() As String
        Get
            Return Addr
        End Get
        Set(ByVal Value As String)
            Addr = Value
        End Set
    End Property
    Public Property Postal() As String
        Get
            Return _Postal
        End Get
        Set(ByVal Value As String)
            _Postal = Value
        End Set
    End Property
    Public Property Forward() As String
        Get
            Return _Forward
        End Get
        Set(ByVal Value As String)
            _Forward = Value
        End Set
    End Property
    Public Property Enable_Forward() As Boolean
        Get
            Return _Enable_Forward
        End Get
        Set(ByVal Value As Boolean)
            _Enable_Forward = Value
        End Set
    End Property
    Public Property SaveForward() As Boolean
        Get
            Return _Save_Forward
        End Get
        Set(ByVal Value As Boolean)
            _Save_Forward = Value
        End Set
    End Property
    Public Property Enable_Web() As Boolean
        Get
            Return _Enable_Web
        End Get
        Set(ByVal Value As Boolean)
            _Enable_Web = Value
        End Set
    End Property
    Public Property Enable_ChangePass() As Boolean
        Get
            Return _Enable_ChangePass
        End Get
        Set(ByVal Value As Boolean)
            _Enable_ChangePass = Value
        End Set
    End Property
    Public Property Enable_SetForward() As Boolean
        Get
            Return _Enable_SetForward
        End Get
        Set(ByVal Value As Boolean)
            _Enable_SetForward = Value
        End Set
    End Property
    Public Property Auto_Reply() As Boolean
        Get
            Return _Auto_Reply
        End Get
        Set(ByVal Value As Boolean)
            _Auto_Reply = Value
        End Set
    End Property
    Public Property Reply_Text() As String
        Get
            Return _Reply_Text
        End Get
        Set(ByVal Value As String)
            _Reply_Text = Value
        End Set
    End Property
    Public Property Last_Login() As Date
        Get
            Return _Last_Login
        End Get
        Set(ByVal Value As Date)
            _Last_Login = Value
        End Set
    End Property
    Public Property Web_Login() As Date
        Get
            Return _Web_Login
        End Get
        Set(ByVal Value As Date)
            _Web_Login = Value
        End Set
    End Property
    Public Property SendLimit() As Boolean
        Get
            Return _SendLimit
        End Get
        Set(ByVal Value As Boolean)
            _SendLimit = Value
        End Set
    End Property
    Public Property SendLimitDefault() As Boolean
        Get
            Return _SendLimitDefault
        End Get
        Set(ByVal Value As Boolean)
            _SendLimitDefault = Value
        End Set
    End Property
    Public Property ReceiveLimit() As Boolean
        Get
            Return _ReceiveLimit
        End Get
        Set(ByVal Value As Boolean)
            _ReceiveLimit = Value
        End Set
    End Property
    Public Property ReceiveLimitDefault() As Boolean
        Get
            Return _ReceiveLimitDefault
        End Get
        Set(ByVal Value As Boolean)
            _ReceiveLimitDefault = Value
        End Set
    End Property
    Public Property Create_Date() As Date
        Get
            Return _Create_Date
        End Get
        Set(ByVal Value As Date)
            _Create_Date = Value
        End Set
    End Property
    Public Property Rule() As Data.Rule
        Get
            Return _Rule
        End Get
        Set(ByVal Value As Data.Rule)
            _Rule = Value
        End Set
    End Property
    ''' <summary>
    ''' Loads a user by numeric id, then applies the domain's enabled flag. A disabled domain
    ''' disables an enabled user and replaces the user's error text with the domain's. When no row
    ''' matches, the exception from LoadUser leaves the constructor uncaught.
    ''' </summary>
    Public Sub New(ByVal Id As Long)
        Dim Dt As DataTable = SQLConn.GetTable("select * from tblUser where id=" & Id)
        LoadUser(Dt)
        ' Only an enabled user is checked against its domain, so a user disabled on its own keeps
        ' its own returnError text.
        If _Enabled Then
            Dt = SQLConn.GetTable("select enabled,returnError from tblDomain where [domain]=@domain", CommandType.Text, New Pair() {New Pair("@domain", _Domain)})
            ' Row 0 is read without a count check, so a tblDomain row for the user's domain is
            ' expected here.
            If Dt.Rows(0).Item(0) = False Then
                _Enabled = False
                _ReturnError = Fun.CheckNull(Dt.Rows(0).Item(1))
            End If
        End If
        Dt.Dispose()
        ' Placeholders are expanded last, so they apply to whichever error text won, the user's or
        ' the domain's.
        CheckReturnError()
    End Sub

    Private _Name As String
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property
    ''' <summary>
    ''' Passes the candidate through DES.Encrypt with a fixed key and an empty third argument, then
    ''' compares the result with the stored _Pass string. It is True only when the two strings are
    ''' equal.
    ''' </summary>
    Public Function ValidPass(ByVal Pass As String) As Boolean
        Return (DES.Encrypt(Pass, "CHANGEME", "") = _Pass)
    End Function
    ''' <summary>
    ''' Copies the first row of a tblUser result into the fields and throws "user is not existed"
    ''' for an empty table. Both constructors rely on that throw to detect a missing user. It also
    ''' creates the mailbox directory when it is missing and fills _CNames.
    ''' </summary>
    Private Sub LoadUser(ByVal Dt As DataTable)
        If Dt.Rows.Count > 0 Then
            _Id = Dt.Rows(0).Item("id")
            _Pass = Dt.Rows(0).Item("pass")
            _Email = Dt.Rows(0).Item("email")
            ' Keeps an address the email constructor already set, such as an alias, so only the id
            ' constructor falls back to the stored email.
            If _UseAddress = "" Then _UseAddress = _Email
            ' A null out_date is replaced by a fixed default date literal rather than left as a
            ' null value.
            _OutDate = IIf(IsDBNull(Dt.Rows(0).Item("out_date")), #6/6/2079#, Dt.Rows(0).Item("out_date"))
            _Save_Forward = Dt.Rows(0).Item("save_forward")
            _Enable_Forward = Dt.Rows(0).Item("enable_forward")
            _Auto_Reply = Dt.Rows(0).Item("auto_reply")
            ' Forward and reply texts are read only while their flags are set and are otherwise
            ' empty, so stored text is ignored while the feature is off.
            If CBool(Dt.Rows(0).Item("enable_forward")) Then
                _Forward = Dt.Rows(0).Item("forward")
            Else
                _Forward = ""
            End If
            If _Auto_Reply Then
                _Reply_Text = Dt.Rows(0).Item("reply_text")
            Else
                _Reply_Text = ""
            End If
            ' _Name and _User both come from the user column; CheckCNames builds the alias
            ' addresses from _Name.
            _Name = Dt.Rows(0).Item("user")
            _Size = Dt.Rows(0).Item("size")
            _Used = Dt.Rows(0).Item("used")
            _User = Dt.Rows(0).Item("user")
            _Domain = CStr(Dt.Rows(0).Item("domain"))
            _Enabled = CBool(Dt.Rows(0).Item("enabled"))
            _SendLimit = CBool(Dt.Rows(0).Item("sendlimit"))
            _ReceiveLimit = CBool(Dt.Rows(0).Item("ReceiveLimit"))
            _Enable_Web = CBool(Dt.Rows(0).Item("enable_web"))
            _ReceiveLimitDefault = CBool(Dt.Rows(0).Item("receiveLimitDefault"))
            _SendLimitDefault = Dt.Rows(0).Item("sendLimitDefault")
            ' A null maxMessages column goes through Fun.CheckNull before the conversion with
            ' CInt.
            _MaxMessages = CInt(Fun.CheckNull(Dt.Rows(0).Item("maxMessages")))
            _ReturnError = CStr(Fun.CheckNull(Dt.Rows(0).Item("returnerror")))
            ' A user who has never logged in reports the creation date as the last login.
            If Not IsDBNull(Dt.Rows(0).Item("last_login")) Then
                _Last_Login = Dt.Rows(0).Item("last_login")
            Else
                _Last_Login = Dt.Rows(0).Item("create_date")
            End If
            _Path = CStr(IIf(Fun.IsEmpty(Dt.Rows(0).Item("path")), _
                                                    BinPath & "\mailbox\" & _Domain & "\" & _User, _
                                                    Dt.Rows(0).Item("path")))
            ' Any user that loads this far has its mailbox folder on disk, even when the user is
            ' disabled.
            If Not Directory.Exists(_Path) Then Directory.CreateDirectory(_Path)
            ' Runs last because it needs _Domain and _Name already set.
            CheckCNames()
        Else
            Throw New Exception("user is not existed")
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds _CNames from the rows that DB.BrisatoMail.DomainCNames returns for _Domain, pairing
    ''' _Name with each CName. For example, name u1 with aliases a1 and b1 gives u1@a1 and u1@b1.
    ''' </summary>
    Private Sub CheckCNames()
        Dim Dt As DataTable = DB.BrisatoMail.DomainCNames(_Domain)
        If Dt.Rows.Count = 0 Then
            _CNames = Nothing
        Else
            _CNames = New ArrayList
            For I As Integer = 0 To Dt.Rows.Count - 1
                _CNames.Add(_Name & "@" & Dt.Rows(I).Item("CName"))
            Next
        End If
        Dt.Dispose()
    End Sub
    ''' <summary>
    ''' Loads a user by address. If anything in the direct lookup throws, the address is retried as
    ''' an alias: its domain part is looked up in tblDomainCName, the user is reloaded as
    ''' localpart@real-domain, and a disabled alias disables the user with the alias's error text.
    ''' </summary>
    Public Sub New(ByVal Email As String)
        ' Set before LoadUser so that the address actually used, alias or not, is kept as
        ' UseAddress.
        _UseAddress = Email
        Dim Dt As DataTable = SQLConn.GetTable("select * from tblUser where email=@email", CommandType.Text, New Pair() {New Pair("@email", Email)})
        Try
            LoadUser(Dt)
            If _Enabled Then
                Dt = SQLConn.GetTable("select enabled,returnError from tblDomain where [domain]=@domain", CommandType.Text, New Pair() {New Pair("@domain", _Domain)})
                ' As in the id constructor, row 0 is read directly and a disabled domain's text
                ' overrides the user's.
                If Dt.Rows(0).Item(0) = False Then
                    _Enabled = False
                    _ReturnError = Fun.CheckNull(Dt.Rows(0).Item(1))
                End If
            End If
        Catch e As Exception
            ' An address without "@" gives Index -1, so the Substring call throws
            ' ArgumentOutOfRangeException out of the constructor.
            Dim Index As Integer = Email.IndexOf("@")
            Dim TUser As String = Email.Substring(0, Index)
            Dim Domain As String = Email.Substring(Index + 1)
            ' For example, u1@x1 looks up x1; if that row's domain column is d1, the user is
            ' reloaded as u1@d1.
            Dt = SQLConn.GetTable("select [domain],[enabled],[returnerror] from tblDomainCName where CName=@cname", CommandType.Text, New Pair() {New Pair("@cname", Domain)})
            If Dt.Rows.Count > 0 Then
                Dim Enabled As Boolean = True
                Dim CNameError As String = ""
                Domain = Dt.Rows(0).Item("domain")
                If Dt.Rows(0).Item("Enabled") = False Then
                    Enabled = False
                    CNameError = Fun.CheckNull(Dt.Rows(0).Item("returnError"))
                End If
                Dt = SQLConn.GetTable("select * from tblUser where email=@email", CommandType.Text, New Pair() {New Pair("@email", TUser & "@" & Domain)})
                LoadUser(Dt)
                ' On this path only the alias's enabled flag can disable an enabled user;
                ' tblDomain is not read here.
                If _Enabled And Not Enabled Then
                    _Enabled = False
                    _ReturnError = CNameError
                End If
            Else
                ' Neither a user nor an alias matched, so the same message LoadUser uses is
                ' thrown.
                Throw New Exception("user is not existed")
            End If

        End Try
        Dt.Dispose()
        CheckReturnError()
    End Sub
    ''' <summary>
    ''' Expands %USER% to _User and %DOMAIN% to _Domain. For example, "Mailbox %USER% on %DOMAIN%
    ''' closed" for user u1 in d1 becomes "Mailbox u1 on d1 closed". An empty text is left
    ''' untouched.
    ''' </summary>
    Private Sub CheckReturnError()
        If _ReturnError <> "" Then _ReturnError = _ReturnError.Replace("%USER%", _User).Replace("%DOMAIN%", _Domain)
    End Sub
    ''' <summary>
    ''' Touches no database and leaves every field at its default: _UseAddress and _ReturnError
    ''' start as empty strings and _CNames is Nothing.
    ''' </summary>
    Public Sub New()

    End Sub
End Class
