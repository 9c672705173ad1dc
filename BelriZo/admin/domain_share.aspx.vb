' Lets an administrator manage the alternate names (CNames) of one existing domain. On first load
' the domain is read from the query string and checked against tblDomain; if it exists, its stored
' names from tblDomainCName fill the list box. Add and Delete change only the list box, and
' nothing reaches the database until Save. Save replaces every stored name for the domain with the
' listed names that pass validation and are not already used elsewhere. It then sends the
' administrator back to this page with the same domain, so the list is reloaded from the database.
Imports BrisaTo

Partial Class Domain_Share
    Inherits PageBaseAdmin

    Protected Shadows ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected Shadows ReadOnly Property ApplicationInstance() As BelriZo.Global
        Get
            Return CType(Context.ApplicationInstance, BelriZo.Global)
        End Get
    End Property

#Region " Web Form Designer Generated Code "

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
        'Put user code to initialize the page here
        If Not Page.IsPostBack Then
            Dim ld As New LocalDataInterface

            Me.btnDelete.Text = Me.GetFieldValue("DELETE")
            Me.Button1.Text = Me.GetFieldValue("ADD")
            Me.Button2.Text = Me.GetFieldValue("SAVE")
            Me.Button3.Text = Me.GetFieldValue("CANCEL")
            Me.lblTitle.Text = Me.GetFieldValue("DOMAIN_CNAME")

            Dim domain As String = Request.QueryString("domain")
            ' The domain value is passed as a parameter, never concatenated. An empty result means
            ' the domain is unknown, and the page reports it through Globals.EndOut.
            Dim dt As DataTable = CType(ld.DalCommands.ExecuteQuery(ReturnType.DataSet, "select * from tblDomain where [domain]=@domain", CommandType.Text, New Pair("@domain", domain)), DataSet).Tables(0)
            If dt.Rows.Count = 0 Then
                Globals.EndOut(Me.GetFieldValue("DOMAIN_NOT_EXISTED"))
            Else
                Me.lblDomain.Text = domain

                ' dt is reused for the name rows. The column is read as "cname" below, because
                ' DataTable column lookup by name ignores case.
                dt = ld.GetTable("select CName from tblDomainCName where [domain]=@domain", CommandType.Text, New Pair("@domain", domain))
                Dim i As Integer
                For i = 0 To dt.Rows.Count - 1
                    Me.lstCName.Items.Add(dt.Rows(i).Item("cname"))
                Next
            End If

        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim domainname As String = txtCName.Text.Trim

        If domainname = "" Then
            Globals.EndOut(Me.GetFieldValue("DOMAIN_NAME_REQ"))
        ElseIf Not BrisaTo.Fun.Global.IsEmail("abc@" + domainname) Then
            Globals.EndOut(Me.GetFieldValue("INVALID_DOMAIN_NAME"))
        Else
            ' The box is cleared before the duplicate check, so a duplicate entry also empties it.
            txtCName.Text = ""
            Dim i As Integer
            For i = 0 To lstCName.Items.Count - 1
                ' The comparison ignores case, so "Mail.Test" matches "mail.test". A duplicate is
                ' skipped silently, and the list is left unchanged.
                If String.Compare(domainname, lstCName.Items(i).Text, True) = 0 Then
                    Exit Sub
                End If
            Next
            lstCName.Items.Add(domainname)
        End If
    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        With lstCName
            If .SelectedIndex >= 0 Then
                ' Removes the entry from the list only; the stored row disappears when Save
                ' rewrites the whole set. With no selection, nothing happens.
                .Items.RemoveAt(.SelectedIndex)
            End If
        End With
    End Sub

    Private Sub lstCName_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstCName.SelectedIndexChanged
        Me.btnDelete.Enabled = True
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim ld As New LocalDataInterface
        Dim msg As String = ""
        ' The domain comes from the label filled in Page_Load, not from the query string.
        Dim domainname As String = Me.lblDomain.Text

        If ld.GetValue("select count(*) from tblDomain where domain=@domain", CommandType.Text, New Pair("@domain", domainname)) = 0 Then
            Globals.EndOut(Me.GetFieldValue("DOMAIN_NOT_EXISTED"))
        End If

        ' Every existing name for the domain is deleted first, so the list box becomes the
        ' complete set. Names removed from the list are not reinserted.
        ld.DalCommands.ExecuteNonQuery("delete from tblDomainCName where domain=@domain", CommandType.Text, New Pair("@domain", domainname))

        Dim i As Integer
        With Me.lstCName

            For i = 0 To .Items.Count - 1
                ' Each item is validated again. Items that fail are neither inserted nor reported,
                ' so they are lost after the delete above.
                If BrisaTo.Fun.Global.IsEmail("abc@" & .Items(i).Text) Then
                    ' A name is rejected if any domain already uses it as a CName, or if it is
                    ' itself a domain. This domain's own rows were deleted above, so only other
                    ' domains count here. Or evaluates both queries.
                    If ld.GetValue("select count(*) from tblDomainCName where cname=@cname", CommandType.Text, New Pair("@cname", .Items(i).Text)) > 0 Or ld.GetValue("select count(*) from tblDomain where domain=@domain", CommandType.Text, New Pair("@domain", .Items(i).Text)) > 0 Then
                        msg &= IIf(msg <> "", "<br>", "") & Me.GetFieldValue("DOMAIN_EXISTED") & "(" & .Items(i).Text & ")"
                    Else
                        ld.DalCommands.ExecuteNonQuery("Insert into tblDomainCName (domain,cname) values(@domain,@cname)", CommandType.Text, New Pair("@domain", domainname), New Pair("@cname", .Items(i).Text))
                    End If
                End If
            Next
        End With

        ' The success text is followed by the collected conflicts, each as the DOMAIN_EXISTED text
        ' plus the name in brackets. The target URL reopens this page for the same domain.
        Globals.HintTo(Me.GetFieldValue("SAVE_OK") & IIf(msg <> "", "<br><br>" & msg, ""), Globals.VPath() + "/admin/domain_share.aspx?domain=" & domainname)
    End Sub


End Class
