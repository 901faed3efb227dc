' Exercises ObjectTreeDisplayer, reaching its private toolbar manager and context menu builder
' through reflection and its tree control by name. Group is a minimal DisplayableObject with a
' fixed display name, and Manager is a bare tree manager that holds groups. RowsAtFirstShow
' selects a child of one group, shows the tree at 500 by 300 and returns each top-level node's Y
' position. The row tests compare spacing: an opened group must push the later rows down by one
' extra row, and a closed sorted group must not.
Imports System.Reflection
Imports System.Windows.Forms
Imports Braretix.Network.Win.ObjectTree
Imports Infragistics.Win.UltraWinToolbars

''' <summary>The object tree window (010 ObjectTreeDisplayer) on the toolbar stand-in.</summary>
Public Class ObjectTreeWindowTests

    ''' <summary>
    ''' Passes Nothing to the base constructor; each test fills in the actions and children.
    ''' </summary>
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
            ' _utmMain is non-public, so it is read by reflection to get the popup tool the menu
            ' is built into.
            Dim manager = CType(GetType(ObjectTreeDisplayer).GetField("_utmMain", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(tree), UltraToolbarsManager)
            Dim popup = CType(manager.Tools("PopupMenuTool"), PopupMenuTool)
            Dim build = GetType(ObjectTreeDisplayer).GetMethod("BuildContextMenuForObject", BindingFlags.Instance Or BindingFlags.NonPublic)
            Dim group As New Group()
            group.Actions.Add(New DisplayableObjectAction("Add", "Add", Nothing, Sub(a, o) Return))

            ' Building twice for the same object must leave a single Add item; appending instead
            ' of replacing would leave two.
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
        ' Group 20 (zero-based) of 30 is opened by selecting its child; in a tree 300 high it lies
        ' below the rows in view at first show.
        Dim rows = RowsAtFirstShow(manager, 20)
        ' The group opened at the first show holds one row more than the others.
        Assert.Equal(2 * (rows(1) - rows(0)), rows(21) - rows(20))
    End Sub

    ''' <summary>The tops of the tree's rows at its first show, a child of the group at the index given selected.</summary>
    Private Shared Function RowsAtFirstShow(manager As Manager, opened As Integer) As List(Of Integer)
        Dim selected As New Group()
        ' Selecting a child is what opens its parent group at first show.
        manager.DisplayableObjects(opened).DisplayableObjects.Add(selected)
        manager.SelectedObjects.Add(selected)
        Using tree As New ObjectTreeDisplayer() With {.Size = New System.Drawing.Size(500, 300)}
            tree.TreeManager = manager
            tree.Show()
            ' DoEvents lets the show's pending layout run before the bounds are read.
            Application.DoEvents()
            ' Only top-level nodes are read, so a child row shows up only as a gap.
            Return CType(tree.Controls.Find("utvObjects", True).Single(), Infragistics.Win.UltraWinTree.UltraTree).Nodes.Select(Function(n) n.Bounds.Y).ToList()
        End Using
    End Function

    ''' <summary>A group whose children the tree orders by name.</summary>
    Private Class SortedGroup
        Inherits Group
        Implements IDisplayableObjectSortComparisonProvider
        Public ReadOnly Property Comparison As Comparison(Of IDisplayableObject) Implements IDisplayableObjectSortComparisonProvider.Comparison
            Get
                ' Both items are cast to Named, so each child of a SortedGroup must be a Named.
                Return Function(a, b) String.Compare(CType(a, Named).Name, CType(b, Named).Name)
            End Get
        End Property
    End Class

    Private Class Named
        Inherits Group
        Public Property Name As String
    End Class

    <Fact>
    Public Sub AtTheFirstShowTheGroupsAfterACollapsedGroupSortedThenKeepTheirOwnRows()
        Dim manager As New Manager()
        For i = 1 To 6
            manager.DisplayableObjects.Add(If(i = 3, New SortedGroup(), New Group()))
        Next
        For Each name In {"B", "A"}
            ' B is added before A, so sorting by name reverses them.
            manager.DisplayableObjects(2).DisplayableObjects.Add(New Named() With {.Name = name})
        Next
        Dim rows = RowsAtFirstShow(manager, 0)
        ' The first group is open on its one child; the sorted group stays closed.
        Dim row = rows(2) - rows(1)
        ' Expected offsets of 0, 2, 3, 4, 5 and 6 rows: group 0 is open on one child, so group 1
        ' starts two rows down, and each later group, the closed sorted one included, takes one
        ' row.
        Assert.Equal({0, 2, 3, 4, 5, 6}.Select(Function(r) rows(0) + r * row), rows)
    End Sub

End Class
