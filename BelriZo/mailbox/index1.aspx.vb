Partial Public Class index1
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Returns the request's profile typed as DefaultProfile; the cast throws InvalidCastException
    ''' if the profile is another type.
    ''' </summary>
    Protected Overloads ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    ''' <summary>
    ''' Applies the same cast to the application object, typing it as BelriZo.Global so its members
    ''' need no cast at each use.
    ''' </summary>
    Protected Overloads ReadOnly Property ApplicationInstance() As BelriZo.Global
        Get
            Return CType(Me.Context.ApplicationInstance, BelriZo.Global)
        End Get
    End Property

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '不要删除或移动下面的行。
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The browser title comes from the localized key APP_TITLE_MAILBOX; the page sets nothing
        ' else on load.
        Title = LangStr.GetFieldValue("APP_TITLE_MAILBOX")
    End Sub

End Class
