' Handles the folder action named by the "act" request value. "new" adds a tblUserFolder row and
' creates a directory named after the new row's id under Path. "rename" changes the name of one of
' the current user's folders. "del" removes a folder together with its mail rows and directory,
' then gives its space back in tblUser.used. Any other act value, including none, goes straight to
' the redirect to Folder.aspx.
Partial Public Class Folder_X
    Inherits PageBaseMailbox
    Implements System.Web.SessionState.IRequiresSessionState

#region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim d As New LocalDataInterface
        Dim act As String
        act = Request("act")
        Dim dr As SqlClient.SqlDataReader
        Dim fname As String
        Dim folderID As Long
        If act = "new" Then
            fname = Trim(Request("fname"))
            If fname = "" Then
                EndOut(GetFieldValue("FOLDER_NAME_REQ"))
            End If
            ' The duplicate check covers only this user's folders, so another u_id may already use
            ' the same name.
            dr = d.DalCommands.ExecuteQuery(ReturnType.DataReader, "select * from tblUserFolder where u_id=" & UserID & " and folder_name=@folder_name", CommandType.Text, New Pair("@folder_name", fname))
            If dr.Read Then
                dr.Close()
                EndOut(String.Format(GetFieldValue("EXIST_FOLDER"), fname))
            End If
            dr.Close()
            d.DalCommands.ExecuteNonQuery("insert into tblUserFolder (u_id,folder_name) values(@u_id,@folder_name)", CommandType.Text, New Pair("@u_id", UserID), New Pair("@folder_name", fname))
            ' The insert returns no id, so the id is read back by user and name; the duplicate
            ' check above is what lets that pair point to the row just added.
            folderID = CLng(d.DalCommands.ExecuteQuery(ReturnType.SingleValue, "select id from tblUserFolder where u_id=" & UserID & " and folder_name=@folder_name", CommandType.Text, New Pair("@folder_name", fname)))
            ' The directory is named by the numeric id, for example id 42 gives Path\42, and the
            ' "del" branch removes it by the same name.
            IO.Directory.CreateDirectory(Path & "\" & CStr(folderID))
        ElseIf act = "rename" Then
            fname = Trim(Request("fname"))
            folderID = CLng(Request("folder"))
            If fname = "" Then
                EndOut(GetFieldValue("FOLDER_NAME_REQ"))
            End If
            ' The check covers all of the user's folders, including the one being renamed, so
            ' renaming a folder to its current name also gets the EXIST_FOLDER message.
            dr = d.DalCommands.ExecuteQuery(ReturnType.DataReader, "select * from tblUserFolder where u_id=" & UserID & " and folder_name=@folder_name", CommandType.Text, New Pair("@folder_name", fname))
            If dr.Read Then
                dr.Close()
                EndOut(String.Format(GetFieldValue("EXIST_FOLDER"), fname))
            End If
            dr.Close()
            ' The u_id condition limits the update to this user's rows; an id owned by another
            ' user updates zero rows.
            d.DalCommands.ExecuteNonQuery("update tblUserFolder set folder_name=@folder_name where id=" & folderID & " and u_id=" & UserID, CommandType.Text, New Pair("@folder_name", fname))
        ElseIf act = "del" Then
            folderID = CLng(Request("folder"))
            Dim used As Long
            ' Ids of zero or below are treated as system folders and get SYS_FOLDER_ALERT instead
            ' of being deleted.
            If folderID <= 0 Then
                EndOut(String.Format(GetFieldValue("SYS_FOLDER_ALERT"), fname))
            Else
                dr = d.DalCommands.ExecuteQuery(ReturnType.DataReader, "select * from tblUserFolder where id=" & folderID & " and u_id=" & UserID)
                If Not dr.Read Then
                    dr.Close()
                    EndOut(String.Format(GetFieldValue("NO_EXIST_FOLDER"), fname))
                End If
                dr.Close()
                ' The size total has to be read before the mail rows are deleted below, since
                ' afterwards there is nothing left to sum.
                dr = d.GetReader("select sum(size) from tblMail3 where u_id=" & UserID & " and folder_id=" & folderID)
                If dr.Read Then
                    ' SUM over no matching rows gives NULL, which is mapped to 0 here so that the
                    ' quota update is skipped.
                    used = CLng(IIf(IsDBNull(dr.Item(0)), 0, dr.Item(0)))
                Else
                    used = 0
                End If
                dr.Close()
                d.DalCommands.ExecuteNonQuery("delete from tblMail3 where u_id=" & UserID & " and folder_id=" & folderID)
                d.DalCommands.ExecuteNonQuery("delete from tblUserFolder where id=" & folderID)
                If used > 0 Then
                    ' For example, a total of 1500 lowers this user's tblUser.used by 1500.
                    d.DalCommands.ExecuteNonQuery("update tblUser set used=used-" & used & " where id=" & UserID)
                End If
                ' The existence check skips a folder that has no directory, and True makes Delete
                ' also remove any files and subdirectories inside it.
                If IO.Directory.Exists(Path & "\" & folderID) Then
                    IO.Directory.Delete(Path & "\" & folderID, True)
                End If
            End If
        End If
        d = Nothing
        Response.Redirect("Folder.aspx")
    End Sub

End Class
