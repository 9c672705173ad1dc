Option Strict Off
Option Explicit On

''' <summary>
''' Inherits PageBaseMailbox but adds no logic of its own; Page_Load is empty.
''' </summary>
Public Class Disk_Rename
    Inherits PageBaseMailbox

    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Typed cast of the context profile, which throws if the profile is not a DefaultProfile.
    ''' </summary>
    Protected ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As Global.BelriZo.Global
        Get
            Return CType(Me.Context.ApplicationInstance, Global.BelriZo.Global)
        End Get
    End Property

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: Web 窗体设计器要求该方法调用。不要使用代码编辑器修改它。
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Empty handler: nothing runs on load beyond what the base class does.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

End Class
