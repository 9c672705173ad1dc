' Lets a domain administrator view and edit the company profile held in that domain's tblDomain
' row. On the first request, Page_Load reads the row matching DomainName into the four text boxes
' and sets every caption from GetFieldValue text keys. On a postback, the same handler checks the
' trimmed fields, writes them back with a parameterized update and passes HintTo a link to
' main.aspx. Button1_Click holds no code, so saving depends only on the postback branch of
' Page_Load.
Imports BrisaTo.Mime
Imports System.Web
Imports System.Web.SessionState

Public Class Com_Info
    Inherits PageBaseDomain

    Protected WithEvents lblTitle As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblName As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblAddress As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtAddress As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblLinkman As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtLinkman As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblTel As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtTel As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Button1 As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnCancel As Global.System.Web.UI.WebControls.Button
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    Protected Shadows ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected Shadows ReadOnly Property ApplicationInstance() As Global.BelriZo.Global
        Get
            Return CType(Me.Context.ApplicationInstance, Global.BelriZo.Global)
        End Get
    End Property

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim oLocal As New LocalDataInterface
        If Not IsPostBack Then
            Dim rd As Data.SqlClient.SqlDataReader
            ' Single quotes in DomainName are doubled because the value is concatenated into a SQL
            ' string literal; o'k becomes 'o''k'.
            rd = oLocal.GetReader("select * from tblDomain where domain='" & Replace(DomainName, "'", "''") & "'")
            rd.Read()
            txtName.Text = CheckNull(rd.Item("com_name"))
            txtAddress.Text = CheckNull(rd.Item("com_addr"))
            txtLinkman.Text = CheckNull(rd.Item("com_linkman"))
            txtTel.Text = CheckNull(rd.Item("com_phone"))
            ' Every field is copied into the text boxes before the reader and then the data
            ' interface are closed; the captions that follow come from GetFieldValue and need no
            ' open connection.
            rd.Close()
            oLocal.Close()
            rd = Nothing
            lblName.Text = Me.GetFieldValue("NAME")
            lblAddress.Text = Me.GetFieldValue("ADDRESS")
            lblLinkman.Text = Me.GetFieldValue("CONTACT")
            lblTel.Text = Me.GetFieldValue("TEL")
            lblTitle.Text = Me.GetFieldValue("PROFILE")
            btnCancel.Text = Me.GetFieldValue("CANCEL")
            Button1.Text = Me.GetFieldValue("SAVE")
        Else
            ' Inputs are trimmed before the check, so a field holding only spaces counts as empty
            ' and produces the MARKED_REQ message.
            Dim com_name As String = txtName.Text.Trim
            Dim com_add As String = txtAddress.Text.Trim
            Dim com_link As String = txtLinkman.Text.Trim
            Dim com_tel As String = txtTel.Text.Trim
            If com_name = "" Or com_add = "" Or com_link = "" Or com_tel = "" Then
                EndOut(Me.GetFieldValue("MARKED_REQ"))
            Else
                Try
                    ' Values go in as named parameters, so no quote doubling is needed here,
                    ' unlike the initial read. The row is matched on DomainName, so only the
                    ' current domain's profile changes.
                    oLocal.DalCommands.ExecuteNonQuery("update tblDomain set com_name=@com_name,com_Addr=@com_addr," & _
                        "Com_linkman=@com_linkman,com_phone=@com_tel where domain=@domain", CommandType.Text, _
                        New Pair("@com_name", com_name), New Pair("@com_addr", com_add), New Pair("@com_linkman", com_link), _
                        New Pair("@com_tel", com_tel), New Pair("@domain", DomainName))
                    HintTo(Me.GetFieldValue("SAVE_OK"), VPath() & "/domain/main.aspx")
                    Response.Write("HELLO WORLD")
                Catch ex As Exception
                    ' A failed update shows the exception text after the localized SAVE_FAILED
                    ' caption.
                    EndOut(Me.GetFieldValue("SAVE_FAILED") & ": " & ex.Message)
                End Try
            End If
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

    End Sub
End Class
