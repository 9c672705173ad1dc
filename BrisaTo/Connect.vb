''' <summary>
''' Lists authentication methods and system folder codes: Inbox is zero, the others negative.
''' </summary>
Public Enum AuthType
    Plain
    APOP
    LOGIN
    CRAM_MD5
End Enum

Public Enum SysFolders
    Inbox = 0
    Draft = -1
    Outbox = -2
    Deleted = -3
    Trash = -4
End Enum
