' Lets a NodeAdding handler veto additions into one folder of a logical tree, then checks the
' counts on both levels.
Imports Braretix.Gpl.Model.Configuration.IP

''' <summary>The IP logical tree's undo rejects nodes through the tree's NodeAdding event (012 TreeComponent).</summary>
Public Class LogicalTreeNodeAddingTests

    <Fact>
    Public Sub CancelledNodeAddingKeepsTheNodeOutOfTheTree()
        Dim tree As New LogicalTree()
        Dim folder As New LogicalTreeFolder()
        folder.ChildNodes.Add(New LogicalTreeFolder())
        tree.ChildNodes.Add(folder)
        ' The handler is attached after the folder's first child was added, so only later
        ' additions into the folder are cancelled.
        AddHandler tree.NodeAdding, Sub(sender, e) e.Cancel = e.Container Is folder

        tree.ChildNodes.Add(New LogicalTreeFolder())
        folder.ChildNodes.Add(New LogicalTreeFolder())

        ' The tree holds the folder and the new top-level folder, while the cancelled add leaves
        ' the folder with only its earlier child.
        Assert.Equal(2, tree.ChildNodes.Count)
        Assert.Single(folder.ChildNodes)
    End Sub

End Class
