' Lets a domain administrator compose one broadcast message addressed to the whole domain and save
' it as an .eml file. Page_Load only fills captions and a default sender name on the first
' request. Button1_Click does the work: it checks required fields, makes sure binPath and its
' message subfolder exist, refuses while an earlier broadcast for the domain has no finish_date,
' records a new tblBroadcastMsg row and saves the MIME message under a file name built from that
' row's id. The row and the file are kept paired, so a failed save deletes the row again.
Imports System.Web
Imports System.Web.Mail
Imports BrisaTo.Mail
Imports BrisaTo.Mime
Imports System.Web.SessionState

Public Class Message
    Inherits PageBaseDomain

    Protected WithEvents lblTitle As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblFromName As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtFromname As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblReplyEmail As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtReply As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblSubject As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtSubject As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblContent As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtBody As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents chkHtml As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents Button1 As Global.System.Web.UI.WebControls.Button
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    Protected Shadows ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected Shadows ReadOnly Property ApplicationInstance() As Global.BelriZo.Global
        Get
            Return CType(Me.Context.ApplicationInstance, Global.BelriZo.Global)
        End Get
    End Property

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not IsPostBack Then
            Me.txtFromname.Text = Me.GetFieldValue("DOMAIN_ADMIN") & "@" & Me.DomainName.ToUpper
            Me.lblTitle.Text = Me.GetFieldValue("BROAD_MESSAGE_INTRO")
            lblContent.Text = Me.GetFieldValue("CONTENT")
            lblFromName.Text = Me.GetFieldValue("FROM_NAME")
            lblReplyEmail.Text = Me.GetFieldValue("REPLY_EMAIL")
            lblSubject.Text = Me.GetFieldValue("SUBJECT")
            Me.Button1.Text = Me.GetFieldValue("SEND")
            chkHtml.Text = Me.GetFieldValue("HTML_FORMAT")
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        Dim sMsg As String
        Dim sSub As String = txtSubject.Text
        Dim sBody As String = txtBody.Text
        Dim sreply As String = txtReply.Text
        Dim sFromName As String = txtFromname.Text
        Dim sId As String
        ' Only subject and body are required; the reply address and sender name may be blank.
        If sSub = "" Or sBody = "" Then EndOut(Me.GetFieldValue("MARKED_REQ"))
        Dim oLocal As New LocalDataInterface
        Dim sFile As String
        sFile = GetAppSetting("binPath", "")
        ' binPath must already exist; only its message subfolder is created on demand.
        If Not IO.Directory.Exists(sFile) Then
            EndOut(Me.GetFieldValue("FOLDER_NOT_EXISTED") & " (binPath)")
        ElseIf Not IO.Directory.Exists(sFile & "\message") Then
            IO.Directory.CreateDirectory(sFile & "\message")
        End If
        ' A row for this domain not yet finished (no finish_date) triggers the BROAD_MSG_ALERT_1 message.
        If oLocal.GetValue("select top 1 id from tblBroadcastMsg where domain=@domain and finish_date is null", _
            CommandType.Text, New Pair("@domain", DomainName)) IsNot Nothing Then EndOut(Me.GetFieldValue("BROAD_MSG_ALERT_1"))
        Dim msg As New MIMEConstructor
        ' The sender address is always SYSTEM@ plus the domain; only the display name comes from
        ' the form.
        msg.From = New BrisaTo.Address(sFromName, "SYSTEM@" & DomainName)
        msg.Subject = sSub
        msg.ReplyTo = sreply
        Dim ads(0) As BrisaTo.Address
        ' The single recipient is the domain-wide ALL-USERS address, not a list of individual
        ' users.
        ads(0) = New BrisaTo.Address(Me.GetFieldValue("MAILBOX_USER"), "ALL-USERS@" & DomainName)
        msg.TO = ads
        If chkHtml.Checked Then
            msg.BodyHtml = sBody
        Else
            msg.Body = sBody
        End If
        Dim id As Long
        Try
            ' A fresh GUID goes into m_id so the row just inserted can be found again by a unique
            ' value and its numeric id read back.
            sId = System.Guid.NewGuid.ToString
            oLocal.DalCommands.ExecuteNonQuery("Insert into tblBroadcastMsg (m_id,[domain]) values(@m_id,@domain)", _
                CommandType.Text, New Pair("@m_id", sId), New Pair("@domain", DomainName))
            id = CType(oLocal.GetValue("select id from tblBroadcastMsg where m_id=@m_id", CommandType.Text, _
                    New Pair("@m_id", sId)), Long)
            If id > 0 Then
                ' The file name is tied to the row id; id 42 gives binPath\message\b42.eml.
                sFile &= "\message\b" & id.ToString & ".eml"
                Try
                    msg.Save(sFile)
                Catch ex As Exception
                    ' Removing the row when the file cannot be written stops a row without a file
                    ' from blocking later broadcasts through the finish_date check.
                    oLocal.DalCommands.ExecuteNonQuery("delete from tblBroadcastMsg where id=" & CStr(id))
                    sMsg = Me.GetFieldValue("BROAD_MSG_FAILED") & ": " & ex.Message
                End Try
            Else
                sMsg = Me.GetFieldValue("BROAD_MSG_FAILED")
            End If
        Catch ex As Exception
            sMsg = Me.GetFieldValue("BROAD_MSG_FAILED") & ex.Message
        End Try
        msg = Nothing
        oLocal = Nothing
        ' sMsg is assigned only on a failure path. An unassigned String is Nothing, which VB
        ' compares as equal to an empty string, so success reaches HintTo.
        If sMsg = "" Then
            HintTo(Me.GetFieldValue("BROAD_MSG_OK"), Me.Page.ResolveUrl("main.aspx"))
        Else
            EndOut(sMsg)
        End If
    End Sub
End Class
