Imports System.Web.Profile
Imports System.Security.Cryptography
Imports BrisaTo

Public Class admin_Left
    Inherits BelriZo.PageBaseAdmin


#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected ReadOnly Property Profile() As DefaultProfile
        Get
            Return CType(Context.Profile, DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As BelriZo.Global
        Get
            Return CType(Context.ApplicationInstance, BelriZo.Global)
        End Get
    End Property

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        ZeroMargin()
        BgColor = "#ffcc33"
        If Not Page.IsPostBack Then
            A1.InnerText = GetFieldValue("CONFIG")
            A11.InnerText = GetFieldValue("NEW_DOMAIN")
            A2.InnerText = GetFieldValue("DOMAIN_LIST")
            A3.InnerText = GetFieldValue("INBOUND_FILTER")
            A12.InnerText = GetFieldValue("OUTBOUND_FILTER")
            A4.InnerText = GetFieldValue("SMTP_BLACK_LIST")
            A5.InnerText = GetFieldValue("POP_BLACK_LIST")
            A6.InnerText = GetFieldValue("FORWARD_QUEUE")
            A7.InnerText = GetFieldValue("BROAD_MESSAGE")
            A9.InnerText = GetFieldValue("MODIFY_PASSWORD")
            A10.InnerText = GetFieldValue("LOGOUT")
            A13.InnerText = GetFieldValue("GENERAL")

            A8.InnerText = GetFieldValue("FEEDBACK")
        End If
    End Sub

End Class
