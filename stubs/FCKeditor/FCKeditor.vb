' Stand-in for FredCK.FCKeditorV2.FCKeditor, the third-party HTML editor control of Compose, which
' no package registry serves. A plain textarea that posts its HTML back: only the members Compose
' calls (BasePath, Value; Visible comes from Control). Compiled into the web project.
Namespace Global.FredCK.FCKeditorV2
    Public Class FCKeditor
        Inherits Control
        Implements IPostBackDataHandler

        ''' <summary>Where the editor's client files would be; the textarea needs none.</summary>
        Public Property BasePath() As String
            Get
                Return CStr(ViewState("BasePath"))
            End Get
            Set(ByVal Value As String)
                ViewState("BasePath") = Value
            End Set
        End Property

        ''' <summary>The HTML in the editor.</summary>
        Public Property Value() As String
            Get
                Return If(CStr(ViewState("Value")), "")
            End Get
            Set(ByVal Value As String)
                ViewState("Value") = Value
            End Set
        End Property

        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            MyBase.OnPreRender(e)
            Page.RegisterRequiresPostBack(Me)
        End Sub

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            writer.Write("<textarea name=""" & UniqueID & """ id=""" & ClientID & """ rows=""20"" style=""width:100%"">")
            writer.Write(HttpUtility.HtmlEncode(Value))
            writer.Write("</textarea>")
        End Sub

        Public Function LoadPostData(ByVal postDataKey As String, ByVal postCollection As NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            If postCollection(postDataKey) Is Nothing Then Return False
            Value = postCollection(postDataKey)
            Return False
        End Function

        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
        End Sub
    End Class
End Namespace
