' Lets the signed-in user list, add, rename and delete address groups stored in tblAddressGroup,
' with every query restricted to the user's UserID. Selecting a list entry copies the group's id
' into a label and its name into a text box. The Modify and Delete buttons read both from there.
' Add and Modify reject empty or duplicate names by ending the response with a localized message.
' After a successful change each handler redirects to the page's own path, so the next request is
' a fresh non-postback load that rebuilds the list.
Option Strict Off
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Configuration.ConfigurationSettings
Imports brisato.dal

Partial Class mailbox_Address_group

    Inherits PageBaseMailbox

    ''' <summary>
    ''' Shadows the base members so the page gets the current context's profile and application
    ''' object with their concrete types.
    ''' </summary>
    Protected Shadows ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return MyBase.Context.Profile
        End Get
    End Property
    Protected Shadows ReadOnly Property ApplicationInstance() As BelriZo.Global
        Get
            Return CType(MyBase.Context.ApplicationInstance, BelriZo.Global)
        End Get
    End Property

    Protected Sub btnModify_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnModify.Click
        Dim groupname As String
        Dim groupid As Long
        Dim iRecordCount As Integer
        ' Nothing happens until a group has been selected. The numeric check guards both the CLng
        ' conversion and the id that is appended to the query text.
        If lblGroupID.Text <> "" AndAlso IsNumeric(lblGroupID.Text) Then

            groupname = txtGroupName2.Text
            groupid = CLng(lblGroupID.Text)
            If groupname <> "" Then

                Dim brisato1 As New LocalDataInterface

                ' The duplicate check leaves out the group's own id, so saving an unchanged name
                ' passes. For example, with groups 3 "Friends" and 5 "Work", renaming 5 to
                ' "Friends" finds row 3 and is rejected, while renaming 3 to "Friends" finds no
                ' row and the update goes ahead.
                iRecordCount = brisato1.GetTable("select * from tblAddressGroup where u_id=" & UserID & " and group_name=@group_name and id<>" & groupid, CommandType.Text, New Pair() {New Pair("@group_name", groupname)}).Rows.Count

                If iRecordCount = 0 Then
                    brisato1.DalCommands.ExecuteNonQuery("Update tblAddressGroup Set group_name=@group_name where u_id=" & UserID & " and id=" & groupid, CommandType.Text, New Pair() {New Pair("@group_name", groupname)})
                    ' Redirecting gives a non-postback request, so Page_Load reloads the list with
                    ' the new name.
                    Response.Redirect(Request.Url.AbsolutePath)
                Else
                    Globals.EndOut(GetFieldValue("GROUP_NAME_EXISTED"))
                End If
            Else
                Globals.EndOut(GetFieldValue("EMPTY_GROUP_NAME"))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stores the selected group's id and name where btnModify_Click and btnDelete_Click expect
    ''' them.
    ''' </summary>
    Protected Sub ListBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged
        With Me.ListBox1
            lblGroupID.Text = .SelectedItem.Value
            txtGroupName2.Text = .SelectedItem.Text
        End With
    End Sub

    Protected Sub btnNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNew.Click
        Dim groupname As String
        Dim iRecordCount As Integer
        groupname = txtGroupName1.Text
        If groupname = "" Then
            Globals.EndOut(GetFieldValue("EMPTY_GROUP_NAME"))
        Else
            Dim brisato1 As New LocalDataInterface
            ' Names must be unique per user, so any existing row with the same name for this
            ' UserID blocks the insert.
            iRecordCount = brisato1.GetTable("select * from tblAddressGroup where u_id=" & UserID & " and group_name=@group_name", CommandType.Text, New Pair() {New Pair("@group_name", groupname)}).Rows.Count
            If iRecordCount = 0 Then
                brisato1.DalCommands.ExecuteNonQuery("Insert Into tblAddressGroup (u_id,group_name) values(" & UserID & ",@group_name)", CommandType.Text, New Pair() {New Pair("@group_name", groupname)})
                Response.Redirect(Request.Url.AbsolutePath)
            Else
                Globals.EndOut(GetFieldValue("GROUP_NAME_EXISTED"))
            End If
        End If
    End Sub

    Private Sub PageLoad2()

    End Sub

    ''' <summary>
    ''' The list and button captions are set only on the first request. On postbacks they come back
    ''' from view state, which keeps the selection that the handlers depend on.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then
            With Me.ListBox1
                Dim i As Integer
                .Items.Clear()
                Dim brisato1 As New LocalDataInterface
                Dim rsContact As DataTable
                rsContact = brisato1.GetTable("select * from tblAddressGroup where u_id=" & UserID & " order by Group_name")
                ' Each item's text is the group name and its value is the row id, which is the
                ' value later read back into lblGroupID.
                For i = 0 To rsContact.Rows.Count - 1
                    .Items.Add(New ListItem(CType(rsContact.Rows(i)("group_name"), String), CType(rsContact.Rows(i)("id"), String)))
                Next
                rsContact.Dispose()
            End With

            Me.btnNew.Text = GetFieldValue("ADD")
            Me.btnModify.Text = GetFieldValue("MODIFY")
            Me.btnDelete.Text = GetFieldValue("DELETE")
            Me.btnReturn.Text = GetFieldValue("RETURN")
            Me.lblTitle.Text = GetFieldValue("ADDRESS_GROUP")
        End If
    End Sub

    ''' <summary>
    ''' The delete also filters on u_id, so a group id that belongs to another user matches no row.
    ''' </summary>
    Protected Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        Dim groupid As String
        If lblGroupID.Text <> "" AndAlso IsNumeric(lblGroupID.Text) Then
            groupid = lblGroupID.Text
            Dim brisato1 As New LocalDataInterface
            brisato1.DalCommands.ExecuteNonQuery("delete from tblAddressGroup where id=" & groupid & " and u_id=" & UserID)
            Response.Redirect(Request.Url.AbsolutePath)
        End If
    End Sub

End Class
