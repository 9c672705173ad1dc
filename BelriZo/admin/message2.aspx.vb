' Broadcasts one administrator message, copied once per domain. The form collects the subject,
' body, sender display name, reply address and an HTML flag. On send, one MIME message is built,
' addressed to a fixed all-users recipient. Then, for each row of tblDomain, a tblBroadcastMsg
' record is inserted and the message is saved as b<id>.eml under binPath\message, where <id> is
' that record's id. A failure for one domain does not stop the loop. Only the last error text is
' kept, and it is shown in place of the success hint.
Imports BrisaTo
Imports System.IO

Partial Public Class Message2
    Inherits PageBaseAdmin

    Protected Shadows ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected Shadows ReadOnly Property ApplicationInstance() As BelriZo.Global
        Get
            Return CType(Context.ApplicationInstance, BelriZo.Global)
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
        'Put user code to initialize the page here
        If Not Page.IsPostBack Then
            ' The default sender name is the localized admin label followed by "@system".
            Me.txtFromname.Text = Me.GetFieldValue("SYSTEM_ADMIN") + "@system"
            Me.lblTitle.Text = Me.GetFieldValue("BROAD_MESSAGE_INTRO")
            Me.lblContent.Text = Me.GetFieldValue("CONTENT")
            Me.lblFromName.Text = Me.GetFieldValue("FROM_NAME")
            Me.lblReplyEmail.Text = Me.GetFieldValue("REPLY_EMAIL")
            Me.lblSubject.Text = Me.GetFieldValue("SUBJECT")
            Me.Button1.Text = Me.GetFieldValue("SEND")
            Me.chkHtml.Text = Me.GetFieldValue("HTML_FORMAT")
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim subject As String = Me.txtSubject.Text
        Dim body As String = Me.txtBody.Text
        Dim replyaddress As String = Me.txtReply.Text
        Dim fromname As String = Me.txtFromname.Text

        ' If the subject or the body is empty, the MARKED_REQ text is passed to Globals.EndOut.
        If subject = "" Or body = "" Then
            Globals.EndOut(Me.GetFieldValue("MARKED_REQ"))
        End If

        If fromname = "" Then
        End If

        Dim ld As New LocalDataInterface

        ' The binPath folder must already exist. The message subfolder beneath it is created when
        ' missing.
        Dim msgFolder As String = Globals.GetAppSetting("binPath", "")
        If Not Directory.Exists(msgFolder) Then
            Globals.EndOut(Me.GetFieldValue("FOLDER_NOT_EXISTED") + " (binPath)")
        Else
            If Not Directory.Exists(msgFolder + "\message") Then
                Directory.CreateDirectory(msgFolder + "\message")
            End If
        End If

        Dim msg As New Mime.MIMEConstructor
        ' Only the display name comes from the form; the address argument is a fixed string.
        msg.From = New Address(fromname, "SYSTEM@BRISATO")
        msg.Subject = subject
        msg.ReplyTo = replyaddress
        Dim to_s(0) As BrisaTo.Address
        ' There is a single recipient, shown with the localized MAILBOX_USER name.
        to_s(0) = New Address(Me.GetFieldValue("MAILBOX_USER"), "ALL-USERS@BRISATO")
        msg.TO = to_s

        ' The HTML flag decides whether the text goes into BodyHtml or Body.
        If chkHtml.Checked Then
            msg.BodyHtml = body
        Else
            msg.Body = body
        End If

        'put into database

        Dim dt_sendto As DataTable = ld.GetTable("select domain from tblDomain")
        Dim sError As String = ""
        Dim m_id As String
        Dim i As Long
        Dim sendlogid As Long

        ' The folder path is kept separately because msgFolder is overwritten with each file path
        ' inside the loop.
        Dim path As String = msgFolder + "\message\"
        For i = 0 To dt_sendto.Rows.Count - 1
            Try
                ' A fresh GUID per domain gives a unique key for reading back the id the insert
                ' generated.
                m_id = Guid.NewGuid().ToString
                ld.DalCommands.ExecuteNonQuery("Insert into tblBroadcastMsg (m_id,[domain]) values(@m_id,@domain)", CommandType.Text, New Pair("@m_id", m_id), New Pair("@domain", dt_sendto.Rows(i).Item("domain")))
                sendlogid = CType(ld.GetValue("select id from tblBroadcastMsg where m_id=@m_id", CommandType.Text, New Pair("@m_id", m_id)), Long)

                ' A zero id counts as a failure, and no file is written.
                If sendlogid > 0 Then
                    ' For example, id 42 gives binPath\message\b42.eml.
                    msgFolder = path + "b" + sendlogid.ToString + ".eml"
                    Try
                        msg.Save(msgFolder)

                    Catch ex As Exception
                        ' Removes the record whose file could not be saved, so no row remains
                        ' without its file.
                        ld.DalCommands.ExecuteNonQuery("delete from tblBroadcastMsg where id=" & sendlogid)
                        sError = Me.GetFieldValue("BROAD_MSG_FAILED") + ": " + ex.Message
                    End Try
                Else
                    sError = Me.GetFieldValue("BROAD_MSG_FAILED")
                End If
            Catch ex As Exception
                ' Catches failures of the insert or the id lookup. sError is overwritten, not
                ' appended.
                sError = Me.GetFieldValue("BROAD_MSG_FAILED") + ": " + ex.Message
            End Try
        Next
        msg = Nothing
        ld = Nothing
        ' An empty sError means no domain failed. This includes the case where tblDomain has no
        ' rows.
        If sError = "" Then
            Globals.HintTo(Me.GetFieldValue("BROAD_MSG_OK"), Page.ResolveUrl("main.aspx"))
        Else
            Globals.EndOut(sError)
        End If
    End Sub
End Class
