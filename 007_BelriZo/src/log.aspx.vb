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
    ''' Builds the log path as binPath + a type prefix + the date as six-digit yyMMdd + ".log". It
    ''' returns one line per matching entry. An unmatched LogClass adds no prefix.
    ''' </summary>
    Private Function ShowLog(ByVal Dt As Date, ByVal Lt As LogWriter.LogClass, ByVal LogType As BrisaTo.Log.LogType) As String
        Dim s As String = Globals.GetAppSetting("binPath", "")
        Select Case Lt
            Case LogWriter.LogClass.SYSTEM_EXCEPTION
                s += "Ex"
            Case LogWriter.LogClass.SMTP_CONNECTION
                s += "smtp"
            Case LogWriter.LogClass.POP3_CONNECTION
                s += "pop"
            Case LogWriter.LogClass.IMAP_CONNECTION
                s += "imap"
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
            ' case-insensitively, are kept. Only the fifth field is output, so any text after its
            ' next space is dropped.
            If d(2).ToLower = LogType.ToString.ToLower Then
                sb.Append(d(4) + Chr(13) + Chr(10))
            End If
            l = sr.ReadLine()
        End While
        sr.Close()
        Return sb.ToString
    End Function


End Class
