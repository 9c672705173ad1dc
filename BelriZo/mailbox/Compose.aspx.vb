' Backs the compose-mail form. On first load it fills captions and priority choices from localized
' field values, applies the user's display settings, pre-fills headers and body from request
' values, and adds the default signature. Send and Save parse the To/Cc/Bcc boxes
' (semicolon-separated, optionally "Name <addr>"), build a MIME message with every file in the
' attachment temp folder, and write it to an .eml file. Send relays that file through the local
' SMTP server and can file a copy in Outbox, while Save files it in Draft. The attachment temp
' folder is emptied on first load and on Cancel; chkHTML records which editor holds the body, and
' SwitchEditor keeps it in step.
Imports BrisaTo
Imports System.IO
Imports System.Configuration
Imports System.Web.UI.WebControls
Partial Class Compose
    Inherits PageBaseMailbox
    Implements System.Web.SessionState.IRequiresSessionState


#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '注意: 以下占位符声明是 Web 窗体设计器所必需的。
        '不要删除或移动它。
        InitializeComponent()
    End Sub

#End Region




    ''' <summary>
    ''' Setup runs only on the first request, so the early return on postback keeps what the user
    ''' typed from being overwritten by defaults, request values or the signature.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '在此处放置用户代码以初始化页面

        If IsPostBack Then Return
        Dim db As New LocalDataInterface
        ZeroMargin()
        ' A new message starts with no attachments: files left by an earlier one are removed.
        If Directory.Exists(Globals.AttachTempPath) Then Directory.Delete(Globals.AttachTempPath, True)

        btnSend.Text = GetFieldValue("SEND_NOW")
        btnSend2.Text = btnSend.Text

        btnSave.Text = GetFieldValue("SAVE_MAIL")
        Button5.Text = btnSave.Text
        btnCancel1.Text = GetFieldValue("CANCEL")
        btnCancel2.Text = btnCancel1.Text
        Button1.Text = GetFieldValue("USE_TEXT_EDITOR")
        chkSave_sentmsg.Text = GetFieldValue("SAVE_TO_OUTBOX")

        Priority.Items.Clear()

        ' Each item's value is the MailPriority enum converted to its numeric text, which SendMail
        ' and btnSave_Click read back with CLng and CType; caption and value must stay paired in
        ' this order.
        With Priority.Items
            .Add(New ListItem(Me.GetFieldValue("HIGH"), BrisaTo.Mime.MailPriority.High))
            .Add(New ListItem(Me.GetFieldValue("MIDDLE"), BrisaTo.Mime.MailPriority.Normal))
            .Add(New ListItem(Me.GetFieldValue("LOW"), BrisaTo.Mime.MailPriority.Low))
        End With
        ' Index 1 is the Normal entry, the default priority.
        Priority.SelectedIndex = 1

        htmlEditor.BasePath = Page.ResolveUrl("")
        ' Both settings are read from row 0, so the user's row must exist for the page to load.
        Dim dt As DataTable = db.GetTable("select showAddress,SaveSent from tblUser where id=" & UserID)

        ' When showAddress is set, the address list page is embedded next to the form.
        If CBool(dt.Rows(0).Item("showAddress")) Then
            ltrAddrList.Text = "<iframe src=address_list.aspx frameBorder=""0"" width=""180"" height=""450""></iframe>"
        End If

        chkSave_sentmsg.Checked = CBool(dt.Rows(0).Item("saveSent"))

        ' Any act value pre-fills headers and body from the request; only reply changes them
        ' further, and forward and new use the values as given.
        If Request("act") IsNot Nothing Then
            Dim act As String = Request("act")
            headerto.Text = Request("headerto")
            headercc.Text = Request("headercc")
            headersubject.Text = Request("headersubject")
            ' For plain text, SwitchEditor flips the mode first (copying the HTML editor's content
            ' across), and the request message then overwrites txtEditor.
            If Request("useHtmlTag") = "on" Then
                htmlEditor.Value = Request("message")
            Else
                SwitchEditor()
                txtEditor.Text = Request("message")
            End If
            If act = "reply" Then
                ' The user's reply prefix is prepended as stored, e.g. prefix "Re: " and subject
                ' "Hello" give "Re: Hello".
                headersubject.Text = db.GetValue("select reprefix from tblUser where id=" & UserID) & headersubject.Text
                ' With addorigin off, the quoted original is cleared from both editors and only
                ' the headers are kept.
                If db.GetValue("select addorigin from tblUser where id=" & UserID) = False Then
                    txtEditor.Text = ""
                    htmlEditor.Value = ""
                End If

            ElseIf act = "forward" Then

            ElseIf act = "new" Then

            End If

        End If

        ' Only the signature flagged isDefault=1 is used, and it goes above any existing body.
        Dim sign As String = db.GetValue("select sign_content from tblUserSign where u_id=" & UserID & " and isDefault=1")
        If sign <> "" Then
            If chkHTML.Checked Then
                ' Example in HTML mode: signature "A" + CRLF + "B" and body "x" give
                ' "<br><br>A<br>B<br>x"; the separating <br> is added only when a body exists.
                htmlEditor.Value = "<br><br>" & sign.Replace(vbCrLf, "<br>") & IIf(htmlEditor.Value <> "", "<br>", "") & htmlEditor.Value
            Else
                ' Example in text mode: signature "Bob" and body "hi" give CRLF, CRLF, "Bob",
                ' CRLF, "hi".
                txtEditor.Text = vbCrLf & vbCrLf & sign & IIf(txtEditor.Text <> "", vbCrLf, "") & txtEditor.Text

            End If
        End If
        db = Nothing
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        SwitchEditor()
    End Sub

    ''' <summary>
    ''' chkHTML is the one flag telling which editor owns the body. The content is copied to the
    ''' other editor before the flag flips, and the button caption names the mode the user can
    ''' switch to next. The copy is raw: text is not turned into HTML, and markup is not stripped.
    ''' </summary>
    Private Sub SwitchEditor()

        If Not chkHTML.Checked Then
            txtEditor.Visible = False
            htmlEditor.Visible = True
            htmlEditor.Value = txtEditor.Text
            Button1.Text = GetFieldValue("USE_TEXT_EDITOR")
        Else
            txtEditor.Visible = True
            txtEditor.Text = htmlEditor.Value
            htmlEditor.Visible = False
            Button1.Text = GetFieldValue("USE_HTML_EDITOR")

        End If
        chkHTML.Checked = Not chkHTML.Checked

    End Sub

    Private Sub btnSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSend.Click
        SendMail()
    End Sub

    ''' <summary>
    ''' The order is: validate recipients, build the MIME message, write it to a session-named .eml
    ''' file, register envelope recipients, send, optionally file an Outbox copy, report
    ''' per-recipient results, and delete the file in Finally.
    ''' </summary>
    Private Sub SendMail()
        Dim maillist As New ArrayList
        Dim i, x, y As Integer
        Dim to_nick(), cc_nick(), bcc_nick(), tos(), ccs(), bccs(), char_set, body, subject As String
        Dim mailPriority As Long
        Dim i_header_to As String, i_header_cc As String, i_header_bcc As String
        i_header_to = Me.headerto.Text.Trim
        i_header_cc = Me.headercc.Text.Trim
        i_header_bcc = Me.headerbcc.Text.Trim
        subject = headersubject.Text.Trim
        If Not chkHTML.Checked Then
            body = txtEditor.Text
        Else
            body = htmlEditor.Value
        End If
        mailPriority = CLng(Me.Priority.SelectedItem.Value)


        If subject <> "" Then
            ' Only CRLF pairs are replaced, so "A" + CRLF + "B" becomes "A B".
            subject = Replace(subject, vbCrLf, " ")
        End If

        ' A To recipient is required for sending, unlike saving a draft.
        If i_header_to = "" Then

            Globals.EndOut(GetFieldValue("RCPT_REQ"))

        End If

        tos = Array.FindAll(Split(i_header_to, ";"), Function(t) Trim(t) <> "")
        ' Blank entries, such as the one after a trailing ";", are dropped. to_nick has one slot
        ' per entry, so to_nick and tos stay index-aligned.
        ReDim to_nick(UBound(tos))

        For i = 0 To UBound(tos)
            If Trim(tos(i)) <> "" Then
                x = InStr(tos(i), "<")

                If x > 0 Then
                    y = InStr(x + 1, tos(i), ">")
                    If y > 0 Then
                        to_nick(i) = tos(i).Substring(0, x - 1)
                        tos(i) = Mid(tos(i), x + 1, y - x - 1)
                    Else
                        ' A "<" with no later ">" is reported as a malformed address.
                        Globals.EndOut(String.Format(GetFieldValue("ERR_EMAIL_ADDR"), tos(i)))
                    End If

                End If

                ' The check runs after the bracketed part is extracted, so only the address is
                ' tested, not the display name.
                If Not BrisaTo.Fun.Global.IsEmail(tos(i)) Then
                    Globals.EndOut(String.Format(GetFieldValue("ERR_EMAIL_ADDR"), tos(i)))
                End If
            End If
        Next

        ' Cc and Bcc are optional and are parsed exactly like To, each with its own nick array
        ' aligned by index.
        If i_header_cc <> "" Then

            ccs = Array.FindAll(Split(i_header_cc, ";"), Function(t) Trim(t) <> "")
            ReDim cc_nick(UBound(ccs))

            For i = 0 To UBound(ccs)
                If Trim(ccs(i)) <> "" Then
                    x = InStr(ccs(i), "<")

                    If x > 0 Then
                        y = InStr(x + 1, ccs(i), ">")
                        If y > 0 Then
                            cc_nick(i) = ccs(i).Substring(0, x - 1)
                            ccs(i) = Mid(ccs(i), x + 1, y - x - 1)
                        Else
                            Globals.EndOut(String.Format(GetFieldValue("ERR_EMAIL_ADDR"), ccs(i)))
                        End If

                    End If
                    If Not BrisaTo.Fun.Global.IsEmail(ccs(i)) Then
                        Globals.EndOut(String.Format(GetFieldValue("ERR_EMAIL_ADDR"), ccs(i)))
                    End If
                End If
            Next
        End If

        If i_header_bcc <> "" Then

            bccs = Array.FindAll(Split(i_header_bcc, ";"), Function(t) Trim(t) <> "")
            ReDim bcc_nick(UBound(bccs))

            For i = 0 To UBound(bccs)
                If Trim(bccs(i)) <> "" Then
                    x = InStr(bccs(i), "<")

                    If x > 0 Then
                        y = InStr(x + 1, bccs(i), ">")
                        If y > 0 Then
                            bcc_nick(i) = bccs(i).Substring(0, x - 1)
                            bccs(i) = Mid(bccs(i), x + 1, y - x - 1)
                        Else
                            Globals.EndOut(String.Format(GetFieldValue("ERR_EMAIL_ADDR"), bccs(i)))
                        End If
                    End If
                    If Not BrisaTo.Fun.Global.IsEmail(bccs(i)) Then
                        Globals.EndOut(String.Format(GetFieldValue("ERR_EMAIL_ADDR"), bccs(i)))
                    End If

                End If
            Next
        End If

        Dim builder As New Mime.MIMEConstructor
        Dim client As New SMTP.SMTP
        Dim server As New SMTP.SMTPServer
        Dim db As New LocalDataInterface
        ' The charset chosen in the form becomes the MIME charset of headers and body.
        char_set = charset.SelectedValue

        builder.Charset = char_set

        ' Every entry left after the split gets an Address and an envelope recipient.
        Dim toHeader(UBound(tos)) As Address
        For i = 0 To UBound(tos)
            toHeader(i) = New Address(to_nick(i), tos(i))
            maillist.Add(tos(i))
        Next

        builder.TO = toHeader

        If i_header_cc <> "" Then

            Dim ccHeader(UBound(ccs)) As Address
            For i = 0 To UBound(ccs)
                ccHeader(i) = New Address(cc_nick(i), ccs(i))
                maillist.Add(ccs(i))
            Next
            builder.CC = ccHeader

        End If

        ' Bcc addresses go only into maillist, the envelope list, and not into the builder's
        ' headers, so they receive the mail without being listed in the message sent.
        If i_header_bcc <> "" Then

            Dim bccHeader(UBound(bccs)) As Address

            For i = 0 To UBound(bccs)
                bccHeader(i) = New Address(bcc_nick(i), bccs(i))
                maillist.Add(bccs(i))
            Next

        End If

        ' When viewname is set, From carries the user's name as display name; otherwise it carries
        ' the bare address.
        If db.GetValue("select viewname from tbluser where id=" & UserID) = True Then
            builder.From = New Address(Me.Username, Me.Email)
        Else
            builder.From = New Address(Me.Email)
        End If
        builder.Subject = subject
        builder.Priority = CType(Me.Priority.SelectedValue, Mime.MailPriority)
        If chkHTML.Checked Then
            builder.BodyHtml = body
        Else
            builder.Body = body
        End If


        ' Every file in the attachment temp folder is attached. Opening the form anew and Cancel
        ' delete that folder.
        Dim attachedfiles As String = Globals.AttachTempPath
        Dim filePath As String

        If Directory.Exists(attachedfiles) Then
            For Each filePath In Directory.GetFiles(attachedfiles)

                builder.Attachments.Add(New BrisaTo.Mime.Attachment(filePath))

            Next

        End If


        ' The message is relayed through the local server on the SMTP port of config.ini,
        ' authenticating with the user's own mailbox address and password.
        server.Account = Me.Email
        server.Password = Me.Password

        server.Name = "127.0.0.1"
        server.AuthMode = SMTP.SMTPServer.AuthModeEnum.AuthLogin
        server.Port = New BrisaTo.Config.SMTP(Globals.GetAppSetting("binPath", "") + "\config.ini").Port
        client.SMTPServers.Add(server)
        ' The envelope sender is the user's own mailbox address, the same account used to
        ' authenticate.
        client.From.Email = Me.Email

        Dim filepathname As String
        Dim message As String

        ' The temp folder is created on demand before the .eml file is written.
        If Not Directory.Exists(Globals.TempPath) Then
            Directory.CreateDirectory(Globals.TempPath)
        End If
        ' One file per session: FileMode.Create overwrites an earlier one, and the Finally block
        ' removes it.
        filepathname = Globals.TempPath + "\" + Me.Session.SessionID + ".eml"
        message = ""

        Using fs As New FileStream(filepathname, FileMode.Create)
            Dim rawdata As Byte() = builder.ConstructBinaryMime().ToArray()
            fs.Write(rawdata, 0, rawdata.Length)
            fs.Close()
        End Using


        ' Envelope recipients are added in To, Cc, Bcc order, as collected in maillist.
        For i = 0 To maillist.Count - 1
            client.Rcpts.Add(New SMTP.SMTPRcpt(CStr(maillist(i))))
        Next

        Try
            client.Send(filepathname)

            ' Each rejected recipient adds "address: server reply", HTML-encoded and joined by
            ' <br>, to the report.
            For i = 0 To client.Rcpts.Count - 1
                If Not client.Rcpts(i).Success Then
                    message &= IIf(message <> "", "<br>", "") & Me.Server.HtmlEncode(client.Rcpts(i).Address) & ": " & Me.Server.HtmlEncode(client.Rcpts(i).Message)
                End If
            Next

            If chkSave_sentmsg.Checked Then
                Dim savemsg As String
                Try
                    savemsg = ""
                    ' For the stored copy, Bcc is set on the builder and the file is rewritten
                    ' with builder.Save, so the Outbox copy lists the Bcc recipients that the sent
                    ' message omitted.
                    If i_header_bcc <> "" Then

                        Dim bccHeader(UBound(bccs)) As Address

                        For i = 0 To UBound(bccs)
                            bccHeader(i) = New Address(bcc_nick(i), bccs(i))
                            maillist.Add(bccs(i))
                        Next
                        builder.Bcc = bccHeader
                    End If
                    builder.Save(filepathname)
                    ' SaveMail receives savemsg and may fill it; any text it leaves is appended to
                    ' the report.
                    MailStore.Mailbox.SaveMail(New BrisaTo.Mime.MimeParser(filepathname), New BrisaTo.BrisatoUser(UserID), SysFolders.Outbox, savemsg, "")
                    If savemsg <> "" Then
                        message &= IIf(message <> "", "<br>", "") & savemsg
                    End If
                Catch ex As Exception
                    ' A failed Outbox save is only added to the report; the send result still
                    ' decides which page is shown.
                    message &= IIf(message <> "", "<br>", "") & GetFieldValue("SAVE_MAIL_FAILED") & ": " & ex.Message
                End Try

            End If

            ' RcptOK of 0 means no recipient was accepted and the failure page shows the collected
            ' reasons. Otherwise success is shown with a link to inbox.aspx, still listing any
            ' rejected recipients.
            If client.RcptOK = 0 Then
                Globals.EndOut2(GetFieldValue("SEND_MAIL_FAILED") & "<br><br>" & message)
            Else
                Globals.HintTo(GetFieldValue("SEND_MAIL_OK") & "<br><br>" & message, Page.ResolveUrl("inbox.aspx"))
            End If
        Catch ex As Exception When Not TypeOf ex Is Threading.ThreadAbortException
            Globals.EndOut2(GetFieldValue("SEND_MAIL_FAILED") & Me.Server.HtmlEncode(ex.Message))
        Finally
            ' The .eml file is deleted whether the send succeeded, failed or the request was
            ' ended.
            File.Delete(filepathname)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the file's length in bytes through FileInfo.Length.
    ''' </summary>
    Private Function GetFileSize(ByVal File As String) As Long

        Dim fi As New IO.FileInfo(File)
        Dim t As Long = fi.Length
        fi = Nothing
        Return t
    End Function

    ''' <summary>
    ''' Cancel discards this message's attachments. Errors while deleting are ignored so that the
    ''' user still leaves the form, then the script steps back twice in browser history and
    ''' Response.End stops further output.
    ''' </summary>
    Private Sub btnCancel1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel1.Click

        Dim attachedfiles As String = Globals.AttachTempPath
        If Directory.Exists(attachedfiles) Then
            Try
                Directory.Delete(attachedfiles, True)
            Catch ex As Exception
            End Try
        End If

        Response.Write("<script language=javascript>" & vbCrLf & _
             "history.go(-1);" & vbCrLf & _
             "history.go(-1);" & vbCrLf & _
             "</script>")
        Response.End()
    End Sub

    ''' <summary>
    ''' Both Cancel buttons behave the same.
    ''' </summary>
    Private Sub btnCancel2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel2.Click
        btnCancel1_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Save and Button5 share this handler. Parsing matches SendMail, but To is optional: an empty
    ''' box splits to one blank entry, which FindAll removes, leaving tos empty (UBound -1) and a
    ''' draft with no To header. Because nothing is sent, Bcc goes straight into the headers.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click, Button5.Click
        Dim i, x, y As Integer
        Dim to_nick(), cc_nick(), bcc_nick(), tos(), ccs(), bccs(), char_set, body, subject As String
        Dim mailPriority As Long
        Dim i_header_to As String, i_header_cc As String, i_header_bcc As String
        i_header_to = Me.headerto.Text.Trim
        i_header_cc = Me.headercc.Text.Trim
        i_header_bcc = Me.headerbcc.Text.Trim
        subject = headersubject.Text.Trim
        If Not chkHTML.Checked Then
            body = txtEditor.Text
        Else
            body = htmlEditor.Value
        End If
        mailPriority = CLng(Me.Priority.SelectedValue)
        char_set = charset.SelectedValue


        If subject <> "" Then
            subject = Replace(subject, vbCrLf, " ")
        End If

        tos = Array.FindAll(Split(i_header_to, ";"), Function(t) Trim(t) <> "")
        ReDim to_nick(UBound(tos))

        For i = 0 To UBound(tos)
            If Trim(tos(i)) <> "" Then
                x = InStr(tos(i), "<")

                If x > 0 Then
                    y = InStr(x + 1, tos(i), ">")
                    If y > 0 Then
                        to_nick(i) = tos(i).Substring(0, x - 1)
                        tos(i) = Mid(tos(i), x + 1, y - x - 1)
                    Else
                        Globals.EndOut(String.Format(GetFieldValue("ERR_EMAIL_ADDR"), tos(i)))
                    End If

                End If

                If Not BrisaTo.Fun.Global.IsEmail(tos(i)) Then
                    Globals.EndOut(String.Format(GetFieldValue("ERR_EMAIL_ADDR"), tos(i)))
                End If
            End If
        Next

        If i_header_cc <> "" Then

            ccs = Array.FindAll(Split(i_header_cc, ";"), Function(t) Trim(t) <> "")
            ReDim cc_nick(UBound(ccs))

            For i = 0 To UBound(ccs)
                If Trim(ccs(i)) <> "" Then
                    x = InStr(ccs(i), "<")

                    If x > 0 Then
                        y = InStr(x + 1, ccs(i), ">")
                        If y > 0 Then
                            cc_nick(i) = ccs(i).Substring(0, x - 1)
                            ccs(i) = Mid(ccs(i), x + 1, y - x - 1)
                        Else
                            Globals.EndOut(String.Format(GetFieldValue("ERR_EMAIL_ADDR"), ccs(i)))
                        End If

                    End If
                    If Not BrisaTo.Fun.Global.IsEmail(ccs(i)) Then
                        Globals.EndOut(String.Format(GetFieldValue("ERR_EMAIL_ADDR"), ccs(i)))
                    End If
                End If
            Next
        End If

        If i_header_bcc <> "" Then

            bccs = Array.FindAll(Split(i_header_bcc, ";"), Function(t) Trim(t) <> "")
            ReDim bcc_nick(UBound(bccs))

            For i = 0 To UBound(bccs)
                If Trim(bccs(i)) <> "" Then
                    x = InStr(bccs(i), "<")

                    If x > 0 Then
                        y = InStr(x + 1, bccs(i), ">")
                        If y > 0 Then
                            bcc_nick(i) = bccs(i).Substring(0, x - 1)
                            bccs(i) = Mid(bccs(i), x + 1, y - x - 1)
                        Else
                            Globals.EndOut(String.Format(GetFieldValue("ERR_EMAIL_ADDR"), bccs(i)))
                        End If
                    End If
                    If Not BrisaTo.Fun.Global.IsEmail(bccs(i)) Then
                        Globals.EndOut(String.Format(GetFieldValue("ERR_EMAIL_ADDR"), bccs(i)))
                    End If

                End If
            Next
        End If

        Dim builder As New Mime.MIMEConstructor
        Dim db As New LocalDataInterface
        char_set = charset.SelectedValue
        builder.Charset = char_set

        Dim toHeader(UBound(tos)) As Address
        For i = 0 To UBound(tos)
            toHeader(i) = New Address(to_nick(i), tos(i))
        Next

        builder.TO = toHeader

        If i_header_cc <> "" Then

            Dim ccHeader(UBound(ccs)) As Address
            For i = 0 To UBound(ccs)
                ccHeader(i) = New Address(cc_nick(i), ccs(i))
            Next
            builder.CC = ccHeader

        End If

        If i_header_bcc <> "" Then

            Dim bccHeader(UBound(bccs)) As Address

            For i = 0 To UBound(bccs)
                bccHeader(i) = New Address(bcc_nick(i), bccs(i))
            Next
            builder.Bcc = bccHeader

        End If

        If db.GetValue("select viewname from tbluser where id=" & UserID) = True Then
            builder.From = New Address(Me.Username, Me.Email)
        Else
            builder.From = New Address(Me.Email)
        End If
        builder.Subject = subject
        builder.Priority = CType(Me.Priority.SelectedValue, Mime.MailPriority)
        If chkHTML.Checked Then
            builder.BodyHtml = body
        Else
            builder.Body = body
        End If


        Dim attachedfiles As String = Globals.AttachTempPath
        Dim filePath As String

        If Directory.Exists(attachedfiles) Then
            For Each filePath In Directory.GetFiles(attachedfiles)

                builder.Attachments.Add(New BrisaTo.Mime.Attachment(filePath))

            Next

        End If
        Dim filepathname As String
        ' A new GUID names the file, so saves from the same session never share a file name.
        filepathname = Globals.GetAppSetting("binPath", "") + "\temp\" & Guid.NewGuid.ToString() + ".eml"

        Using fs As New FileStream(filepathname, FileMode.Create)
            Dim rawdata As Byte() = builder.ConstructBinaryMime().ToArray()
            fs.Write(rawdata, 0, rawdata.Length)
            fs.Close()
        End Using
        Dim smtpConfig As New BrisaTo.Config.SMTP(System.Configuration.ConfigurationManager.AppSettings("binPath") + "\config.ini")
        Dim aMimeParser As New Mime.MimeParser(filepathname)

        Dim aUser As New BrisatoUser(Me.UserID)
        Dim message As String = ""
        Try
            Dim savemsg As String = ""
            ' The draft is filed in the Draft folder from the parsed .eml file.
            MailStore.Mailbox.SaveMail(aMimeParser, aUser, SysFolders.Draft, savemsg, "")
            If savemsg <> "" Then
                message &= savemsg & "<br>"
            End If
            builder = Nothing
            db = Nothing
            ' A failed delete is ignored so that a saved draft is still reported as saved.
            Try
                File.Delete(filepathname)
            Catch
            End Try
            ' The save-OK text and any SaveMail note are passed to HintTo with an empty target.
            Globals.HintTo(GetFieldValue("SAVE_MAIL_OK") & vbCrLf & message, "")
        Catch ex As Exception
            Try
                File.Delete(filepathname)
            Catch
            End Try
            ' On failure the file is removed and the exception text is shown after the
            ' SAVE_MAIL_FAILED text.
            Globals.EndOut2(GetFieldValue("SAVE_MAIL_FAILED") & ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' The second send button runs the same SendMail path.
    ''' </summary>
    Private Sub btnSend2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSend2.Click
        SendMail()
    End Sub

End Class
