Imports BrisaTo
Imports System.Web.UI.WebControls

Partial Class User_Limit
    Inherits PageBaseDomain

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '在此处放置用户代码以初始化页面
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Fills the form only on the first request, so the user's edits survive the postback that
    ''' reaches Button1_Click.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim data As LocalDataInterface
        Dim tblu As DataTable
        Dim uid As Long
        Dim uname As String
        Dim i As Integer

        ''如果不是第一次加载
        If Not IsPostBack Then
            data = New LocalDataInterface
            ' Takes the user name from the request's "user" value; the query below also matches on
            ' this page's domain.
            uname = Me.Request("user")

            ''读用户信息
            tblu = data.GetTable("select * from tblUser where [user]=@user and domain=@domain", CommandType.Text, New Pair("@user", uname), New Pair("@domain", Me.DomainName))

            If tblu.Rows.Count = 0 Then
                EndOut(Me.GetFieldValue("USERNAME_NOT_EXISTED"))
            Else
                uid = CType(tblu.Rows(0)("id"), Long)
                txtUser.Text = CType(tblu.Rows(0)("user"), String)
                chkSendLimit.Checked = CType(tblu.Rows(0)("sendLimit"), Boolean)
                chkReceiveLimit.Checked = CType(tblu.Rows(0)("receiveLimit"), Boolean)
                ' Item order matters: index 0 holds value 1 ("only in list") and index 1 holds
                ' value 0 ("except in list"). Button1_Click saves 1 - SelectedIndex, which relies
                ' on this order.
                With cboReceiveLimitDefault
                    .Items.Clear()
                    .Items.Add(New ListItem(Me.GetFieldValue("ONLY_IN_LIST"), 1))
                    .Items.Add(New ListItem(Me.GetFieldValue("EXCEPT_IN_LIST"), 0))
                End With

                With cboSendLimitDefault
                    .Items.Clear()
                    .Items.Add(New ListItem(Me.GetFieldValue("ONLY_IN_LIST"), 1))
                    .Items.Add(New ListItem(Me.GetFieldValue("EXCEPT_IN_LIST"), 0))
                End With
                ' A stored 0 selects index 1; any other value selects index 0. Saving then writes
                ' back 1 - 1 = 0 or 1 - 0 = 1.
                If tblu.Rows(0)("sendLimitDefault") = 0 Then
                    cboSendLimitDefault.SelectedIndex = 1
                Else
                    cboSendLimitDefault.SelectedIndex = 0
                End If

                If tblu.Rows(0)("receiveLimitDefault") = 0 Then
                    cboReceiveLimitDefault.SelectedIndex = 1
                Else
                    cboReceiveLimitDefault.SelectedIndex = 0
                End If

                ' Appends each hostname with a trailing CRLF. For example, rows a.com and b.com
                ' give "a.com" CRLF "b.com" CRLF.
                tblu = data.GetTable("select * from tblUserSendLimit where u_id=" + CType(uid, String))

                For i = 0 To tblu.Rows.Count - 1
                    txtSendLimitList.Text &= tblu.Rows(i)("hostname") & vbCrLf
                Next

                tblu = data.GetTable("select * from tblUserReceiveLimit where u_id=" + CType(uid, String))

                For i = 0 To tblu.Rows.Count - 1
                    txtReceiveLimitList.Text &= tblu.Rows(i)("hostname") & vbCrLf
                Next

                Button1.Text = Me.GetFieldValue("SAVE")
                lblLimitType.Text = Me.GetFieldValue("LIMIT_TYPE")
                lblLimitType2.Text = lblLimitType.Text
                lblRecDomains.Text = Me.GetFieldValue("LIMIT_DOMAINS")
                lblRecLimit.Text = Me.GetFieldValue("RECEIVE_LIMIT")
                lblSendDomains.Text = lblRecDomains.Text
                lblSendLimit.Text = Me.GetFieldValue("SEND_LIMIT")
                lblTitle.Text = Me.GetFieldValue("REC_SEND_LIMIT")
                chkReceiveLimit.Text = Me.GetFieldValue("ENABLED")
                chkSendLimit.Text = chkReceiveLimit.Text
                lblUser.Text = Me.GetFieldValue("USERNAME")

            End If

            ' tblu now holds whichever table was read last: the user table when no user matched,
            ' otherwise the receive-limit table.
            tblu.Dispose()
            tblu = Nothing
            data = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Finds the user id from txtUser within this domain and updates the limit flags and defaults.
    ''' It then replaces both host lists by deleting all of the user's rows and inserting the new
    ''' lines.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim data As LocalDataInterface
        Dim tblu As DataTable
        Dim uid As Long
        Dim uname As String
        Dim lists() As String
        Dim i As Integer

        data = New LocalDataInterface
        uname = txtUser.Text

        tblu = data.GetTable("select id from tblUser where [user]=@user and [domain]=@domain", CommandType.Text, New Pair("@user", uname), New Pair("@domain", Me.DomainName))
        If tblu.Rows.Count = 0 Then EndOut(Me.GetFieldValue("USERNAME_NOT_EXISTED")) Else uid = tblu.Rows(0)("id")

        ' Only the id was needed from this table, and it is already copied into uid.
        tblu.Dispose()

        ''保存用户基本信息(收发限制标志和用户默认策略)
        data.DalCommands.ExecuteNonQuery("Update tblUser set SendLimit=@sendLimit,ReceiveLimit=@receiveLimit,sendLimitDefault=@sendLimitDefault,ReceiveLimitDefault=@receiveLimitDefault where [user]=@user and [domain]=@domain", CommandType.Text, New Pair("@domain", Me.DomainName), New Pair("@user", uname), New Pair("@sendLimit", chkSendLimit.Checked), New Pair("@receiveLimit", chkReceiveLimit.Checked), New Pair("@sendLimitDefault", 1 - cboSendLimitDefault.SelectedIndex), New Pair("@receiveLimitDefault", 1 - cboReceiveLimitDefault.SelectedIndex))

        ''保存发送域列表
        data.DalCommands.ExecuteNonQuery("delete from tblUserSendLimit where u_id=" + CType(uid, String))
        ' Splits the text box on CRLF. Text ending in CRLF, as built in Page_Load, yields an empty
        ' last element.
        lists = Split(txtSendLimitList.Text, vbCrLf)

        For i = 0 To UBound(lists)
            ' Each line gets "abc@" put in front and is checked with IsEmail. Only lines accepted
            ' as an address's host part are inserted; other lines are skipped without a message. A
            ' repeated line is inserted once per occurrence.
            If BrisaTo.Fun.[Global].IsEmail("abc@" + lists(i)) Then
                data.DalCommands.ExecuteNonQuery("Insert Into tblUserSendLimit ([u_id],HostName) values(@uid,@hostname)", CommandType.Text, New Pair("@uid", uid), New Pair("@hostname", lists(i)))
            End If
        Next

        ''保存接收域列表
        data.DalCommands.ExecuteNonQuery("delete from tblUserReceiveLimit where u_id=" + CType(uid, String))
        ' The receive list follows the same delete, split, validate and insert steps as the send
        ' list.
        lists = Split(txtReceiveLimitList.Text, vbCrLf)

        For i = 0 To UBound(lists)
            If BrisaTo.Fun.[Global].IsEmail("abc@" + lists(i)) Then
                data.DalCommands.ExecuteNonQuery("Insert Into tblUserReceiveLimit ([u_id],HostName) values(@uid,@hostname)", CommandType.Text, New Pair("@uid", uid), New Pair("@hostname", lists(i)))
            End If
        Next

        ' Returns to this page with the user name, so Page_Load reloads the saved values from the
        ' database.
        HintTo(Me.GetFieldValue("SAVE_OK"), VPath() + "/domain/User_limit.aspx?user=" + uname)
    End Sub
End Class
