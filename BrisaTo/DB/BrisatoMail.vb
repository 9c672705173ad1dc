' Database helpers for the mail server: mailbox rows, users and domains, filter rules, the
' outgoing queue and per-IP connection throttling. The outgoing queue is a tblExMail header row
' with one tblExRcpt row per recipient and a queue\<id>.eml file under BinPath. NewExMail creates
' the header, NewExMailRcpt adds recipients and NewExMailOK sets save_ok. Delivery results reach a
' recipient row through UpdateExMailRcpt, ReleaseExMail or RemoveExMailRcpt, and DeleteExRcpt
' drops the header and file once no recipients remain. InitExMail clears leftover istrying flags
' and headers with no recipients. The throttling functions keep a per-IP row holding a counter and
' a window start, and delete rows older than an hour on each call.
Imports BrisaTo.Filter
Imports BrisaTo.Fun
Imports BrisaTo.Conn
Imports BrisaTo.Conn.SQLConn

Namespace DB
    Public Module BrisatoMail

        ''' <summary>
        ''' The parent E_id is read before the recipient row is deleted, because it cannot be looked
        ''' up afterwards. Example: mail 7 has recipient rows 20 and 21. Deleting 20 leaves a count
        ''' of 1, so mail 7 stays. Deleting 21 leaves 0, so DeleteExMail(7, False) removes the
        ''' header row and queue\7.eml without querying recipients again.
        ''' </summary>
        Public Sub DeleteExRcpt(ByVal lngId As Long)
            Dim LngEId As Long = CLng(GetValue("select E_id from tblExRcpt where id=" & lngId.ToString))
            ExcuteNonQuery("delete from tblExRcpt where id=" & lngId.ToString)
            If GetTable("select count(*) from tblExRcpt where e_id=" & LngEId.ToString).Rows(0)(0) = 0 Then
                DeleteExMail(LngEId, False)
            End If
        End Sub


        Public Function UserMessages(ByVal u_id As Long) As Integer
            Return CInt(GetValue("proUserMessages", CommandType.StoredProcedure, New Pair("@u_id", u_id)))
        End Function

        ''' <summary>
        ''' Pass DeleteRcpt False only when the recipients are already gone, as DeleteExRcpt does.
        ''' Recipient rows are removed before the header row, and the queue file is deleted last.
        ''' File.Delete ignores a missing file but throws if the queue directory does not exist.
        ''' </summary>
        Public Sub DeleteExMail(ByVal lngId As Long, Optional ByVal DeleteRcpt As Boolean = True)
            If DeleteRcpt Then
                ExcuteNonQuery("delete from tblExRcpt where e_id=" & lngId.ToString)
            End If
            ExcuteNonQuery("delete from tblExMail where id=" & lngId.ToString)
            System.IO.File.Delete([Global].BinPath & "\queue\" & lngId.ToString & ".eml")
        End Sub


        Public Function IsLocal(ByVal email As String) As Boolean
            Dim I As Boolean = GetRecordCount("tblDomain", "domain", email.Substring(email.IndexOf("@") + 1), "", "") > 0
            If I Then Return True
            I = (GetRecordCount("tblDomainCName", "cname", email.Substring(email.IndexOf("@") + 1), "", "") > 0)
            If I Then Return True
            Return False
        End Function

        ''' <summary>
        ''' Only enabled rules are returned, with no ordering, unlike GetSysRuleTable and
        ''' GetDomainRuleTable. Domain rules are matched on User.Domain and user rules on User.Id.
        ''' Any other rule type throws.
        ''' </summary>
        Public Function GetRuleTable(ByVal User As BrisatoUser, ByVal RType As Rule.RuleType) As DataTable
            Dim T As DataTable
            Select Case RType
                Case Rule.RuleType.System
                    T = GetTable("select * from tblSysRule where enabled<>0")
                Case Rule.RuleType.Domain
                    T = GetTable("select * from tblDomainRule where enabled<>0 and domain=@domain", CommandType.Text, New Pair("@domain", User.Domain))
                Case Rule.RuleType.User
                    T = GetTable("select * from tblRule where enabled<>0 and u_id=" & User.Id)
                Case Else
                    Throw New Exception("unknow rule type")
            End Select
            Return T
        End Function


