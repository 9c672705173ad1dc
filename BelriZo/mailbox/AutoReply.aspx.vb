Partial Class auto_reply
        Inherits PageBaseMailbox

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    ''' <summary>
    ''' InitializeComponent has an empty body, so this Init handler sets up nothing beyond making
    ''' the call.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '不要删除或移动下面的行。
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Hides the base Profile with one typed as DefaultProfile; CType throws InvalidCastException
    ''' if the context profile is of another type.
    ''' </summary>
    Protected Overloads ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected Overloads ReadOnly Property ApplicationInstance() As BelriZo.Global
        Get
            Return CType(Context.ApplicationInstance, BelriZo.Global)
        End Get
    End Property

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim db As New LocalDataInterface
        ' A postback saves the settings; a first request fills the labels and loads the stored
        ' values.
        If IsPostBack Then
            Dim bEnabled As Boolean = optEnabled.Checked
            ' Trimming makes whitespace-only input count as empty for the check below, and the
            ' text is stored without outer spaces.
            Dim sText As String = txtReply.Text.Trim
            ' Turning the reply on needs text; turning it off allows empty text.
            If bEnabled And sText = "" Then
                Globals.EndOut(GetFieldValue("MARKED_REQ"))
            ElseIf System.Text.Encoding.Default.GetByteCount(sText) > 2000 Then
                Globals.EndOut(GetFieldValue("AUTO_REPLY_TEXT_LEN"))
            End If
            ' Both values are bound as parameters, while the row is picked by concatenating UserID
            ' into the WHERE clause.
            db.DalCommands.ExecuteNonQuery("update tblUser set auto_reply=@enabled,reply_text=@reply where id=" & UserID, CommandType.Text, New Pair() {New Pair("@enabled", bEnabled), New Pair("@reply", sText)})
            Response.Redirect("setup.aspx")
        Else
            lblTitle.Text = GetFieldValue("AUTO_REPLY")
            lblAutoReply.Text = GetFieldValue("AUTO_REPLY")
            lblReplyText.Text = GetFieldValue("CONTENT")
            optEnabled.Text = GetFieldValue("ENABLED")
            optDisabled.Text = GetFieldValue("DISABLED")
            Button1.Text = GetFieldValue("OK")
            btnCancel.Text = GetFieldValue("CANCEL")
            lblIntro.Text = GetFieldValue("AUTO_REPLY_INTRO")
            Dim drConfig As SqlClient.SqlDataReader
            ' If no row matches, the controls keep their markup defaults and neither option is set
            ' here.
            drConfig = db.GetReader("select auto_reply,reply_text from tblUser where id=" & UserID)
            If drConfig.Read Then
                txtReply.Text = Globals.CheckNull(drConfig("reply_text"))
                ' Any stored value other than True selects the disabled option.
                If drConfig("auto_reply") = True Then
                    optEnabled.Checked = True
                Else
                    optDisabled.Checked = True
                End If
            End If
            ' The reader is closed whether or not a row was read.
            drConfig.Close()
        End If
    End Sub

End Class
