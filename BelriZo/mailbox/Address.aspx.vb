''' <summary>
''' The personal address book (Address.aspx, where Address_Guide.aspx returns after an import),
''' with links to its import/export and to the contact groups.
''' </summary>
Public Class mailbox_Address
    Inherits PageBaseMailbox
    Protected WithEvents lnkGuide As System.Web.UI.WebControls.HyperLink
    Protected WithEvents lnkGroup As System.Web.UI.WebControls.HyperLink
    Protected WithEvents ltrAddress As System.Web.UI.WebControls.Literal

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        PageTitle = GetFieldValue("PERSONAL_ADDR_BOOK")
        lnkGuide.Text = GetFieldValue("IMPORT") & "/" & GetFieldValue("EXPORT")
        lnkGroup.Text = GetFieldValue("ADDRESS_GROUP")
        Dim dt As DataTable = New LocalDataInterface().GetTable("select all_name,email,mobile,tel_work,tel_home,msn,qq,remark from tblAddress where u_id=" & UserID & " order by all_name")
        For Each row As DataRow In dt.Rows
            ltrAddress.Text &= "<tr>"
            For Each v As Object In row.ItemArray
                ltrAddress.Text &= "<td>" & Server.HtmlEncode(CheckNull(v)) & "</td>"
            Next
            ltrAddress.Text &= "</tr>"
        Next
    End Sub
End Class
