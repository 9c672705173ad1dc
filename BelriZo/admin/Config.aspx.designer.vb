Option Strict On
Option Explicit On


Partial Public Class admin_Config

    '''<summary>
    '''Common_ConnString 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents Common_ConnString As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Common_Domain 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents Common_Domain As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Common_HostName 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents Common_HostName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Common_HostID 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents Common_HostID As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Common_Note_Size 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents Common_Note_Size As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Common_AntivirusType 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents Common_AntivirusType As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Common_AntivirusPath 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents Common_AntivirusPath As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Common_ScanAttach 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents Common_ScanAttach As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''Common_MaxScanSize 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents Common_MaxScanSize As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Pop3_Port 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents Pop3_Port As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Pop3_MaxThread 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents Pop3_MaxThread As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Pop3_MaxError 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents Pop3_MaxError As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Pop3_MaxWait 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents Pop3_MaxWait As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Pop3_LogToText 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents Pop3_LogToText As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''Pop3_Max_Login_Count 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents Pop3_Max_Login_Count As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Pop3_Max_Conn_Per_IP 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents Pop3_Max_Conn_Per_IP As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Pop3_LogPath 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents Pop3_LogPath As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''SMTP_Port 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents SMTP_Port As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Smtp_MaxThread 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents Smtp_MaxThread As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''SMTP_MaxError 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents SMTP_MaxError As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''SMTP_MaxWait 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents SMTP_MaxWait As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''SMTP_LogToText 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents SMTP_LogToText As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''SMTP_Max_Login_Count 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents SMTP_Max_Login_Count As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''SMTP_Max_Conn_Per_IP 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents SMTP_Max_Conn_Per_IP As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''SMTP_MaxExThread 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents SMTP_MaxExThread As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''SMTP_LogExToText 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents SMTP_LogExToText As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''SMTP_mxTimeout 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents SMTP_mxTimeout As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''SMTP_MaxSessionSendTimes 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents SMTP_MaxSessionSendTimes As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''SMTP_MaxRcpt 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents SMTP_MaxRcpt As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Smtp_MaxMailSize 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents Smtp_MaxMailSize As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Smtp_FirstDelay 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents Smtp_FirstDelay As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Smtp_SecondDelay 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents Smtp_SecondDelay As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Smtp_ThirdDelay 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents Smtp_ThirdDelay As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Smtp_OthersDelay 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents Smtp_OthersDelay As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Smtp_Warning 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents Smtp_Warning As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''SMTP_Giveup 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents SMTP_Giveup As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''SMTP_HeloDomain 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents SMTP_HeloDomain As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''SMTP_DNS 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents SMTP_DNS As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''SMTP_DnsCache 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents SMTP_DnsCache As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''SMTP_LogCmds 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents SMTP_LogCmds As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''SMTP_LogPath 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents SMTP_LogPath As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Smtp_EnableSendInterval 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents Smtp_EnableSendInterval As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''SMTP_EnableRBL 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents SMTP_EnableRBL As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''SMTP_RblHost 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents SMTP_RblHost As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''SMTP_RBLAction 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents SMTP_RBLAction As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''SMTP_ReturnMsgSubject 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents SMTP_ReturnMsgSubject As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''SMTP_ReturnTemplet 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents SMTP_ReturnTemplet As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''SMTP_WarningMsgSubject 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents SMTP_WarningMsgSubject As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''SMTP_WarningTemplet 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents SMTP_WarningTemplet As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''SMTP_VirusTemplet 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents SMTP_VirusTemplet As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Button1 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents Button1 As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Button2 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents Button2 As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''form1 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''Profile 属性。
    '''</summary>
    '''<remarks>
    '''自动生成的属性。
    '''</remarks>
    Protected ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    '''<summary>
    '''ApplicationInstance 属性。
    '''</summary>
    '''<remarks>
    '''自动生成的属性。
    '''</remarks>
    Protected ReadOnly Property ApplicationInstance() As Global.BelriZo.Global
        Get
            Return CType(Me.Context.ApplicationInstance, Global.BelriZo.Global)
        End Get
    End Property
End Class
