Imports System.IO
Namespace Mime
    ''' <summary>
    ''' Reads one stored .eml file with MimeKit and gives its decoded subject, addresses, body text
    ''' and attachments, plus the raw bytes and their length.
    ''' </summary>
    Public Class MimeParser
        Private mSubject As String = ""
        Private mFrom As eAddress
        Private mTo As New eAddressCollection
        Private mAttachments As New Attachments
        Private mBodyText As String = ""
        Private mSender As String = ""
        Private mStream As MemoryStream

        Public Sub New(ByVal FileName As String)
            Dim raw() As Byte = File.ReadAllBytes(FileName)
            mStream = New MemoryStream(raw)
            ' Lines such as Delivered-To and Return-Path put in front by SaveMail are ordinary
            ' headers to MimeKit.
            Dim msg As MimeKit.MimeMessage = MimeKit.MimeMessage.Load(New MemoryStream(raw, False))

            If msg.Subject IsNot Nothing Then mSubject = msg.Subject
            mFrom = New eAddress("")
            For Each mb As MimeKit.MailboxAddress In msg.From.Mailboxes
                mFrom = ToEAddress(mb)
                Exit For
            Next
            For Each mb As MimeKit.MailboxAddress In msg.To.Mailboxes
                mTo.Add(ToEAddress(mb))
            Next
            If msg.Sender IsNot Nothing Then mSender = msg.Sender.Address

            ' A message with only an HTML part gives its HTML as the body text.
            If msg.TextBody IsNot Nothing Then
                mBodyText = msg.TextBody
            ElseIf msg.HtmlBody IsNot Nothing Then
                mBodyText = msg.HtmlBody
            End If

            For Each entity As MimeKit.MimeEntity In msg.Attachments
                Dim data As New MemoryStream
                Dim name As String
                If TypeOf entity Is MimeKit.MessagePart Then
                    CType(entity, MimeKit.MessagePart).Message.WriteTo(data)
                    name = entity.ContentType.Name
                    If entity.ContentDisposition IsNot Nothing AndAlso entity.ContentDisposition.FileName IsNot Nothing Then
                        name = entity.ContentDisposition.FileName
                    End If
                Else
                    Dim part As MimeKit.MimePart = CType(entity, MimeKit.MimePart)
                    part.Content.DecodeTo(data)
                    name = part.FileName
                End If
                If name Is Nothing Then name = ""
                mAttachments.Add(New Attachment(name, data.ToArray))
            Next
        End Sub

        ''' <summary>
        ''' Writes the address as "Name" &lt;email&gt; or &lt;email&gt;, the forms eAddress splits.
        ''' </summary>
        Private Shared Function ToEAddress(ByVal mb As MimeKit.MailboxAddress) As eAddress
            If mb.Name <> "" Then
                Return New eAddress("""" & mb.Name & """ <" & mb.Address & ">")
            End If
            Return New eAddress("<" & mb.Address & ">")
        End Function

        ReadOnly Property Subject() As String
            Get
                Return mSubject
            End Get
        End Property
        ReadOnly Property From() As eAddress
            Get
                Return mFrom
            End Get
        End Property
        ReadOnly Property [To]() As eAddressCollection
            Get
                Return mTo
            End Get
        End Property
        ReadOnly Property Attachments() As Attachments
            Get
                Return mAttachments
            End Get
        End Property
        ReadOnly Property BodyText() As String
            Get
                Return mBodyText
            End Get
        End Property
        ReadOnly Property Sender() As String
            Get
                Return mSender
            End Get
        End Property
        ''' <summary>
        ''' Byte length of the raw file, the same as MemoeyStream.Length.
        ''' </summary>
        ReadOnly Property Size() As Long
            Get
                Return mStream.Length
            End Get
        End Property
        ReadOnly Property MemoeyStream() As MemoryStream
            Get
                Return mStream
            End Get
        End Property
    End Class
End Namespace
