Option Strict Off
Option Explicit On

Imports System.IO

''' <summary>
''' Inherits Page directly, so there is no UserID here; the file owner comes from the share record's
''' u_id instead.
''' </summary>
Public Class Disk_Share_Down
    Inherits System.Web.UI.Page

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

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' These static settings are assigned on every request, before the data interface is
        ' created and before any database access below.
        BrisaTo.Global.BinPath = GetAppSetting("binPath", "")
        BrisaTo.Global.ConnString = GetAppSetting("connString", "")
        Dim ldi As New LocalDataInterface

        Dim sID As String = Request("id")
        Dim sPath As String

        Try
            ' The id query value is decrypted into the share guid; any decryption exception sends
            ' an invalid-ID message to EndOut.
            sID = BrisaTo.DES.Decrypt(sID, "CHANGEME", "")
        Catch ex As Exception
            Globals.EndOut("无效ID")
        End Try

        ' Expired rows are purged first. The 7-day check below still rejects rows whose createdate
        ' is 7 or more day boundaries old: a share created on the 1st is refused from the 8th.
        ldi.DalCommands.ExecuteNonQuery("deleteExpiredShareFile", CommandType.StoredProcedure)
        Dim dstbl As DataTable = ldi.GetTable("select * from tblShareFile where [guid]=@guid", CommandType.Text, New Pair("@guid", sID))

        If dstbl.Rows.Count > 0 Then
            If DateDiff(DateInterval.Day, CDate(dstbl.Rows(0)("createdate")), Now()) >= 7 Then
                Globals.EndOut("文件共享已过期！")
            End If

        Else
            Globals.EndOut("共享文件ID不存在！")
        End If

        Dim sUpath As String
        Dim sFpath As String

        ' Separators are normalized to backslashes, then the path is split at the last one:
        ' "docs/a.txt" gives sPath "docs" and sUpath "a.txt". A value with no separator makes
        ' Substring(0, -1) throw.
        sFpath = dstbl.Rows(0)("filepath").Replace("/", "\")
        sPath = sFpath.Substring(0, sFpath.LastIndexOf("\")) 'Datum path
        sUpath = sFpath.Substring(sFpath.LastIndexOf("\") + 1) 'File name

        If Not Globals.isFolderName(sUpath) Then
            Globals.EndOut("非法文件名！" & sUpath)
        End If
        Dim aUser As BrisaTo.BrisatoUser
        aUser = New BrisaTo.BrisatoUser(CLng(dstbl.Rows(0)("u_id")))
        ' The owner's root path comes from u_id, and the file is resolved under its "files"
        ' subfolder.
        sFpath = aUser.Path & "\files\" & sPath & "\" & sUpath
        aUser = Nothing

        ' Collapses doubled separators, for example when the stored path begins with a slash:
        ' "root\files\\docs\a.txt" becomes "root\files\docs\a.txt".
        sFpath = sFpath.Replace("\\", "\")
        If Not File.Exists(sFpath) Then
            Globals.EndOut("文件 " & sUpath & " 不存在，可能是共享者已经把文件移除！")
            Exit Sub
        End If
        BelriZo.DiskModule.Disk.DownFile(sFpath)
    End Sub

End Class
