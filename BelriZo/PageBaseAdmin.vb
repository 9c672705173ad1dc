''' <summary>
''' Base page that admits only sessions of user type 2. On load, a request with no session user is
''' ended with a redirect to login.aspx, and any other user type is ended with a type-error message.
''' </summary>
Public Class PageBaseAdmin
    Inherits PageBase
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
            If Session("user_type") <> 2 Then
                EndOut(String.Format(Me("USER_TYPE_ERR"), GetUserTypeName(Session("USER_TYPE"))))
            End If
        End If
    End Sub
End Class
