''' <summary>
''' Serves a file from the user's disk folder, or registers it for sharing, based on the "file" and
''' "act" request values. Page_Load splits the requested path into folder and name and checks the
''' name with Globals.isFolderName. It then rebuilds the full path with Disk.GetPath and confirms
''' through IsInsideDisk that it resolves under the disk root. A file that passes and exists either
''' becomes a new tblShareFile row, followed by a redirect to the send page, or goes to
''' Disk.DownFile.
''' </summary>
Public Class Disk_Down
    Inherits PageBaseMailbox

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
        ' Forward slashes become backslashes so the LastIndexOf splits below work for either
        ' separator style.
        Dim Filename As String = Request("file").Replace("/", "\")
        ' The value must contain a backslash: for "docs/a.txt", Dir is "docs" and FilenameA is
        ' "a.txt", while with no separator LastIndexOf gives -1 and Substring throws.
        Dim Dir As String = Filename.Substring(0, Filename.LastIndexOf("\"))
        Dim FilenameA As String = Filename.Substring(Filename.LastIndexOf("\") + 1)
        If Not Globals.isFolderName(FilenameA) Then EndOut(String.Format(GetFieldValue("INVALID_FILENAME"), FilenameA))
        Filename = BelriZo.DiskModule.Disk.GetPath(Dir, Path) & "\" & FilenameA
        ' Only the name segment was checked above, so this full-path test is what catches a Dir
        ' such as "..\other" that resolves outside the disk root.
        If Not IsInsideDisk(Filename) Then EndOut(String.Format(GetFieldValue("INVALID_FILENAME"), FilenameA))
        If Not IO.File.Exists(Filename) Then
            EndOut(String.Format(GetFieldValue("NOT_EXIST_FILE"), FilenameA))
        Else
            If Request("act") = "share" Then
                Dim DataComponent As New LocalDataInterface
                Dim NewGuid As String = System.Guid.NewGuid.ToString
                ' The row stores the path relative to the disk root (Dir\FilenameA), not the
                ' resolved full path, under a fresh GUID that the redirect passes on.
                DataComponent.DalCommands.ExecuteNonQuery("Insert into tblShareFile (guid,u_id,filepath) values(@guid,@u_id,@filepath)", CommandType.Text, _
                New Pair("@guid", NewGuid), New Pair("@u_id", UserID), New Pair("@filepath", Dir & "\" & FilenameA))
                Response.Redirect("disk_share_send.aspx?id=" & NewGuid)
            Else
                BelriZo.DiskModule.Disk.DownFile(Filename)
            End If
        End If
    End Sub

    Private Function IsInsideDisk(ByVal FPath As String) As Boolean
        Dim Root As String = System.IO.Path.GetFullPath(BelriZo.DiskModule.Disk.PPath(Path))
        If Not Root.EndsWith(IO.Path.DirectorySeparatorChar) Then Root &= IO.Path.DirectorySeparatorChar
        Return System.IO.Path.GetFullPath(FPath).StartsWith(Root, StringComparison.OrdinalIgnoreCase)
    End Function

End Class
