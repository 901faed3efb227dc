' The tests drive ObjectTreeDisplayer over a Manager whose objects are Items, using the UltraTree
' found inside it. Show binds the manager, shows the displayer, pumps messages and then runs each
' test. The tests cover in-place rename after a refresh, a group removed and re-added keeping its
' child node, and a "[" in the filter box leaving the first node visible.
Imports System.Windows.Forms
Imports Braretix.Network.Win.ObjectTree
Imports Infragistics.Win.UltraWinTree

''' <summary>The object tree window of part 010 (resource trees and device selection), run under Xvfb.</summary>
Public Class ObjectTreeDisplayerTests

    ''' <summary>
    ''' DisplayName returns Name and Rename writes it, so a node edit can be checked on the object;
    ''' AllowRename lets the tree open its editor.
    ''' </summary>
    Private Class Item
        Inherits DisplayableObject
        Public Property Name As String
        Public Sub New(name As String, Optional parent As IDisplayableObject = Nothing)
            MyBase.New(parent)
            Me.Name = name
            AllowRename = True
        End Sub
        Public Overrides ReadOnly Property DisplayName As String
            Get
                Return Name
            End Get
        End Property
        Public Overrides Sub Rename(newName As String)
            Name = newName
        End Sub
    End Class

    ''' <summary>
    ''' RefreshTree exposes the protected OnRefreshTreeRequested so a test can ask the tree to
    ''' rebuild.
    ''' </summary>
    Private Class Manager
        Inherits DisplayableObjectTreeManager
        Public Sub RefreshTree()
            OnRefreshTreeRequested(EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>
    ''' The tree control is found by the name utvObjects at any depth, and Single fails unless
    ''' exactly one exists.
    ''' </summary>
    Private Shared Function TreeOf(tree As ObjectTreeDisplayer) As UltraTree
        Return CType(tree.Controls.Find("utvObjects", True).Single(), UltraTree)
    End Function

    ''' <summary>
    ''' The 500 by 300 size gives the tree room to lay out nodes; Using disposes the displayer after
    ''' the test runs.
    ''' </summary>
    Private Shared Sub Show(manager As Manager, test As Action(Of ObjectTreeDisplayer))
        Using tree As New ObjectTreeDisplayer() With {.Size = New System.Drawing.Size(500, 300)}
            tree.TreeManager = manager
            tree.Show()
            Application.DoEvents()
            test(tree)
        End Using
    End Sub

    <Fact>
    Public Sub ANodeRenamedAfterTheTreeIsRefreshedRenamesItsObject()
        Dim manager As New Manager()
        Dim pump As New Item("Pump")
        manager.DisplayableObjects.Add(pump)
        Show(manager,
            Sub(tree)
                ' Refreshing first means the edited node is one rebuilt by the refresh, not the
                ' one first shown.
                manager.RefreshTree()
                Dim node = TreeOf(tree).Nodes(0)
                node.BeginEdit()
                Application.DoEvents()
                ' While editing, the tree hosts a single TextBox, and the new name is typed into
                ' it.
                TreeOf(tree).Controls.OfType(Of TextBox)().Single().Text = "Fan"
                ' EndEdit(False) keeps the typed text, as the rename asserted below shows.
                node.EndEdit(False)
                Application.DoEvents()
                Assert.Equal("Fan", pump.Name)
            End Sub)
    End Sub

    <Fact>
    Public Sub AGroupRemovedAndAddedAgainIsShownWithItsChildren()
        Dim manager As New Manager()
        Dim group As New Item("Floor 1")
        group.DisplayableObjects.Add(New Item("Controller1", group))
        manager.DisplayableObjects.Add(group)
        Show(manager,
            Sub(tree)
                ' The same instance is removed and added again, so its child node must be rebuilt
                ' along with it.
                manager.DisplayableObjects.Remove(group)
                manager.DisplayableObjects.Add(group)
                Application.DoEvents()
                ' Only one top-level node may remain, holding exactly the child "Controller1".
                Assert.Equal({"Controller1"}, TreeOf(tree).Nodes.Cast(Of UltraTreeNode)().Single().Nodes.Cast(Of UltraTreeNode)().Select(Function(n) n.Text))
            End Sub)
    End Sub

    <Fact>
    Public Sub AnOpeningBracketTypedInTheSearchBoxKeepsTheTreeShown()
        Dim manager As New Manager()
        ' Here the group's parent is the manager, unlike the parentless group above.
        Dim group As New Item("Floor 1", manager)
        group.DisplayableObjects.Add(New Item("Controller1", group))
        manager.DisplayableObjects.Add(group)
        Show(manager,
            Sub(tree)
                ' A lone opening bracket is typed into the filter; the first node must stay
                ' visible afterwards.
                tree.Controls.Find("txtFilter", True).Single().Text = "["
                Application.DoEvents()
                Assert.True(TreeOf(tree).Nodes(0).Visible)
            End Sub)
    End Sub

End Class
