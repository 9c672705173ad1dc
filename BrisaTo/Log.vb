''' <summary>
''' Plain record of one log entry: a LogType category, a timestamp and a message, all settable with
''' no checks. LogWriter.AddLog takes only the LogType enum and writes text lines, not Log objects.
''' </summary>
Public Class Log
    Public Enum LogType
        APP = 1
        [ERR] = 2
        OK = 3
        FAILED = 4
    End Enum
    Private mLogType As LogType
    Private mTime As Date
    Private mMessage As String
    Public Property LType() As LogType
        Get
            Return mLogType
        End Get
        Set(ByVal Value As LogType)
            mLogType = Value
        End Set
    End Property
    Public Property Time() As Date
        Get
            Return mTime
        End Get
        Set(ByVal Value As Date)
            mTime = Value
        End Set
    End Property
    Public Property Message() As String
        Get
            Return mMessage
        End Get
        Set(ByVal Value As String)
            mMessage = Value
        End Set
    End Property
    Public Sub New()

    End Sub
End Class
