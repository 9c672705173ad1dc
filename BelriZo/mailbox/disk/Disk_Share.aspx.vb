Imports System.Data.SqlClient

''' <summary>
''' Lists the user's shared files from tblShareFile and deletes entries on request. On first load,
''' Page_Load builds one HTML table row per record in ltrFile. Each row links to the file's folder,
''' shows its creation date and offers send and delete links that call the client-side share() and
''' del() functions with the record GUID. A postback carrying a "guid" deletes that record for the
''' current user and jumps back to ReShow to rebuild the list.
''' </summary>
Public Class Disk_Share
    Inherits PageBaseMailbox

    Protected WithEvents lblTitle As System.Web.UI.WebControls.Label
    Protected WithEvents lblName As System.Web.UI.WebControls.Label
    Protected WithEvents lblPath As System.Web.UI.WebControls.Label
    Protected WithEvents lblAct As System.Web.UI.WebControls.Label
    Protected WithEvents ltrFile As System.Web.UI.WebControls.Literal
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
        Dim DataComponent As New LocalDataInterface
        If Not IsPostBack Then
            lblTitle.Text = GetFieldValue("SHARED_FILE")
            lblName.Text = GetFieldValue("NAME")
            lblPath.Text = GetFieldValue("FILE_PATH")
            lblAct.Text = GetFieldValue("ACTION")
' A delete postback jumps here with GoTo, so the list is rebuilt after the row is removed; the
' four labels above are set only on first load.
ReShow:
            Dim HidConfirm As New System.Web.UI.WebControls.HiddenField
            ' Adds a hidden field to the form that carries the localized delete confirmation text
            ' for the page.
            HidConfirm.ID = "_delConfirm"
            HidConfirm.Value = GetFieldValue("DELETE_CONFIRM")
            Form1.Controls.Add(HidConfirm)
            Me.ltrFile.Text = ""
            Dim oReader As SqlDataReader
            ' Rows are ordered by filepath, so shares from the same folder appear together.
            oReader = DataComponent.GetReader("select * from tblShareFile where u_id=" & UserID & _
            " order by filepath")
            While oReader.Read
                ' The folder link keeps the stored path up to its last backslash: "docs\a.txt"
                ' links to path "docs".
                Me.ltrFile.Text &= "<tr><td><a href=disk_main.aspx?path=" & _
                Me.Server.UrlEncode(oReader("filepath").Substring(0, oReader("filepath").LastIndexOf("\"))) & ">" & _
                oReader("filepath") & "</a></td>" & _
                "<td>" & oReader("createdate") & "</td><td><a href=# onclick=""share('" & _
                CType(oReader("guid"), Guid).ToString & "');"">" & GetFieldValue("SEND") & "</a>&nbsp;&nbsp;" & _
                        "<a href=# onclick=""del('" & _
                        CType(oReader("guid"), Guid).ToString & "');"">" & GetFieldValue("DELETE") & "</a></td></tr>"
            End While
            oReader.Close()
            oReader = Nothing
        Else
            Dim ActGuid As String = Request("guid")
            ' A postback without a guid neither deletes nor rebuilds the list.
            If ActGuid <> "" Then
                ' Including u_id in the WHERE clause means a GUID belonging to another user
                ' deletes nothing.
                DataComponent.DalCommands.ExecuteNonQuery("delete from tblShareFile where guid=@guid and u_id=@u_id", _
                CommandType.Text, New Pair("@guid", ActGuid), New Pair("@u_id", UserID))
                GoTo ReShow
            End If
        End If
        DataComponent = Nothing
    End Sub

End Class
