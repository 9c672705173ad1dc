''' <summary>
''' Builds the left-hand folder tree for the user's disk together with a usage line. On first load,
''' Page_Load reads the quota with Disk.GetSize and the used amount with Disk.GetUsed, then writes
''' "used / quota" into lblFigure. It creates the disk root folder if it is missing, and LoadPath
''' recursively adds a node for each subfolder, each linking to disk_main.aspx in the "disk_main"
''' frame. A second top-level node links to the shared-file list.
''' </summary>
Public Class Disk_Folder
    Inherits PageBaseMailbox

    Protected WithEvents tvFolder As Microsoft.Web.UI.WebControls.TreeView
    Protected WithEvents lblIntro As System.Web.UI.WebControls.Label
    Protected WithEvents lblFigure As System.Web.UI.WebControls.Label
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    ''' <summary>
    ''' Quota from Disk.GetSize: 0 means the user has no disk and -1 means no limit.
    ''' </summary>
    Protected _Size As Long
    Protected _Used As Long
    Protected WithEvents lblTo As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Display text for the quota, either the NO_LIMIT field text or the formatted size.
    ''' </summary>
    Protected _SizeText As String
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
        Dim root As Microsoft.Web.UI.WebControls.TreeNode
        If Not IsPostBack Then
            _Size = BelriZo.DiskModule.Disk.GetSize(UserID)
            If _Size = 0 Then
                EndOut(GetFieldValue("NO_NET_DISK"))
            Else
                ' IIf is a function, so FormatSize(_Size) is evaluated even when _Size is -1; only
                ' the selected result is kept.
                _SizeText = IIf(_Size = -1, GetFieldValue("NO_LIMIT"), FormatSize(_Size))
            End If
            lblIntro.Text = GetFieldValue("NET_DISK_INTRO")
            lblFigure.Text = GetFieldValue("FIGURE")
            _Used = BelriZo.DiskModule.Disk.GetUsed(Path)
            lblFigure.Text &= ": " & FormatSize(_Used) & " / " & _SizeText
            Dim PPath As String = BelriZo.DiskModule.Disk.PPath(Path)
            If Not IO.Directory.Exists(PPath) Then
                ' Creating the root here lets LoadPath call GetDirectories on a first visit
                ' without the folder being missing.
                IO.Directory.CreateDirectory(PPath)
            End If
            root = New Microsoft.Web.UI.WebControls.TreeNode()
            ' The root prefix "\" makes a top-level folder "docs" link as path "\docs" and its
            ' child "sub" as "\docs\sub".
            LoadPath(PPath, "\", root)
            root.Text = GetFieldValue("NET_DISK")
            root.NavigateUrl = "disk_main.aspx?path="
            root.Target = "disk_main"
            root.ImageUrl = "../../images/menu/mydocument.gif"
            root.Expanded = True
            Me.tvFolder.Nodes.Add(root)
            Dim rootShare As New Microsoft.Web.UI.WebControls.TreeNode()
            rootShare.Text = GetFieldValue("SHARED_FILE")
            rootShare.NavigateUrl = "disk_share.aspx"
            rootShare.Target = "disk_main"
            rootShare.ImageUrl = "../../images/disk/share_disk.gif"
            rootShare.Expanded = True
            Me.tvFolder.Nodes.Add(rootShare)
        End If
        root = Nothing
    End Sub

    ''' <summary>
    ''' Recurses once per directory level, passing the relative path prefix P with a trailing
    ''' backslash down to each child.
    ''' </summary>
    Private Sub LoadPath(ByVal sDir As String, ByVal P As String, ByRef tvNode As Microsoft.Web.UI.WebControls.TreeNode)
        Dim l As String() = IO.Directory.GetDirectories(sDir)
        Dim m As String
        For Each m In l
            Dim tnode As New Microsoft.Web.UI.WebControls.TreeNode
            Dim Name As String = IO.Path.GetFileName(m)
            tnode.Text = Name
            tnode.NavigateUrl = "disk_main.aspx?path=" & Server.UrlEncode(P & Name)
            tnode.ExpandedImageUrl = "../../images/file_ico/folder_open.gif"
            tnode.ImageUrl = "../../images/file_ico/folder.gif"
            tnode.Target = "disk_main"
            ' A child's subtree is filled before the child is attached to its parent, so each node
            ' is added complete.
            LoadPath(m, P & Name & "\", tnode)
            tvNode.Nodes.Add(tnode)
            tnode = Nothing
        Next
    End Sub

    Private Sub tvFolder_SelectedIndexChange(ByVal sender As Object, ByVal e As Microsoft.Web.UI.WebControls.TreeViewSelectEventArgs) Handles tvFolder.SelectedIndexChange

    End Sub
End Class
