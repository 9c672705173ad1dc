
''' <summary>
''' The net disk of a mailbox: the folder "files" under the user's path, the paths inside it, the
''' quota (tblUser.disk_size: 0 no disk, -1 unlimited) and the download of a file.
''' </summary>
Public Module DiskModule
    Public Class Disk
        ''' <summary>The disk root of a user path.</summary>
        Public Shared Function PPath(ByVal UserPath As String) As String
            Return UserPath & "\files"
        End Function

        ''' <summary>
        ''' The folder of a disk path such as "\", "\a\b", "\\a" or "a\" (Nothing and "" are the root),
        ''' with no "\" at the end. A part "." or ".." would leave the disk: the request ends with an error.
        ''' The disk root is made when it is missing.
        ''' </summary>
        Public Shared Function GetPath(ByVal Folder As String, ByVal UserPath As String) As String
            Dim p As String = PPath(UserPath)
            If Not Directory.Exists(p) Then Directory.CreateDirectory(p)
            For Each s As String In (Folder & "").Replace("/", "\").Split("\"c)
                If s = "." Or s = ".." Then Globals.EndOut(LangStr.GetFieldValue("INVALID_FOLDER_NAME"))
                If s <> "" Then p &= "\" & s
            Next
            Return p
        End Function

        ''' <summary>The file of a disk path such as "\a\b.txt", by the rules of GetPath.</summary>
        Public Shared Function GetFile(ByVal FileName As String, ByVal UserPath As String) As String
            Return GetPath(FileName, UserPath)
        End Function

        Public Shared Function ExistFolder(ByVal Folder As String, ByVal UserPath As String) As Boolean
            Return Directory.Exists(GetPath(Folder, UserPath))
        End Function

        ''' <summary>The quota in bytes: 0 no disk, -1 unlimited.</summary>
        Public Shared Function GetSize(ByVal UserID As Long) As Long
            Dim v As Object = New LocalDataInterface().GetValue("select disk_size from tblUser where id=@id", CommandType.Text, New Pair("@id", UserID))
            If v Is Nothing OrElse IsDBNull(v) Then Return 0
            Return CLng(v)
        End Function

        ''' <summary>The bytes of all files on the disk.</summary>
        Public Shared Function GetUsed(ByVal UserPath As String) As Long
            Dim d As New DirectoryInfo(PPath(UserPath))
            Dim n As Long
            If Not d.Exists Then Return 0
            For Each f As FileInfo In d.GetFiles("*", SearchOption.AllDirectories)
                n += f.Length
            Next
            Return n
        End Function

        Public Shared Function GetFileSize(ByVal FileName As String) As Long
            Return New FileInfo(FileName).Length
        End Function

        ''' <summary>Whether a file of this extension (".txt") is text the editor opens.</summary>
        Public Shared Function isCanEdit(ByVal Ext As String) As Boolean
            Select Case LCase(Ext)
                Case ".txt", ".htm", ".html", ".xml", ".css", ".js", ".ini", ".csv", ".log"
                    Return True
            End Select
            Return False
        End Function

        ''' <summary>
        ''' Copies a folder with all it holds into Target. Used is the disk's bytes in use and grows
        ''' with each file; a file that would pass the quota Size (unless -1) stops the copy.
        ''' </summary>
        Public Shared Sub CopyFolder(ByVal Folder As String, ByVal Target As String, ByVal Size As Long, ByRef Used As Long)
            Dim src As New DirectoryInfo(Folder)
            Dim dest As String = Target & "\" & src.Name
            Directory.CreateDirectory(dest)
            For Each f As FileInfo In src.GetFiles()
                If Size <> -1 And Used + f.Length > Size Then Throw New Exception(LangStr.GetFieldValue("NO_SPACE") & " (" & f.Name & ")")
                f.CopyTo(dest & "\" & f.Name)
                Used += f.Length
            Next
            For Each d As DirectoryInfo In src.GetDirectories()
                CopyFolder(Folder & "\" & d.Name, dest, Size, Used)
            Next
        End Sub

        ''' <summary>Sends a file to the browser as a download and ends the response.</summary>
        Public Shared Sub DownFile(ByVal FileName As String)
            Dim r As HttpResponse = HttpContext.Current.Response
            r.Clear()
            r.ContentType = "application/octet-stream"
            r.AddHeader("Content-Disposition", "attachment; filename=" & HttpUtility.UrlPathEncode(FileName.Substring(FileName.LastIndexOfAny(New Char() {"\"c, "/"c}) + 1)))
            r.WriteFile(IO.Path.GetFullPath(FileName))
            r.End()
        End Sub
    End Class
End Module
