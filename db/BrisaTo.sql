-- BrisaTo mail system: database schema (SQL Server / T-SQL).
-- Tables, the scalar function dbo.funUserUsed, the stored procedures the web pages and the
-- BrisaTo library call, and the one seed row (system administrator password "admin").

CREATE TABLE [dbo].[tblConfig] (
    [FieldName] nvarchar(50) PRIMARY KEY NOT NULL,
    [FieldValue] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tblDomain] (
    [id] int IDENTITY(1,1) PRIMARY KEY NOT NULL,
    [domain] nvarchar(255) NOT NULL,
    [pass] nvarchar(100) NOT NULL,
    [size] bigint NOT NULL DEFAULT (-1),
    [max_user] int NOT NULL DEFAULT (-1),
    [enabled] bit NOT NULL DEFAULT (1),
    [out_date] datetime NOT NULL DEFAULT ('2079-06-06'),
    [create_date] datetime NOT NULL DEFAULT (getdate()),
    [last_login] datetime NOT NULL DEFAULT (getdate()),
    [com_name] nvarchar(100) NULL,
    [com_email] nvarchar(255) NULL,
    [com_linkman] nvarchar(50) NULL,
    [com_addr] nvarchar(255) NULL,
    [com_phone] nvarchar(50) NULL,
    [enable_changepass] bit NOT NULL DEFAULT (1),
    [sendLimit] bit NOT NULL DEFAULT (0),
    [ReceiveLimit] bit NOT NULL DEFAULT (0),
    [sendLimitDefault] bit NOT NULL DEFAULT (0),
    [receiveLimitDefault] bit NOT NULL DEFAULT (0),
    [md5key] nvarchar(50) NULL,
    [maxLeaveDay] int NOT NULL DEFAULT (0),
    [show_common_list] bit NOT NULL DEFAULT (1),
    [maxRules] int NOT NULL DEFAULT (-1),
    [UserMaxRules] int NOT NULL DEFAULT (-1),
    [MaxAddresses] int NOT NULL DEFAULT (-1),
    [UserMaxAddresses] int NOT NULL DEFAULT (-1),
    [Reg_Enable] bit NOT NULL DEFAULT (0),
    [Reg_IP] nvarchar(50) NULL,
    [DeleteAfterDays] int NOT NULL DEFAULT (0),
    [returnError] nvarchar(255) NULL,
    [def_mailbox_size] bigint NOT NULL DEFAULT (10485760),
    [def_disk_size] bigint NOT NULL DEFAULT (0),
    [def_max_messages] int NOT NULL DEFAULT (0)
)
GO

CREATE TABLE [dbo].[tblDomainCName] (
    [id] int IDENTITY(1,1) PRIMARY KEY NOT NULL,
    [domain] nvarchar(255) NOT NULL,
    [CName] nvarchar(255) NOT NULL,
    [enabled] bit NOT NULL DEFAULT (1),
    [returnerror] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tblSendLimit] (
    [id] int IDENTITY(1,1) PRIMARY KEY NOT NULL,
    [domainName] nvarchar(255) NOT NULL,
    [HostName] nvarchar(255) NOT NULL
)
GO

CREATE TABLE [dbo].[tblReceiveLimit] (
    [id] int IDENTITY(1,1) PRIMARY KEY NOT NULL,
    [domainName] nvarchar(255) NOT NULL,
    [HostName] nvarchar(255) NOT NULL
)
GO

