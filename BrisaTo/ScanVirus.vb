''' <summary>
''' Stores the message file path given at construction, for Scan to use.
''' </summary>
Public Class ScanVirus
    Dim mMessageFile As String

    Public Sub New(ByVal MessageFile As String)
        mMessageFile = MessageFile
    End Sub

    Public Function Scan() As Integer

    End Function

End Class
