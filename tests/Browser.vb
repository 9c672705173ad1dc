''' <summary>
''' Drives the running site as a browser does: keeps cookies, follows redirects, and posts a
''' page's form back with its hidden fields.
''' </summary>
Public Class Browser
    ''' <summary>
    ''' The base that Get, ReadVerifyCode and ComposeTests.Upload resolve their paths against;
    ''' SITE_URL overrides the local default.
    ''' </summary>
    Public Shared ReadOnly Site As String = If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:18080")
    ''' <summary>
    ''' Every request shares this one container: Send, ReadVerifyCode and ComposeTests.Upload. A
    ''' sign-in made through any of them holds for the others.
    ''' </summary>
    Public ReadOnly Cookies As New CookieContainer
    ''' <summary>
    ''' When Nothing, no Accept-Language header is sent. Otherwise the header goes on every request
    ''' of a redirect chain.
    ''' </summary>
    Public AcceptLanguage As String
    ''' <summary>
    ''' Url, Html and ContentType are overwritten by every response Send reads, including redirects
    ''' and error pages. Submit reads Html and Url, so a test can set them back to replay an earlier
    ''' form.
    ''' </summary>
    Public Url As String
    Public Html As String
    Public ContentType As String
    ''' <summary>
    ''' Cleared at the start of each Send, then filled in order with each absolute target a redirect
    ''' led to.
    ''' </summary>
    Public Redirects As New List(Of String)

    ''' <summary>
    ''' A leading "/" in Path replaces any path in Site. A Nothing body makes Send issue a GET.
    ''' </summary>
    Public Function [Get](ByVal Path As String) As String
        Return Send(New Uri(New Uri(Site), Path).ToString(), Nothing)
    End Function

    ''' <summary>Posts the current page's form: its hidden fields, then the given name=value pairs.</summary>
    Public Function Submit(ByVal ParamArray Values() As String) As String
        Dim fields As New Dictionary(Of String, String)
        ' Matches only hidden inputs written with type, then name, then value. Values are
        ' HTML-decoded, so "&amp;" is posted as "&". A repeated name keeps its last value.
        For Each m As Match In Regex.Matches(Html, "<input type=""hidden"" name=""([^""]*)""[^>]*value=""([^""]*)""")
            fields(m.Groups(1).Value) = Web.HttpUtility.HtmlDecode(m.Groups(2).Value)
        Next
        ' Each pair splits at its first "=", so "a=b=c" posts a value of "b=c". "name=" posts an
        ' empty value. A pair with no "=" makes Substring throw. These pairs overwrite hidden
        ' fields of the same name.
        For Each v As String In Values
            fields(v.Substring(0, v.IndexOf("="))) = v.Substring(v.IndexOf("=") + 1)
        Next
        ' Only the first form's action is used. With no action, this is "", and the post goes to
        ' Url itself.
        Dim action As String = Regex.Match(Html, "<form[^>]*action=""([^""]*)""").Groups(1).Value
        ' For example, "Bob & Beta" is encoded as "Bob+%26+Beta".
        Dim body As String = String.Join("&", fields.Select(Function(f) Web.HttpUtility.UrlEncode(f.Key) & "=" & Web.HttpUtility.UrlEncode(f.Value)))
        ' The action is resolved against the current page's Url, not Site, so a relative action
        ' stays in the page's folder.
        Return Send(New Uri(New Uri(Url), Web.HttpUtility.HtmlDecode(action)).ToString(), body)
    End Function

    ''' <summary>Reads the digits of a verify-code image as a person does: each place is compared with
    ''' the ten digits drawn the same way, and the closest wins.</summary>
    Public Function ReadVerifyCode(ByVal Path As String) As String
        ' This request bypasses Send: it follows no redirects, sends no Accept-Language header,
        ' and leaves Url and Html untouched. It shares Cookies so the image belongs to this
        ' session.
        Dim req As HttpWebRequest = WebRequest.Create(New Uri(New Uri(Site), Path))
        req.CookieContainer = Cookies
        Dim img As Drawing.Bitmap
        Using res As WebResponse = req.GetResponse()
            img = New Drawing.Bitmap(res.GetResponseStream())
        End Using
        Dim code As String = ""
        ' Exactly four places are read, each 14 pixels wide. Place 2 covers x from 28 to 41. The
        ' image must be at least 56 by 20 pixels, or GetPixel throws.
        For place As Integer = 0 To 3
            Dim best As Integer, bestDiff As Integer = Integer.MaxValue
            For digit As Integer = 0 To 9
                Using g As New Drawing.Bitmap(60, 20), gr As Drawing.Graphics = Drawing.Graphics.FromImage(g), _
                      f As New Drawing.Font(Drawing.FontFamily.GenericSansSerif, 11, Drawing.FontStyle.Bold)
                    gr.Clear(Drawing.Color.White)
                    ' Each candidate digit is drawn at the same offset the place's block starts
                    ' at, plus 2, on a fresh white bitmap. That makes 40 renderings per code.
                    gr.DrawString(digit.ToString(), f, Drawing.Brushes.Black, place * 14 + 2, 1)
                    Dim diff As Integer = 0
                    For x As Integer = place * 14 To place * 14 + 13
                        For y As Integer = 0 To 19
                            ' Only the red channel is compared, summed over the 14 by 20 block.
                            ' The strict "<" below lets the lower digit win a tie.
                            diff += Math.Abs(CInt(img.GetPixel(x, y).R) - g.GetPixel(x, y).R)
                        Next
                    Next
                    If diff < bestDiff Then best = digit : bestDiff = diff
                End Using
            Next
            code &= best
        Next
        Return code
    End Function

    Private Function Send(ByVal Target As String, ByVal Body As String) As String
        Redirects.Clear()
        ' Up to ten hops are followed; the eleventh would end in the exception after the loop.
        For i As Integer = 1 To 10
            Dim req As HttpWebRequest = WebRequest.Create(Target)
            req.CookieContainer = Cookies
            ' Redirects are followed by hand so that each hop goes into Redirects and Url.
            req.AllowAutoRedirect = False
            If AcceptLanguage IsNot Nothing Then req.Headers("Accept-Language") = AcceptLanguage
            If Body IsNot Nothing Then
                req.Method = "POST"
                req.ContentType = "application/x-www-form-urlencoded"
                Dim data() As Byte = System.Text.Encoding.UTF8.GetBytes(Body)
                req.GetRequestStream().Write(data, 0, data.Length)
            End If
            Dim res As HttpWebResponse
            Try
                res = req.GetResponse()
            Catch ex As WebException When ex.Response IsNot Nothing
                res = ex.Response
            End Try
            Using res
                ' Url and Html are set before the status check, so after a throw they describe the
                ' failing page.
                Url = Target
                ContentType = res.ContentType
                Html = New IO.StreamReader(res.GetResponseStream(), System.Text.Encoding.UTF8).ReadToEnd()
                If CInt(res.StatusCode) = 200 Then Return Html
                ' A status of 302 gives 302 \ 100 = 3 and is followed. Both 404 and 204 throw.
                If CInt(res.StatusCode) \ 100 <> 3 Then Throw New Exception(Target & ": HTTP " & CInt(res.StatusCode) & vbLf & Html)
                ' Location is resolved against the current target, so a relative redirect works.
                Target = New Uri(New Uri(Target), res.Headers("Location")).ToString()
                Redirects.Add(Target)
                ' The body is dropped so a POST's redirect is followed as a GET.
                Body = Nothing
            End Using
        Next
        Throw New Exception("Too many redirects: " & Target)
    End Function

    ''' <summary>The text of a key in a language file of the site (lang/Chinese.txt, ...).</summary>
    Public Shared Function Text(ByVal Language As String, ByVal Key As String) As String
        Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
        ' Climbs from the test binaries' folder until one holds web/lang. GetDirectoryName first
        ' drops a trailing separator, then one folder per pass.
        While Not IO.Directory.Exists(IO.Path.Combine(dir, "web", "lang"))
            dir = IO.Path.GetDirectoryName(dir.TrimEnd("/"c))
        End While
        For Each line As String In IO.File.ReadAllLines(IO.Path.Combine(dir, "web", "lang", Language & ".txt"))
            ' The key is matched case-insensitively and only when "=" follows it directly. The
            ' first match wins, and the rest of the line is returned unchanged, so placeholders
            ' such as {0} survive for String.Format.
            If line.StartsWith(Key & "=", StringComparison.OrdinalIgnoreCase) Then Return line.Substring(Key.Length + 1)
        Next
        Throw New KeyNotFoundException(Key)
    End Function
End Class