CREATE TABLE [dbo].[tblUser] (
    [id] int IDENTITY(1,1) PRIMARY KEY NOT NULL,
    [user] nvarchar(64) NOT NULL,
    [domain] nvarchar(255) NOT NULL,
    [pass] nvarchar(100) NOT NULL,
    [path] nvarchar(255) NOT NULL DEFAULT (N''),
    [size] bigint NOT NULL DEFAULT (10485760),
    [used] bigint NOT NULL DEFAULT (0),
    [disk_size] bigint NOT NULL DEFAULT (0),
    [user_name] nvarchar(50) NULL,
    [dept] nvarchar(50) NULL,
    [enabled] bit NOT NULL DEFAULT (1),
    [enable_web] bit NOT NULL DEFAULT (1),
    [enable_changepass] bit NOT NULL DEFAULT (1),
    [enable_setforward] bit NOT NULL DEFAULT (1),
    [sendLimit] bit NOT NULL DEFAULT (0),
    [ReceiveLimit] bit NOT NULL DEFAULT (0),
    [sendLimitDefault] bit NOT NULL DEFAULT (0),
    [receiveLimitDefault] bit NOT NULL DEFAULT (0),
    [enable_forward] bit NOT NULL DEFAULT (0),
    [save_forward] bit NOT NULL DEFAULT (0),
    [forward] nvarchar(1000) NULL,
    [auto_reply] bit NOT NULL DEFAULT (0),
    [reply_text] ntext NULL,
    [out_date] datetime NULL DEFAULT ('2079-06-06'),
    [create_date] datetime NOT NULL DEFAULT (getdate()),
    [last_login] datetime NULL,
    [last_send] datetime NULL,
    [maxRules] int NOT NULL DEFAULT (-1),
    [maxAddresses] int NOT NULL DEFAULT (-1),
    [maxMessages] int NOT NULL DEFAULT (0),
    [returnerror] nvarchar(255) NULL,
    [showAddress] bit NOT NULL DEFAULT (1),
    [SaveSent] bit NOT NULL DEFAULT (1),
    [addorigin] bit NOT NULL DEFAULT (1),
    [viewname] bit NOT NULL DEFAULT (1),
    [delgonext] bit NOT NULL DEFAULT (0),
    [reprefix] nvarchar(50) NOT NULL DEFAULT (N'Re: '),
    [viewcount] int NOT NULL DEFAULT (15),
    [noticeto] int NOT NULL DEFAULT (0),
    [gender] bit NULL,
    [id_no] nvarchar(50) NULL,
    [birthday] datetime NULL,
    [marital] nvarchar(20) NULL,
    [country] nvarchar(50) NULL,
    [province] nvarchar(50) NULL,
    [addr] nvarchar(255) NULL,
    [postal] nvarchar(20) NULL,
    [education] nvarchar(50) NULL,
    [phone] nvarchar(50) NULL,
    [mobile] nvarchar(50) NULL,
    [fax] nvarchar(50) NULL,
    [pos] nvarchar(50) NULL,
    [EMAIL_BAK] nvarchar(255) NULL,
    [email] AS ([user]+'@'+[domain])
)
GO

CREATE TABLE [dbo].[tblUserSendLimit] (
    [id] int IDENTITY(1,1) PRIMARY KEY NOT NULL,
    [u_id] int NOT NULL,
    [HostName] nvarchar(255) NOT NULL
)
GO

CREATE TABLE [dbo].[tblUserReceiveLimit] (
    [id] int IDENTITY(1,1) PRIMARY KEY NOT NULL,
    [u_id] int NOT NULL,
    [HostName] nvarchar(255) NOT NULL
)
GO

CREATE TABLE [dbo].[tblUserFolder] (
    [id] int IDENTITY(1,1) PRIMARY KEY NOT NULL,
    [u_id] int NOT NULL,
    [folder_name] nvarchar(50) NOT NULL
)
GO

CREATE TABLE [dbo].[tblMail] (
    [id] int IDENTITY(1,1) PRIMARY KEY NOT NULL,
    [u_id] int NOT NULL,
    [folder_id] int NOT NULL DEFAULT (0),
    [title] nvarchar(255) NULL,
    [from_name] nvarchar(255) NULL,
    [from_address] nvarchar(255) NULL,
    [attach] bit NOT NULL DEFAULT (0),
    [size] bigint NOT NULL DEFAULT (0),
    [isread] bit NOT NULL DEFAULT (0),
    [create_date] datetime NOT NULL DEFAULT (getdate())
)
GO

CREATE TABLE [dbo].[tblMail3] (
    [id] int IDENTITY(1,1) PRIMARY KEY NOT NULL,
    [u_id] int NOT NULL,
    [folder_id] int NOT NULL DEFAULT (0),
    [title] nvarchar(255) NULL,
    [from_name] nvarchar(255) NULL,
    [from_address] nvarchar(255) NULL,
    [attach] bit NOT NULL DEFAULT (0),
    [size] bigint NOT NULL DEFAULT (0),
    [isread] bit NOT NULL DEFAULT (0),
    [create_date] datetime NOT NULL DEFAULT (getdate())
)
GO

