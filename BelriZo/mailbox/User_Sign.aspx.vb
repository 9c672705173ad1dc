' Creates or edits one of the current user's signatures. On first load it localises the labels
' and, if a positive id is given, fills the form from that row. The id is kept in lblID, so on
' postback zero means insert and anything else means update. Before writing, it checks the
' required fields, the per-user cap and that the name is unique. It then clears the default flag
' on the user's other signatures when needed and redirects to the list.
Imports System.Data.SqlClient
Imports BrisaTo.Data.SqlClient
Partial Public Class User_Sign
    Inherits PageBaseMailbox
#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub


    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: Web 窗体设计器要求此方法调用
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim objDal As New LocalDataInterface
        If IsPostBack = False Then
            lblName.Text = GetFieldValue("NAME")
            lblContent.Text = GetFieldValue("CONTENT")
            lblTitle.Text = GetFieldValue("SIGNATURE")
            btnOk.Text = GetFieldValue("OK")
            btnCancel.Text = GetFieldValue("CANCEL")
            chkDefault.Text = GetFieldValue("DEFAULT")
            lblRemark.Text = GetFieldValue("SIGN_REMARK")

            ' id is a Long that stays 0 when the query has no id, which marks a new signature.
            Dim datTable As DataTable, id&
            If Request("id") <> "" Then id = CLng(Request("id"))
            ' lblID carries the id across the postback, where the value read back picks insert or
            ' update.
            lblID.Text = CStr(id)
            If id > 0 Then
                ' Filtering on u_id as well as id means another user's signature id returns no
                ' rows and ends in NOT_EXIST.
                datTable = objDal.GetTable("select * from tblUserSign where id=" & id & " and u_id=" & UserID)
                If datTable.Rows.Count > 0 Then
                    ' Only sign_content goes through CheckNull; sign_name and isDefault are cast
                    ' directly, so they are expected to be non-null.
                    txtSignature.Text = CheckNull(datTable.Rows(0)("sign_content"))
                    txtSignName.Text = CType(datTable.Rows(0)("sign_name"), String)
                    chkDefault.Checked = CType(datTable.Rows(0)("isDefault"), Boolean)
                Else
                    EndOut(GetFieldValue("NOT_EXIST"))
                End If
                datTable.Dispose()
                datTable = Nothing
            End If
        Else
            ' Name and content are both required, and neither is trimmed for this check, so a
            ' single space passes.
            If txtSignName.Text = "" Or txtSignature.Text = "" Then EndOut(GetFieldValue("SIGN_NAME_CON_REQ"))
            Dim id& = CLng(lblID.Text)
            If id = 0 Then
                ' A user keeps at most 500 signatures.
                If objDal.GetValue("select count(*) from tblUserSign where u_id=" & UserID) >= 500 Then
                    EndOut(GetFieldValue("TOO_MANY_SIGN"))
                ElseIf objDal.Exists("select * from tblUserSign where u_id=" & UserID & " and sign_name=@sign_name", CommandType.Text, New Pair("@sign_name", txtSignName.Text)) Then
                    EndOut(String.Format(GetFieldValue("KEY_EXIST"), txtSignName.Text))
                End If
                ' Content is trimmed but the name is not, so the stored name matches the text used
                ' in the uniqueness check.
                objDal.DalCommands.ExecuteNonQuery("Insert into tblUsersign (u_id,sign_name,sign_content,isDefault) values(@u_id,@sign_name,@signature,@isDefault)", CommandType.Text, New Pair("@signature", txtSignature.Text.Trim), New Pair("@sign_name", txtSignName.Text), New Pair("@isDefault", chkDefault.Checked), New Pair("@u_id", UserID))
            Else
                ' Excluding the row's own id lets an update keep its current name while still
                ' rejecting a name used by another signature.
                If objDal.Exists("select * from tblUserSign where u_id=" & UserID & " and id<>" & id & " and sign_name=@sign_name", CommandType.Text, New Pair("@sign_name", txtSignName.Text)) Then EndOut(String.Format(GetFieldValue("KEY_EXIST"), txtSignName.Text))
                ' The update is scoped by u_id too, so only the user's own row can change.
                objDal.DalCommands.ExecuteNonQuery("update tblUsersign set sign_name=@sign_name,sign_content=@signature,isDefault=@isDefault where id=" & id & " and u_id=" & UserID, CommandType.Text, New Pair("@signature", txtSignature.Text.Trim), New Pair("@sign_name", txtSignName.Text), New Pair("@isDefault", chkDefault.Checked))
            End If
            ' A user has one default signature, the one Compose inserts.
            If chkDefault.Checked Then objDal.DalCommands.ExecuteNonQuery("update tblUserSign set isDefault=0 where u_id=" & UserID & " and sign_name<>@sign_name", CommandType.Text, New Pair("@sign_name", txtSignName.Text))
            ' The default-clearing step before this matches other rows by name rather than id,
            ' which works only because names were kept unique per user above.
            Response.Redirect("User_Sign_List.aspx")
        End If
        objDal = Nothing
    End Sub


End Class
