''' <summary>
''' The BrisaTo library pointed at the test copy's data folder and database, and mail sent with the
''' library's SMTP client through the SMTP stand-in of the test copy.
''' </summary>
Public Class Mail
    ''' <summary>The test copy's data folder (binPath, which web.config names relative to the site's start folder), beside its web folder.</summary>
    Public Shared ReadOnly BinPath As String = IO.Path.GetFullPath(IO.Path.Combine(Environment.GetEnvironmentVariable("SITE_WEB"), "..", "data"))
    Public Shared ReadOnly Port As Integer = CInt(New BrisaTo.Profile.INIFile(IO.Path.Combine(BinPath, "config.ini")).GetValue("smtp", "port"))

    Shared Sub New()
        BrisaTo.Global.BinPath = BinPath
        BrisaTo.Global.ConnString = Db.ConnectionString
    End Sub

    ''' <summary>Builds a message with MIMEConstructor and sends it, signed in as From; returns the client.</summary>
    Public Shared Function Send(ByVal From As String, ByVal Password As String, ByVal [To] As String, ByVal Subject As String, Optional ByVal Body As String = "hello", Optional ByVal AttachName As String = Nothing) As BrisaTo.SMTP.SMTP
        Dim m As New BrisaTo.Mime.MIMEConstructor
        m.From = New BrisaTo.Address(From)
        m.To = {New BrisaTo.Address([To])}
        m.Subject = Subject
        m.Body = Body
        If AttachName IsNot Nothing Then m.Attachments.Add(New BrisaTo.Mime.Attachment(AttachName, System.Text.Encoding.UTF8.GetBytes("data")))
        Dim file As String = IO.Path.GetTempFileName()
        m.Save(file)
        Dim smtp As New BrisaTo.SMTP.SMTP
        smtp.AddSMTPServer("127.0.0.1", Port, 10, BrisaTo.SMTP.SMTPServer.AuthModeEnum.AuthLogin, From, Password)
        smtp.From = New BrisaTo.Address(From)
        smtp.Rcpts.Add([To])
        smtp.Send(file)
        IO.File.Delete(file)
        Return smtp
    End Function

    ''' <summary>The mails stored for a user: folder_id, title and size of each, from tblMail and tblMail3.</summary>
    Public Shared Function Mails(ByVal Email As String) As List(Of String)
        Dim r As New List(Of String)
        Using c As New SqlClient.SqlConnection(Db.ConnectionString), cmd As New SqlClient.SqlCommand( _
            "select m.id, m.folder_id, m.title from tblMail m join tblUser u on u.id=m.u_id where u.email=@p0 union all " & _
            "select m.id, m.folder_id, m.title from tblMail3 m join tblUser u on u.id=m.u_id where u.email=@p0", c)
            cmd.Parameters.AddWithValue("@p0", Email)
            c.Open()
            Using rd As SqlClient.SqlDataReader = cmd.ExecuteReader()
                While rd.Read()
                    r.Add(rd("folder_id") & ":" & rd("title"))
                End While
            End Using
        End Using
        Return r
    End Function
End Class