CREATE TABLE [dbo].[tblUserSign] (
    [id] int IDENTITY(1,1) PRIMARY KEY NOT NULL,
    [u_id] int NOT NULL,
    [sign_name] nvarchar(50) NOT NULL,
    [sign_content] ntext NULL,
    [isDefault] bit NOT NULL DEFAULT (0)
)
GO

CREATE TABLE [dbo].[tblAddress] (
    [id] int IDENTITY(1,1) PRIMARY KEY NOT NULL,
    [u_id] int NOT NULL,
    [all_name] nvarchar(100) NULL,
    [email] nvarchar(255) NULL,
    [mobile] nvarchar(50) NULL,
    [tel_work] nvarchar(50) NULL,
    [tel_home] nvarchar(50) NULL,
    [msn] nvarchar(100) NULL,
    [qq] nvarchar(50) NULL,
    [remark] nvarchar(255) NULL
)
GO

CREATE TABLE [dbo].[tblAddressGroup] (
    [id] int IDENTITY(1,1) PRIMARY KEY NOT NULL,
    [u_id] int NOT NULL,
    [group_name] nvarchar(50) NOT NULL
)
GO

CREATE TABLE [dbo].[tblSysRule] (
    [id] int IDENTITY(1,1) PRIMARY KEY NOT NULL,
    [name] nvarchar(100) NOT NULL,
    [enabled] bit NOT NULL DEFAULT (1),
    [use_next] bit NOT NULL DEFAULT (0),
    [refuse] bit NOT NULL DEFAULT (0),
    [enable_forward] bit NOT NULL DEFAULT (0),
    [forward] nvarchar(1000) NULL,
    [save_forward] bit NOT NULL DEFAULT (0),
    [enable_saveto] bit NOT NULL DEFAULT (0),
    [save_to] bigint NOT NULL DEFAULT (0),
    [enable_reply] bit NOT NULL DEFAULT (0),
    [reply] ntext NULL,
    [return] bit NOT NULL DEFAULT (0),
    [returnMessage] ntext NULL,
    [send] bit NOT NULL DEFAULT (0),
    [bounce] bit NOT NULL DEFAULT (0),
    [inbound] bit NOT NULL DEFAULT (1),
    [order_no] int NOT NULL DEFAULT (0)
)
GO

CREATE TABLE [dbo].[tblSysRuleInfo] (
    [id] int IDENTITY(1,1) PRIMARY KEY NOT NULL,
    [rule_id] int NOT NULL,
    [field_type] int NOT NULL DEFAULT (0),
    [relation] int NOT NULL DEFAULT (0),
    [field_value] nvarchar(255) NULL,
    [must_q] bit NOT NULL DEFAULT (0),
    [enabled] bit NOT NULL DEFAULT (1)
)
GO

CREATE TABLE [dbo].[tblDomainRule] (
    [id] int IDENTITY(1,1) PRIMARY KEY NOT NULL,
    [domain] nvarchar(255) NOT NULL,
    [name] nvarchar(100) NOT NULL,
    [enabled] bit NOT NULL DEFAULT (1),
    [use_next] bit NOT NULL DEFAULT (0),
    [refuse] bit NOT NULL DEFAULT (0),
    [enable_forward] bit NOT NULL DEFAULT (0),
    [forward] nvarchar(1000) NULL,
    [save_forward] bit NOT NULL DEFAULT (0),
    [enable_saveto] bit NOT NULL DEFAULT (0),
    [save_to] bigint NOT NULL DEFAULT (0),
    [enable_reply] bit NOT NULL DEFAULT (0),
    [reply] ntext NULL,
    [return] bit NOT NULL DEFAULT (0),
    [returnMessage] ntext NULL,
    [send] bit NOT NULL DEFAULT (0),
    [bounce] bit NOT NULL DEFAULT (0),
    [inbound] bit NOT NULL DEFAULT (1),
    [order_no] int NOT NULL DEFAULT (0)
)
GO

