Imports BrisaTo.Fun.[Global]

Public Class Domain_Limit2
    Inherits PageBaseDomain

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: 该方法调用是 ASP.NET Web 窗体设计器所必需的
        'Don't delete the following line.
        'It is required by the ASP.NET Web Form Designer.
        InitializeComponent()
    End Sub

#Region "初始化form,引入默认值"
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The form is filled only on the first request; on a postback the controls keep what the
        ' user entered.
        If IsPostBack = True Then Exit Sub

        Dim dal As New LocalDataInterface,dt As DataTable,i As Integer
        Dim domain As String = Me.DomainName
        dt = dal.DalCommands.ExecuteQuery(ReturnType.TableFirst,"select * from tblDomain where [domain]=@domain",CommandType.Text,New Pair("@domain",domain)).Tables(0)
        If dt.Rows.Count = 0 Then
            Globals.EndOut(GetFieldValue("DOMAIN_NOT_EXIST"))
            Exit Sub
        End If

        ' The domain's flags come straight from its tblDomain row, the one row read above.
        chkSendLimit.Checked = dt.Rows(0)("sendLimit")
        chkReceiveLimit.Checked = dt.Rows(0)("receiveLimit")

        '整数大于0表示该整数类型在list中生效，整数小于等于0表示该整数类型在list中无效。
        With cboReceiveLimitDefault
            ' Each list holds two items, ONLY_IN_LIST at index 0 and EXCEPT_IN_LIST at index 1,
            ' and both load and save rely on those positions.
            .Items.Clear()
            .Items.Add(New ListItem(Me.GetFieldValue("ONLY_IN_LIST"),1))
            .Items.Add(New ListItem(Me.GetFieldValue("EXCEPT_IN_LIST"),0))
        End With
        With cboSendLimitDefault
            .Items.Clear()
            .Items.Add(New ListItem(Me.GetFieldValue("ONLY_IN_LIST"),1))
            .Items.Add(New ListItem(Me.GetFieldValue("EXCEPT_IN_LIST"),0))
        End With

        ' A stored 0 selects index 1, EXCEPT_IN_LIST; any other value selects index 0,
        ' ONLY_IN_LIST.
        If dt.Rows(0)("sendLimitDefault") = 0 Then
            cboSendLimitDefault.SelectedIndex = 1   '1 means only send to the hostname in the list;0 means cannot send to the hostname in the list.
        Else
            cboSendLimitDefault.SelectedIndex = 0
        End If

        If dt.Rows(0)("receiveLimitDefault") = 0 Then
            cboReceiveLimitDefault.SelectedIndex = 1   '1 means only can receive from the hostname in the list;0 means cannot receive from the hostname in the list.
        Else
            cboReceiveLimitDefault.SelectedIndex = 0
        End If

        'get send domains list
        dt = dal.DalCommands.ExecuteQuery(ReturnType.TableFirst,"select Hostname from tblSendLimit where [domainName]=@domain",CommandType.Text,New Pair("@domain",domain)).Tables(0)
        For i = 0 To dt.Rows.Count - 1
            ' Each hostname is followed by a line break, so the box shows one per line and the
            ' save can split it on the same break.
            txtSendLimitList.Text &= dt.Rows(i)("hostname") & vbCrLf
        Next

        'get Receive domains list
        dt = dal.DalCommands.ExecuteQuery(ReturnType.TableFirst,"select Hostname from tblReceiveLimit where [domainName]=@domain",CommandType.Text,New Pair("@domain",domain)).Tables(0)
        For i = 0 To dt.Rows.Count - 1
            txtReceiveLimitList.Text &= dt.Rows(i)("hostname") & vbCrLf
        Next

        Me.Button1.Text = Me.GetFieldValue("SAVE")
        lblLimitType.Text = Me.GetFieldValue("LIMIT_TYPE")
        lblLimitType2.Text = lblLimitType.Text
        lblRecDomains.Text = Me.GetFieldValue("LIMIT_DOMAINS")
        lblRecLimit.Text = Me.GetFieldValue("RECEIVE_LIMIT")
        lblSendDomains.Text = lblRecDomains.Text
        lblSendLimit.Text = Me.GetFieldValue("SEND_LIMIT")
        lblTitle.Text = Me.GetFieldValue("REC_SEND_LIMIT")
        chkReceiveLimit.Text = Me.GetFieldValue("ENABLED")
        chkSendLimit.Text = chkReceiveLimit.Text


    End Sub
