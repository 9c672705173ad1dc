Imports System.IO
Imports BelriZo.DiskModule
Imports BelriZo.Globals

Public Class Disk_Upload
    Inherits PageBaseMailbox

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: Web 窗体设计器要求此过程调用。
        '不要使用代码编辑器修改它。
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim oPath As String
        oPath = Request("path")
        ' The folder is resolved through Disk.GetPath, and lblCurPath then holds it HTML-encoded;
        ' Button1_Click reads the folder back from that label, so the label carries it across the
        ' postback.
        Disk.GetPath(oPath, Path)
        lblCurPath.Text = Server.HtmlEncode(oPath)
        ' Captions are set only on the first request; on a postback, view state keeps them.
        If Not Page.IsPostBack Then
            lblUTo.Text = GetFieldValue("UPLOAD_FILE_TO")
            lblIntro.Text = GetFieldValue("UPLOAD_INTRO")
            Button1.Text = GetFieldValue("UPLOAD")
            Button2.Text = GetFieldValue("CANCEL")

            Label1.Text = GetFieldValue("FILE")
            Label2.Text = GetFieldValue("FILE")
            Label3.Text = GetFieldValue("FILE")
            Label4.Text = GetFieldValue("FILE")
            Label5.Text = GetFieldValue("FILE")
        End If
    End Sub

    ''' <summary>
    ''' Up to five posted files are saved into the current folder. Each slot is checked in turn
    ''' against the quota left over, and one result line per slot is collected into a single hint.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        '上传
        Dim sx(), fileName As String
        Dim cApa, cUsed As Long
        Dim strHint As String
        strHint = ""
        ' A capacity of 0 means the user has no net disk and the page is ended. A capacity of -1
        ' means no limit, so it is replaced with Long.MaxValue and every size check passes.
        cApa = Disk.GetSize(UserID)
        If cApa = 0 Then
            EndOut(GetFieldValue("NO_NET_DISK"))
        End If
        If cApa <> -1 Then
            ' Usage is measured only for a limited disk; with no limit, cUsed stays 0, and adding
            ' an Int32 ContentLength cannot overflow the Long comparison.
            cUsed = Disk.GetUsed(Path)
        Else
            cApa = Long.MaxValue
        End If

        ' Decoding the label text undoes the HtmlEncode done in Page_Load, giving back the folder
        ' path.
        Dim aPath As String = Server.HtmlDecode(lblCurPath.Text)
        Dim fPath = Disk.GetPath(aPath, Path)
        ' Splitting on both separators keeps only the last segment when a browser sends the full
        ' client path; "C:\docs\a.txt" becomes "a.txt".
        sx = file1.PostedFile.FileName.Split("\"c, "/"c)
        fileName = sx(UBound(sx))

        If file1.PostedFile.ContentLength > 0 Then
            ' cUsed grows with each saved file, so later slots are checked against what earlier
            ' ones used. With capacity 100 and 60 used, a 30-byte file is saved (90), then a
            ' 20-byte file is rejected (110 > 100).
            If cApa >= cUsed + file1.PostedFile.ContentLength Then
                file1.PostedFile.SaveAs(fPath & "\" & fileName)
                cUsed = cUsed + file1.PostedFile.ContentLength
                strHint &= String.Format(GetFieldValue("UPLOAD_OK"), 1, fileName) & "<BR>"
            Else
                strHint &= String.Format(GetFieldValue("UPLOAD_FAILED"), 1, fileName) & "<BR>"
            End If
        Else
            ' A slot with no file chosen or a zero-length file is reported as empty, with its slot
            ' number.
            strHint &= String.Format(GetFieldValue("UPLOAD_NULL"), 1) & "<BR>"
        End If

        '上传第二个文件
        sx = File2.PostedFile.FileName.Split("\"c, "/"c)
        fileName = sx(UBound(sx))
        ' Slots 2 to 5 repeat the same steps, and the number passed to String.Format names the
        ' slot in each message.
        If File2.PostedFile.ContentLength > 0 Then
            If cApa >= cUsed + File2.PostedFile.ContentLength Then
                File2.PostedFile.SaveAs(fPath & "\" & fileName)
                cUsed = cUsed + File2.PostedFile.ContentLength
                strHint &= String.Format(GetFieldValue("UPLOAD_OK"), 2, fileName) & "<BR>"
            Else
                strHint &= String.Format(GetFieldValue("UPLOAD_FAILED"), 2, fileName) & "<BR>"
            End If
        Else
            strHint &= String.Format(GetFieldValue("UPLOAD_NULL"), 2) & "<BR>"
        End If

        sx = File3.PostedFile.FileName.Split("\"c, "/"c)
        fileName = sx(UBound(sx))
        If File3.PostedFile.ContentLength > 0 Then
            If cApa >= cUsed + File3.PostedFile.ContentLength Then
                File3.PostedFile.SaveAs(fPath & "\" & fileName)
                cUsed = cUsed + File3.PostedFile.ContentLength
                strHint &= String.Format(GetFieldValue("UPLOAD_OK"), 3, fileName) & "<BR>"
            Else
                strHint &= String.Format(GetFieldValue("UPLOAD_FAILED"), 3, fileName) & "<BR>"
            End If
        Else
            strHint &= String.Format(GetFieldValue("UPLOAD_NULL"), 3) & "<BR>"
        End If

        sx = File4.PostedFile.FileName.Split("\"c, "/"c)
        fileName = sx(UBound(sx))
        If File4.PostedFile.ContentLength > 0 Then
            If cApa >= cUsed + File4.PostedFile.ContentLength Then
                File4.PostedFile.SaveAs(fPath & "\" & fileName)
                cUsed = cUsed + File4.PostedFile.ContentLength
                strHint &= String.Format(GetFieldValue("UPLOAD_OK"), 4, fileName) & "<BR>"
            Else
                strHint &= String.Format(GetFieldValue("UPLOAD_FAILED"), 4, fileName) & "<BR>"
            End If
        Else
            strHint &= String.Format(GetFieldValue("UPLOAD_NULL"), 4) & "<BR>"
        End If

        sx = File5.PostedFile.FileName.Split("\"c, "/"c)
        fileName = sx(UBound(sx))
        If File5.PostedFile.ContentLength > 0 Then
            If cApa >= cUsed + File5.PostedFile.ContentLength Then
                File5.PostedFile.SaveAs(fPath & "\" & fileName)
                cUsed = cUsed + File5.PostedFile.ContentLength
                strHint &= String.Format(GetFieldValue("UPLOAD_OK"), 5, fileName) & "<BR>"
            Else
                strHint &= String.Format(GetFieldValue("UPLOAD_FAILED"), 5, fileName) & "<BR>"
            End If
        Else
            strHint &= String.Format(GetFieldValue("UPLOAD_NULL"), 5) & "<BR>"
        End If

        ' The hint lines are joined with <BR>. The return URL points to disk_main.aspx with the
        ' folder URL-encoded and a trailing backslash appended.
        HintTo(strHint, Page.ResolveUrl("disk_main.aspx") & "?path=" & Server.UrlEncode(aPath & "\"))
    End Sub

End Class
