Namespace Mime
    ''' <summary>
    ''' Mime message part disposition
    ''' </summary>
    Public Enum Disposition
        ''' <summary>
        ''' Message part is an attachment
        ''' </summary>
        Attachment = 0
        ''' <summary>
        ''' Message part is inline
        ''' </summary>
        Inline = 1
        ''' <summary>
        ''' Not used currenty
        ''' </summary>
        Unknown = 40
    End Enum
End Namespace
