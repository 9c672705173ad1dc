Option Strict Off
Option Explicit On

Imports Microsoft.Web.UI.WebControls
Imports System.IO
Public Class Disk_Folder_Browser
    Inherits PageBaseMailbox

    Protected WithEvents tvFolder As Global.Microsoft.Web.UI.WebControls.TreeView

    Protected WithEvents lblTo As Global.System.Web.UI.WebControls.Label

    Protected WithEvents btnOk As Global.System.Web.UI.WebControls.Button

    Protected WithEvents btnCancel As Global.System.Web.UI.WebControls.Button

    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    Protected ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As Global.BelriZo.Global
        Get
            Return CType(Me.Context.ApplicationInstance, Global.BelriZo.Global)
        End Get
    End Property

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: Web 窗体设计器要求该方法调用。不要使用代码编辑器修改它。
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Only the first request builds the tree; postbacks skip the build and never touch the disk.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        Dim NRoot As TreeNode
        If Not IsPostBack Then
            ' A disk size of zero for UserID means no net disk, so the localized NO_NET_DISK text
            ' goes to Globals.EndOut before any folder is read.
            If BelriZo.DiskModule.Disk.GetSize(UserID) = 0 Then
                Globals.EndOut(Me.GetFieldValue("NO_NET_DISK"))
            End If
            Me.btnOk.Text = Me.GetFieldValue("OK")
            Me.btnCancel.Text = Me.GetFieldValue("CANCEL")

            ' The base directory is created when missing so that GetDirectories in LoadPath always
            ' has a folder to enumerate.
            Dim sBaseDir As String = BelriZo.DiskModule.Disk.PPath(Me.Path) '导航基目录

            If Not Directory.Exists(sBaseDir) Then
                Directory.CreateDirectory(sBaseDir)
            End If

            NRoot = New TreeNode
            ' Starting the relative prefix at "\" makes every client path begin with a backslash:
            ' folder "Docs" becomes "\Docs" and its child "A" becomes "\Docs\A".
            LoadPath(sBaseDir, "\", NRoot)
            NRoot.Text = Me.GetFieldValue("NET_DISK") '我的网络硬盘

            ' Inside the JavaScript literal, '\\' is a single backslash, so the root selects "\".
            NRoot.NavigateUrl = "javascript:selectPath('\\');"
            NRoot.ImageUrl = "../../images/menu/mydocument.gif"
            NRoot.Expanded = True
            tvFolder.Nodes.Add(NRoot)
        End If
        NRoot = Nothing

    End Sub

    ''' <summary>
    ''' Depth-first recursion: sDir is the physical folder and P is the relative prefix, which
    ''' always ends in a backslash. Each child is filled before it is added to tvNode, and recursion
    ''' depth follows folder nesting.
    ''' </summary>
    Private Sub LoadPath(ByVal sDir As String, ByVal P As String, ByRef tvNode As TreeNode)
        Dim sPath As String
        Dim NSub As TreeNode
        Dim sName As String
        For Each sPath In Directory.GetDirectories(sDir)
            NSub = New TreeNode
            sName = IO.Path.GetFileName(sPath)
            NSub.Text = sName
            ' JavaScriptStringEncode escapes quotes and backslashes so the name stays a valid
            ' single-quoted string; "\Docs" is emitted as '\\Docs'.
            NSub.NavigateUrl = "javascript:selectPath('" & HttpUtility.JavaScriptStringEncode(P & sName) & "');"
            NSub.ExpandedImageUrl = "../../images/file_ico/folder_open.gif"
            NSub.ImageUrl = "../../images/file_ico/folder.gif"
            LoadPath(sPath, P & sName & "\", NSub)
            tvNode.Nodes.Add(NSub)
            NSub = Nothing
        Next
    End Sub

End Class
