' Sends each visitor from the default page straight to another page. If the session has no "user",
' the visitor goes to login. Otherwise the session's user_type picks a section start page. Both
' branches end in a redirect, so this page never renders content of its own.
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Public Class _Default
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region "Web 窗体设计器生成的代码"
    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '注意: 以下代码是 Web 窗体设计器所必需的
        '不要使用代码编辑器修改它。
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Without a signed-in user, every visit goes to login.
        If Session("user") Is Nothing Then
            Response.Redirect("login.aspx")
        Else
            ' An absent user_type converts implicitly to 0, which fails the range test below and
            ' leads to login.
            Dim user_type As Long = Session("user_type")
            Dim rest As String
            If user_type >= 1 And user_type <= 3 Then ' 1 超级管理员， 2 域管理员， 3 邮箱用户
                ' For example, user_type 1 redirects to domain/index.aspx and 2 redirects to
                ' admin/index.aspx.
                Select Case user_type
                    Case 3
                        rest = "mailbox/index.aspx"
                    Case 1
                        rest = "domain/index.aspx"
                    Case 2
                        rest = "admin/index.aspx"
                    Case Else
                        rest = "login.aspx"
                End Select
            Else
                ' Any value outside 1 to 3, such as 0 or 4, falls back to login.
                rest = "login.aspx"
            End If
            Response.Redirect(rest)
        End If
    End Sub

End Class
