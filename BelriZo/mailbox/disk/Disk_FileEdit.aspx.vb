''' <summary>
''' Lets the user edit a text file in their disk folder in the browser and save it back. On first
''' load, Page_Load resolves the "file" value with Disk.GetFile and checks, in order, that the path
''' lies under the disk root, exists and has an extension Disk.isCanEdit accepts. It then fills
''' txtFile with the contents and keeps the relative name in lblFile. Button1_Click rebuilds the
''' path from lblFile, repeats the same checks, overwrites the file with txtFile and sends the user
''' back to the file's folder in disk_main.aspx. Both methods rely on IsInsideDisk for the root
''' containment test.
''' </summary>
Public Class Disk_FileEdit
    Inherits PageBaseMailbox

    Protected WithEvents lblTitle As System.Web.UI.WebControls.Label
    Protected WithEvents lblFilename As System.Web.UI.WebControls.Label
    Protected WithEvents lblFile As System.Web.UI.WebControls.Label
    Protected WithEvents txtFile As System.Web.UI.WebControls.TextBox
    Protected WithEvents Button1 As System.Web.UI.WebControls.Button
    Protected WithEvents btnCancel As System.Web.UI.WebControls.Button

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '在此处放置初始化页的用户代码
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim FPath As String
        If Not IsPostBack Then
            ZeroMargin()
            Dim Filename As String = Request("file").Replace("/", "\")
            ' An empty name is rejected before GetFile is called; FPath is assigned only on the
            ' Else branch.
            If Filename = "" Then
                EndOut(String.Format(GetFieldValue("INVALID_FILENAME"), Filename))
            Else
                FPath = BelriZo.DiskModule.Disk.GetFile(Filename, Path)
                If Not IsInsideDisk(FPath) Then
                    EndOut(String.Format(GetFieldValue("INVALID_FILENAME"), Filename))
                End If
            End If
            lblTitle.Text = GetFieldValue("EDIT_FILE")
            lblFilename.Text = GetFieldValue("FILE_NAME")
            Button1.Text = GetFieldValue("SAVE")
            btnCancel.Text = GetFieldValue("CANCEL")
            If Not System.IO.File.Exists(FPath) Then
                EndOut(String.Format(GetFieldValue("NOT_EXIST_FILE"), Filename))
            Else
                Dim oInfo As New IO.FileInfo(FPath)
                ' The extension includes the leading dot, as FileInfo.Extension returns it, so
                ' Disk.isCanEdit receives values like ".txt".
                If Not BelriZo.DiskModule.Disk.isCanEdit(oInfo.Extension) Then
                    EndOut(String.Format(GetFieldValue("CAN_NOT_EDIT_FILE"), oInfo.Extension))
                End If
                oInfo = Nothing
                ' The save handler rebuilds the path from this label rather than from the request,
                ' so the label must hold the same relative name that was loaded.
                lblFile.Text = Filename
                ' StreamReader with no encoding argument detects a byte order mark and otherwise
                ' reads as UTF-8.
                Dim oReader As New System.IO.StreamReader(FPath)
                txtFile.Text = oReader.ReadToEnd()
                oReader.Close()
                oReader = Nothing
            End If
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' The label value comes back from view state on postback, so every check from the first
        ' load is repeated here before writing.
        Dim FPath As String = BelriZo.DiskModule.Disk.GetFile(lblFile.Text, Path)
        If Not IsInsideDisk(FPath) Then
            EndOut(String.Format(GetFieldValue("INVALID_FILENAME"), lblFile.Text))
        End If
        If System.IO.File.Exists(FPath) Then
            Dim oInfo As New IO.FileInfo(FPath)
            If Not BelriZo.DiskModule.Disk.isCanEdit(oInfo.Extension) Then
                EndOut(String.Format(GetFieldValue("CAN_NOT_EDIT_FILE"), oInfo.Extension))
            End If
            oInfo = Nothing
            ' Append set to False truncates the file, so the textbox contents fully replace the
            ' old text.
            Dim oWriter As New System.IO.StreamWriter(FPath, False)
            oWriter.Write(txtFile.Text)
            oWriter.Close()
            oWriter = Nothing
            ' The redirect path keeps everything up to and including the last backslash:
            ' "docs\a.txt" gives "docs\", and a root-level "a.txt" gives LastIndexOf -1 + 1 = 0,
            ' an empty path.
            HintTo(GetFieldValue("SAVE_OK"), Page.ResolveUrl("disk_main.aspx?path=" & _
            Server.UrlEncode(lblFile.Text.Substring(0, lblFile.Text.LastIndexOf("\") + 1))))
        Else
            EndOut(String.Format(GetFieldValue("NOT_EXIST_FILE"), lblFile.Text))
        End If
    End Sub

    Private Function IsInsideDisk(ByVal FPath As String) As Boolean
        ' Nothing or an empty string is refused before GetFullPath, which throws on either.
        If FPath Is Nothing OrElse FPath = "" Then Return False
        Dim Root As String = System.IO.Path.GetFullPath(BelriZo.DiskModule.Disk.PPath(Path))
        If Not Root.EndsWith(IO.Path.DirectorySeparatorChar) Then Root &= IO.Path.DirectorySeparatorChar
        Return System.IO.Path.GetFullPath(FPath).StartsWith(Root, StringComparison.OrdinalIgnoreCase)
    End Function
End Class