#Region "check for smtp server"

        ''' <summary>
        ''' The four limit checks share a pattern: a stored procedure returns one scalar, which
        ''' CBool converts. The receive and send pairs differ only in whether they are keyed by
        ''' domain name or by user id, and all of them pass the host name.
        ''' </summary>
        Public Function ReceiveLimitExist(ByVal Domain As String, ByVal HostName As String) As Boolean
            Return CBool(GetValue("ReceiveLimitExist", CommandType.StoredProcedure, New Pair("@domain", Domain), New Pair("@hostname", HostName)))
        End Function

        Public Function SendLimitExist(ByVal Domain As String, ByVal HostName As String) As Boolean
            Return CBool(GetValue("SendLimitExist", CommandType.StoredProcedure, New Pair("@domain", Domain), New Pair("@hostname", HostName)))
        End Function

        Public Function UserReceiveLimitExist(ByVal UserID As Long, ByVal HostName As String) As Boolean
            Return CBool(GetValue("UserReceiveLimitExist", CommandType.StoredProcedure, New Pair("@UserID", UserID), New Pair("@hostname", HostName)))
        End Function

        Public Function UserSendLimitExist(ByVal UserID As Long, ByVal HostName As String) As Boolean
            Return CBool(GetValue("UserSendLimitExist", CommandType.StoredProcedure, New Pair("@UserID", UserID), New Pair("@hostname", HostName)))
        End Function

        ''' <summary>
        ''' A nonzero scalar from the procedure means the user is still inside the sending interval.
        ''' </summary>
        Public Function InSendInterval(ByVal UserID As Long) As Boolean
            Return (GetValue("InSendInterval", CommandType.StoredProcedure, New Pair("@u_id", UserID)) <> 0)
        End Function

#End Region