CREATE TABLE [dbo].[tblDomainRuleInfo] (
    [id] int IDENTITY(1,1) PRIMARY KEY NOT NULL,
    [rule_id] int NOT NULL,
    [field_type] int NOT NULL DEFAULT (0),
    [relation] int NOT NULL DEFAULT (0),
    [field_value] nvarchar(255) NULL,
    [must_q] bit NOT NULL DEFAULT (0),
    [enabled] bit NOT NULL DEFAULT (1)
)
GO

CREATE TABLE [dbo].[tblRule] (
    [id] int IDENTITY(1,1) PRIMARY KEY NOT NULL,
    [u_id] int NOT NULL,
    [name] nvarchar(100) NOT NULL,
    [enabled] bit NOT NULL DEFAULT (1),
    [use_next] bit NOT NULL DEFAULT (0),
    [refuse] bit NOT NULL DEFAULT (0),
    [enable_forward] bit NOT NULL DEFAULT (0),
    [forward] nvarchar(1000) NULL,
    [save_forward] bit NOT NULL DEFAULT (0),
    [enable_saveto] bit NOT NULL DEFAULT (0),
    [save_to] bigint NOT NULL DEFAULT (0),
    [enable_reply] bit NOT NULL DEFAULT (0),
    [reply] ntext NULL,
    [return] bit NOT NULL DEFAULT (0),
    [returnMessage] ntext NULL,
    [send] bit NOT NULL DEFAULT (0),
    [bounce] bit NOT NULL DEFAULT (0),
    [order_no] int NOT NULL DEFAULT (0)
)
GO

CREATE TABLE [dbo].[tblRuleInfo] (
    [id] int IDENTITY(1,1) PRIMARY KEY NOT NULL,
    [rule_id] int NOT NULL,
    [field_type] int NOT NULL DEFAULT (0),
    [relation] int NOT NULL DEFAULT (0),
    [field_value] nvarchar(255) NULL,
    [must_q] bit NOT NULL DEFAULT (0),
    [enabled] bit NOT NULL DEFAULT (1)
)
GO

CREATE TABLE [dbo].[tblBroadcastMsg] (
    [id] int IDENTITY(1,1) PRIMARY KEY NOT NULL,
    [m_id] nvarchar(36) NOT NULL,
    [domain] nvarchar(255) NOT NULL,
    [finish_date] datetime NULL
)
GO

CREATE TABLE [dbo].[tblShareFile] (
    [guid] uniqueidentifier PRIMARY KEY NOT NULL,
    [u_id] int NOT NULL,
    [filepath] nvarchar(500) NOT NULL,
    [createdate] datetime NOT NULL DEFAULT (getdate())
)
GO

CREATE TABLE [dbo].[tblExMail] (
    [id] int IDENTITY(1,1) PRIMARY KEY NOT NULL,
    [u_id] int NOT NULL,
    [from] nvarchar(255) NULL,
    [save_ok] bit NOT NULL DEFAULT (0),
    [create_date] datetime NOT NULL DEFAULT (getdate())
)
GO

CREATE TABLE [dbo].[tblExRcpt] (
    [id] int IDENTITY(1,1) PRIMARY KEY NOT NULL,
    [e_id] int NOT NULL,
    [rcpt] nvarchar(255) NOT NULL,
    [isTrying] bit NOT NULL DEFAULT (0),
    [sendcnt] int NOT NULL DEFAULT (0),
    [failed] bit NOT NULL DEFAULT (0),
    [last_send] datetime NULL,
    [next_send] datetime NOT NULL DEFAULT (getdate()),
    [last_err] nvarchar(1000) NULL,
    [warned] bit NOT NULL DEFAULT (0),
    [domain] AS (right([rcpt],len([rcpt])-charindex('@',[rcpt])))
)
GO

CREATE TABLE [dbo].[tblMX] (
    [id] int IDENTITY(1,1) PRIMARY KEY NOT NULL,
    [domain] nvarchar(255) NOT NULL,
    [mx] nvarchar(255) NOT NULL,
    [preference] int NOT NULL DEFAULT (0)
)
GO

