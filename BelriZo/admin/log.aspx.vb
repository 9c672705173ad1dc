Imports BrisaTo
Imports System.IO

Partial Class Log
    Inherits System.Web.UI.Page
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

    ''' <summary>
    ''' Shows the log of the day, class and type chosen in the form (today when no date is given).
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Request("class") <> "" Then
            Dim dt As Date = Today
            If Request("date") <> "" Then dt = CDate(Request("date"))
            form1.Controls.Add(New LiteralControl("<pre>" & Server.HtmlEncode(ShowLog(dt, CInt(Request("class")), CInt(Request("type")))) & "</pre>"))
        End If
    End Sub

    ''' <summary>
    ''' Builds the log path as binPath\log\ + a type prefix + the date as six-digit yyMMdd + ".log", as
    ''' LogWriter writes it. It
    ''' returns one line per matching entry. An unmatched LogClass adds no prefix.
    ''' </summary>
    Private Function ShowLog(ByVal Dt As Date, ByVal Lt As LogWriter.LogClass, ByVal LogType As BrisaTo.Log.LogType) As String
        Dim s As String = Globals.GetAppSetting("binPath", "") & "\log\"
        Select Case Lt
            Case LogWriter.LogClass.EX
                s += "EX"
            Case LogWriter.LogClass.SMTP
                s += "SMTP"
            Case LogWriter.LogClass.POP3
                s += "POP"
            Case LogWriter.LogClass.IMAP
                s += "IMAP"
        End Select

        s += Dt.ToString("yyMMdd") + ".log"
        ' A missing file returns a fixed message, not an empty string.
        If Not File.Exists(s) Then Return "没有发现日志"
        Dim sr As New System.IO.StreamReader(s)
        Dim sb As New System.Text.StringBuilder
        Dim l As String = sr.ReadLine()
        Dim d As String()
        While Not IsNothing(l)
            d = Split(l, " ")
            ' Only entries whose third space-separated field equals the LogType name,
            ' case-insensitively, are kept, and their message, the fields after it, is output.
            If d.Length > 2 AndAlso d(2).ToLower = LogType.ToString.ToLower Then
                sb.Append(String.Join(" ", d, 3, d.Length - 3) + vbCrLf)
            End If
            l = sr.ReadLine()
        End While
        sr.Close()
        Return sb.ToString
    End Function


End Class
