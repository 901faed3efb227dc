Imports System.Reflection
Imports System.Windows.Forms
Imports Braretix.Network.Win.ObjectTree
Imports Infragistics.Win.UltraWinToolbars

''' <summary>The object tree window (010 ObjectTreeDisplayer) on the toolbar stand-in.</summary>
Public Class ObjectTreeWindowTests

    Private Class Group
        Inherits DisplayableObject
        Public Sub New()
            MyBase.New(Nothing)
        End Sub
        Public Overrides ReadOnly Property DisplayName As String
            Get
                Return "Group"
            End Get
        End Property
    End Class

    <Fact>
    Public Sub TheContextMenuHoldsOnlyTheActionsOfTheLastObject()
        Using tree As New ObjectTreeDisplayer()
            Dim manager = CType(GetType(ObjectTreeDisplayer).GetField("_utmMain", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(tree), UltraToolbarsManager)
            Dim popup = CType(manager.Tools("PopupMenuTool"), PopupMenuTool)
            Dim build = GetType(ObjectTreeDisplayer).GetMethod("BuildContextMenuForObject", BindingFlags.Instance Or BindingFlags.NonPublic)
            Dim group As New Group()
            group.Actions.Add(New DisplayableObjectAction("Add", "Add", Nothing, Sub(a, o) Return))

            build.Invoke(tree, New Object() {group, popup})
            build.Invoke(tree, New Object() {group, popup})

            Assert.Equal("Add", popup.Tools.Cast(Of ToolBase)().Single().SharedProps.Caption)
        End Using
    End Sub

    Private Class Manager
        Inherits DisplayableObjectTreeManager
    End Class

    <Fact>
    Public Sub AGroupOpenedBelowTheRowsInViewAtTheFirstShowMovesTheGroupsAfterItDown()
        Dim manager As New Manager()
        For i = 1 To 30
            manager.DisplayableObjects.Add(New Group())
        Next
        Dim selected As New Group()
        manager.DisplayableObjects(20).DisplayableObjects.Add(selected)
        manager.SelectedObjects.Add(selected)
        Using tree As New ObjectTreeDisplayer() With {.Size = New System.Drawing.Size(500, 300)}
            tree.TreeManager = manager
            tree.Show()
            Application.DoEvents()
            Dim rows = CType(tree.Controls.Find("utvObjects", True).Single(), Infragistics.Win.UltraWinTree.UltraTree).Nodes.Select(Function(n) n.Bounds.Y).ToList()
            ' The group opened at the first show holds one row more than the others.
            Assert.Equal(2 * (rows(1) - rows(0)), rows(21) - rows(20))
        End Using
    End Sub

End Class
