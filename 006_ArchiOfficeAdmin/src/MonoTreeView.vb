''' <summary>
''' Not part of the product: a TreeView for Mono 6.8, which differs from ASP.NET in three ways:
''' - TreeNode.Checked's setter raises TreeNodeCheckChanged at once, for every node set in code and
'''   for every box read from the posted form. ASP.NET raises it only after the post data is read,
'''   once for each node whose box the user changed; a page that sets Checked in that event (or in
'''   what it calls) loops without end on Mono.
''' - TreeNode.Selected's setter raises SelectedNodeChanged when code selects a node. ASP.NET
'''   raises it only for the user's click, so a page that selects the node in its check handler
'''   would refill the boxes from the database before it reads the one the user changed.
''' - The populate-on-demand callback rebuilds the node's ancestors with their positions as values
'''   (ValuePath "0/ArchiOfficeData"). This gives them the values of the tree's own nodes.
''' Each Web.config maps asp:TreeView to it; the pages' fields stay TreeView.
''' </summary>
Public Class MonoTreeView
    Inherits TreeView

    Private ReadOnly _changed As New List(Of TreeNode)
    Private _userSelects As Boolean
    Private _callbackPositions As String()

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

    Protected Overrides Sub RaisePostBackEvent(ByVal eventArgument As String)
        _userSelects = True
        Try
            MyBase.RaisePostBackEvent(eventArgument)
        Finally
            _userSelects = False
        End Try
    End Sub

    ''' <summary>Raised once for the node the user clicked, not when code selects a node.</summary>
    Protected Overrides Sub OnSelectedNodeChanged(ByVal e As EventArgs)
        If Not _userSelects Then Return
        _userSelects = False
        MyBase.OnSelectedNodeChanged(e)
    End Sub

    Protected Overrides Sub RaiseCallbackEvent(ByVal eventArgument As String)
        _callbackPositions = eventArgument.Split("|"c)(0).Split("_"c)
        Try
            MyBase.RaiseCallbackEvent(eventArgument)
        Finally
            _callbackPositions = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' In a callback, the node's ancestors take the values of the nodes at their positions in the
    ''' tree, each populated first if it was populated on the client only.
    ''' </summary>
    Protected Overrides Sub OnTreeNodePopulate(ByVal e As TreeNodeEventArgs)
        If _callbackPositions IsNot Nothing AndAlso e.Node.Depth = _callbackPositions.Length - 1 Then
            Dim ancestors As New List(Of TreeNode)
            Dim parent As TreeNode = e.Node.Parent
            Do Until parent Is Nothing
                ancestors.Insert(0, parent)
                parent = parent.Parent
            Loop
            Dim level As TreeNodeCollection = Nodes
            For i As Integer = 0 To ancestors.Count - 1
                Dim position As Integer = CInt(_callbackPositions(i))
                If position >= level.Count Then Exit For
                Dim node As TreeNode = level(position)
                ancestors(i).Value = node.Value
                If node.PopulateOnDemand AndAlso node.ChildNodes.Count = 0 Then MyBase.OnTreeNodePopulate(New TreeNodeEventArgs(node))
                level = node.ChildNodes
            Next
        End If
        MyBase.OnTreeNodePopulate(e)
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
