Imports System.IO
Imports System.Text
Imports BrisaTo
Imports BrisaTo.Mime

''' <summary>BrisaTo.Mime.MimeParser and MIMEConstructor, on .eml files in a temp folder.</summary>
Public Class MimeTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own uniquely named folder,
    ''' and Dispose deletes it with everything in it.
    ''' </summary>
    Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "MimeTests_" & Guid.NewGuid.ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(Dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Dir, True)
    End Sub

    Private Function WriteEml(ByVal Text As String) As String
        Dim f As String = Path.Combine(Dir, Guid.NewGuid.ToString("N") & ".eml")
        ' Lines are written with LF and turned into CRLF here, the line ending mail files use.
        ' ASCII is enough because non-ASCII text only goes in as base64.
        File.WriteAllText(f, Text.Replace(vbLf, vbCrLf), Encoding.ASCII)
        Return f
    End Function

    ''' <summary>Base64 of the text in the charset, and the RFC 2047 encoded word made of it.</summary>
    Private Shared Function B64(ByVal Text As String, ByVal Cs As String) As String
        Return Convert.ToBase64String(Encoding.GetEncoding(Cs).GetBytes(Text))
    End Function
    Private Shared Function Word(ByVal Text As String, ByVal Cs As String) As String
        ' Builds an encoded word in the form "=?" charset "?B?" base64 "?=".
        Return "=?" & Cs & "?B?" & B64(Text, Cs) & "?="
    End Function

    ''' <summary>
    ''' The same message is built and parsed once for each of the three charsets.
    ''' </summary>
    <Theory>
    <InlineData("utf-8")>
    <InlineData("gb2312")>
    <InlineData("GBK")>
    Public Sub ParsesEncodedWordsAndMultipart(ByVal Cs As String)
        Dim f As String = WriteEml(
            "From: " & Word("张三", Cs) & " <zhang@example.com>" & vbLf &
            "To: ""Li Si"" <lisi@example.com>, " & Word("王五", Cs) & " <wangwu@example.com>" & vbLf &
            "Sender: agent@example.com" & vbLf &
            "Subject: " & Word("会议通知", Cs) & vbLf &
            "MIME-Version: 1.0" & vbLf &
            "Content-Type: multipart/mixed; boundary=""b1""" & vbLf & vbLf &
            "--b1" & vbLf &
            "Content-Type: text/plain; charset=" & Cs & vbLf &
            "Content-Transfer-Encoding: base64" & vbLf & vbLf &
            B64("你好，世界", Cs) & vbLf &
            "--b1" & vbLf &
            "Content-Type: application/octet-stream" & vbLf &
            "Content-Disposition: attachment; filename=""" & Word("报告.txt", Cs) & """" & vbLf &
            "Content-Transfer-Encoding: base64" & vbLf & vbLf &
            "aGVsbG8=" & vbLf &
            "--b1--" & vbLf)

        Dim m As New MimeParser(f)
        Assert.Equal("会议通知", m.Subject)
        Assert.Equal("张三", m.From.Name)
        Assert.Equal("zhang@example.com", m.From.Email)
        Assert.Equal(2, m.To.Count)
        Assert.Equal("Li Si", m.To(0).Name)
        Assert.Equal("王五", m.To(1).Name)
        Assert.Equal("wangwu@example.com", m.To(1).Email)
        Assert.Equal("agent@example.com", m.Sender)
        ' The text/plain part counts as the body, not as an attachment, so only the octet-stream
        ' part is listed.
        Assert.Equal(1, m.Attachments.Count)
        Assert.Equal("报告.txt", m.Attachments(0).FileName)
        Assert.Equal("hello", Encoding.ASCII.GetString(m.Attachments.Items(0).FileData))
        ' The body is decoded from base64 in the part's own charset.
        Assert.Equal("你好，世界", m.BodyText.Trim())
    End Sub

    <Fact>
    Public Sub DeliveredToLinesAreHeadersAndSizeIsFileLength()
        Dim f As String = WriteEml(
            "Delivered-To: lisi@example.com" & vbLf &
            "Return-Path: <zhang@example.com>" & vbLf &
            "Subject: plain" & vbLf &
            "Content-Type: text/html" & vbLf & vbLf &
            "<p>only html</p>" & vbLf)
        Dim m As New MimeParser(f)
        Assert.Equal("plain", m.Subject)
        Assert.Equal("<p>only html</p>", m.BodyText.Trim())
        Assert.Equal("", m.From.Email)
        Assert.Equal(0, m.To.Count)
        Assert.Equal("", m.Sender)
        ' Size and MemoeyStream both reflect the file exactly as it lies on disk.
        Assert.Equal(New FileInfo(f).Length, m.Size)
        Assert.Equal(File.ReadAllBytes(f), m.MemoeyStream.ToArray())
    End Sub

    <Fact>
    Public Sub RoundTripThroughConstructorAndParser()
        Dim att As String = Path.Combine(Dir, "报告.txt")
        File.WriteAllText(att, "data")
        Dim c As New MIMEConstructor
        c.Charset = "gb2312"
        c.From = New Address("张三", "zhang@example.com")
        ' The third recipient has an empty address, and the parsed result below is expected to
        ' hold only two.
        c.To = {New Address(Nothing, "lisi@example.com"), New Address("王五", "wangwu@example.com"), New Address(Nothing, "")}
        c.CC = {New Address("Cc", "cc@example.com")}
        c.Bcc = {New Address(Nothing, "hidden@example.com")}
        c.Subject = "会议通知"
        c.Priority = MailPriority.High
        c.Body = "你好"
        c.BodyHtml = "<b>你好</b>"
        ' The attachment is added while another handle holds the file open with ReadWrite sharing.
        Using editor As New FileStream(att, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite)
            c.Attachments.Add(New Attachment(att))
        End Using
        Dim f As String = Path.Combine(Dir, "out.eml")
        ' out.eml already exists with other content before Save writes to it.
        File.WriteAllText(f, "old content that is longer than nothing")
        c.Save(f)

        Dim raw As String = File.ReadAllText(f, Encoding.ASCII)
        ' Priority High is written as X-Priority 1. The \r before $ is needed because lines end in
        ' CRLF and (?m) makes $ match only before \n.
        Assert.Matches("(?m)^X-Priority: 1\r$", raw)
        Assert.Matches("(?m)^Bcc: hidden@example.com\r$", raw)
        Assert.Matches("(?im)^Message-Id: <", raw)
        Assert.Matches("(?im)^MIME-Version: 1.0\r$", raw)
        Assert.Matches("(?m)^Date: ", raw)
        ' Having both Body and BodyHtml produces a multipart/alternative part.
        Assert.Contains("multipart/alternative", raw)
        Dim m As New MimeParser(f)
        Assert.Equal("会议通知", m.Subject)
        Assert.Equal("张三", m.From.Name)
        Assert.Equal("zhang@example.com", m.From.Email)
        Assert.Equal(2, m.To.Count)
        Assert.Equal("报告.txt", m.Attachments(0).FileName)
        ' BodyText returns the plain body, not the HTML one.
        Assert.Equal("你好", m.BodyText)
    End Sub

    <Fact>
    Public Sub BounceCarriesOriginalAsMessageRfc822()
        Dim orig As String = WriteEml("From: zhang@example.com" & vbLf & "Subject: the original" & vbLf & vbLf & "body" & vbLf)
        Dim c As New MIMEConstructor
        c.From = New Address("MAILER-DAEMON@example.com")
        c.To = {New Address("zhang@example.com")}
        c.Subject = "Undelivered"
        c.Body = "could not deliver"
        c.Attachments.Add(New Attachment(orig, True))
        Dim f As String = Path.Combine(Dir, "bounce.eml")
        c.Save(f)

        Assert.Contains("Content-Type: message/rfc822", File.ReadAllText(f))
        Dim m As New MimeParser(f)
        Assert.Equal("could not deliver", m.BodyText)
        Assert.Equal(Path.GetFileName(orig), m.Attachments(0).FileName)
        Assert.Contains("Subject: the original", Encoding.ASCII.GetString(m.Attachments.Items(0).FileData))
    End Sub
End Class
