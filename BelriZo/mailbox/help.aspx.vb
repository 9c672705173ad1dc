' Page code that sets the inherited PageTitle to a fixed user-help string on Load, while Init only
' calls the empty designer initializer.
Partial Public Class help
    Inherits PageBase

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '在此处放置初始化页的用户代码
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' The title is set on every request, postbacks included, because IsPostBack is not checked.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        '在此处放置初始化页的用户代码
        PageTitle = "蓝邮(BrisaTo)用户帮助"

    End Sub
End Class
