' Stand-in for System.ServiceProcess.ServiceController, whose Status, Start and Stop Mono does not
' implement on Linux. A service is installed when its registry key
' HKLM\SYSTEM\CurrentControlSet\Services\<name> exists (the start script creates those of the mail
' services); its state is kept there as the value "Status" and is Running until it is stopped here.
' Only the members sc.vb calls.

Public Class ServiceController
    Implements IDisposable

    Private ReadOnly mName As String

    Public Sub New(ByVal Name As String)
        mName = Name
    End Sub

    Private Function Key(ByVal Writable As Boolean) As RegistryKey
        Dim k As RegistryKey = Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Services\" & mName, Writable)
        If k Is Nothing Then Throw New InvalidOperationException("Service " & mName & " was not found on computer '.'.")
        Return k
    End Function

    Public ReadOnly Property Status() As ServiceControllerStatus
        Get
            Using k As RegistryKey = Key(False)
                Return CType(k.GetValue("Status", ServiceControllerStatus.Running), ServiceControllerStatus)
            End Using
        End Get
    End Property

    Public Sub Start()
        SetStatus(ServiceControllerStatus.Running)
    End Sub

    Public Sub [Stop]()
        SetStatus(ServiceControllerStatus.Stopped)
    End Sub

    Private Sub SetStatus(ByVal Value As ServiceControllerStatus)
        Using k As RegistryKey = Key(True)
            If CType(k.GetValue("Status", ServiceControllerStatus.Running), ServiceControllerStatus) = Value Then
                Throw New InvalidOperationException("Service " & mName & " is already " & Value.ToString & ".")
            End If
            k.SetValue("Status", CInt(Value))
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class
