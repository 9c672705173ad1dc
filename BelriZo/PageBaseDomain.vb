''' <summary>
''' Base page that works out which domain a request may act on and stores it in DomainName during
''' load. A request with no session user, or a type 2 session lacking admin_domain, is ended with a
''' redirect to login.aspx. Type 2 takes the domain from admin_domain, type 1 uses the session user
''' itself as the domain, and any other type ends with a type-error message.
''' </summary>
Public Class PageBaseDomain
    Inherits PageBase
    Private _DomainName As String
    Public Property DomainName() As String
        Get
            Return _DomainName
        End Get
        Set(ByVal Value As String)
            _DomainName = Value
        End Set
    End Property

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: Web 窗体设计器要求此方法调用
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '在此处放置用户代码以初始化页面
        If Session("user") Is Nothing Then
            EndTo(Me("NO_SESSION"), VPath() + "/login.aspx", True)
        Else
            If Session("user_type") = 2 Then
                If Session("admin_domain") Is Nothing Then
                    EndTo(Me("NO_SESSION"), VPath() + "/login.aspx", True)
                Else
                    _DomainName = Session("admin_domain")
                End If
            ElseIf Session("user_type") = 1 Then
                _DomainName = Session("user")
            Else
                EndOut(String.Format(Me("USER_TYPE_ERR"), GetUserTypeName(Session("USER_TYPE"))))
            End If
        End If
    End Sub
End Class
