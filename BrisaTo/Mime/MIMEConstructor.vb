Imports System.IO
Imports System.Text
Namespace Mime
    ''' <summary>
    ''' Builds a complete message with MimeKit from addresses, subject, text/HTML bodies and
    ''' attachments; headers and bodies are encoded in Charset.
    ''' </summary>
    Public Class MIMEConstructor
        Private mCharset As String = "utf-8"
        Private mFrom As Address
        Private mTo() As Address
        Private mCC() As Address
        Private mBcc() As Address
        Private mSubject As String = ""
        Private mBody As String = ""
        Private mBodyHtml As String = ""
        Private mReplyTo As String = ""
        Private mPriority As MailPriority = MailPriority.Normal
        Private mAttachments As New Attachments

        Public Sub New()
        End Sub

#Region "Properties"
        Property Charset() As String
            Get
                Return mCharset
            End Get
            Set(ByVal Value As String)
                mCharset = Value
            End Set
        End Property
        ''' <summary>
        ''' Email may already hold a whole "name" &lt;email&gt;; an empty Email leaves out From.
        ''' </summary>
        Property From() As Address
            Get
                Return mFrom
            End Get
            Set(ByVal Value As Address)
                mFrom = Value
            End Set
        End Property
        ''' <summary>
        ''' Entries that are Nothing or have an empty Email are skipped, as in CC and Bcc.
        ''' </summary>
        Property [To]() As Address()
            Get
                Return mTo
            End Get
            Set(ByVal Value As Address())
                mTo = Value
            End Set
        End Property
        Property CC() As Address()
            Get
                Return mCC
            End Get
            Set(ByVal Value As Address())
                mCC = Value
            End Set
        End Property
        ''' <summary>
        ''' Written as a Bcc header when set, because callers set it only for the copy they keep.
        ''' </summary>
        Property Bcc() As Address()
            Get
                Return mBcc
            End Get
            Set(ByVal Value As Address())
                mBcc = Value
            End Set
        End Property
        Property Subject() As String
            Get
                Return mSubject
            End Get
            Set(ByVal Value As String)
                mSubject = Value
            End Set
        End Property
        ''' <summary>
        ''' The text/plain body.
        ''' </summary>
        Property Body() As String
            Get
                Return mBody
            End Get
            Set(ByVal Value As String)
                mBody = Value
            End Set
        End Property
        ''' <summary>
        ''' The text/html body. With Body as well, the two form a multipart/alternative.
        ''' </summary>
        Property BodyHtml() As String
            Get
                Return mBodyHtml
            End Get
            Set(ByVal Value As String)
                mBodyHtml = Value
            End Set
        End Property
        ''' <summary>
        ''' A bare address; "" writes no Reply-To.
        ''' </summary>
        Property ReplyTo() As String
            Get
                Return mReplyTo
            End Get
            Set(ByVal Value As String)
                mReplyTo = Value
            End Set
        End Property
        ''' <summary>
        ''' Written as X-Priority 1, 3 or 5.
        ''' </summary>
        Property Priority() As MailPriority
            Get
                Return mPriority
            End Get
            Set(ByVal Value As MailPriority)
                mPriority = Value
            End Set
        End Property
        ''' <summary>
        ''' An attachment with UndeliveredMessage set goes in as a message/rfc822 part.
        ''' </summary>
        ReadOnly Property Attachments() As Attachments
            Get
                Return mAttachments
            End Get
        End Property