CREATE TABLE [dbo].[tblSMTPIP] (
    [ip] nvarchar(50) PRIMARY KEY NOT NULL,
    [cnt] int NOT NULL DEFAULT (0),
    [create_date] datetime NOT NULL DEFAULT (getdate())
)
GO

CREATE TABLE [dbo].[tblPOPIP] (
    [ip] nvarchar(50) PRIMARY KEY NOT NULL,
    [cnt] int NOT NULL DEFAULT (0),
    [create_date] datetime NOT NULL DEFAULT (getdate())
)
GO

CREATE TABLE [dbo].[tblIMAPIP] (
    [ip] nvarchar(50) PRIMARY KEY NOT NULL,
    [cnt] int NOT NULL DEFAULT (0),
    [create_date] datetime NOT NULL DEFAULT (getdate())
)
GO

CREATE TABLE [dbo].[tblBadSMTPIP] (
    [id] int IDENTITY(1,1) PRIMARY KEY NOT NULL,
    [begin_ip] bigint NOT NULL,
    [end_ip] bigint NOT NULL,
    [update_date] datetime NULL
)
GO

CREATE TABLE [dbo].[tblBadPOPIP] (
    [id] int IDENTITY(1,1) PRIMARY KEY NOT NULL,
    [begin_ip] bigint NOT NULL,
    [end_ip] bigint NOT NULL,
    [update_date] datetime NULL
)
GO

CREATE TABLE [dbo].[tblBadIMAPIP] (
    [id] int IDENTITY(1,1) PRIMARY KEY NOT NULL,
    [begin_ip] bigint NOT NULL,
    [end_ip] bigint NOT NULL,
    [update_date] datetime NULL
)
GO

CREATE TABLE [dbo].[tblTrustSMTPIP] (
    [id] int IDENTITY(1,1) PRIMARY KEY NOT NULL,
    [begin_ip] bigint NOT NULL,
    [end_ip] bigint NOT NULL
)
GO

-- Scalar: bytes of mail a user holds (tblMail + tblMail3); 007 General.aspx copies it into tblUser.used.
CREATE FUNCTION [dbo].[funUserUsed] (@id int) RETURNS bigint AS BEGIN RETURN (SELECT isnull((SELECT sum([size]) FROM [tblMail] WHERE [u_id] = @id), 0) + isnull((SELECT sum([size]) FROM [tblMail3] WHERE [u_id] = @id), 0)); END
GO

-- Mailbox.SaveMail: one row with the new mail id (read as a scalar); folder 0 goes to tblMail, others to tblMail3.
CREATE PROCEDURE [dbo].[NewMail]
    @u_id bigint,
    @size bigint,
    @folderid bigint,
    @subject nvarchar(255),
    @fromname nvarchar(255),
    @fromemail nvarchar(255),
    @attach int
AS
BEGIN
    SET NOCOUNT ON;
    INSERT INTO [tblMail] ([u_id], [folder_id], [title], [from_name], [from_address], [attach], [size], [isread], [create_date])
        SELECT @u_id, 0, isnull(@subject, N''), isnull(@fromname, N''), isnull(@fromemail, N''), @attach, @size, 0, getdate()
        WHERE @folderid = 0;
    INSERT INTO [tblMail3] ([u_id], [folder_id], [title], [from_name], [from_address], [attach], [size], [isread], [create_date])
        SELECT @u_id, @folderid, isnull(@subject, N''), isnull(@fromname, N''), isnull(@fromemail, N''), @attach, @size, 0, getdate()
        WHERE @folderid <> 0;
    SELECT SCOPE_IDENTITY() AS [id];
END
GO

-- ExMail.Save: one row with the new tblExMail id (read as a scalar).
CREATE PROCEDURE [dbo].[NewExMail]
    @u_id bigint,
    @from nvarchar(255)
AS
BEGIN
    SET NOCOUNT ON;
    INSERT INTO [tblExMail] ([u_id], [from], [save_ok], [create_date]) VALUES (@u_id, @from, 0, getdate());
    SELECT SCOPE_IDENTITY() AS [id];
END
GO

-- BrisatoUser: rows with column CName, the aliases of the domain.
CREATE PROCEDURE [dbo].[proDomainCNames]
    @domain nvarchar(255)
