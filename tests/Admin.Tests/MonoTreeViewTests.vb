Imports System.Collections.Specialized
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ArchiOfficeAdmin

''' <summary>
''' The rule of the tree workaround every Web.config maps asp:TreeView to: a check event once for
''' each box the user changed, none for a box or a selection the code changes.
''' </summary>
Public Class MonoTreeViewTests

    ''' <summary>A tree with boxes: Drafting, Modeling (ticked, with 3D Modeling below it) and Survey.</summary>
    Private Shared Function NewTree(ByVal events As List(Of String)) As MonoTreeView
        Dim tree As New MonoTreeView With {.ID = "tv", .ShowCheckBoxes = TreeNodeTypes.All}
        Dim modeling As New TreeNode("Modeling") With {.Checked = True}
        modeling.ChildNodes.Add(New TreeNode("3D Modeling"))
        tree.Nodes.Add(New TreeNode("Drafting"))
        tree.Nodes.Add(modeling)
        tree.Nodes.Add(New TreeNode("Survey"))
        AddHandler tree.TreeNodeCheckChanged, Sub(s, e)
                                                  events.Add(e.Node.Text & "=" & e.Node.Checked)
                                                  ' As the pages do: the handler ticks other boxes and refills the tree.
                                                  tree.Nodes(2).Checked = True
                                                  e.Node.Checked = e.Node.Checked
                                              End Sub
        AddHandler tree.SelectedNodeChanged, Sub(s, e) events.Add("selected " & tree.SelectedNode.Text)
        Return tree
    End Function

    ''' <summary>The post of the page's form: the boxes left ticked.</summary>
    Private Shared Sub Post(ByVal tree As MonoTreeView, ParamArray ticked As String())
        Dim form As New NameValueCollection
        For Each path In ticked
            form(tree.ID & "_cs_" & path) = "on"
        Next
        Dim handler = DirectCast(tree, IPostBackDataHandler)
        If handler.LoadPostData(tree.ID, form) Then handler.RaisePostDataChangedEvent()
    End Sub

    <Fact>
    Public Sub EachBoxTheUserChanged_RaisesItsCheckEventOnce()
        Dim events As New List(Of String)
        Dim tree = NewTree(events)
        ' Drafting ticked, Modeling cleared, 3D Modeling left as it was.
        Post(tree, "0")
        Assert.Equal({"Drafting=True", "Modeling=False"}, events.ToArray())
    End Sub

    <Fact>
    Public Sub BoxesAndSelectionsTheCodeChanges_RaiseNothing()
        Dim events As New List(Of String)
        Dim tree = NewTree(events)
        tree.Nodes(0).Checked = True
        tree.Nodes(1).ChildNodes(0).Checked = True
        tree.Nodes(2).Selected = True
        Assert.Empty(events)
        ' A post that leaves every box as the page showed it raises nothing either.
        Post(tree, "0", "1", "1_0")
        Assert.Empty(events)
    End Sub

    <Fact>
    Public Sub TheNodeTheUserClicks_RaisesOneSelectionEvent()
        Dim events As New List(Of String)
        Dim tree = NewTree(events)
        AddHandler tree.SelectedNodeChanged, Sub(s, e) tree.Nodes(0).Selected = True
        DirectCast(tree, IPostBackEventHandler).RaisePostBackEvent("sel|1")
        Assert.Equal({"selected Modeling"}, events.ToArray())
    End Sub
End Class
