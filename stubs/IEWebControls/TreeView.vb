' Stand-in for the TreeView of the IE WebControls (Microsoft.Web.UI.WebControls), which no package
' registry serves. Only what the net disk pages call: a tree of nodes (Text, NavigateUrl, Target,
' ImageUrl, ExpandedImageUrl, Expanded, Nodes) drawn as links; a node opens and closes in the browser,
' and a node without NavigateUrl posts back and raises SelectedIndexChange. The nodes are kept in
' view state, so the tree is drawn again after a postback.

''' <summary>A tree of links.</summary>
Public Class TreeView
    Inherits System.Web.UI.WebControls.WebControl
    Implements IPostBackEventHandler

    Public Event SelectedIndexChange(ByVal sender As Object, ByVal e As TreeViewSelectEventArgs)

    Private ReadOnly _Nodes As New TreeNodeCollection

    Public ReadOnly Property Nodes() As TreeNodeCollection
        Get
            Return _Nodes
        End Get
    End Property

    Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
        MyBase.OnPreRender(e)
        Page.ClientScript.GetPostBackEventReference(Me, "")
    End Sub

    Protected Overrides ReadOnly Property TagKey() As HtmlTextWriterTag
        Get
            Return HtmlTextWriterTag.Div
        End Get
    End Property

    Protected Overrides Function SaveViewState() As Object
        Return New Pair(MyBase.SaveViewState(), SaveNodes(_Nodes))
    End Function

    Protected Overrides Sub LoadViewState(ByVal State As Object)
        Dim p As Pair = State
        MyBase.LoadViewState(p.First)
        LoadNodes(_Nodes, p.Second)
    End Sub

    Private Shared Function SaveNodes(ByVal Nodes As TreeNodeCollection) As Object()
        Dim a As New ArrayList
        For Each n As TreeNode In Nodes
            a.Add(New Object() {n.Text, n.NavigateUrl, n.Target, n.ImageUrl, n.ExpandedImageUrl, n.Expanded, SaveNodes(n.Nodes)})
        Next
        Return a.ToArray()
    End Function

    Private Shared Sub LoadNodes(ByVal Nodes As TreeNodeCollection, ByVal State() As Object)
        For Each o() As Object In State
            Dim n As New TreeNode
            n.Text = o(0) : n.NavigateUrl = o(1) : n.Target = o(2) : n.ImageUrl = o(3) : n.ExpandedImageUrl = o(4) : n.Expanded = o(5)
            LoadNodes(n.Nodes, o(6))
            Nodes.Add(n)
        Next
    End Sub

    Public Sub RaisePostBackEvent(ByVal Argument As String) Implements IPostBackEventHandler.RaisePostBackEvent
        ' The index of a node is its positions from the top joined with ".", as "0.2".
        Dim old As String = ViewState("selected")
        ViewState("selected") = Argument
        RaiseEvent SelectedIndexChange(Me, New TreeViewSelectEventArgs(old, Argument))
    End Sub

    Protected Overrides Sub RenderContents(ByVal w As HtmlTextWriter)
        RenderNodes(w, _Nodes, "")
    End Sub

    Private Sub RenderNodes(ByVal w As HtmlTextWriter, ByVal Nodes As TreeNodeCollection, ByVal Prefix As String)
        For i As Integer = 0 To Nodes.Count - 1
            Dim n As TreeNode = Nodes(i)
            Dim index As String = Prefix & i
            Dim img As String = IIf(n.Expanded And n.ExpandedImageUrl <> "", n.ExpandedImageUrl, n.ImageUrl)
            Dim url As String = IIf(n.NavigateUrl <> "", n.NavigateUrl, Page.ClientScript.GetPostBackClientHyperlink(Me, index))
            Dim link As String = "<a href=""" & HttpUtility.HtmlAttributeEncode(url) & """" & _
                IIf(n.Target <> "", " target=""" & HttpUtility.HtmlAttributeEncode(n.Target) & """", "") & ">" & _
                IIf(img <> "", "<img src=""" & HttpUtility.HtmlAttributeEncode(img) & """ border=0 align=absmiddle> ", "") & _
                HttpUtility.HtmlEncode(n.Text) & "</a>"
            If n.Nodes.Count = 0 Then
                w.Write("<div style=""margin-left:1.2em"">" & link & "</div>")
            Else
                w.Write("<details style=""margin-left:.4em""" & IIf(n.Expanded, " open", "") & "><summary>" & link & "</summary>")
                RenderNodes(w, n.Nodes, index & ".")
                w.Write("</details>")
            End If
        Next
    End Sub
End Class

Public Class TreeNode
    Public Text, NavigateUrl, Target, ImageUrl, ExpandedImageUrl As String
    Public Expanded As Boolean
    Public ReadOnly Nodes As New TreeNodeCollection
End Class

Public Class TreeNodeCollection
    Inherits System.Collections.ObjectModel.Collection(Of TreeNode)
End Class

Public Class TreeViewSelectEventArgs
    Inherits EventArgs

    Public ReadOnly OldNode, NewNode As String

    Public Sub New(ByVal OldNode As String, ByVal NewNode As String)
        Me.OldNode = OldNode
        Me.NewNode = NewNode
    End Sub
End Class