AS
BEGIN
    SET NOCOUNT ON;
    SELECT [CName] FROM [tblDomainCName] WHERE [domain] = @domain ORDER BY [CName];
END
GO

-- BrisatoMail.GetMails: the user's mail rows of one folder (folder 0 from tblMail, others from tblMail3).
CREATE PROCEDURE [dbo].[proUserMails]
    @u_id bigint,
    @folder_id bigint
AS
BEGIN
    SET NOCOUNT ON;
    SELECT [id], [u_id], [folder_id], [title], [from_name], [from_address], [attach], [size], [isread], [create_date]
        FROM [tblMail] WHERE [u_id] = @u_id AND [folder_id] = @folder_id
    UNION ALL
    SELECT [id], [u_id], [folder_id], [title], [from_name], [from_address], [attach], [size], [isread], [create_date]
        FROM [tblMail3] WHERE [u_id] = @u_id AND [folder_id] = @folder_id
    ORDER BY [create_date] DESC;
END
GO

-- BrisatoMail.UserMessages: one scalar, the number of mails the user holds in all folders.
CREATE PROCEDURE [dbo].[proUserMessages]
    @u_id bigint
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @inbox int;
    DECLARE @others int;
    SET @inbox = (SELECT count(*) FROM [tblMail] WHERE [u_id] = @u_id);
    SET @others = (SELECT count(*) FROM [tblMail3] WHERE [u_id] = @u_id);
    SELECT @inbox + @others AS [cnt];
END
GO

-- 004 user_del.aspx: no result; removes the user (id and email must match) and every row of that user.
CREATE PROCEDURE [dbo].[deleteuser]
    @id bigint,
    @email nvarchar(320)
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @uid int;
    SET @uid = (SELECT [id] FROM [tblUser] WHERE [id] = @id AND [email] = @email);
    DELETE FROM [tblRuleInfo] WHERE [rule_id] IN (SELECT [id] FROM [tblRule] WHERE [u_id] = @uid);
    DELETE FROM [tblRule] WHERE [u_id] = @uid;
    DELETE FROM [tblMail] WHERE [u_id] = @uid;
    DELETE FROM [tblMail3] WHERE [u_id] = @uid;
    DELETE FROM [tblUserFolder] WHERE [u_id] = @uid;
    DELETE FROM [tblUserSign] WHERE [u_id] = @uid;
    DELETE FROM [tblAddress] WHERE [u_id] = @uid;
    DELETE FROM [tblAddressGroup] WHERE [u_id] = @uid;
    DELETE FROM [tblUserSendLimit] WHERE [u_id] = @uid;
    DELETE FROM [tblUserReceiveLimit] WHERE [u_id] = @uid;
    DELETE FROM [tblShareFile] WHERE [u_id] = @uid;
    DELETE FROM [tblExRcpt] WHERE [e_id] IN (SELECT [id] FROM [tblExMail] WHERE [u_id] = @uid);
    DELETE FROM [tblExMail] WHERE [u_id] = @uid;
    DELETE FROM [tblUser] WHERE [id] = @uid;
END
GO

-- 008 Disk_Share_Down.aspx: no result; drops shares 7 or more days old (the page applies the same test).
CREATE PROCEDURE [dbo].[deleteExpiredShareFile]
AS
BEGIN
    SET NOCOUNT ON;
    DELETE FROM [tblShareFile] WHERE DateDiff(day, [createdate], getdate()) >= 7;
END
GO

-- BrisatoMail.ReceiveLimitExist: one scalar, 1 when the host is in the domain's receive list, else 0.
CREATE PROCEDURE [dbo].[ReceiveLimitExist]
    @domain nvarchar(255),
    @hostname nvarchar(255)
AS
BEGIN
    SET NOCOUNT ON;
    SELECT CASE WHEN count(*) > 0 THEN 1 ELSE 0 END AS [found] FROM [tblReceiveLimit] WHERE [domainName] = @domain AND [HostName] = @hostname;
END
GO

-- BrisatoMail.SendLimitExist: one scalar, 1 when the host is in the domain's send list, else 0.
CREATE PROCEDURE [dbo].[SendLimitExist]
    @domain nvarchar(255),
    @hostname nvarchar(255)
