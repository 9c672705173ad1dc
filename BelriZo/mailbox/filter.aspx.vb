''' <summary>
''' The user's own mail filters (filter.aspx, where filter_edit.aspx returns): each rule links to
''' filter_edit.aspx?id= and the new link to filter_edit.aspx.
''' </summary>
Public Class mailbox_filter
    Inherits PageBaseMailbox
    Protected WithEvents lnkNew As System.Web.UI.WebControls.HyperLink
    Protected WithEvents ltrRules As System.Web.UI.WebControls.Literal

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        PageTitle = GetFieldValue("FILTER")
        lnkNew.Text = GetFieldValue("NEW")
        Dim dt As DataTable = New LocalDataInterface().GetTable("select id,name,enabled from tblRule where u_id=" & UserID & " order by order_no")
        For Each row As DataRow In dt.Rows
            ltrRules.Text &= "<tr><td><a href=""filter_edit.aspx?id=" & row("id") & """>" & Server.HtmlEncode(row("name")) & "</a></td><td>" & IIf(row("enabled"), GetFieldValue("ENABLED"), "") & "</td></tr>"
        Next
    End Sub
End Class
