Namespace Mime
    ''' <summary>
    ''' Message priority
    ''' </summary>
    Public Enum MailPriority
        ''' <summary>
        ''' Specifies Urgent (or High) priority
        ''' </summary>
        High = 1
        ''' <summary>
        ''' Specifies Normal priority (the default priority)
        ''' </summary>
        Normal = 3
        ''' <summary>
        ''' Specifies Non-Urgent (or Low) priority
        ''' </summary>
        Low = 5
    End Enum
End Namespace
