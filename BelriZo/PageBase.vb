' Base page that wraps each derived page's output in a full HTML document. Render writes the head
' (title and stylesheet links), a body tag built from the margin, colour, background and onload
' fields, the page's own controls, and an optional timing footer. Init stamps the start time and
' copies the bin path and connection string onto BrisaTo.Global. Load picks a skin stylesheet and
' a language and sets LangStr.Language, so text read through the default property follows that
' choice.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class PageBase
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Holds the page's runtime class name until PageTitle is set.
    ''' </summary>
    Private _PageTitle As String = Me.GetType.Name
    Private _Styles As New ArrayList
    Private _Leftmargin As Integer = 10
    Private _Rightmargin As Integer = 10
    Private _Topmargin As Integer = 10
    Private _Bottommargin As Integer = 10

    ''' <summary>
    ''' mdtBegin, mdtLoad and mdtLoaded are stamped in Init, Load and LoadComplete and printed as
    ''' HTML comments by Render. mdtBegin also starts the used-time count.
    ''' </summary>
    Private mdtTimer, mdtBegin, mdtLoad, mdtLoaded As DateTime
    Public BackGround As String
    Private _Lang As LangStr.LanguageType
    Private _BgColor As String
    Private _OnLoadScript As String

    Public Property OnLoadScript() As String
        Get
            Return _OnLoadScript
        End Get
        Set(ByVal Value As String)
            _OnLoadScript = Value
        End Set
    End Property

    ''' <summary>
    ''' Default property, so a derived page can write Me("name") to get that field's text in the
    ''' current LangStr language.
    ''' </summary>
    Protected Default ReadOnly Property GetFieldValue(ByVal Fieldname As String) As String
        Get
            Return LangStr.GetFieldValue(Fieldname)
        End Get
    End Property

    ''' <summary>
    ''' Reads back from LangStr rather than _Lang, so it reports whatever language LangStr holds,
    ''' including one set elsewhere.
    ''' </summary>
    Public Property Lang() As LangStr.LanguageType
        Get
            Return LangStr.Language
        End Get
        Set(ByVal Value As LangStr.LanguageType)
            _Lang = Value
            LangStr.Language = Value
        End Set
    End Property

    Public Property BgColor() As String
        Get
            Return _BgColor
        End Get
        Set(ByVal Value As String)
            _BgColor = Value
        End Set
    End Property

    Public Property Leftmargin() As Integer
        Get
            Return _Leftmargin
        End Get
        Set(ByVal Value As Integer)
            _Leftmargin = Value
        End Set
    End Property

    Public Property Rightmargin() As Integer
        Get
            Return _Rightmargin
        End Get
        Set(ByVal Value As Integer)
            _Rightmargin = Value
        End Set
    End Property

    Public Property Topmargin() As Integer
        Get
            Return _Topmargin
        End Get
        Set(ByVal Value As Integer)
            _Topmargin = Value
        End Set
    End Property

    Public Property Bottommargin() As Integer
        Get
            Return _Bottommargin
        End Get
        Set(ByVal Value As Integer)
            _Bottommargin = Value
        End Set
    End Property

    Public Property PageTitle() As String
        Get
            Return _PageTitle
        End Get
        Set(ByVal Value As String)
            _PageTitle = Value
        End Set
    End Property

    Public Property Styles() As ArrayList
        Get
            Return _Styles
        End Get
        Set(ByVal Value As ArrayList)
            _Styles = Value
        End Set
    End Property

    ''' <summary>
    ''' Render reads these fields, so calling this at any point before Render gives a body with all
    ''' four margins 0.
    ''' </summary>
    Protected Sub ZeroMargin()
        _Leftmargin = 0
        _Rightmargin = 0
        _Bottommargin = 0
        _Topmargin = 0
    End Sub

    '注意: 以下的程序块是 Web 窗体设计器所必需的
    '不要删除或移动它.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '在此处放置初始化页的用户代码
        mdtBegin = Now
        InitializeComponent()
        ' These settings are copied into BrisaTo.Global on every request, before Load runs.
        BrisaTo.Global.BinPath = GetAppSetting("binPath", "")
        BrisaTo.Global.ConnString = GetAppSetting("connString", "")
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mdtLoad = Now

        ' The skin folder comes from session skin_style. With none set, folder 1 is used, for
        ' example VPath() + "/css/1/style.css".
        If Session("skin_style") Is Nothing Then
            _Styles.Add(VPath() + "/css/1" + "/style.css")
        Else
            _Styles.Add(VPath() & "/css/" & Session("skin_style") & "/style.css")
        End If

        ' The language is chosen in order: session lang, then the lang cookie, then the browser's
        ' Accept-Language header.
        If Not IsNothing(Session("lang")) Then
            '获得语言设置
            _Lang = Session("lang")
        Else
            If Not IsNothing(Request.Cookies("lang")) Then
                ' The cookie text is converted to the enum, and text that fails to convert falls
                ' back to DefLang.
                Try
                    _Lang = Request.Cookies("lang").Value
                Catch ex As Exception
                    _Lang = DefLang()
                End Try
            Else
                '检测浏览器语言
                _Lang = DefLang()
            End If
        End If

        ' Sets the shared language that GetFieldValue and the Lang getter read.
        LangStr.Language = _Lang
    End Sub

    Private Function DefLang() As LangStr.LanguageType
        ' The first tag of the header, such as "zh-cn" of "zh-CN,zh;q=0.9", picks the language.
        Dim s As String = (Request.ServerVariables("HTTP_ACCEPT_LANGUAGE") & "").Split(","c, ";"c)(0).Trim().ToLower()

        ' A missing header becomes an empty string, which matches none of these tags and yields
        ' English. A bare "zh" also yields English.
        If s = "zh-cn" Then
            Return LangStr.LanguageType.Chinese
        ElseIf s = "zh-sg" Then
            Return LangStr.LanguageType.Chinese
        ElseIf s = "zh-tw" Then
            Return LangStr.LanguageType.ChineseBig5
        ElseIf s = "zh-hk" Then
            Return LangStr.LanguageType.ChineseBig5
        Else
            Return LangStr.LanguageType.English
        End If
    End Function

    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
        Dim w As System.Web.UI.HtmlTextWriter = writer
        Dim i As Integer
        Response.Write("<!--BrisaTo Mail System - http://www.mailhost.example//-->")
        Response.Write("<!--Init: " & mdtBegin & "//-->")
        Response.Write("<!--Load: " & mdtLoad & "//-->")
        Response.Write("<!--Loaded: " & mdtLoaded & "//-->")

        w.WriteLine("<!DOCTYPE HTML PUBLIC ""-//W3C//DTD HTML 4.0 Transitional//EN"">")
        w.WriteLine("<HTML>")
        w.WriteLine("<HEAD>")
        w.WriteLine("<title>" + PageTitle + "</title>")
        w.WriteLine("<meta http-equiv=""Content-Type"" content=""text/html; charset=gb2312"">")
        For i = 0 To _Styles.Count - 1
            w.WriteLine("<link rel=""stylesheet"" type=""text/css"" href=""" & _Styles(i) & """>")
        Next
        w.WriteLine("</HEAD>")
        w.WriteLine("<body onload=""" & _OnLoadScript & """ bgcolor=""" & _BgColor & """ leftmargin=" & _Leftmargin & " topmargin=" & _Topmargin & " bottommargin=" & Bottommargin & " rightmargin=" & _Rightmargin & " background=""" & BackGround & """>")

        ' This method writes the HTML, HEAD and BODY tags around the derived page's controls, so
        ' derived markup should hold body content only.
        MyBase.Render(writer)

        Dim b As Boolean
        b = False
        ' Only a show_used_time value of "0" hides the footer, and even then it is still sent
        ' inside an HTML comment.
        If GetAppSetting("show_used_time", "1") <> "0" Then b = True

        If Not b Then Response.Write("<!--")
        ' Whole seconds from DateDiff times 1000, plus the millisecond difference. When the
        ' current millisecond is lower, for example begin .900 and now .100, the IIf gives 1000 -
        ' 900 + 100 = 200.
        Response.Write("<center><font size=8 color=gray>Powered by BrisaTo 6.0&nbsp;&nbsp;Used Time: " & _
            DateDiff(DateInterval.Second, mdtBegin, Now) * 1000 + _
            IIf(Now.Millisecond < mdtBegin.Millisecond, 1000 - mdtBegin.Millisecond + Now.Millisecond, Now.Millisecond - mdtBegin.Millisecond) & _
             "ms</font></center>")
        If Not b Then Response.Write("//-->")

        w.WriteLine("</body>")
        w.WriteLine("</html>")

        w = Nothing
    End Sub

    Private Sub Page_LoadComplete(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.LoadComplete

        mdtLoaded = Now
    End Sub

End Class