#Region "EXMAIL send"

        Public Function PendingExMails() As DataTable
            Return GetTable("PendingExMails", CommandType.StoredProcedure)
        End Function

        Public Function GetMX(ByVal Domain As String) As DataTable
            Return GetTable("GetMX", CommandType.StoredProcedure, New Pair("@domain", Domain))
        End Function

        ''' <summary>
        ''' Removes every cached MX row for the domain. The name sits inside a SQL string literal,
        ''' so single quotes are doubled: "o'x.com" becomes 'o''x.com'.
        ''' </summary>
        Public Sub DeleteMX(ByVal Domain As String)
            ExcuteNonQuery("Delete from tblMX where domain='" & Domain.Replace("'", "''") & "'")
        End Sub

        ''' <summary>
        ''' Adds one MX host with its preference for a domain.
        ''' </summary>
        Public Sub NewMx(ByVal Domain As String, ByVal Mx As String, ByVal Preference As Integer)
            ExecuteNonQuery("NewMX", CommandType.StoredProcedure, New Pair("@domain", Domain), New Pair("@mx", Mx), New Pair("@Preference", Preference))
        End Sub



#End Region

#Region "New mail"

        ''' <summary>
        ''' IsInbox True targets tblmail, otherwise tblMail3. This is the same inbox/other split
        ''' that GetMailSize and DelMail derive from folder 0. Unlike DelMail, this does not change
        ''' the user's Used total.
        ''' </summary>
        Public Sub DeleteMail(ByVal Id As Long, ByVal IsInbox As Boolean)

            ExcuteNonQuery("delete from " & IIf(IsInbox, "tblmail", "tblMail3") & " where id=" & Id)
        End Sub
        ''' <summary>
        ''' Returns the new mail id from the NewMail procedure. Attach is sent as 1 or 0.
        ''' </summary>
        Public Function NewMail(ByVal UserID As Long, ByVal Size As Long, ByVal FolderID As Long, ByVal Subject As String, ByVal FromName As String, ByVal FromEmail As String, ByVal Attach As Boolean) As Long

            Return CLng(ExecuteQuery(ReturnType.Long, "NewMail", CommandType.StoredProcedure, New Pair("@u_id", UserID), New Pair("@size", Size), New Pair("@folderid", FolderID), New Pair("@subject", Subject), New Pair("@fromname", FromName), New Pair("@fromemail", FromEmail), New Pair("@attach", IIf(Attach, 1, 0))))
        End Function

        ''' <summary>
        ''' "select 0" only tests existence. The result is True only when the folder id belongs to
        ''' this user, so another user's folder gives False.
        ''' </summary>
        Public Function ExistUserFolder(ByVal UserID As Long, ByVal FolderID As Long) As Boolean
            Return (GetTable("select 0 from tblUserFolder where u_id=" & UserID & " and id=" & FolderID).Rows.Count > 0)
        End Function
#End Region

#Region "rcpt info"

        ''' <summary>
        ''' Returns Nothing for a type outside the three cases instead of throwing, as GetRuleTable
        ''' would. Callers must check for Nothing before reading rows.
        ''' </summary>
        Public Function GetRuleInfoTable(ByVal RType As Rule.RuleType, ByVal RuleID As Long) As DataTable
            Select Case RType
                Case Rule.RuleType.System
                    Return GetTable("select * from tblSysRuleInfo where enabled<>0 and rule_id=" & RuleID)
                Case Rule.RuleType.Domain
                    Return GetTable("select * from tblDomainRuleInfo where enabled<>0 and rule_id=" & RuleID)
                Case Rule.RuleType.User
                    Return GetTable("select * from tblRuleInfo where enabled<>0 and rule_id=" & RuleID)
            End Select
            Return Nothing
        End Function

        ''' <summary>
        ''' System rules and domain rules are split by the inbound flag and sorted by order_no. User
        ''' rules are also sorted by order_no but are not split by direction.
        ''' </summary>
        Public Function GetSysRuleTable(ByVal Inbound As Boolean) As DataTable
            Return GetTable("select * from tblSysRule where enabled<>0 and inbound=" & IIf(Inbound, "1", "0") & " order by order_no")
        End Function

        Public Function GetDomainRuleTable(ByVal Domain As String, ByVal Inbound As Boolean) As DataTable
            Return GetTable("select * from tblDomainRule where enabled<>0 and domain=@domain and inbound=" & IIf(Inbound, "1", "0") & " order by order_no", CommandType.Text, New Pair("@domain", Domain))
        End Function

        Public Function GetUserRuleTable(ByVal UserID As Long) As DataTable
            Return GetTable("select * from tblRule where enabled<>0 and u_id=" & UserID & " order by order_no")
        End Function

        ''' <summary>
        ''' Creates the queue header for a sender and returns its id. That id is the e_id used by
        ''' NewExMailRcpt and the name of the .eml file.
        ''' </summary>
        Public Function NewExMail(ByVal UserID As Long, ByVal From As String) As Long
            Return CLng(ExecuteQuery(ReturnType.Long, "NewExMail", CommandType.StoredProcedure, New Pair("@u_id", UserID), New Pair("@from", From)))
        End Function

        ''' <summary>
        ''' Only e_id and rcpt are written. Columns such as istrying, sendcnt and warned keep
        ''' whatever defaults the table gives them.
        ''' </summary>
        Public Sub NewExMailRcpt(ByVal iEx As Long, ByVal Rcpt As String)
            ExecuteNonQuery("insert into tblExRcpt (e_id,rcpt) values(@e_id,@rcpt)", CommandType.Text, New Pair("@e_id", iEx), New Pair("@rcpt", Rcpt))
        End Sub

        ''' <summary>
        ''' Clears istrying for every recipient of the message in one domain so they can be picked
        ''' up again. Unlike UpdateExMailRcpt, it does not count an attempt or reschedule.
        ''' </summary>
        Public Sub ReleaseExMail(ByVal ExMailId As Long, ByVal Domain As String)
            ExecuteNonQuery("update tblExRcpt set isTrying=0 where e_id=" & ExMailId & " and [domain]=@domain", CommandType.Text, New Pair("@domain", Domain))
        End Sub

        Public Function GetExMailRcpts(ByVal ExMailID As Long) As DataTable
            Return GetTable("select * from tblEXRcpt where e_id=" & ExMailID)
        End Function

        ''' <summary>
        ''' Records a failed attempt for one recipient. It clears istrying, adds 1 to sendcnt,
        ''' stores the error text and sets next_send to TryInterval minutes after the database
        ''' server's current time. DateAdd with n means minutes, so 30 at 10:00 gives 10:30.
        ''' </summary>
        Public Sub UpdateExMailRcpt(ByVal ExMailID As Long, ByVal Rcpt As String, ByVal TryInterval As Integer, ByVal Err As String)
            ExecuteNonQuery("update tblExRcpt set istrying=0,sendcnt=sendcnt+1,last_err=@last_err,next_send=DateAdd(n," & TryInterval & ",GetDate()) where e_id=" & ExMailID & " and rcpt=@rcpt", CommandType.Text, New Pair("@last_err", Err), New Pair("@rcpt", Rcpt))
        End Sub

        ''' <summary>
        ''' Removes one recipient by address. It does not check whether the header is now empty,
        ''' unlike DeleteExRcpt.
        ''' </summary>
        Public Sub RemoveExMailRcpt(ByVal ExMailId As Long, ByVal Rcpt As String)
            ExecuteNonQuery("delete from tblExRcpt where e_id=" & ExMailId & " and rcpt=@rcpt", CommandType.Text, New Pair("@rcpt", Rcpt))
        End Sub

        ''' <summary>
        ''' Sets warned=1 on one recipient row.
        ''' </summary>
        Public Sub WarningExMailRcpt(ByVal ExMailId As Long, ByVal Rcpt As String)
            ExecuteNonQuery("update tblExRcpt set warned=1 where e_id=" & ExMailId & " and rcpt=@rcpt", CommandType.Text, New Pair("@rcpt", Rcpt))
        End Sub

        ''' <summary>
        ''' Sets save_ok on the header row once the message has been stored.
        ''' </summary>
        Public Sub NewExMailOK(ByVal iEx As Long)
            ExecuteNonQuery("update tblExMail set save_ok=1 where id=" & iEx, CommandType.Text)
        End Sub
