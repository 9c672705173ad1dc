Imports System.IO

''' <summary>
''' Interface texts in three languages. Each language's table is read from lang/&lt;name&gt;.txt
''' (lines KEY=text, keys in any case) and cached in Application("LANG_&lt;name&gt;"). The language
''' is kept per request; until a page sets it, it comes from Session("lang"), then cookie "lang".
''' </summary>
Public Class LangStr
    Public Enum LanguageType
        Chinese
        ChineseBig5
        English
    End Enum

    Public Shared Property Language() As LanguageType
        Get
            Dim ctx As HttpContext = HttpContext.Current
            If ctx.Items("LANG") Is Nothing Then
                Dim s As Object = Nothing
                If ctx.Session IsNot Nothing Then s = ctx.Session("lang")
                If s Is Nothing AndAlso ctx.Request.Cookies("lang") IsNot Nothing Then s = ctx.Request.Cookies("lang").Value
                If IsValid(s) Then ctx.Items("LANG") = CType(CInt(s), LanguageType) Else ctx.Items("LANG") = LanguageType.English
            End If
            Return ctx.Items("LANG")
        End Get
        Set(ByVal Value As LanguageType)
            HttpContext.Current.Items("LANG") = Value
        End Set
    End Property

    Private Shared Function IsValid(ByVal Lang As Object) As Boolean
        Return IsNumeric(Lang) AndAlso [Enum].IsDefined(GetType(LanguageType), CInt(Lang))
    End Function

    ''' <summary>
    ''' Sets the language from its number ("0" to "2") and keeps it in Session("lang"); any other
    ''' value keeps the current language.
    ''' </summary>
    Public Shared Sub ChangeLang(ByVal Lang As String)
        If IsValid(Lang) Then Language = CType(CInt(Lang), LanguageType)
        HttpContext.Current.Session("lang") = Language
    End Sub

    Public Shared Function GetFieldValue(ByVal Key As String) As String
        Dim app As HttpApplicationState = HttpContext.Current.Application
        Dim name As String = "LANG_" & Language.ToString()
        Dim t As Hashtable = app(name)
        If t Is Nothing Then
            t = New Hashtable(StringComparer.OrdinalIgnoreCase)
            For Each line As String In File.ReadAllLines(FileName(Language))
                Dim i As Integer = line.IndexOf("=")
                If i > 0 Then t(line.Substring(0, i)) = line.Substring(i + 1)
            Next
            app(name) = t
        End If
        If t.ContainsKey(Key) Then Return t(Key)
        Return Key
    End Function

    Private Shared Function FileName(ByVal Lang As LanguageType) As String
        Return HttpContext.Current.Server.MapPath("~/lang/" & Lang.ToString() & ".txt")
    End Function

    ''' <summary>
    ''' Writes the Traditional Chinese table anew from the Simplified one.
    ''' </summary>
    Public Shared Sub GbToBig5()
        Dim lines() As String = File.ReadAllLines(FileName(LanguageType.Chinese))
        For i As Integer = 0 To lines.Length - 1
            lines(i) = StrConv(lines(i), VbStrConv.TraditionalChinese, 2052)
        Next
        File.WriteAllLines(FileName(LanguageType.ChineseBig5), lines)
        HttpContext.Current.Application.Remove("LANG_" & LanguageType.ChineseBig5.ToString())
    End Sub
End Class