#End Region

        ''' <summary>
        ''' The whole message with Date, Message-ID and MIME-Version, at position 0.
        ''' </summary>
        Public Function ConstructBinaryMime() As MemoryStream
            Dim enc As Encoding = Encoding.GetEncoding(mCharset)
            Dim msg As New MimeKit.MimeMessage
            msg.Date = DateTimeOffset.Now
            msg.MessageId = MimeKit.Utils.MimeUtils.GenerateMessageId()
            msg.Headers.Replace(MimeKit.HeaderId.MimeVersion, "1.0")

            If mFrom IsNot Nothing AndAlso mFrom.Email <> "" Then
                msg.From.Add(ToMailbox(mFrom, enc))
            End If
            AddAll(msg.To, mTo, enc)
            AddAll(msg.Cc, mCC, enc)
            AddAll(msg.Bcc, mBcc, enc)
            If mReplyTo <> "" Then
                msg.ReplyTo.Add(MimeKit.MailboxAddress.Parse(mReplyTo))
            End If
            msg.Headers.Replace(MimeKit.HeaderId.Subject, enc, mSubject)
            msg.Headers.Replace("X-Priority", CInt(mPriority).ToString)

            ' Text only or HTML only is a single part; both make a multipart/alternative.
            Dim body As MimeKit.MimeEntity = Nothing
            If mBody <> "" OrElse mBodyHtml = "" Then
                body = NewTextPart("plain", mBody, enc)
            End If
            If mBodyHtml <> "" Then
                Dim html As MimeKit.TextPart = NewTextPart("html", mBodyHtml, enc)
                If body Is Nothing Then
                    body = html
                Else
                    Dim alt As New MimeKit.Multipart("alternative")
                    alt.Add(body)
                    alt.Add(html)
                    body = alt
                End If
            End If

            If mAttachments.Count > 0 Then
                Dim mixed As New MimeKit.Multipart("mixed")
                mixed.Add(body)
                For i As Integer = 0 To mAttachments.Count - 1
                    mixed.Add(AttachmentPart(mAttachments.Items(i), enc))
                Next
                body = mixed
            End If
            msg.Body = body

            ' Parts get quoted-printable or base64 so the file is 7-bit clean.
            msg.Prepare(MimeKit.EncodingConstraint.SevenBit)
            ' CRLF line ends on every platform, as SMTP needs them.
            Dim opts As MimeKit.FormatOptions = MimeKit.FormatOptions.Default.Clone()
            opts.NewLineFormat = MimeKit.NewLineFormat.Dos
            Dim ms As New MemoryStream
            msg.WriteTo(opts, ms)
            ms.Position = 0
            Return ms
        End Function

        ''' <summary>
        ''' Writes ConstructBinaryMime to Path, overwriting the file.
        ''' </summary>
        Public Sub Save(ByVal Path As String)
            File.WriteAllBytes(Path, ConstructBinaryMime().ToArray)
        End Sub

        Private Shared Function NewTextPart(ByVal SubType As String, ByVal Text As String, ByVal enc As Encoding) As MimeKit.TextPart
            Dim part As New MimeKit.TextPart(SubType)
            part.SetText(enc, Text)
            Return part
        End Function

        Private Shared Function AttachmentPart(ByVal a As Attachment, ByVal enc As Encoding) As MimeKit.MimeEntity
            Dim entity As MimeKit.MimeEntity
            If a.UndeliveredMessage Then
                Dim part As New MimeKit.MessagePart("rfc822")
                part.Message = MimeKit.MimeMessage.Load(New MemoryStream(a.FileData, False))
                entity = part
            Else
                Dim part As New MimeKit.MimePart(MimeKit.MimeTypes.GetMimeType(a.FileName))
                part.Content = New MimeKit.MimeContent(New MemoryStream(a.FileData, False))
                entity = part
            End If
            entity.ContentDisposition = New MimeKit.ContentDisposition(MimeKit.ContentDisposition.Attachment)
            entity.ContentDisposition.Parameters.Add(enc, "filename", a.FileName)
            entity.ContentType.Parameters.Add(enc, "name", a.FileName)
            Return entity
        End Function

        ''' <summary>
        ''' Email may hold a formatted "name" &lt;email&gt;; a non-empty Name, without its blanks and
        ''' enclosing quotes, replaces the parsed one.
        ''' </summary>
        Private Shared Function ToMailbox(ByVal a As Address, ByVal enc As Encoding) As MimeKit.MailboxAddress
            Dim mb As MimeKit.MailboxAddress = MimeKit.MailboxAddress.Parse(a.Email)
            Dim name As String = Trim(a.Name).Trim(""""c)
            If name <> "" Then mb.Name = name
            mb.Encoding = enc
            Return mb
        End Function

        Private Shared Sub AddAll(ByVal List As MimeKit.InternetAddressList, ByVal Addresses() As Address, ByVal enc As Encoding)
            If Addresses Is Nothing Then Return
            For Each a As Address In Addresses
                If a IsNot Nothing AndAlso a.Email <> "" Then
                    List.Add(ToMailbox(a, enc))
                End If
            Next
        End Sub
    End Class
End Namespace
