''' <summary>
''' Reads the "domain" query value and, when it is present and non-empty, stores it in the session
''' as "admin_domain" and redirects to the domain index page. Otherwise the page loads without
''' change.
''' </summary>
Public Class Domain_Admin
    Inherits PageBaseAdmin

#Region " Web Form 设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: Web 窗体设计器要求该方法调用
        '不要使用代码编辑器修改它。
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        Dim id As String = Request.QueryString("domain")
        If id Is Nothing Then Exit Sub
        If id <> "" Then
            Session.Add("admin_domain", id)
            Response.Redirect("../domain/index.aspx")
        End If
    End Sub
End Class
