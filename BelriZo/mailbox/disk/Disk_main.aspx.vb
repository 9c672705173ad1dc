Imports System.IO
Imports BelriZo.DiskModule

''' <summary>
''' Page behind the net-disk file manager. On a post-back it runs the action named by the "act"
''' field: newfolder, newfile, copy, move, del, rnfolder or rnfile. Then, on every request, it
''' renders the current folder's listing as raw HTML.
''' </summary>
Public Class Disk_main
    Inherits PageBaseMailbox
    Implements System.Web.SessionState.IRequiresSessionState

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: Web 窗体设计器要求该调用。
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Everything happens here in a fixed order: quota lookup, folder resolution, the optional
    ''' action, then the listing. The listing comes last so that it shows the result of the action.
    ''' i counts subfolders, j counts files and k is the shared loop index.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i, j, k As Integer
        Dim act As String
        Dim RefreshFolders As Boolean
        Dim DiskUsed As Long
        Dim UserSize As Long
        ' A size of 0 is reported as "no net disk". A size of -1 skips every quota comparison
        ' further down, while any other value is used as the byte limit for copies.
        UserSize = Disk.GetSize(UserID)
        If UserSize = 0 Then
            Globals.EndOut(Me.GetFieldValue("NO_NET_DISK"))
        End If
        Topmargin = 0

        Dim curFolderFullName As String
        ' On the first request the folder comes from the query string. Post-backs read it from
        ' Request.Item instead (below), so the form's "path" field, set by the script at the end,
        ' carries the folder across post-backs.
        If Not IsPostBack Then
            curFolderFullName = Request.QueryString("path")
            ' The requested path is HTML-encoded before it is echoed inside an HTML comment.
            Response.Write("<!--path=" + Server.HtmlEncode(curFolderFullName) + "-->")
            A1.InnerText = Me.GetFieldValue("UPLOAD")
            A2.InnerText = Me.GetFieldValue("NEW_TEXT_FILE")
            A3.InnerText = Me.GetFieldValue("NEW_FOLDER")
            A4.InnerText = Me.GetFieldValue("DELETE")
            A5.InnerText = Me.GetFieldValue("COPY_TO")
            A6.InnerText = Me.GetFieldValue("MOVE_TO")
            A7.InnerText = Me.GetFieldValue("REFRESH")
            A8.InnerText = Me.GetFieldValue("UP_DIR")
            lblCurFolder.Text = Me.GetFieldValue("CUR_FOLDER")
            lblCurPath.Text = Me.GetFieldValue("CUR_PATH")
            lblModifyDate.Text = Me.GetFieldValue("MODIFY_DATE")
            lblName.Text = Me.GetFieldValue("NAME")
            lblSize.Text = Me.GetFieldValue("SIZE")
            lblType.Text = Me.GetFieldValue("FILE_TYPE")
        End If

            ' These hidden fields are created on every request, first load and post-back alike,
            ' because dynamically added controls do not persist. They hand localized prompt and
            ' alert texts to the page's client script under IDs that start with "_".
            Dim hf As System.Web.UI.WebControls.HiddenField = New System.Web.UI.WebControls.HiddenField
            hf.ID = "_NEW_FOLDER"
            hf.Value = Me.GetFieldValue("NEW_FOLDER")
            Form1.Controls.Add(hf)
            hf = New System.Web.UI.WebControls.HiddenField
            hf.ID = "_SUBMIT"
            hf.Value = Me.GetFieldValue("SUBMIT")
            Form1.Controls.Add(hf)
            hf = New System.Web.UI.WebControls.HiddenField
            hf.ID = "_NEW_TEXT_FILE"
            hf.Value = Me.GetFieldValue("NEW_TEXT_FILE")
            Form1.Controls.Add(hf)
            hf = New System.Web.UI.WebControls.HiddenField
            hf.ID = "_CANCEL"
            hf.Value = Me.GetFieldValue("CANCEL")
            Form1.Controls.Add(hf)
            hf = New System.Web.UI.WebControls.HiddenField
            hf.ID = "_FILE"
            hf.Value = Me.GetFieldValue("FILE")
            Form1.Controls.Add(hf)
            hf = New System.Web.UI.WebControls.HiddenField
            hf.ID = "_FOLDER"
            hf.Value = Me.GetFieldValue("FOLDER")
            Form1.Controls.Add(hf)
            hf = New System.Web.UI.WebControls.HiddenField
            hf.ID = "_DEL_CONFIRM"
            hf.Value = Me.GetFieldValue("DELETE_CONFIRM")
            Form1.Controls.Add(hf)
            hf = New System.Web.UI.WebControls.HiddenField
            hf.ID = "_SEL_MOVE_FILES"
            hf.Value = Me.GetFieldValue("SEL_MOVE_FILES")
            Form1.Controls.Add(hf)
            hf = New System.Web.UI.WebControls.HiddenField
            hf.ID = "_SEL_COPY_FILES"
            hf.Value = Me.GetFieldValue("SEL_COPY_FILES")
            Form1.Controls.Add(hf)
            hf = New System.Web.UI.WebControls.HiddenField
            hf.ID = "_ALERT_3"
            hf.Value = Me.GetFieldValue("DISK_MAIN_ALERT_3")
            Form1.Controls.Add(hf)
            hf = New System.Web.UI.WebControls.HiddenField
            hf.ID = "_ALERT_4"
            hf.Value = Me.GetFieldValue("DISK_MAIN_ALERT_4")
            Form1.Controls.Add(hf)
            hf = New System.Web.UI.WebControls.HiddenField
            hf.ID = "_ALERT_5"
            hf.Value = Me.GetFieldValue("DISK_MAIN_ALERT_5")
            Form1.Controls.Add(hf)
            hf = New System.Web.UI.WebControls.HiddenField
            hf.ID = "_ALERT_1"
            hf.Value = Me.GetFieldValue("DISK_MAIN_ALERT_1")
            Form1.Controls.Add(hf)
            hf = New System.Web.UI.WebControls.HiddenField
            hf.ID = "_ALERT_7"
            hf.Value = Me.GetFieldValue("DISK_MAIN_ALERT_7")
            Form1.Controls.Add(hf)
        If IsPostBack Then
            curFolderFullName = Request.Item("path")
            act = Request.Item("act")
        End If
        ' Normalization always yields one leading "\" and no trailing one. For example, "" becomes
        ' "\", "docs\" becomes "\docs", and the listing's root link "\\a" becomes "\a".
        If curFolderFullName = "" Then curFolderFullName = "\"
        ' Upload and the editor send their folder back with a trailing "\" (the root as "\\").
        curFolderFullName = "\" & curFolderFullName.Trim("\"c)
        ' FullPath is built from the virtual folder and Me.Path by Disk.GetPath. Every Directory
        ' and File call below appends names to it with "\".
        Dim FullPath As String = Disk.GetPath(curFolderFullName, Me.Path)
        lblCurPath.Text = Server.HtmlEncode(curFolderFullName)
        ' panel1 is hidden only at the root folder.
        panel1.Visible = Not (curFolderFullName = "\")
        If IsPostBack Then
            '新建文件夹
            If act = "newfolder" Then
                Dim NewFolder As String
                NewFolder = Request.Item("newfolder")
                ' Checks run in order: empty name, then Globals.isFolderName, then an existing
                ' folder. Only when all three pass is the directory created.
                If NewFolder = "" Then
                    Globals.EndOut(Me.GetFieldValue("INVALID_FOLDER_NAME"))
                ElseIf Not Globals.isFolderName(NewFolder) Then
                    Globals.EndOut(Me.GetFieldValue("INVALID_FOLDER_NAME"))
                ElseIf Directory.Exists(FullPath & "\" & NewFolder) Then
                    Globals.EndOut(Me.GetFieldValue("FOLDER_EXISTED"))
                Else
                    Directory.CreateDirectory(FullPath & "\" & NewFolder)
                    ' RefreshFolders makes the closing script reload the parent's disk_folder
                    ' frame.
                    RefreshFolders = True
                End If
                '新建文本文件
            ElseIf act = "newfile" Then
                Dim NewFile As String
                ' The new text file's name arrives in the same "newfolder" form field that folder
                ' creation uses.
                NewFile = Request.Item("newfolder")
                If NewFile = "" Then
                    Globals.EndOut(Me.GetFieldValue("INVALID_FILE_NAME"))
                ElseIf Not Globals.isFolderName(NewFile) Then
                    Globals.EndOut(Me.GetFieldValue("INVALID_FILE_NAME"))
                End If
                ' Names of five or more characters keep a case-insensitive ".txt" ending; shorter
                ' names always get ".txt" appended. For example, "a.TXT" stays as it is, "notes"
                ' becomes "notes.txt" and ".txt" becomes ".txt.txt".
                If NewFile.Length >= 5 Then
                    If NewFile.Substring(NewFile.Length - 4).ToLower <> ".txt" Then NewFile += ".txt"
                Else
                    NewFile += ".txt"
                End If
                If File.Exists(FullPath & "\" & NewFile) Then
                    Globals.EndOut(Me.GetFieldValue("FILE_EXISTED"))
                Else
                    ' File.Create returns an open stream, and closing it releases the handle so
                    ' the empty file can be used right away.
                    Dim stream As System.IO.FileStream = File.Create(FullPath & "\" & NewFile)
                    stream.Close()
                    RefreshFolders = True
                End If
                '文件夹复制/移动
            ElseIf act = "copy" Or act = "move" Then
                '得到目标路径
                Dim TargetPath As String
                ' The target arrives as a virtual folder. It is checked with Disk.ExistFolder
                ' against Path and then turned into a physical path the same way FullPath was.
                TargetPath = Request.Item("targetpath")
                If Not Disk.ExistFolder(TargetPath, Path) Then
                    Globals.EndOut(Me.GetFieldValue("FOLDER_NOT_EXISTED"))
                Else
                    TargetPath = Disk.GetPath(TargetPath, Path)
                End If
                Dim FolderNames, FileNames As String
                Dim ErrorMsg As String
                FolderNames = Request.Item("folder")
                FileNames = Request.Item("file")
                ' Current usage is measured only for a copy under a quota, because a move does not
                ' add data. DiskUsed then serves as the running total for this request.
                If act = "copy" And UserSize <> -1 Then
                    DiskUsed = Disk.GetUsed(Path)
                End If
                If FolderNames <> "" Then
                    ' Selected names are joined with commas. The listing encodes commas inside
                    ' names as "|", so the Replace on the next line restores them; for example,
                    ' "a|b" becomes "a,b".
                    Dim u() As String = Split(FolderNames, ",")
                    For k = 0 To u.Length - 1
                        u(k) = u(k).Replace("|", ",")
                        If Not Globals.isFolderName(u(k)) Then
                            ErrorMsg += Me.GetFieldValue("INVALID_FOLDER_NAME") & "(" & u(k) & ")"
                            Continue For
                        End If
                        ' A source folder that no longer exists is skipped without any message and
                        ' does not set RefreshFolders.
                        If Not Directory.Exists(FullPath + "\" + u(k)) Then
                            Continue For
                        End If
                        Try
                            If Directory.Exists(TargetPath + "\" + u(k)) Then
                                ErrorMsg += ("<br>" + Me.GetFieldValue("FOLDER_EXISTED") + " (" + u(k) + ")")
                            ElseIf ((TargetPath + "\").ToLower.IndexOf((FullPath + "\" + u(k) + "\").ToLower) = 0) Then
                                ErrorMsg += ("<br>" + Me.GetFieldValue("SOURCE_SAME_AS_DEST") + " (" + u(k) + ")")
                            ElseIf act = "move" Then
                                Directory.Move(FullPath + "\" + u(k), TargetPath + "\" + u(k))
                            Else
                                If UserSize <> -1 Then
                                    Try
                                        ' Quota handling for folders is left to Disk.CopyFolder,
                                        ' which receives UserSize and DiskUsed. Its exceptions are
                                        ' collected so that the remaining folders are still
                                        ' processed.
                                        Disk.CopyFolder(FullPath + "\" + u(k), TargetPath, UserSize, DiskUsed)
                                    Catch err As Exception
                                        ErrorMsg += "<br>" & err.Message
                                    End Try
                                Else
                                    Try
                                        Disk.CopyFolder(FullPath + "\" + u(k), TargetPath, UserSize, DiskUsed)
                                    Catch err As Exception
                                        ErrorMsg += "<br>" & err.Message
                                    End Try
                                End If
                            End If
                        Catch err As Exception
                            ' Any other failure for this folder is recorded together with its
                            ' name, and the loop moves on to the next one.
                            ErrorMsg += "<br>" + Me.GetFieldValue("COPY_MOVE_FOLDER_FAILED") & "(" & u(k) & "): " & err.Message
                        End Try
                        ' RefreshFolders is set after every existing source folder, even one whose
                        ' copy or move failed.
                        RefreshFolders = True
                    Next
                End If
                If FileNames <> "" Then
                    Dim u() As String = Split(FileNames, ",")
                    For k = 0 To u.Length - 1
                        u(k) = u(k).Replace("|", ",")
                        If Not Globals.isFolderName(u(k)) Then
                            ErrorMsg += Me.GetFieldValue("INVALID_FILE_NAME") & "(" & u(k) & ")"
                            Continue For
                        End If
                        Try
                            ' A selected file that no longer exists in the current folder is
                            ' passed over without a message.
                            If File.Exists(FullPath & "\" & u(k)) Then
                                If File.Exists(TargetPath & "\" & u(k)) Then
                                    ErrorMsg += Me.GetFieldValue("FILE_EXISTED")
                                ElseIf act = "move" Then
                                    File.Move(FullPath & "\" & u(k), TargetPath & "\" & u(k))
                                Else
                                    If UserSize <> -1 Then
                                        ' With a 100 MB quota and 95 MB already used, a 6 MB file
                                        ' fails because 100 < 101, while a 5 MB file is copied
                                        ' because 100 < 100 is false.
                                        If UserSize < DiskUsed + Disk.GetFileSize(FullPath & "\" & u(k)) Then
                                            ErrorMsg += "<br>" & Me.GetFieldValue("NO_SPACE")
                                        Else
                                            File.Copy(FullPath & "\" & u(k), TargetPath & "\" & u(k))
                                            ' The copied size is added to DiskUsed, so later files
                                            ' in the same request are checked against the updated
                                            ' total.
                                            DiskUsed += Disk.GetFileSize(TargetPath & "\" & u(k))
                                        End If
                                    Else
                                        File.Copy(FullPath & "\" & u(k), TargetPath & "\" & u(k))
                                    End If
                                End If
                            End If
                        Catch err As Exception
                            ErrorMsg += "<br>" + Me.GetFieldValue("COPY_MOVE_FILE_FAILED") & "(" & u(k) & "): " & err.Message
                        End Try
                    Next
                End If
                ' All messages gathered across both loops are reported together through
                ' Globals.EndTo. It is given the URL of this page for the current folder, with the
                ' path URL-encoded.
                If ErrorMsg <> "" Then Globals.EndTo(ErrorMsg, Me.Page.ResolveUrl("Disk_Main.aspx?path=" + Server.UrlEncode(curFolderFullName)), False)
                '文件夹删除
            ElseIf act = "del" Then
                Dim FolderNames, FileNames As String
                FolderNames = Request.Item("folder")
                FileNames = Request.Item("file")
                ' Folder deletion is recursive, so each folder's contents go with it. Names that
                ' fail isFolderName, or folders that do not exist, are skipped silently.
                If FolderNames <> "" Then
                    Dim u() As String = Split(FolderNames, ",")
                    For k = 0 To u.Length - 1
                        u(k) = u(k).Replace("|", ",")
                        If Globals.isFolderName(u(k)) Then
                            If Directory.Exists(FullPath & "\" & u(k)) Then
                                Directory.Delete(FullPath & "\" & u(k), True)
                                RefreshFolders = True
                            End If
                        End If
                    Next
                End If
                ' Deleted files do not set RefreshFolders; only changes to folders request the
                ' frame reload.
                If FileNames <> "" Then
                    Dim u() As String = Split(FileNames, ",")
                    For k = 0 To u.Length - 1
                        u(k) = u(k).Replace("|", ",")
                        If Globals.isFolderName(u(k)) Then
                            If File.Exists(FullPath & "\" & u(k)) Then File.Delete(FullPath & "\" & u(k))
                        End If
                    Next
                End If
                '文件夹重命名
            ElseIf act = "rnfolder" Then
                Dim NewFolder, OldFolder As String
                NewFolder = Request.Item("newfolder")
                OldFolder = Request.Item("oldfolder")
                ' Both the old and the new name must pass Globals.isFolderName before any rename
                ' is attempted.
                If Globals.isFolderName(NewFolder) = False Or Globals.isFolderName(OldFolder) = False Then
                    Globals.EndOut(Me.GetFieldValue("INVALID_FOLDER_NAME"))
                End If

                ' The comparison is an ordinary string equality, so it is case-sensitive.
                If NewFolder = OldFolder Then '相同名字 不进行任何操作
                Else
                    If Directory.Exists(FullPath & "\" & NewFolder) Then
                        Globals.EndOut(Me.GetFieldValue("FOLDER_EXISTED") & "(" & NewFolder & ")")
                    Else
                        If Directory.Exists(FullPath & "\" & OldFolder) Then
                            ' DirectoryInfo.MoveTo within the same parent folder acts as a rename.
                            Dim di As New DirectoryInfo(FullPath & "\" & OldFolder)
                            di.MoveTo(FullPath & "\" & NewFolder)
                            di = Nothing
                            RefreshFolders = True
                        Else
                            Globals.EndOut(Me.GetFieldValue("FOLDER_NOT_EXISTED") & "(" & OldFolder & ")")
                        End If
                    End If
                End If
                '文件重命名
            ElseIf act = "rnfile" Then
                Dim NewFile, OldFile As String
                NewFile = Request.Item("newfile")
                OldFile = Request.Item("oldfile")
                If Globals.isFolderName(NewFile) = False Or Globals.isFolderName(OldFile) = False Then
                    Globals.EndOut(Me.GetFieldValue("INVALID_FILE_NAME"))
                End If

                If NewFile = OldFile Then '相同名字 不进行任何操作
                Else
                    If File.Exists(FullPath & "\" & NewFile) Then
                        Globals.EndOut(Me.GetFieldValue("FILE_EXISTED") & "(" & NewFile & ")")
                    Else
                        If File.Exists(FullPath & "\" & OldFile) Then
                            ' FileInfo.MoveTo within the same folder renames the file. File
                            ' renames do not set RefreshFolders.
                            Dim di As New FileInfo(FullPath & "\" & OldFile)
                            di.MoveTo(FullPath + "\" + NewFile)
                            di = Nothing
                        Else
                            Globals.EndOut(Me.GetFieldValue("FILE_NOT_EXISTED") & "(" & OldFile & ")")
                        End If
                    End If
                End If
            End If
        End If
        ' The listing is rebuilt from disk after any action: subfolder rows first, then file rows,
        ' all concatenated into the ltrFolder literal.
        Dim oDir As DirectoryInfo
        Dim oSubDir As DirectoryInfo
        Dim oFile As FileInfo
        oDir = New DirectoryInfo(FullPath)
        ltrFolder.Text = ""
        For Each oSubDir In oDir.GetDirectories
            ' The checkbox value encodes commas as "|" so that the comma-joined post-back can be
            ' split and decoded by the loops above.
            ltrFolder.Text += "<tr><td><input type=""checkbox"" name=""folder"" title=""" + Server.UrlEncode(oSubDir.Name) + """ value=""" + oSubDir.Name.Replace(",", "|") + """ onClick=""CCA(this)""></td>"
            ltrFolder.Text += "<td><img src=../../images/file_ico/folder.gif></td>"
            ' The link carries the subfolder's virtual path, URL-encoded. At the root this
            ' produces "\\name", which the normalization near the top reduces to "\name".
            ltrFolder.Text += "<td><a href=""Disk_main.aspx?path=" & Server.UrlEncode(curFolderFullName & "\" & oSubDir.Name) & """>" & oSubDir.Name & "</a></td>"
            ltrFolder.Text += "<td align=right>&nbsp;</td>"
            ltrFolder.Text += "<td>&nbsp;</td>"
            ltrFolder.Text += "<td>" & oSubDir.LastWriteTime & "</td>"
            ' Single quotes in the name are backslash-escaped so that the name stays inside the
            ' JavaScript string literal passed to rename2 and del2.
            ltrFolder.Text += "<td align=right><a href=# onclick=""rename2('folder','" + oSubDir.Name.Replace("'", "\'") + "');"")><img src=../../images/disk/icons/rename.gif border=0 alt=""" + Me.GetFieldValue("RENAME") + """></a>&nbsp;<a href=# onclick=""del2('folder','" + oSubDir.Name.Replace("'", "\'") + "');"")><img src=../../images/disk/icons/delete.gif border=0 alt=""" + Me.GetFieldValue("DELETE") + """></a></td>"
            ltrFolder.Text += "</tr>" & vbCrLf
            i = i + 1
        Next
        ' UsedSize adds up only the files listed directly in this folder; subfolders are not
        ' included.
        Dim UsedSize As Long
        For Each oFile In oDir.GetFiles
            ltrFolder.Text += "<tr><td><input type=""checkbox"" name=""file"" value=""" & oFile.Name.Replace(",", "|") & """ onClick=""CCA(this)""></td>"
            ltrFolder.Text += "<td><img src=" + Globals.GetFileIco(oFile.Name) + "></td>"
            ltrFolder.Text += "<td><a href=""Disk_Down.aspx?file=" & Server.UrlEncode(curFolderFullName & "\" & oFile.Name) & """ target=_blank>" & oFile.Name & "</a></td>"
            ltrFolder.Text += "<td align=right>" + Globals.FormatSize(oFile.Length) + "</td>"
            ltrFolder.Text += "<td>" + oFile.Extension + "</td>"
            ltrFolder.Text += "<td>" & oFile.LastWriteTime & "</td><td align=right>"
            ltrFolder.Text += "<a href=# onclick=""rename2('file','" + oFile.Name.Replace("'", "\'") + "');"")><img src=../../images/disk/icons/rename.gif border=0 alt=""" + Me.GetFieldValue("RENAME") + """></a>&nbsp;" _
                + "<a href=# onclick=""share('" + Server.UrlEncode(curFolderFullName + "\" + oFile.Name) + "');""><img src=../../images/disk/icons/share.gif border=0 alt=""" + Me.GetFieldValue("SHARE") + """></a>&nbsp;" _
                + "<a href=# onclick=""del2('file','" + oFile.Name.Replace("'", "\'") + "');"")><img src=../../images/disk/icons/delete.gif border=0 alt=""" + Me.GetFieldValue("DELETE") + """></a>"
            ' The edit link is added only when Disk.isCanEdit accepts the file's extension.
            If Disk.isCanEdit(oFile.Extension) Then
                ltrFolder.Text += "&nbsp;<a href=""disk_FileEdit.aspx?file=" & Server.UrlEncode(curFolderFullName & "\" & oFile.Name) & """><img src=../../images/disk/icons/edit.gif border=0 alt=""" + Me.GetFieldValue("EDIT") + """></a>"
            End If
            ltrFolder.Text = ltrFolder.Text & "</td></tr>" & vbCrLf
            j += 1
            UsedSize += oFile.Length
        Next
        ' The DISK_MAIN_INFO format receives {0} as the folder count, {1} as the file count and
        ' {2} as the formatted total of this folder's file sizes.
        ltrWriter.Text = String.Format(Me.GetFieldValue("DISK_MAIN_INFO"), i, j, Globals.FormatSize(UsedSize)) + "<BR>" + vbCrLf
        ltrWriter.Text += "<script>" + vbCrLf
        ' ScriptString escapes the folder before it is embedded in a double-quoted script literal,
        ' and the form's path field then carries that folder into the next post-back.
        ltrWriter.Text += "document.Form1.path.value=""" + ScriptString(curFolderFullName) + """;" + vbCrLf
        ' The reload is emitted only when a folder-level change set RefreshFolders during this
        ' request.
        If RefreshFolders Then ltrWriter.Text += "parent.disk_folder.location.reload();" + vbCrLf
        ltrWriter.Text += "</script>"
        oDir = Nothing
    End Sub

    Private Shared Function ScriptString(ByVal value As String) As String
        Dim sb As New System.Text.StringBuilder
        For Each c As Char In value
            ' Char.IsLetterOrDigit also accepts non-ASCII letters, so these are copied without
            ' escaping.
            If Char.IsLetterOrDigit(c) OrElse c = " "c Then
                sb.Append(c)
            Else
                sb.Append("\u" & AscW(c).ToString("x4"))
            End If
        Next
        Return sb.ToString()
    End Function
End Class
