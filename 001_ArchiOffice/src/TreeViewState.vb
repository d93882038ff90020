''' <summary>
''' Keeps which nodes of a TreeView are expanded, in the session under a key (the page's type),
''' so a tree rebuilt after a save opens as the user left it.
''' </summary>
Public Class TreeViewState

    Public Sub SaveTreeView(ByVal pTree As TreeView, ByVal pKey As String)
        Dim lExpanded As New List(Of String)
        For Each lNode As TreeNode In pTree.Nodes
            lf_CollectExpanded(lNode, lExpanded)
        Next
        HttpContext.Current.Session(pKey) = lExpanded
    End Sub

    Public Sub RestoreTreeView(ByVal pTree As TreeView, ByVal pKey As String)
        Dim lExpanded As List(Of String) = TryCast(HttpContext.Current.Session(pKey), List(Of String))
        If lExpanded Is Nothing Then Exit Sub
        For Each lNode As TreeNode In pTree.Nodes
            lf_ApplyExpanded(lNode, lExpanded)
        Next
    End Sub

    Private Sub lf_CollectExpanded(ByVal pNode As TreeNode, ByVal pList As List(Of String))
        If pNode.Expanded.GetValueOrDefault() Then pList.Add(pNode.ValuePath)
        For Each lChild As TreeNode In pNode.ChildNodes
            lf_CollectExpanded(lChild, pList)
        Next
    End Sub

    Private Sub lf_ApplyExpanded(ByVal pNode As TreeNode, ByVal pList As List(Of String))
        pNode.Expanded = pList.Contains(pNode.ValuePath)
        For Each lChild As TreeNode In pNode.ChildNodes
            lf_ApplyExpanded(lChild, pList)
        Next
    End Sub
End Class
