' Lets a mailbox user view and change personal mail options kept in one tblUser row. On the first
' request, Page_Load labels the controls through GetFieldValue, reads the user's row by UserID and
' sets the text boxes, check boxes and radio buttons from it. On a postback, the same method
' checks the page size, turns the radio choices back into numbers, writes all eight columns in one
' parameterised update and redirects to setup.aspx. The radios and columns share fixed codes:
' noticeto is 0, 1 or 2, and delgonext is read as a boolean.
Imports System.Web.SessionState
Imports BrisaTo


Public Class UserOption
    Inherits PageBaseMailbox
    Implements IRequiresSessionState

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: Web 窗体设计器要求该调用。
        InitializeComponent()
    End Sub

#End Region


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim db As New LocalDataInterface
        If Not IsPostBack Then
            Label1.Text = GetFieldValue("USER_OPTION_TITLE_1")
            Label2.Text = GetFieldValue("USER_OPTION_TITLE_2")
            Label3.Text = GetFieldValue("USER_OPTION_TITLE_3")
            Label4.Text = GetFieldValue("USER_OPTION_TITLE_4")
            Label5.Text = GetFieldValue("USER_OPTION_TITLE_5")

            lblTitle.Text = GetFieldValue("PARAMETERS")
            Button1.Text = GetFieldValue("OK")
            Me.btnCancel.Text = GetFieldValue("CANCEL")

            lblPageSize.Text = GetFieldValue("USER_OPTION_PAGESIZE")
            ' The range validator shows the page-size label text as its error text.
            RangeValidator1.Text = lblPageSize.Text
            optDelGoFolder.Text = GetFieldValue("USER_OPTION_ACT_1")
            optDelGoNext.Text = GetFieldValue("USER_OPTION_ACT_2")

            chkViewName.Text = GetFieldValue("USER_OPTION_1")
            chkSaveSent.Text = GetFieldValue("USER_OPTION_2")
            chkAddOrigin.Text = GetFieldValue("USER_OPTION_3")

            optNotice0.Text = GetFieldValue("USER_OPTION_REPLY_1")
            optNotice1.Text = GetFieldValue("USER_OPTION_REPLY_2")
            optNotice2.Text = GetFieldValue("USER_OPTION_REPLY_3")

            chkShowAddress.Text = GetFieldValue("ENABLED")

            ' Only the first row is read, so the user's row has to exist. These are the same
            ' columns that the update below writes back.
            Dim dt As DataTable = db.GetTable("select showaddress,viewcount,savesent,addorigin,viewname,delgonext,reprefix,noticeto from tblUser where id=" & UserID)
            txtViewCount.Text = CStr(dt.Rows(0).Item("viewcount"))
            chkSaveSent.Checked = CBool(dt.Rows(0).Item("savesent"))
            chkAddOrigin.Checked = CBool(dt.Rows(0).Item("addorigin"))
            chkViewName.Checked = CBool(dt.Rows(0).Item("viewname"))
            chkShowAddress.Checked = CBool(dt.Rows(0).Item("showaddress"))

            ' delgonext chooses between the two delete-behaviour radios, so exactly one of them
            ' ends up checked.
            If CBool(dt.Rows(0).Item("delgonext")) Then
                optDelGoNext.Checked = True
            Else
                optDelGoFolder.Checked = True
            End If

            txtRePrefix.Text = CStr(dt.Rows(0).Item("reprefix"))

            ' Stored values other than 0, 1 or 2 fall back to the first option. For example, 5
            ' selects optNotice0.
            Select Case dt.Rows(0).Item("NoticeTo")
                Case 0
                    optNotice0.Checked = True
                Case 1
                    optNotice1.Checked = True
                Case 2
                    optNotice2.Checked = True
                Case Else
                    optNotice0.Checked = True
            End Select
            ' Leaving here keeps the first load from reaching the save code below.
            Exit Sub
        End If

        Dim NoticeTo As Integer
        ' For example, "abc" fails the numeric check, and "150" passes it but fails the 1 to 100
        ' range check.
        If Not IsNumeric(txtViewCount.Text) Then
            Call EndOut("在显示邮件数处只能输入数字")
        Else
            Dim size As Integer = CInt(txtViewCount.Text)
            If size < 1 Or size > 100 Then Call EndOut("每页显示邮件数只能在1到100之间！")
        End If

        ' Maps the chosen radio back to the 0, 1 and 2 codes read on the first load. If no radio
        ' is selected, the code is 0.
        If optNotice1.Checked Then
            NoticeTo = 1
        ElseIf optNotice2.Checked Then
            NoticeTo = 2
        Else
            NoticeTo = 0
        End If
        Dim p() As Pair
        Try
            ' delgonext is written as 1 or 0, while the check box options are passed as booleans.
            p = New Pair() {New Pair("@viewcount", CInt(txtViewCount.Text)), _
            New Pair("@savesent", chkSaveSent.Checked), _
            New Pair("@addorigin", chkAddOrigin.Checked), _
            New Pair("@viewname", chkViewName.Checked), _
            New Pair("@delgonext", IIf(optDelGoNext.Checked, 1, 0)), _
            New Pair("@reprefix", txtRePrefix.Text), _
            New Pair("@noticeto", NoticeTo), _
            New Pair("@showAddress", chkShowAddress.Checked)}
            db.DalCommands.ExecuteNonQuery("Update tblUser set viewcount=@viewcount,savesent=@savesent,showAddress=@showAddress,addorigin=@addorigin,viewname=@viewname,delgonext=@delgonext,reprefix=@reprefix,noticeto=@noticeto where id=" & UserID, CommandType.Text, p)

            ' Redirect ends the response by raising ThreadAbortException. The filter below lets
            ' that exception pass, so a successful save is not reported as a failure.
            Response.Redirect("setup.aspx")
        Catch ex As Exception When Not TypeOf ex Is Threading.ThreadAbortException
            Call EndOut2("保存失败: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Saving is done in Page_Load, which runs on this postback before this handler.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
    End Sub

End Class
