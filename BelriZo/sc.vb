Imports System.ServiceProcess
Public Class SC
    ''' <summary>
    ''' Each method opens a controller for the named service, makes one call and disposes it; the
    ''' status is read before disposal.
    ''' </summary>
    Shared Function GetServiceStatus(ByVal SvrName As String) As ServiceControllerStatus
        Dim s As New ServiceController(SvrName)
        GetServiceStatus = s.Status
        s.Dispose()
        s = Nothing
    End Function
    ''' <summary>
    ''' Start and Stop return without waiting for the service to reach its new state.
    ''' </summary>
    Public Shared Sub StartService(ByVal SvrName As String)
        Dim s As New ServiceController(SvrName)
        s.Start()
        s.Dispose()
        s = Nothing
    End Sub
    Public Shared Sub StopService(ByVal SvrName As String)
        Dim s As New ServiceController(SvrName)
        s.Stop()
        s.Dispose()
        s = Nothing
    End Sub
End Class
