Imports System.Web.Services

<WebService(Namespace:="http://webadmin.example/DES")> _
Public Class DES
    Inherits System.Web.Services.WebService

#Region " Web 服务设计器生成的代码 "

    ''' <summary>
    ''' The base constructor runs first; InitializeComponent then creates the container that Dispose
    ''' releases.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'Web 服务设计器所必需的
        InitializeComponent()

        'CODEGEN: 此过程是 Web 服务设计器所必需的
        'Web 服务(可以修改它)
    End Sub

    'Web 服务设计器所必需的
    Private components As System.ComponentModel.IContainer

    '组件设计器所必需的
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        '组件设计器所必需的
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If

        MyBase.Dispose(disposing)
    End Sub

#End Region

    ''' <summary>
    ''' Web method that encrypts with a fixed key literal and an empty third argument, so callers
    ''' cannot choose the key.
    ''' </summary>
    <WebMethod()> Public Function Encrypt(ByVal Pass As String) As String
        Return BrisaTo.DES.Encrypt(Pass, "CHANGEME", "")
    End Function

    ''' <summary>
    ''' Has no WebMethod attribute, so it is not exposed over the service; the caller supplies the
    ''' key.
    ''' </summary>
    Function Decrypt(ByVal Pass As String, ByVal Key As String) As String
        Return BrisaTo.DES.Decrypt(Pass, Key, "")
    End Function
End Class
