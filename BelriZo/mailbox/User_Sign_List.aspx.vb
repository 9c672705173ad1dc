''' <summary>
''' The user's signatures (User_Sign_List.aspx, where User_Sign.aspx returns): each links to
''' User_Sign.aspx?id= and the new link to User_Sign.aspx.
''' </summary>
Public Class mailbox_User_Sign_List
    Inherits PageBaseMailbox
    Protected WithEvents lnkNew As System.Web.UI.WebControls.HyperLink
    Protected WithEvents ltrSigns As System.Web.UI.WebControls.Literal

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        PageTitle = GetFieldValue("SIGNATURE")
        lnkNew.Text = GetFieldValue("NEW")
        Dim dt As DataTable = New LocalDataInterface().GetTable("select id,sign_name,isDefault from tblUserSign where u_id=" & UserID & " order by id")
        For Each row As DataRow In dt.Rows
            ltrSigns.Text &= "<tr><td><a href=""User_Sign.aspx?id=" & row("id") & """>" & Server.HtmlEncode(row("sign_name")) & "</a></td><td>" & IIf(row("isDefault"), GetFieldValue("DEFAULT"), "") & "</td></tr>"
        Next
    End Sub
End Class
