
''' <summary>
''' Removes a domain in one pass of Page_Load. It first confirms that tblDomain holds the domain,
''' then deletes its dependent rows before the domain row itself, then removes the domain's folder
''' under binPath. Any failure sends the administrator to the error page; otherwise the hint page
''' leads back to the domain list.
''' </summary>
Public Class domain_del
    Inherits PageBaseAdmin

    ''' <summary>
    ''' Deletes the domain given in the query: its users (with all they hold), its rules, aliases and
    ''' host limits, its row and its mail folder, then returns to the domain list.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim dal As New LocalDataInterface
        Dim domain As String = Request("domain")

        ' EndOut ends the response, so a name with no domain row never reaches the deletes below.
        If dal.GetValue("select count(*) from tblDomain where [domain]=@domain", CommandType.Text, New Pair("@domain", domain)) = 0 Then
            Globals.EndOut(Me.GetFieldValue("DOMAIN_NOT_EXISTED") & " (" & domain & ")")
        End If

        Try
            Dim dt As DataTable = dal.GetTable("select id,email from tblUser where [domain]=@domain", CommandType.Text, New Pair("@domain", domain))
            For Each dr As DataRow In dt.Rows
                ' Each user is removed through the deleteuser procedure with both its id and
                ' email, one call per user.
                dal.DalCommands.ExecuteNonQuery("deleteuser", CommandType.StoredProcedure, New Pair("@id", dr("id")), New Pair("@email", dr("email")))
            Next
            ' The rule details are found through their rules' ids, so they must go before the
            ' tblDomainRule rows; once those rows are gone, the subquery would find nothing.
            dal.DalCommands.ExecuteNonQuery("delete from tblDomainRuleInfo where rule_id in (select id from tblDomainRule where [domain]=@domain)", CommandType.Text, New Pair("@domain", domain))
            dal.DalCommands.ExecuteNonQuery("delete from tblDomainRule where [domain]=@domain", CommandType.Text, New Pair("@domain", domain))
            dal.DalCommands.ExecuteNonQuery("delete from tblDomainCName where [domain]=@domain", CommandType.Text, New Pair("@domain", domain))
            dal.DalCommands.ExecuteNonQuery("delete from tblSendLimit where domainName=@domain", CommandType.Text, New Pair("@domain", domain))
            dal.DalCommands.ExecuteNonQuery("delete from tblReceiveLimit where domainName=@domain", CommandType.Text, New Pair("@domain", domain))
            dal.DalCommands.ExecuteNonQuery("delete from tblDomain where [domain]=@domain", CommandType.Text, New Pair("@domain", domain))

            Dim path As String = GetAppSetting("binPath", "") & "\mailbox\" & domain
            If Directory.Exists(path) Then Directory.Delete(path, True)
        Catch ex As Exception
            ' Shows the message of the step that failed; steps that ran before it stay done.
            Globals.EndOut(Me.GetFieldValue("DELETE_FAILED") & ": " & ex.Message)
        End Try
        Globals.HintTo(Me.GetFieldValue("DELETE_OK"), VPath() & "/admin/domain_list.aspx")
    End Sub
End Class
