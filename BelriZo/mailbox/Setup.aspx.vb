' Fills the mailbox setup page's title, eight link captions and eight introduction labels with
' text looked up by key through GetFieldValue, and does so once, on the page's first request.
Imports BrisaTo.Util

Imports System.Drawing.Color
Imports System.Web.UI
Imports System.Web.UI.WebControls
Partial Class Setup
    Inherits PageBaseMailbox
    Implements System.Web.SessionState.IRequiresSessionState

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '  Put user code to initialize the page here
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The lookups run only on the first request; a postback skips this block and leaves the
        ' controls as they are.
        If Not IsPostBack Then
            lblTitle.Text = GetFieldValue("MAILBOX_CONFIG")
            ' The captions A1 to A8 are listed in the same numbered order as the intro labels
            ' Label1 to Label8 below.
            A1.InnerText = GetFieldValue("PERSONAL_INFO")
            A2.InnerText = GetFieldValue("FILTER")
            A3.InnerText = GetFieldValue("SIGNATURE")
            A4.InnerText = GetFieldValue("BLACK_LIST")
            A5.InnerText = GetFieldValue("USER_OPTION")
            A6.InnerText = GetFieldValue("AUTO_FORWARD")
            A7.InnerText = GetFieldValue("AUTO_REPLY")
            A8.InnerText = GetFieldValue("MODIFY_PASSWORD")

            Label1.Text = GetFieldValue("MAILBOX_CONFIG_INTRO_1")
            
            Label2.Text = GetFieldValue("MAILBOX_CONFIG_INTRO_2")
            Label3.Text = GetFieldValue("MAILBOX_CONFIG_INTRO_3")
            Label4.Text = GetFieldValue("MAILBOX_CONFIG_INTRO_4")
            Label5.Text = GetFieldValue("MAILBOX_CONFIG_INTRO_5")
            Label6.Text = GetFieldValue("MAILBOX_CONFIG_INTRO_6")
            Label7.Text = GetFieldValue("MAILBOX_CONFIG_INTRO_7")
            Label8.Text = GetFieldValue("MAILBOX_CONFIG_INTRO_8")
        End If
    End Sub
End Class
