''' <summary>
''' Holds one domain's limits, flags, dates and identity as plain read/write properties with no
''' checks or behaviour, so any value given, including zero, negative or Nothing, is stored as is.
''' </summary>
Public Class Domain
    Private _OutDate As Date
    ''' <summary>
    ''' No constructor sets anything, so these start at their type defaults: 0 for numbers, False
    ''' for flags, Nothing for strings and Date.MinValue for dates.
    ''' </summary>
    Public Property MaxLeaveDay As Integer
    Public Property DeleteAfterDays As Integer
    Public Property MaxRules As Integer
    Public Property UserMaxRules As Integer
    Public Property MaxAddresses As Integer
    Public Property UserMaxAddresses As Integer
    Public Property RegEnable As Boolean
    Public Property CreateDate As Date
    Public Property LastLogin As Date
    Public Property ShowCommonList As Boolean
    Public Property EnableChangePass As Boolean
    Public Property MD5Key As String
    Public Property RegIP As String
    Public Property SendLimit As Boolean
    Public Property SendLimitDefault As Boolean
    Public Property ReceiveLimit As Boolean
    Public Property ReceiveLimitDefault As Boolean
    ''' <summary>
    ''' Date and DateTime are the same type in Visual Basic, so the Date field backs this property
    ''' with no conversion.
    ''' </summary>
    Public Property OutDate As DateTime
        Get
            Return _OutDate
        End Get
        Set(value As DateTime)
            _OutDate = value
        End Set
    End Property
    Private _ID As Long
    Public Property ID As Long
        Get
            Return _ID
        End Get
        Set(value As Long)
            _ID = value
        End Set
    End Property
    Private _Name As String
    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(value As String)
            _Name = value
        End Set
    End Property
    Private _Enabled As Boolean
    Public Property Enabled As Boolean
        Get
            Return _Enabled
        End Get
        Set(value As Boolean)
            _Enabled = value
        End Set
    End Property
    ''' <summary>
    ''' MaxUser and Size are Long, so unlike the Integer limits above they can hold values beyond
    ''' Integer's range.
    ''' </summary>
    Public Property MaxUser As Long
    Public Property Size As Long
End Class
