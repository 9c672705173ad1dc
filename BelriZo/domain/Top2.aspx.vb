Partial Class Top2
    Inherits PageBaseDomain

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '在此处放置用户代码以初始化页面
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Builds the top banner with zero page margins and a fixed background colour. The title ends
    ''' with the domain, e.g. "&lt;title&gt; -- (example.com)".
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '在此处放置用户代码以初始化页面
        Me.ZeroMargin()
        Me.BgColor = "#9999FF"
        lblTitle.Text = Me.GetFieldValue("DOMAIN_ADMIN_TITLE") + " -- (" + Me.DomainName + ")"
    End Sub

End Class
