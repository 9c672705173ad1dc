''' <summary>
''' The domain's filter rules of one direction (inbound=1, or 0 for outbound) in their order, each
''' linked to its editor, and a link that adds a rule.
''' </summary>
Public Class Filter2
    Inherits PageBaseDomain

    Protected WithEvents lblTitle As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ltrRules As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Any value other than "0", including none, shows the inbound rules.
        Dim inbound As String = IIf(Request("inbound") = "0", "0", "1")
        Dim dal As New LocalDataInterface
        ' The flag is passed to the query as a Boolean, and order_no sets the order in which the
        ' rules are listed.
        Dim table As DataTable = dal.GetTable("select id,name,enabled from tblDomainRule where [domain]=@domain and inbound=@inbound order by order_no", _
            CommandType.Text, New Pair("@domain", DomainName), New Pair("@inbound", inbound = "1"))
        lblTitle.Text = GetFieldValue("DOMAIN_FILTER") & " (" & GetFieldValue(IIf(inbound = "1", "INBOUND", "OUTBOUND")) & ")"
        ltrRules.Text = "<tr><th>" & GetFieldValue("NAME") & "</th><th>" & GetFieldValue("ENABLED") & "</th></tr>" & vbCrLf
        For Each row As DataRow In table.Rows
            ' The rule name is HTML-encoded, and the id and direction go to the editor in the
            ' link.
            ltrRules.Text &= "<tr><td><a href=""filter_edit.aspx?id=" & row("id") & "&amp;inbound=" & inbound & """>" & Server.HtmlEncode(row("name")) & "</a></td>" & _
                "<td><input type=""checkbox"" disabled" & IIf(row("enabled"), " checked", "") & "></td></tr>" & vbCrLf
        Next
        ' The link for a new rule carries no id, only the direction.
        ltrRules.Text &= "<tr><td colspan=""2""><a href=""filter_edit.aspx?inbound=" & inbound & """>" & GetFieldValue("NEW") & "</a></td></tr>"
    End Sub
End Class
