''' <summary>
''' Not part of the product: a TreeView for Mono 6.8, whose TreeNode.Checked setter raises
''' TreeNodeCheckChanged at once, for every node set in code and for every box read from the posted
''' form, changed or not. ASP.NET raises the event only after the post data is read, once for each
''' node whose box the user changed. A page that sets Checked inside its handler so loops without
''' end on Mono. This one raises the event as ASP.NET does. Markup maps asp:TreeView to it; the
''' pages' fields stay TreeView.
''' </summary>
Public Class MonoTreeView
    Inherits TreeView

    Private ReadOnly _changed As New List(Of TreeNode)

    Protected Overrides Function LoadPostData(ByVal postDataKey As String, ByVal postCollection As Collections.Specialized.NameValueCollection) As Boolean
        Dim before As New Dictionary(Of TreeNode, Boolean)
        For Each node In AllNodes(Nodes)
            before(node) = node.Checked
        Next
        Dim result As Boolean = MyBase.LoadPostData(postDataKey, postCollection)
        For Each node In AllNodes(Nodes)
            If before.ContainsKey(node) AndAlso before(node) <> node.Checked AndAlso Not _changed.Contains(node) Then _changed.Add(node)
        Next
        Return result OrElse _changed.Count > 0
    End Function

    Protected Overrides Sub RaisePostDataChangedEvent()
        MyBase.RaisePostDataChangedEvent()
        Dim changed = _changed.ToList()
        _changed.Clear()
        For Each node In changed
            MyBase.OnTreeNodeCheckChanged(New TreeNodeEventArgs(node))
        Next
    End Sub

    ''' <summary>Raised only from RaisePostDataChangedEvent, not by each Checked set.</summary>
    Protected Overrides Sub OnTreeNodeCheckChanged(ByVal e As TreeNodeEventArgs)
    End Sub

    Private Shared Iterator Function AllNodes(ByVal nodes As TreeNodeCollection) As IEnumerable(Of TreeNode)
        For Each node As TreeNode In nodes
            Yield node
            For Each child In AllNodes(node.ChildNodes)
                Yield child
            Next
        Next
    End Function
End Class