#End Region



        ''' <summary>
        ''' Size is a signed delta placed in parentheses, so a negative value builds valid SQL:
        ''' -2048 gives "Used+(-2048)".
        ''' </summary>
        Public Sub UpdateUserSize(ByVal UserId As Long, ByVal Size As Long)
            ExcuteNonQuery("Update tblUser set Used=Used+(" & Size & ") where id=" & UserId)
        End Sub

        Public Function GetTotalUser() As Long
            Return CLng(GetValue("select count(*) from tblUser"))
        End Function

        Public Function GetTotalDomain() As Long
            Return CLng(GetValue("select count(*) from tblDomain"))
        End Function

        ''' <summary>
        ''' Returns True when a query against tblConfig runs, and False on any exception, including
        ''' connection failures.
        ''' </summary>
        Public Function ConnectInvalid() As Boolean
            Try
                GetValue("select top 1 * from tblConfig")
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Clears every istrying flag, so recipients left marked by an earlier run can be picked up
        ''' again. It then deletes headers that have no recipient rows left.
        ''' </summary>
        Public Sub InitExMail()
            ExecuteNoQueryBySQL("Update tblExRcpt set istrying=0 where istrying=1")
            ExecuteNoQueryBySQL("Delete from tblExMail where [id] not in (select e_id from tblExRcpt)")
        End Sub

        ''' <summary>
        ''' Unfinished broadcasts are those with no finish_date. FinishBroadcastMSG stamps the
        ''' server time, which removes the message from this list.
        ''' </summary>
        Public Function GetBroadcastMSG() As DataTable
            Return GetTable("select * from tblBroadcastMsg where finish_date is null")
        End Function

        Public Function GetUsers(ByVal Domain As String) As DataTable
            Return GetTable("select * from tblUser where domain=@domain", CommandType.Text, New Pair("@domain", Domain))
        End Function

        ''' <summary>
        ''' Enabled is tested as nonzero, so any nonzero value counts as enabled.
        ''' </summary>
        Public Function GetEnabledUsers(ByVal Domain As String) As DataTable
            Return GetTable("select * from tblUser where domain=@domain and Enabled<>0", CommandType.Text, New Pair("@domain", Domain))
        End Function

        Public Function GetUsers(ByVal Enabled As Boolean) As DataTable
            Return GetTable("select * from tblUser")
        End Function

        Public Function GetEnabledUsers() As DataTable
            Return GetTable("select * from tblUser where Enabled<>0")
        End Function

        Public Sub FinishBroadcastMSG(ByVal ID As Long)
            ExecuteNonQuery("Update tblBroadcastMsg set finish_date=getDate() where id=" & ID)
        End Sub


        Public Sub ExchangingRcpt(ByVal RcptID As Long)
            ExecuteNonQuery("ExchangingRcpt", CommandType.StoredProcedure, New Pair("@rcpt_id", RcptID))
        End Sub

        ''' <summary>
        ''' The address is turned into a number by IPValue and tested against every inclusive
        ''' begin_ip..end_ip range. Any match means the address is blacklisted.
        ''' </summary>
        Public Function InBlackList(ByVal IP As String) As Boolean
            Return (GetValue("select count(*) from tblBadSMTPIP where begin_ip<=" & Fun.Global.IPValue(IP) & " and end_ip>=" & Fun.Global.IPValue(IP)) > 0)
        End Function

        ''' <summary>
        ''' Blacklisted addresses are busy at once. Otherwise each IP has a 60-second window holding
        ''' a counter. Example with MAX_CONN_PER_IP 5: connections within one minute raise cnt from
        ''' 1 to 5, and the sixth sees 5 and is busy. Once the window is 60 seconds old, the next
        ''' connection resets cnt to 1. Database errors in the writes are swallowed and do not make
        ''' the IP busy.
        ''' </summary>
        Public Function IsBusySMTPIP(ByVal IP As String, ByVal MAX_CONN_PER_IP As Integer) As Boolean
            Dim IsBusy As Boolean = False
            Dim T As DataTable
            If InBlackList(IP) Then Return True
            ' Rows whose window started at least an hour ago are removed, so idle addresses do not
            ' pile up.
            ExecuteNoQueryBySQL("delete from tblSMTPIP where create_date<='" & Now.AddHours(-1) & "'")

            T = GetTable("select ip,cnt,create_date from tblSMTPIP where ip=@ip", CommandType.Text, New Pair("@ip", IP))
            If T.Rows.Count = 0 Then
                Try
                    ExecuteNonQuery("Insert into tblSMTPIP (ip,cnt) values(@ip,1)", CommandType.Text, New Pair("@ip", IP))
                Catch e As Exception

                End Try
            Else

                ' A window at least 60 seconds old is restarted rather than incremented.
                If DateDiff(DateInterval.Second, CDate(T.Rows(0)("create_date")), Now) >= 60 Then
                    Try
                        ExecuteNonQuery("Update tblSMTPIP set create_date=GetDate(),cnt=1 where ip=@ip", CommandType.Text, New Pair("@ip", IP))
                    Catch e As Exception

                    End Try
                Else
                    ' At the limit the counter is not raised, so it stays at the maximum until the
                    ' window ages out.
                    If CLng(T.Rows(0)("cnt")) >= MAX_CONN_PER_IP Then
                        IsBusy = True
                    Else
                        Try
                            ExecuteNonQuery("Update tblSMTPIP set cnt=cnt+1 where ip=@ip", CommandType.Text, New Pair("@ip", IP))
                        Catch e As Exception

                        End Try
                    End If
                End If
            End If
            T.Dispose()
            Return IsBusy
        End Function

        ''' <summary>
        ''' True when a trusted range containing the numeric address yields an id. No match gives
        ''' False.
        ''' </summary>
        Public Function IsTrustSMTPIP(ByVal IP As String) As Boolean
            Return (GetValue("select top 1 id from tblTrustSMTPIP where Begin_IP<=" & Fun.Global.IPValue(IP) & " and End_IP>=" & Fun.Global.IPValue(IP)) IsNot Nothing)
        End Function

        ''' <summary>
        ''' Uses the same counting scheme as IsBusySMTPIP, but rows are edited in a DataSet and
        ''' written back through an adapter with a command builder. A hit in tblBadPOPIP is busy.
        ''' Any exception, or a failed write, also returns busy.
        ''' </summary>
        Public Function IsBusyPOPIP(ByVal IP As String, ByVal MAX_CONN_PER_IP As Integer) As Boolean
            Dim IsBusy As Boolean = False

            Try
                ExecuteNoQueryBySQL("delete from tblPOPIP where create_date<='" & Now.AddHours(-1) & "'")
                Dim Conn As New SqlClient.SqlConnection(ConnStr())
                Dim DA As New SqlClient.SqlDataAdapter("select update_date from tblBadPOPIP where begin_ip<=" & Fun.Global.IPValue(IP) & " and end_ip>=" & Fun.Global.IPValue(IP), Conn)
                Dim CB As New SqlClient.SqlCommandBuilder(DA)

                Dim DS As New DataSet
                DA.Fill(DS, "badip")
                If DS.Tables(0).Rows.Count > 0 Then
                    DS.Tables(0).Rows(0).Item("update_date") = Now
                    IsBusy = True
                Else
                    ' The bad-IP table is dropped so the per-IP result becomes Tables(0). A new
                    ' adapter and builder are created so the generated commands target tblPOPIP,
                    ' not the bad-IP query.
                    DS.Tables.Remove("badip")
                    DA = New SqlClient.SqlDataAdapter("select ip,cnt,create_date from tblPOPIP where ip=@ip", Conn)
                    DA.SelectCommand.Parameters.AddWithValue("@ip", IP)
                    CB.Dispose()
                    CB = New SqlClient.SqlCommandBuilder(DA)
                    DA.Fill(DS)
                    If DS.Tables(0).Rows.Count = 0 Then
                        ' The values follow the select's column order: ip, cnt, create_date.
                        DS.Tables(0).Rows.Add(New Object() {IP, 1, Now})
                    Else
                        ' The window here is measured in minutes, with a limit of 1, rather than
                        ' the 60 seconds used by IsBusySMTPIP.
                        If DateDiff(DateInterval.Minute, CDate(DS.Tables(0).Rows(0)("create_date")), Now) >= 1 Then
                            DS.Tables(0).Rows(0).Item("create_date") = Now
                            DS.Tables(0).Rows(0).Item("cnt") = 1
                        Else
                            If CLng(DS.Tables(0).Rows(0).Item("cnt")) >= MAX_CONN_PER_IP Then
                                IsBusy = True
                            Else
                                DS.Tables(0).Rows(0).Item("cnt") = CInt(DS.Tables(0).Rows(0).Item("cnt")) + 1
                            End If
                        End If
                    End If
                    ' GetChanges is Nothing when no row was added or edited, for example when the
                    ' counter is already at the limit. In that case nothing is written.
                    If Not DS.GetChanges Is Nothing Then
                        Try
                            DA.Update(DS.GetChanges)
                        Catch e As Exception
                            IsBusy = True
                        End Try
                    End If
                End If
                Conn.Dispose()
                DA.Dispose()
                DS.Dispose()
                CB.Dispose()

            Catch e As Exception
                IsBusy = True

            End Try

            Return IsBusy
        End Function

        ''' <summary>
        ''' Generalizes IsBusyPOPIP to SMTP, POP and IMAP. IPType is compared case-insensitively,
        ''' and only these three values ever reach the table names. The names keep the caller's
        ''' casing, so "imap" gives tblimapIP and tblBadimapIP.
        ''' </summary>
        Public Function IsBusyIP(ByVal IP As String, ByVal MAX_CONN_PER_IP As Integer, ByVal IPType As String) As Boolean
            Select Case IPType.ToUpper
                Case "SMTP", "POP", "IMAP"
                Case Else
                    Throw New Exception("unknow IPType")
            End Select
            Dim tblIP As String = "tbl" & IPType & "IP"
            Dim tblBadIP As String = "tblBad" & IPType & "IP"
            Dim IsBusy As Boolean = False
            Try
                ' Removes rows for this protocol whose window started at least an hour ago.
                ExecuteNoQueryBySQL("delete from " & tblIP & " where create_date<='" & Now.AddHours(-1) & "'")
                Dim Conn As New SqlClient.SqlConnection(ConnStr())
                Dim DA As New SqlClient.SqlDataAdapter("select update_date from " & tblBadIP & " where begin_ip<=" & Fun.Global.IPValue(IP) & " and end_ip>=" & Fun.Global.IPValue(IP), Conn)
                Dim CB As New SqlClient.SqlCommandBuilder(DA)

                Dim DS As New DataSet
                DA.Fill(DS, "badip")
                If DS.Tables(0).Rows.Count > 0 Then
                    DS.Tables(0).Rows(0).Item("update_date") = Now
                    IsBusy = True
                Else
                    ' The bad-IP table is removed so the per-IP query fills Tables(0). The builder
                    ' is recreated so Update writes to tblIP.
                    DS.Tables.Remove("badip")
                    DA = New SqlClient.SqlDataAdapter("select ip,cnt,create_date from " & tblIP & " where ip=@ip", Conn)
                    DA.SelectCommand.Parameters.AddWithValue("@ip", IP)
                    CB.Dispose()
                    CB = New SqlClient.SqlCommandBuilder(DA)
                    DA.Fill(DS)
                    If DS.Tables(0).Rows.Count = 0 Then
                        DS.Tables(0).Rows.Add(New Object() {IP, 1, Now})
                    Else
                        ' A window one minute or older is restarted at 1. Otherwise cnt is checked
                        ' against MAX_CONN_PER_IP and raised by 1 when below it.
                        If DateDiff(DateInterval.Minute, CDate(DS.Tables(0).Rows(0)("create_date")), Now) >= 1 Then
                            DS.Tables(0).Rows(0).Item("create_date") = Now
                            DS.Tables(0).Rows(0).Item("cnt") = 1
                        Else
                            If CLng(DS.Tables(0).Rows(0).Item("cnt")) >= MAX_CONN_PER_IP Then
                                IsBusy = True
                            Else
                                DS.Tables(0).Rows(0).Item("cnt") = CInt(DS.Tables(0).Rows(0).Item("cnt")) + 1
                            End If
                        End If
                    End If
                    ' Only added or changed rows are sent. A write failure counts as busy, and so
                    ' does any earlier exception.
                    If Not DS.GetChanges Is Nothing Then
                        Try
                            DA.Update(DS.GetChanges)
                        Catch e As Exception
                            IsBusy = True
                        End Try
                    End If
                End If
                Conn.Dispose()
                DA.Dispose()
                DS.Dispose()
                CB.Dispose()

            Catch e As Exception
                IsBusy = True

            End Try

            Return IsBusy
        End Function



        Public Sub SendOneMail(ByVal UserID As Long)
            ExecuteNonQuery("SendOneMail", CommandType.StoredProcedure, New Pair("@u_id", UserID))
        End Sub

        ''' <summary>
        ''' Returns Nothing when no tblDomain row has this name, otherwise a Domain built from the
        ''' first row. Md5Key maps a database null to "" and Reg_IP goes through CheckNull. Every
        ''' other column is converted directly, so a null in it makes the conversion throw.
        ''' </summary>
        Public Function GetDomain(ByVal Name As String) As Domain
            Dim T As DataTable = GetTable("select * from tblDomain where [Domain]=@domain", CommandType.Text, New Pair("@domain", Name))
            If T.Rows.Count > 0 Then
                Dim D As New Domain
                With D
                    .Enabled = CBool(T.Rows(0)("Enabled"))
                    .OutDate = CDate(T.Rows(0)("out_date"))
                    .ID = CLng(T.Rows(0)("ID"))
                    .Name = CStr(T.Rows(0)("Domain"))
                    .Size = CLng(T.Rows(0)("Size"))
                    .MaxUser = CLng(T.Rows(0)("Max_User"))
                    .MD5Key = CStr(IIf(IsDBNull(T.Rows(0)("Md5Key")), "", T.Rows(0)("md5key")))
                    .ReceiveLimit = CBool(T.Rows(0)("ReceiveLimit"))
                    .ReceiveLimitDefault = CBool(T.Rows(0)("ReceiveLimitDefault"))
                    .RegEnable = CBool(T.Rows(0)("Reg_Enable"))
                    .RegIP = CStr(Fun.Global.CheckNull(T.Rows(0)("Reg_IP")))
                    .SendLimit = CBool(T.Rows(0)("SendLimit"))
                    .SendLimitDefault = CBool(T.Rows(0)("SendLimitDefault"))
                    .ShowCommonList = CBool(T.Rows(0)("Show_Common_List"))
                    .UserMaxAddresses = CInt(T.Rows(0)("UserMaxAddresses"))
                    .UserMaxRules = CInt(T.Rows(0)("UserMaxRules"))
                    .CreateDate = CDate(T.Rows(0)("Create_Date"))
                    .DeleteAfterDays = CInt(T.Rows(0)("DeleteAfterDays"))
                    .EnableChangePass = CBool(T.Rows(0)("Enable_ChangePass"))
                    .LastLogin = CDate(T.Rows(0)("Last_Login"))
                    .MaxAddresses = CInt(T.Rows(0)("maxAddresses"))
                    .MaxLeaveDay = CInt(T.Rows(0)("MaxLeaveDay"))
                    .MaxRules = CInt(T.Rows(0)("MaxRules"))

                End With

                Return D
            Else
                Return Nothing
            End If
        End Function


        ''' <summary>
        ''' Builds the user object straight from the address. Nothing in this method checks that the
        ''' user exists.
        ''' </summary>
        Public Function GetUser(ByVal Email As String) As BrisatoUser
            Dim User As New BrisatoUser(Email)

            Return User
        End Function

        Public Function GetUserInfo(ByVal Email As String) As DataTable
            Return GetTable("select * from tblUser where email=@email", CommandType.Text, New Pair("@email", Email))
        End Function

        Public Function GetDomainCName(ByVal CName As String) As DataTable
            Return GetTable("select * from tblDomainCName where cname=@cname", CommandType.Text, New Pair("@cname", CName))
        End Function

        Public Function DomainCNames(ByVal Domain As String) As DataTable
            Return GetTable("proDomainCNames", CommandType.StoredProcedure, New Pair("@domain", Domain))
        End Function



        Public Function GetMails(ByVal UserID As Long, ByVal FolderID As Long) As DataTable
            Return GetTable("proUserMails", CommandType.StoredProcedure, New Pair("@u_id", UserID), New Pair("@folder_id", FolderID))
        End Function

        ''' <summary>
        ''' Folder 0 is summed from tblMail and any other folder from tblMail3. isnull turns an
        ''' empty folder's null sum into 0.
        ''' </summary>
        Public Function GetMailSize(ByVal UserID As Long, ByVal FolderID As Long) As Long
            Return CLng(GetValue("select isnull(sum(Size),0) from " & IIf(FolderID = 0, "tblMail", "tblMail3") & " where u_id=" & UserID & " and folder_id=" & FolderID))
        End Function

        ''' <summary>
        ''' Stamps Last_Login with the database server's time.
        ''' </summary>
        Public Sub UpdateUserLoginTime(ByVal UserID As Long)
            ExcuteNonQuery("Update tblUser set Last_Login=GetDate() where id=" & UserID)
        End Sub

        ''' <summary>
        ''' Deletes the mail from tblMail when FolderID is 0 and from tblMail3 otherwise, matching
        ''' on user, mail id and folder. It then lowers Used by MailSize through a negative delta,
        ''' so the caller must pass the size recorded for that mail.
        ''' </summary>
        Public Sub DelMail(ByVal UserID As Long, ByVal MailID As Long, ByVal MailSize As Long, ByVal FolderID As Long)
            If FolderID = 0 Then
                ExecuteNoQueryBySQL("delete from tblMail where id=" & MailID & " and u_id=" & UserID & " and Folder_ID=" & FolderID)
            Else
                ExecuteNoQueryBySQL("delete from tblMail3 where id=" & MailID & " and u_id=" & UserID & " and Folder_ID=" & FolderID)
            End If
            UpdateUserSize(UserID, -1 * MailSize)
        End Sub


    End Module

End Namespace
