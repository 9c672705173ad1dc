Imports System.IO
''' <summary>
''' Buffers log lines in memory and appends them on Flush to a file named for the protocol class and
''' the day.
''' </summary>
Public Class LogWriter
    Public Enum LogClass
        SMTP = 0
        POP3 = 1
        EX = 2
        IMAP = 3
    End Enum
    Private mLogs As New ArrayList

    Private mLog As String
    Property LogMessage() As String
        Get
            Return mLog
        End Get
        Set(ByVal Value As String)
            mLog = Value
        End Set
    End Property

    Private mPath As String
    Private mLogClass As LogClass
    Property LClass() As LogClass
        Get
            Return mLogClass
        End Get
        Set(ByVal Value As LogClass)
            mLogClass = Value
        End Set
    End Property
    Property Path() As String
        Get
            Return mPath
        End Get
        Set(ByVal Value As String)
            mPath = Value
        End Set
    End Property

    ReadOnly Property Logs() As ArrayList
        Get
            Return mLogs
        End Get
    End Property

    Public Sub AddLog(ByVal LType As Log.LogType, ByVal Message As String)
        ' Each call appends one line of the form "<Now> <type name> <message>" to the buffer;
        ' nothing reaches disk until Flush.
        mLog &= Now.ToString & " " & LType.ToString & " " & Message & vbCrLf
    End Sub

    ''' <summary>
    ''' Writes to Path\&lt;prefix&gt;&lt;yyMMdd&gt;.log, for example POP followed by six date digits
    ''' for POP3. The file is appended to, or created if missing. The buffer is cleared only after
    ''' the write succeeds, so an I/O exception keeps the pending lines.
    ''' </summary>
    Public Sub Flush()
        Dim FFile As String = mPath & "\"
        Select Case mLogClass
            Case LogClass.EX
                FFile &= "EX"
            Case LogClass.IMAP
                FFile &= "IMAP"
            Case LogClass.POP3
                FFile &= "POP"
            Case LogClass.SMTP
                FFile &= "SMTP"
        End Select
        FFile &= Today.ToString("yyMMdd") & ".log"

        Using S As New StreamWriter(FFile, True)
            S.Write(mLog)
            S.Close()
        End Using

        mLog = ""
        mLogs.Clear()
    End Sub
    Public Sub New()

    End Sub

    ''' <summary>
    ''' LClass picks the file prefix and Path the folder; after the parameterless constructor, both
    ''' must be set through the properties before Flush.
    ''' </summary>
    Public Sub New(ByVal LClass As LogClass, ByVal Path As String)
        mLogClass = LClass
        mPath = Path
    End Sub

End Class