#End Region

#Region "保存设置结果"
    ''' <summary>
    ''' The domain row is looked up again on the postback, so a domain removed since the form was
    ''' loaded ends on the error page before anything is written.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim dal As New LocalDataInterface,dt As DataTable,i As Integer
        Dim domain As String = Me.DomainName,hosts() As String
        dt = dal.DalCommands.ExecuteQuery(ReturnType.TableFirst,"select * from tblDomain where [domain]=@domain",CommandType.Text,New Pair("@domain",domain)).Tables(0)
        If dt.Rows.Count = 0 Then
            Globals.EndOut(GetFieldValue("DOMAIN_NOT_EXIST"))
            Exit Sub
        End If

        ' 1 - SelectedIndex turns the list position back into the stored value: index 0 saves 1
        ' and index 1 saves 0. A loaded value such as 2 therefore comes back as 1 after a save.
        dal.DalCommands.ExecuteNonQuery("Update tblDomain set SendLimit=@sendLimit,ReceiveLimit=@receiveLimit," &
                                        "sendLimitDefault=@sendLimitDefault,ReceiveLimitDefault=@receiveLimitDefault where [domain]=@domain",
                                        CommandType.Text,
                                        New Pair("@domain",domain),
                                        New Pair("@sendLimit",chkSendLimit.Checked),
                                        New Pair("@receiveLimit",chkReceiveLimit.Checked),
                                        New Pair("@sendLimitDefault",1 - cboSendLimitDefault.SelectedIndex),
                                        New Pair("@receiveLimitDefault",1 - cboReceiveLimitDefault.SelectedIndex))

        'save send domain list
        dal.DalCommands.ExecuteNonQuery("delete from tblSendLimit where [domainName]=@domain",CommandType.Text,New Pair("@domain",domain))
        ' The whole list is replaced: the old rows are deleted above, and each line that IsEmail
        ' accepts as the domain part of an address is inserted again. The final line break leaves
        ' an empty last entry in hosts.
        hosts = Split(txtSendLimitList.Text,vbNewLine)
        For i = 0 To UBound(hosts)
            If IsEmail("abc@" & hosts(i)) Then
                dal.DalCommands.ExecuteNonQuery("Insert Into tblSendLimit ([domainName],HostName) values(@domain,@hostname)",
                                                CommandType.Text,
                                                New Pair("@domain",domain),
                                                New Pair("@hostname",hosts(i)))
            End If
        Next

        'save receive domain list
        dal.DalCommands.ExecuteNonQuery("delete from tblReceiveLimit where [domainName]=@domain",CommandType.Text,New Pair("@domain",domain))
        hosts = Split(txtReceiveLimitList.Text,vbNewLine)
        For i = 0 To UBound(hosts)
            If IsEmail("abc@" & hosts(i)) Then
                dal.DalCommands.ExecuteNonQuery("Insert Into tblReceiveLimit ([domainName],HostName) values(@domain,@hostname)",
                                                CommandType.Text,
                                                New Pair("@domain",domain),
                                                New Pair("@hostname",hosts(i)))
            End If
        Next

        ' Comes back to the limits page through the hint page once both lists are written.
        Globals.HintTo(Me.GetFieldValue("SAVE_OK"),Globals.VPath & "/domain/domain_limit.aspx")

    End Sub
#End Region

End Class
