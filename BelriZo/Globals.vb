Imports System.Web

Public Module Globals
    ''' <summary>
    ''' Doubles each closing bracket so the name can sit inside [ ] in SQL text, e.g. "a]b" becomes
    ''' "a]]b".
    ''' </summary>
    Public Function SQLFieldName(ByVal fieldName As String) As String
        SQLFieldName = fieldName.Replace("]", "]]")
    End Function
    ''' <summary>
    ''' Request.Item looks through the query string, form, cookies and server variables in turn; a
    ''' missing item comes back as "" instead of Nothing.
    ''' </summary>
    Public Function myRequest(ByVal Item As String) As String
        Dim S As String = HttpContext.Current.Request.Item(Item)
        If IsNothing(S) Then Return ""
        Return S
    End Function
    ''' <summary>
    ''' Only the codes 1 to 3 have names; any other code gets the text under the key UNKNOW.
    ''' </summary>
    Public Function GetUserTypeName(ByVal iUserType As Integer) As String
        Select Case iUserType
            Case 1
                Return LangStr.GetFieldValue("DOMAIN_ADMIN")
            Case 2
                Return LangStr.GetFieldValue("SYSTEM_ADMIN")
            Case 3
                Return LangStr.GetFieldValue("MAILBOX_USER")
            Case Else
                Return LangStr.GetFieldValue("UNKNOW")
        End Select
    End Function
    ''' <summary>
    ''' An entry counts only when a comma follows it, either at the very start or between two
    ''' commas: "a,b," holds "b" because ",b," is found at index 1.
    ''' </summary>
    Public Function HaveItem(ByVal Items As String, ByVal item As String) As Boolean
        If Items.IndexOf(item + ",") = 0 Or Items.IndexOf("," + item + ",") > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Turns the virtualpath setting into a prefix with one leading slash and no trailing one:
    ''' "mail/" becomes "/mail", and "/mail" becomes "//mail", which collapses to "/mail". With no
    ''' setting the value is returned unchanged, so callers' paths begin at the site root.
    ''' </summary>
    Function VPath() As String
        Dim vp As String = System.Configuration.ConfigurationManager.AppSettings("virtualpath")
        If vp <> "" Then
            vp = "/" & vp
            vp = vp.Replace("//", "/")
            If vp.Substring(vp.Length - 1) = "/" Then
                vp = vp.Substring(0, vp.Length - 1)
            End If
        End If
        Return vp
    End Function
    Function DatabaseConnectionString() As String
        Return System.Configuration.ConfigurationSettings.AppSettings("connString")
    End Function
    Function UrlHome() As String
        Return VPath()
    End Function
    ''' <summary>
    ''' Line breaks in Msg become spaces before encoding. Response.End stops the page after the
    ''' redirect is set, so no code after a call to EndTo or EndOut runs. error.aspx reads err, rd
    ''' and _top.
    ''' </summary>
    Public Sub EndTo(ByVal Msg As String, ByVal URL As String, Optional ByVal _top As Boolean = False)
        HttpContext.Current.Response.Redirect(VPath + "/error.aspx?err=" + HttpContext.Current.Server.UrlEncode(Msg.Replace(vbCrLf, " ")) + "&rd=" + HttpContext.Current.Server.UrlEncode(URL) + "&_top=" & IIf(_top, "1", "0"), False)
        HttpContext.Current.Response.End()
    End Sub
    ''' <summary>
    ''' Each session gets its own folder, named by its session ID, under the setting or the site's
    ''' attach_temp folder, and the path ends with "\".
    ''' </summary>
    Function AttachTempPath() As String
        Return GetAppSetting("attach_temp_path", HttpContext.Current.Server.MapPath(VPath) + "\attach_temp") + "\" + HttpContext.Current.Session.SessionID + "\"
    End Function
    ''' <summary>
    ''' Unlike AttachTempPath, this path has no "\" at the end and is shared by all sessions.
    ''' </summary>
    Function TempPath() As String
        Return GetAppSetting("temp_path", HttpContext.Current.Server.MapPath(VPath) + "\temp")
    End Function
    ''' <summary>
    ''' DateDiff counts calendar-day boundaries, so 23:59 yesterday against 00:01 now gives 1 and
    ''' shows as YESTERDAY. Dates after Now give a negative count and take the full format.
    ''' </summary>
    Function PrintDate(ByVal Dt As Date) As String
        Dim Rtn As String
        Select Case DateDiff(DateInterval.Day, Dt, Now)
            Case 0
                Rtn = LangStr.GetFieldValue("TODAY") + " " + Dt.ToString("HH:mm")
            Case 1
                Rtn = LangStr.GetFieldValue("YESTERDAY") + " " + Dt.ToString("HH:mm")
            Case Else
                Rtn = Dt.ToString("yyyy-MM-dd HH:mm")
        End Select
        Return Rtn
    End Function
    ''' <summary>
    ''' CompleteRequest does not stop the calling code, which runs on after HintTo returns.
    ''' </summary>
    Public Sub HintTo(ByVal msg As String, ByVal Url As String)
        HttpContext.Current.Response.Redirect(VPath + "/Hint.aspx?msg=" + HttpContext.Current.Server.UrlEncode(msg) + "&rd=" + HttpContext.Current.Server.UrlEncode(Url), False)
        HttpContext.Current.ApplicationInstance.CompleteRequest()
    End Sub
    Public Sub AlertTo(ByVal msg As String, ByVal Url As String)
        HttpContext.Current.Response.Write("<script language=javascript>" + vbCrLf + _
   "<!--" + vbCrLf + _
   "alert(""" + msg.Replace("""", "\""").Replace(vbCrLf, "\n") + """);" + vbCrLf + _
   "location='" + Url + "';" + vbCrLf + _
   "//-->" + vbCrLf + _
   "</script>")
        HttpContext.Current.Response.End()
    End Sub
    ''' <summary>
    ''' Backslashes are doubled first, so the \" and \n added next are not doubled again: a\b "c"
    ''' becomes a\\b \"c\". After the alert the browser goes back one page.
    ''' </summary>
    Public Sub EndOut2(ByVal Msg As String)
        Msg = Msg.Replace("\", "\\")
        Msg = Msg.Replace("""", "\""").Replace(vbCrLf, "\n")
        HttpContext.Current.Response.Write("<script language=javascript>" + vbCrLf + _
            "<!--" + vbCrLf + _
            "alert(""" + Msg.Replace("<br>", "\n") + """);" + vbCrLf + _
            "history.go(-1);" + vbCrLf + _
            "//-->" + vbCrLf + _
            "</script>")
        HttpContext.Current.Response.End()
    End Sub
    ''' <summary>
    ''' With an empty return URL, the error page's link goes back in the browser history.
    ''' </summary>
    Public Sub EndOut(ByVal Msg As String)
        EndTo(Msg, "")
    End Sub
    ''' <summary>
    ''' A present key with an empty value is returned as is, while GetAppSetting treats an empty
    ''' value as missing and uses its default.
    ''' </summary>
    Function SafeConfigString(ByVal configSection As String, ByVal configKey As String, ByVal defaultValue As String) As String
        Dim t As System.Collections.Specialized.NameValueCollection
        t = System.Configuration.ConfigurationSettings.GetConfig(configSection)
        If Not IsNothing(t) Then
            Dim r As String
            r = t.Item(configKey)
            If Not IsNothing(r) Then
                SafeConfigString = r
                Exit Function
            End If
        End If
        SafeConfigString = defaultValue
    End Function
    Function ValidFilename(ByVal File As String) As Boolean
        Dim Invalid() As String = New String() {"<", ">", "\", "/", "*", "?", ":", """", "|"}
        For i As Integer = 0 To UBound(Invalid)
            If File.IndexOf(Invalid(i)) <> -1 Then
                Return False
            End If
        Next
        Return True
    End Function
    Function GetAppSetting(ByVal configKey As String, ByVal defaultValue As String) As String
        Dim t As String
        t = System.Configuration.ConfigurationSettings.AppSettings.Item(configKey)
        If t <> "" Then Return t
        Return defaultValue
    End Function
    Public Function CheckNull(ByVal Obj As Object) As String
        If IsDBNull(Obj) Then
            Return ""
        Else
            Return Obj
        End If
    End Function
    ''' <summary>
    ''' The first item whose value matches wins; when none matches, the selection is left as it was.
    ''' </summary>
    Sub SetDropDownListValue(ByRef Dpl As System.Web.UI.WebControls.DropDownList, ByVal Value As String, Optional ByVal ignoreCase As Boolean = True)
        For i As Integer = 0 To Dpl.Items.Count - 1
            If String.Compare(Dpl.Items(i).Value, Value, ignoreCase) = 0 Then
                Dpl.SelectedIndex = i
                Exit Sub
            End If
        Next
    End Sub
    ''' <summary>
    ''' Splits the seconds from Date1 to Date2 into days, hours, minutes and seconds and leaves out
    ''' zero parts: 90061 seconds gives 1天1小时1分1秒. When Date2 is not after Date1, nothing is
    ''' appended and Rtn is returned unset.
    ''' </summary>
    Public Function DateDiffCn(ByVal Date1 As Date, ByVal Date2 As Date) As String
        Dim Days As Integer
        Dim DateDiffValue As Long = DateDiff(DateInterval.Second, Date1, Date2)
        Days = DateDiffValue \ (24 * 60 * 60)
        Dim Rtn As String
        If Days > 0 Then
            Rtn &= Days & "天"
            DateDiffValue -= Days * 86400
        End If
        Days = DateDiffValue \ (60 * 60)
        If Days > 0 Then
            Rtn &= Days & "小时"
            DateDiffValue -= Days * 3600
        End If
        Days = DateDiffValue \ (60)
        If Days > 0 Then
            Rtn &= Days & "分"
            DateDiffValue -= Days * 60
        End If
        If DateDiffValue > 0 Then
            Rtn &= DateDiffValue & "秒"
        End If
        Return Rtn
    End Function

    Function GetFileIco(ByVal filename As String) As String
        ' InStrRev gives the 1-based position of the last dot, which is also the 0-based start of
        ' the text after it. For "a.doc" i is 2, so Substring(2) is "doc". For "a.b", 2 < 2 fails,
        ' so a one-letter extension gets "file".
        Dim i As Integer = InStrRev(filename, ".")
        If i > 0 And i < filename.Length - 1 Then
            Dim strName As String = filename.Substring(i)
            If System.IO.File.Exists(HttpContext.Current.Server.MapPath("~/images/disk/filetype/" + strName + ".gif")) Then
                GetFileIco = strName
            Else
                Select Case "." + strName.ToLower()
                    Case ".doc", ".xls", ".jpg", ".gif", ".rar", ".exe", ".mp3", ".ppt", ".mdb", ".swf", ".htm", ".txt", ".wma", ".rm"
                        GetFileIco = strName
                    Case ".html"
                        GetFileIco = "htm"
                    Case ".zip"
                        GetFileIco = "rar"
                    Case Else
                        GetFileIco = "file"

                End Select
            End If

        Else
            GetFileIco = "file"
        End If
        Return VPath() + "\images\disk\filetype\" & GetFileIco & ".gif"

    End Function
    Public Function FormatSize(ByVal Size As Long) As String
        ' Case 0 comes before the 0 To 1023 range, so an empty size shows "0" with no unit. 1536
        ' gives "1.50 KB".
        Select Case Size
            Case 0
                Return "0"
            Case 0 To 1023
                Return Size & " B"
            Case 1024 To 1048575
                Return FormatNumber(Size / 1024, 2) & " KB"
            Case 1048576 To 1073741823
                Return FormatNumber(Size / 1024 / 1024, 2) & " MB"
            Case Else
                Return FormatNumber(Size / 1024 / 1024 / 1024, 2) & " GB"
        End Select
    End Function


    ''' <summary>
    ''' Returns the text before the first "-": "12-abc" gives "12", and text with no "-" gives "".
    ''' </summary>
    Function GetKeyValue(ByVal KeyText As String) As String
        Dim I As Integer
        I = KeyText.IndexOf("-")
        If I = -1 Then
            Return ""
        End If
        Return KeyText.Substring(0, I)
    End Function


    ''' <summary>
    ''' Foldername is ByRef, so the leading dots are stripped from the caller's string as well:
    ''' "..a" becomes "a" and is accepted, while "..." is cut down to "." and then cleared and
    ''' rejected.
    ''' </summary>
    Function isFolderName(ByRef Foldername As String) As Boolean
        While Foldername.Length > 1
            If Foldername.Substring(0, 1) = "." Then
                Foldername = Foldername.Substring(1)
            Else
                Exit While
            End If
        End While

        If Foldername = "." Then
            Foldername = ""
            Return False
        End If

        For i As Integer = 0 To Foldername.Length - 1
            If """/\?:*|<>".IndexOf(Foldername.Substring(i, 1)) <> -1 Then
                Return False
            End If
        Next
        Return True
    End Function


End Module