AS
BEGIN
    SET NOCOUNT ON;
    SELECT CASE WHEN count(*) > 0 THEN 1 ELSE 0 END AS [found] FROM [tblSendLimit] WHERE [domainName] = @domain AND [HostName] = @hostname;
END
GO

-- BrisatoMail.UserReceiveLimitExist: one scalar, 1 when the host is in the user's receive list, else 0.
CREATE PROCEDURE [dbo].[UserReceiveLimitExist]
    @UserID bigint,
    @hostname nvarchar(255)
AS
BEGIN
    SET NOCOUNT ON;
    SELECT CASE WHEN count(*) > 0 THEN 1 ELSE 0 END AS [found] FROM [tblUserReceiveLimit] WHERE [u_id] = @UserID AND [HostName] = @hostname;
END
GO

-- BrisatoMail.UserSendLimitExist: one scalar, 1 when the host is in the user's send list, else 0.
CREATE PROCEDURE [dbo].[UserSendLimitExist]
    @UserID bigint,
    @hostname nvarchar(255)
AS
BEGIN
    SET NOCOUNT ON;
    SELECT CASE WHEN count(*) > 0 THEN 1 ELSE 0 END AS [found] FROM [tblUserSendLimit] WHERE [u_id] = @UserID AND [HostName] = @hostname;
END
GO

-- BrisatoMail.InSendInterval: one scalar, nonzero when the user's last send (SendOneMail) is under 60 seconds old.
CREATE PROCEDURE [dbo].[InSendInterval]
    @u_id bigint
AS
BEGIN
    SET NOCOUNT ON;
    SELECT count(*) AS [cnt] FROM [tblUser] WHERE [id] = @u_id AND [last_send] IS NOT NULL AND DateDiff(second, [last_send], getdate()) < 60;
END
GO

-- BrisatoMail.SendOneMail: no result; records the time of the user's send for InSendInterval.
CREATE PROCEDURE [dbo].[SendOneMail]
    @u_id bigint
AS
BEGIN
    SET NOCOUNT ON;
    UPDATE [tblUser] SET [last_send] = getdate() WHERE [id] = @u_id;
END
GO

-- BrisatoMail.PendingExMails: table of recipients due for sending (not trying, next_send reached, mail fully queued).
CREATE PROCEDURE [dbo].[PendingExMails]
AS
BEGIN
    SET NOCOUNT ON;
    SELECT r.[id], r.[e_id], r.[rcpt], r.[domain], r.[sendcnt], r.[warned], r.[last_send], r.[next_send], r.[last_err], m.[u_id], m.[from], m.[create_date]
        FROM [tblExRcpt] AS r INNER JOIN [tblExMail] AS m ON m.[id] = r.[e_id]
        WHERE r.[isTrying] = 0 AND r.[next_send] <= getdate() AND m.[save_ok] = 1
        ORDER BY r.[e_id], r.[domain];
END
GO

-- BrisatoMail.GetMX: table with columns mx, preference for the domain, best first.
CREATE PROCEDURE [dbo].[GetMX]
    @domain nvarchar(255)
AS
BEGIN
    SET NOCOUNT ON;
    SELECT [mx], [preference] FROM [tblMX] WHERE [domain] = @domain ORDER BY [preference];
END
GO

-- BrisatoMail.NewMx: no result; stores one MX host of a domain.
CREATE PROCEDURE [dbo].[NewMX]
    @domain nvarchar(255),
    @mx nvarchar(255),
    @Preference int
AS
BEGIN
    SET NOCOUNT ON;
    INSERT INTO [tblMX] ([domain], [mx], [preference]) VALUES (@domain, @mx, @Preference);
END
GO

-- BrisatoMail.ExchangingRcpt: no result; marks the recipient as being sent now.
CREATE PROCEDURE [dbo].[ExchangingRcpt]
    @rcpt_id bigint
AS
BEGIN
    SET NOCOUNT ON;
    UPDATE [tblExRcpt] SET [isTrying] = 1, [last_send] = getdate() WHERE [id] = @rcpt_id;
END
GO

INSERT INTO [dbo].[tblConfig] ([FieldName], [FieldValue]) VALUES (N'admin_password', N'B6EDC97DAC4B318A');
GO
