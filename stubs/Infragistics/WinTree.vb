' Stand-in for Infragistics.Win.UltraWinTree (the commercial Infragistics tree): the called members
' only. The tree is a Windows Forms TreeView: it shows its nodes and raises the selection, expand and
' label-edit events with the Infragistics argument types.
Imports System.ComponentModel
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinTree

#Region "Enumerations"
    ''' <summary>
    ''' Builds the tree control on a Windows Forms TreeView, where UltraTreeNode is a TreeNode whose
    ''' Key is its Name. TreeNodesCollection wraps the TreeView's own node collections and calls the
    ''' tree's NodeAdding, NodeAdded and NodeRemoved hooks on Insert and Remove. The tree turns the
    ''' TreeView's select, expand, collapse, check and label-edit notifications into events with the
    ''' Infragistics argument types. It keeps SelectedNodes as its own list, separate from the
    ''' TreeView's single SelectedNode. Node images are copied into one ImageList the tree owns,
    ''' which holds a blank image under a fixed key for nodes that show none. Once a node's column
    ''' set has columns, its cells are drawn by owner drawing.
    ''' </summary>
    Public Enum UltraTreeDisplayStyle
        Standard
        WindowsVista
        Windows7
        Office2007
        Office2010
        WindowsAtLeastXP
    End Enum
    Public Enum SelectType
        [Default]
        None
        [Single]
        Extended
        SingleAutoDrag
        ExtendedAutoDrag
    End Enum
    Public Enum ScrollBounds
        None
        ScrollToLastItem
        ScrollToFill
    End Enum
    Public Enum SortType
        [Default]
        None
        Ascending
        Descending
    End Enum
    Public Enum NodeStyle
        [Default]
        Standard
        CheckBox
        CheckBoxTriState
        OptionButton
        Synchronized
    End Enum
    Public Enum ViewStyle
        [Default]
        Standard
        OutlookExpress
        Grid
        FreeForm
        MultiColumn
        Office2007
    End Enum
    Public Enum AutoFitColumns
        None
        ResizeAllColumns
        ExtendLastColumn
    End Enum
    Public Enum ColumnAutoSizeMode
        None
        VisibleNodes
        AllNodes
        AllNodesWithDescendants
        Header
    End Enum
    Public Enum TipStyleNode
        [Default]
        Show
        Hide
        [On]
        Off
    End Enum
    Public Enum TabNavigation
        [Default]
        NextControl
        NextCell
        AdvanceUsingArrowKeys
    End Enum
    Public Enum ShowExpansionIndicator
        [Default]
        Always
        CheckOnExpand
        CheckOnDisplay
        Never
    End Enum
    Public Enum HideExpansionIndicators
        None
        RootNodes
        All
    End Enum
    Public Enum ExpandAllType
        Always
        OnlyNodesWithChildren
    End Enum
    Public Enum NodePosition
        First
        Previous
        [Next]
        Last
    End Enum
    Public Enum SelectionBehavior
        [Default]
        None
        ReplaceSelection
        AppendSelection
        FullRow
        FullRowSelect
        ExtendedAcrossCollections
    End Enum
    Public Enum Scrollbar
        [Default]
        Show
        ShowIfNeeded
        Hide
        Always
        Both
    End Enum
    Public Enum NodeDoubleClickAction
        [Default]
        None
        ToggleExpansion
        ToggleCheckbox
    End Enum
    Public Enum HotTracking
        [Default]
        [True]
        [False]
    End Enum
    Public Enum CellClickAction
        [Default]
        ActivateCell
        EditCell
        SelectNodeOnly
    End Enum
    Public Enum ShowLines
        [Default]
        [True]
        [False]
    End Enum
    ''' <summary>The properties named in a PropChangeInfo of the tree.</summary>
    Public Enum PropertyIds
        Nodes
        Text
    End Enum
#End Region

#Region "Events"
    Public Class NodeEventArgs
        Inherits EventArgs
        Public Sub New(node As UltraTreeNode)
            Me.TreeNode = node
        End Sub
        Public ReadOnly Property TreeNode As UltraTreeNode
    End Class
    Public Delegate Sub AfterNodeChangedEventHandler(sender As Object, e As NodeEventArgs)

    Public Class CancelableNodeEventArgs
        Inherits CancelEventArgs
        Public Sub New(node As UltraTreeNode)
            Me.TreeNode = node
        End Sub
        Public ReadOnly Property TreeNode As UltraTreeNode
    End Class
    Public Delegate Sub BeforeNodeChangedEventHandler(sender As Object, e As CancelableNodeEventArgs)

    Public Class SelectEventArgs
        Inherits EventArgs
        Public Sub New(newSelections As SelectedNodesCollection)
            Me.NewSelections = newSelections
        End Sub
        Public ReadOnly Property NewSelections As SelectedNodesCollection
    End Class
    Public Delegate Sub AfterNodeSelectEventHandler(sender As Object, e As SelectEventArgs)

    Public Class BeforeSelectEventArgs
        Inherits CancelEventArgs
        Public Sub New(newSelections As SelectedNodesCollection)
            Me.NewSelections = newSelections
        End Sub
        Public ReadOnly Property NewSelections As SelectedNodesCollection
    End Class
    Public Delegate Sub BeforeNodeSelectEventHandler(sender As Object, e As BeforeSelectEventArgs)

    Public Class BeforeCellEnterEditModeEventArgs
        Inherits CancelEventArgs
        Public Sub New(cell As UltraTreeNodeCell)
            Me.Cell = cell
        End Sub
        Public ReadOnly Property Cell As UltraTreeNodeCell
        Public ReadOnly Property Node As UltraTreeNode
            Get
                Return Cell.Node
            End Get
        End Property
        Public ReadOnly Property Column As UltraTreeNodeColumn
            Get
                Return Cell.Column
            End Get
        End Property
    End Class
    Public Class BeforeCellExitEditModeEventArgs
        Inherits CancelEventArgs
        Public Sub New(cell As UltraTreeNodeCell)
            Me.Cell = cell
        End Sub
        Public ReadOnly Property Cell As UltraTreeNodeCell
    End Class
    Public Class AfterCellExitEditModeEventArgs
        Inherits EventArgs
        Public Sub New(cell As UltraTreeNodeCell)
            Me.Cell = cell
        End Sub
        Public ReadOnly Property Cell As UltraTreeNodeCell
        Public ReadOnly Property Node As UltraTreeNode
            Get
                Return Cell.Node
            End Get
        End Property
    End Class
    Public Class AfterCellActivateEventArgs
        Inherits EventArgs
        Public Sub New(cell As UltraTreeNodeCell)
            Me.Cell = cell
        End Sub
        Public ReadOnly Property Cell As UltraTreeNodeCell
    End Class
    Public Class SelectionDragStartEventArgs
        Inherits EventArgs
    End Class
    Public Class CancelableNodeAddingEventArgs
        Inherits CancelEventArgs
        Public Sub New(node As UltraTreeNode)
            Me.TreeNode = node
        End Sub
        Public ReadOnly Property TreeNode As UltraTreeNode
    End Class
    Public Class NodeRemovedEventArgs
        Inherits EventArgs
        Public Sub New(node As UltraTreeNode)
            Me.TreeNode = node
        End Sub
        Public ReadOnly Property TreeNode As UltraTreeNode
    End Class
#End Region

#Region "Settings"
    ''' <summary>Settings of a tree, a level or a node (what is unset falls back to the tree's).</summary>
    Public Class Override
        Public Property LabelEdit As DefaultableBoolean
        Public Property SelectionType As SelectType
        Public Property Sort As SortType
        Public Property SortComparer As IComparer
        Private m_NodeStyle As NodeStyle
        ''' <summary>Told when NodeStyle changes (a node's override tells its tree, which shows check boxes then).</summary>
        Friend Changed As Action
        Public Property NodeStyle As NodeStyle
            Get
                Return m_NodeStyle
            End Get
            Set(value As NodeStyle)
                m_NodeStyle = value
                If Changed IsNot Nothing Then Changed()
            End Set
        End Property
        Public Property ShowExpansionIndicator As ShowExpansionIndicator
        Public Property NodeDoubleClickAction As NodeDoubleClickAction
        Public Property HotTracking As DefaultableBoolean
        Public Property Multiline As DefaultableBoolean
        Public Property CellClickAction As CellClickAction
        Public Property TipStyleNode As TipStyleNode
        Public Property ItemHeight As Integer
        Public Property ShowColumns As DefaultableBoolean
        Public Property NodeAppearance As AppearanceBase = New Appearance()
        Public Property SelectedNodeAppearance As AppearanceBase = New Appearance()
        Public Property ActiveNodeAppearance As AppearanceBase = New Appearance()
        Public Property HotTrackingNodeAppearance As AppearanceBase = New Appearance()
        Public Property ExpandedNodeAppearance As AppearanceBase = New Appearance()
        Public Property NodeSpacingBefore As Integer
        Public Property NodeSpacingAfter As Integer
        Public Property BorderStyleNode As UIElementBorderStyle
        Public Property ColumnSet As UltraTreeColumnSet
        Public Property ExpansionIndicatorSize As Size
        Public Property ImageSize As Size
        Public Property ColumnSetIndex As Integer = -1
        Public Property AllowDelete As DefaultableBoolean
    End Class

    Public Class OverrideCollection
        Inherits List(Of Override)
        Public Overloads Function Add() As Override
            Dim o As New Override()
            Add(o)
            Return o
        End Function
        Default Public Overloads ReadOnly Property Item(level As Integer) As Override
            Get
                While Count <= level
                    Add(New Override())
                End While
                Return MyBase.Item(level)
            End Get
        End Property
    End Class

    ''' <summary>The images a node shows left or right of its text.</summary>
    Public Class ImagesCollection
        Inherits System.Collections.ObjectModel.Collection(Of Object)
        Friend Changed As Action
        Public Overloads Sub AddRange(images As Object())
            For Each i In images : Add(i) : Next
        End Sub
        Protected Overrides Sub InsertItem(index As Integer, item As Object)
            MyBase.InsertItem(index, item)
            Changed?.Invoke()
        End Sub
        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index)
            Changed?.Invoke()
        End Sub
        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            Changed?.Invoke()
        End Sub
    End Class

    ''' <summary>A node's appearance that tells the node when its image is set.</summary>
    Friend Class NodeImageAppearance
        Inherits Appearance
        Friend Changed As Action
        Private m_Image As Object
        Public Overrides Property Image As Object
            Get
                Return m_Image
            End Get
            Set(value As Object)
                m_Image = value
                Changed?.Invoke()
            End Set
        End Property
    End Class

    Public Class UltraTreeNodeColumn
        Inherits KeyedSubObjectBase
        Public Sub New()
        End Sub
        Public Sub New(key As String)
            Me.Key = key
        End Sub
        Public Property Text As String
        Public Property DataType As Type = GetType(String)
        Public Property AllowCellEdit As Integer
        Public Property Visible As Boolean = True
        Public Property Width As Integer = 100
        Public Property LayoutInfo As New ColumnLayoutInfo()
        Public Property CellAppearance As AppearanceBase = New Appearance()
        Public Property HeaderAppearance As AppearanceBase = New Appearance()
        Public Property EditorComponent As Object
        Public Property EditorControl As Control
        Public Property ValueList As IValueList
        Public Property Editor As EmbeddableEditorBase
        Public Property ButtonDisplayStyle As ButtonDisplayStyle
        Public Property SortType As SortType
        Public Property AutoSizeMode As Integer
        Public Property CanShowExpansionIndicator As DefaultableBoolean
        Public Property TipStyleCell As Integer
        ''' <summary>
        ''' Both PerformAutoResize overloads do nothing here, so Width keeps its value, unlike
        ''' Infragistics, which resizes the column to fit its contents.
        ''' </summary>
        Public Sub PerformAutoResize()
        End Sub
        Public Sub PerformAutoResize(mode As ColumnAutoSizeMode)
        End Sub
        Public Property SortComparer As IComparer
    End Class

    Public Class ColumnLayoutInfo
        Public Property OriginX As Integer
        Public Property OriginY As Integer
        Public Property SpanX As Integer
        Public Property SpanY As Integer
        Public Property PreferredCellSize As Size
        Public Property PreferredLabelSize As Size
        Public Property MinimumCellSize As Size
        Public Sub ResetMinimumCellSize()
            MinimumCellSize = Size.Empty
        End Sub
    End Class

    Public Class ColumnsCollection
        Inherits KeyedSubObjectsCollectionBase(Of UltraTreeNodeColumn)
        Public Overloads Function Add(key As String) As UltraTreeNodeColumn
            Dim c As New UltraTreeNodeColumn(key) With {.Text = key}
            Add(c)
            Return c
        End Function
    End Class

    Public Class UltraTreeColumnSet
        Inherits KeyedSubObjectBase
        Public Sub New()
        End Sub
        Public Sub New(key As String)
            Me.Key = key
        End Sub
        Public ReadOnly Property Columns As New ColumnsCollection()
        Public Property AllowCellEdit As Integer
        Public Property LabelPosition As Integer
        Public Property NodeTextColumn As UltraTreeNodeColumn
        Public Property ColumnAutoSizeMode As ColumnAutoSizeMode
        Public Property CellWrapText As DefaultableBoolean
        Public Property AllowColMoving As Integer
        Public Property AllowSorting As DefaultableBoolean
    End Class

    Public Class ColumnSetsCollection
        Inherits KeyedSubObjectsCollectionBase(Of UltraTreeColumnSet)
        Public Overloads Function Add(key As String) As UltraTreeColumnSet
            Dim c As New UltraTreeColumnSet(key)
            Add(c)
            Return c
        End Function
    End Class

    Public Class ColumnSettings
        Public Property RootColumnSet As New UltraTreeColumnSet("Root")
        Public ReadOnly Property ColumnSets As New ColumnSetsCollection()
        Public Property AutoGenerateColumnSets As Boolean = True
        Public Property AutoFitColumns As AutoFitColumns
        Public Property TabNavigation As TabNavigation
        Public Property HeaderStyle As HeaderStyle
        Public Property ColumnHeaderAppearance As AppearanceBase = New Appearance()
    End Class

    ''' <summary>A cell of a node in a multi-column tree: the value of one column.</summary>
    Public Class UltraTreeNodeCell
        Public Sub New(node As UltraTreeNode, column As UltraTreeNodeColumn)
            Me.Node = node
            Me.Column = column
        End Sub
        Public ReadOnly Property Node As UltraTreeNode
        Public ReadOnly Property Column As UltraTreeNodeColumn
        Public Property Value As Object
        Public Property Text As String
            Get
                Return If(Value Is Nothing, String.Empty, Value.ToString())
            End Get
            Set(value As String)
                Me.Value = value
            End Set
        End Property
        Public Property Appearance As AppearanceBase = New Appearance()
        Public Property AllowEdit As Integer
        Public Property EditorComponent As Object
        Public Property ValueList As IValueList
        Public Property Editor As EmbeddableEditorBase
        ''' <summary>
        ''' Always False here, even while the label edit begun by EnterEditMode runs, unlike
        ''' Infragistics, which gives True while the cell is being edited.
        ''' </summary>
        Public ReadOnly Property IsInEditMode As Boolean
        Public Property Tag As Object
        ''' <summary>Edits the cell's text in the node's label editor (see UltraTree.EnterCellEditMode).</summary>
        Public Function EnterEditMode() As Boolean
            Return Node.Control IsNot Nothing AndAlso Node.Control.EnterCellEditMode(Me)
        End Function
        Public Function BeginEdit() As Boolean
            Return EnterEditMode()
        End Function
        ''' <summary>
        ''' Does nothing here, so it neither keeps nor drops an edit begun by EnterEditMode, unlike
        ''' Infragistics, which ends the cell's edit and keeps or discards the change by cancel.
        ''' </summary>
        Public Sub EndEdit(cancel As Boolean)
        End Sub
        Public ReadOnly Property Key As String
            Get
                Return Column.Key
            End Get
        End Property
    End Class

    Public Class CellsCollection
        Private ReadOnly m_Node As UltraTreeNode
        Private ReadOnly m_Cells As New Dictionary(Of String, UltraTreeNodeCell)(StringComparer.OrdinalIgnoreCase)
        Friend Sub New(node As UltraTreeNode)
            m_Node = node
        End Sub
        Default Public ReadOnly Property Item(key As String) As UltraTreeNodeCell
            Get
                Dim c As UltraTreeNodeCell = Nothing
                If Not m_Cells.TryGetValue(key, c) Then
                    c = New UltraTreeNodeCell(m_Node, New UltraTreeNodeColumn(key))
                    m_Cells(key) = c
                End If
                Return c
            End Get
        End Property
        Default Public ReadOnly Property Item(column As UltraTreeNodeColumn) As UltraTreeNodeCell
            Get
                Return Item(column.Key)
            End Get
        End Property
        ''' <summary>The cell of the tree's column at <paramref name="index"/>.</summary>
        Default Public ReadOnly Property Item(index As Integer) As UltraTreeNodeCell
            Get
                Dim columns = m_Node.Control?.ColumnSetOf(m_Node).Columns
                Return Item(If(columns IsNot Nothing AndAlso index < columns.Count, columns(index).Key, CStr(index)))
            End Get
        End Property
        Public ReadOnly Property Count As Integer
            Get
                Return m_Cells.Count
            End Get
        End Property
    End Class
#End Region

#Region "Nodes"
    ''' <summary>A node of an UltraTree (a Windows Forms tree node with a key and Infragistics members).</summary>
    Public Class UltraTreeNode
        Inherits System.Windows.Forms.TreeNode
        Implements ISelectableItem

        Private ReadOnly m_Nodes As TreeNodesCollection
        Private m_Visible As Boolean = True
        Private m_Enabled As Boolean = True

        Public Sub New()
            m_Nodes = New TreeNodesCollection(Me)
            LeftImages.Changed = AddressOf UpdateImage
            Override.NodeAppearance = New NodeImageAppearance() With {.Changed = AddressOf UpdateImage}
            Override.Changed = Sub() If Control IsNot Nothing Then Control.ApplyOverride()
            Cells = New CellsCollection(Me)
        End Sub
        ''' <summary>The node's text (Print Project's cover page takes its title from the project node).</summary>
        Public Overrides Function ToString() As String
            Return Text
        End Function
        Public Sub New(key As String)
            Me.New()
            Me.Key = key
            Me.Text = key
        End Sub
        Public Sub New(key As String, text As String)
            Me.New(key)
            Me.Text = text
        End Sub

        Public Property Key As String
            Get
                Return Name
            End Get
            Set(value As String)
                Name = value
            End Set
        End Property
        Public Shadows ReadOnly Property Nodes As TreeNodesCollection
            Get
                Return m_Nodes
            End Get
        End Property
        Public Shadows ReadOnly Property Parent As UltraTreeNode
            Get
                Return TryCast(MyBase.Parent, UltraTreeNode)
            End Get
        End Property
        Public ReadOnly Property Control As UltraTree
            Get
                Return TryCast(TreeView, UltraTree)
            End Get
        End Property
        Public ReadOnly Property ParentNodesCollection As TreeNodesCollection
            Get
                If Parent IsNot Nothing Then Return Parent.Nodes
                If Control IsNot Nothing Then Return Control.Nodes
                Return Nothing
            End Get
        End Property
        Public ReadOnly Property HasNodes As Boolean
            Get
                Return MyBase.Nodes.Count > 0
            End Get
        End Property
        Public Property Override As New Override()
        ''' <summary>
        ''' Only the first left image is shown here, through the TreeView's single image slot per
        ''' node. Infragistics shows every left image and also the RightImages, which this class
        ''' never draws.
        ''' </summary>
        Public ReadOnly Property LeftImages As New ImagesCollection()
        Public ReadOnly Property RightImages As New ImagesCollection()
        Public ReadOnly Property Cells As CellsCollection
        Public Property Appearance As AppearanceBase = New Appearance()
        Public Property ExpandedAppearance As AppearanceBase = New Appearance()
        Public Property DataKey As Object
        Public Property ListObject As Object
        Public Property ToolTipTextResolved As String
        Public Property AllowDrop As Boolean = True

        ''' <summary>
        ''' Setting Visible to False here only greys the node's text and leaves the node shown,
        ''' unlike Infragistics, which hides a node that is not visible.
        ''' </summary>
        Public Property Visible As Boolean
            Get
                Return m_Visible
            End Get
            Set(value As Boolean)
                m_Visible = value
                ForeColor = If(value, Color.Empty, SystemColors.GrayText)
            End Set
        End Property
        Public Property Enabled As Boolean
            Get
                Return m_Enabled
            End Get
            Set(value As Boolean)
                m_Enabled = value
                ForeColor = If(value, Color.Empty, SystemColors.GrayText)
            End Set
        End Property

        Public Property Expanded As Boolean
            Get
                Return IsExpanded
            End Get
            Set(value As Boolean)
                If value Then Expand() Else Collapse()
            End Set
        End Property

        Public Property Selected As Boolean
            Get
                Return Control IsNot Nothing AndAlso Control.SelectedNodes.Contains(Me)
            End Get
            Set(value As Boolean)
                Dim t = Control
                If t Is Nothing Then Return
                If value Then
                    If Not {SelectType.Extended, SelectType.ExtendedAutoDrag}.Contains(t.Override.SelectionType) Then t.SelectedNodes.Clear()
                    If Not t.SelectedNodes.Contains(Me) Then t.SelectedNodes.Add(Me)
                    t.SelectFromCode(Me)
                Else
                    t.SelectedNodes.Remove(Me)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Indeterminate is not kept here: setting it unchecks the node, and the getter gives only
        ''' Checked or Unchecked. Infragistics keeps Indeterminate on a CheckBoxTriState node.
        ''' </summary>
        Public Property CheckedState As CheckState
            Get
                Return If(Checked, CheckState.Checked, CheckState.Unchecked)
            End Get
            Set(value As CheckState)
                Checked = value = CheckState.Checked
            End Set
        End Property

        Public ReadOnly Property IsInView As Boolean
            Get
                Return IsVisible
            End Get
        End Property

        Public Sub BringIntoView()
            EnsureVisible()
        End Sub

        ''' <summary>
        ''' scrollToTop is ignored here, so the node is only scrolled into view. Infragistics
        ''' scrolls it to the top when the argument is True.
        ''' </summary>
        Public Sub BringIntoView(scrollToTop As Boolean)
            EnsureVisible()
        End Sub

        Public Shadows Sub ExpandAll()
            MyBase.ExpandAll()
        End Sub

        ''' <summary>
        ''' type is ignored here and every descendant expands, so OnlyNodesWithChildren acts as
        ''' Always, unlike Infragistics, which then skips nodes without children.
        ''' </summary>
        Public Shadows Sub ExpandAll(type As ExpandAllType)
            MyBase.ExpandAll()
        End Sub

        Public Sub CollapseAll()
            Collapse(False)
        End Sub

        Public Shadows Sub EndEdit(cancel As Boolean)
            MyBase.EndEdit(cancel)
        End Sub

        Public Function GetSibling(position As NodePosition) As UltraTreeNode
            Select Case position
                Case NodePosition.Previous : Return TryCast(PrevNode, UltraTreeNode)
                Case NodePosition.Next : Return TryCast(NextNode, UltraTreeNode)
                Case NodePosition.First
                    Dim c = ParentNodesCollection
                    Return If(c Is Nothing OrElse c.Count = 0, Nothing, c(0))
                Case Else
                    Dim c = ParentNodesCollection
                    Return If(c Is Nothing OrElse c.Count = 0, Nothing, c(c.Count - 1))
            End Select
        End Function

        Public Function NextVisibleNode() As UltraTreeNode
            Return TryCast(MyBase.NextVisibleNode, UltraTreeNode)
        End Function

        Public Function PrevVisibleNode() As UltraTreeNode
            Return TryCast(MyBase.PrevVisibleNode, UltraTreeNode)
        End Function

        Public Function IsAncestorOf(node As UltraTreeNode) As Boolean
            Dim p = If(node Is Nothing, Nothing, node.Parent)
            While p IsNot Nothing
                If p Is Me Then Return True
                p = p.Parent
            End While
            Return False
        End Function

        Public Function GetChildElement() As UIElement
            Return Nothing
        End Function

        ''' <summary>Shows the first left image through the tree's image list.</summary>
        Friend Sub UpdateImage()
            Dim t = Control
            If t Is Nothing Then Return
            Dim img As Image = Nothing
            If LeftImages.Count > 0 Then img = t.ResolveImage(LeftImages(0))
            If img Is Nothing Then img = t.ResolveImage(Appearance.Image)
            If img Is Nothing Then img = t.ResolveImage(Override.NodeAppearance.Image)
            If img Is Nothing Then
                ImageKey = t.BlankImageKey
                SelectedImageKey = t.BlankImageKey
                Return
            End If
            Dim key = t.ImageKeyOf(img)
            ImageKey = key
            SelectedImageKey = key
        End Sub

        Friend Sub Attached()
            UpdateImage()
            For Each n In Nodes : n.Attached() : Next
        End Sub
        Public ReadOnly Property RootNode As UltraTreeNode
            Get
                Dim n = Me
                While n.Parent IsNot Nothing
                    n = n.Parent
                End While
                Return n
            End Get
        End Property
        Public ReadOnly Property IsRootLevelNode As Boolean
            Get
                Return Parent Is Nothing
            End Get
        End Property
        Public ReadOnly Property HasVisibleNodes As Boolean
            Get
                Return Nodes.Any(Function(n) n.Visible)
            End Get
        End Property
        Public ReadOnly Property IsHotTracking As Boolean
            Get
                Return Control IsNot Nothing AndAlso Control.HotTrackingNode Is Me
            End Get
        End Property
        Public Function HasSibling(position As NodePosition) As Boolean
            Return GetSibling(position) IsNot Nothing
        End Function
        ''' <summary>Moves this node next to <paramref name="node"/>.</summary>
        Public Sub Reposition(node As UltraTreeNode, position As NodePosition)
            Dim target = node.ParentNodesCollection
            If target Is Nothing OrElse node Is Me Then Return
            Dim t = Control
            Dim own = ParentNodesCollection
            If own IsNot Nothing Then DirectCast(Me, TreeNode).Remove()
            Dim i = target.IndexOf(node)
            Select Case position
                Case NodePosition.Next : i += 1
                Case NodePosition.First : i = 0
                Case NodePosition.Last : i = target.Count
            End Select
            target.Insert(Math.Max(0, Math.Min(i, target.Count)), Me)
        End Sub
        ''' <summary>Moves this node to the end of <paramref name="nodes"/>.</summary>
        Public Sub Reposition(nodes As TreeNodesCollection)
            DirectCast(Me, TreeNode).Remove()
            nodes.Insert(nodes.Count, Me)
        End Sub
        Public Sub Reposition(nodes As TreeNodesCollection, index As Integer)
            DirectCast(Me, TreeNode).Remove()
            nodes.Insert(Math.Max(0, Math.Min(index, nodes.Count)), Me)
        End Sub
        ''' <summary>Cancels the label edit in progress.</summary>
        Public Sub CancelUpdate()
            If IsEditing Then MyBase.EndEdit(True)
        End Sub
        Public Sub EndCellEdit(cancel As Boolean)
        End Sub
        ' Lets the node stand where the callers cast it to an Infragistics sub-object (to set its Tag).
        Public Shared Widening Operator CType(node As UltraTreeNode) As SubObjectBase
            Return New NodeTagHolder(node)
        End Operator
        Private Class NodeTagHolder
            Inherits SubObjectBase
            Private ReadOnly m_Node As UltraTreeNode
            Public Sub New(node As UltraTreeNode)
                m_Node = node
            End Sub
            Public Overrides Property Tag As Object
                Get
                    Return m_Node.Tag
                End Get
                Set(value As Object)
                    m_Node.Tag = value
                End Set
            End Property
        End Class
        Public Sub ResetSelected()
            Selected = False
        End Sub
        ''' <summary>Takes the node (and its descendants) out of its collection and the tree's selection.</summary>
        Public Shadows Sub Remove()
            If ParentNodesCollection Is Nothing Then MyBase.Remove() Else ParentNodesCollection.Remove(Me)
        End Sub
    End Class

    ''' <summary>The child nodes of a tree or a node.</summary>
    Public Class TreeNodesCollection
        Implements IEnumerable(Of UltraTreeNode)
        Private ReadOnly m_ParentNode As UltraTreeNode
        Private ReadOnly m_Tree As UltraTree

        Friend Sub New(parent As UltraTreeNode)
            m_ParentNode = parent
        End Sub
        Friend Sub New(tree As UltraTree)
            m_Tree = tree
        End Sub

        Private ReadOnly Property Inner As TreeNodeCollection
            Get
                If m_ParentNode IsNot Nothing Then Return DirectCast(m_ParentNode, TreeNode).Nodes
                Return DirectCast(m_Tree, TreeView).Nodes
            End Get
        End Property

        Public ReadOnly Property ParentNode As UltraTreeNode
            Get
                Return m_ParentNode
            End Get
        End Property
        Public Property Override As New Override()
        Public ReadOnly Property Count As Integer
            Get
                Return Inner.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(index As Integer) As UltraTreeNode
            Get
                Return DirectCast(Inner(index), UltraTreeNode)
            End Get
        End Property
        Default Public ReadOnly Property Item(key As String) As UltraTreeNode
            Get
                Dim i = Inner.IndexOfKey(key)
                If i < 0 Then Throw New ArgumentException("Key not found: " & key)
                Return DirectCast(Inner(i), UltraTreeNode)
            End Get
        End Property
        Public ReadOnly Property All As Object()
            Get
                Return Me.Cast(Of Object).ToArray()
            End Get
        End Property

        Private ReadOnly Property Tree As UltraTree
            Get
                If m_Tree IsNot Nothing Then Return m_Tree
                Return m_ParentNode.Control
            End Get
        End Property

        Public Function Add() As UltraTreeNode
            Return Add(New UltraTreeNode())
        End Function
        Public Function Add(key As String) As UltraTreeNode
            Return Add(New UltraTreeNode(key))
        End Function
        Public Function Add(key As String, text As String) As UltraTreeNode
            Return Add(New UltraTreeNode(key, text))
        End Function
        Public Function Add(node As UltraTreeNode) As UltraTreeNode
            Insert(Count, node)
            Return node
        End Function
        Public Sub AddRange(nodes As UltraTreeNode())
            For Each n In nodes : Add(n) : Next
        End Sub
        Public Sub Insert(index As Integer, node As UltraTreeNode)
            Dim t = Tree
            If t IsNot Nothing AndAlso Not t.OnNodeAdding(node) Then Return
            Inner.Insert(index, node)
            node.Attached()
            ' A node drawn in columns has its text in cells, so a click anywhere on its row selects it.
            If t IsNot Nothing AndAlso t.ColumnSetOf(node).Columns.Count > 0 Then t.DrawMode = TreeViewDrawMode.OwnerDrawText : t.FullRowSelect = True
            If t IsNot Nothing Then t.OnNodeAdded(node)
        End Sub
        Public Function Insert(index As Integer, key As String, text As String) As UltraTreeNode
            Dim n As New UltraTreeNode(key, text)
            Insert(index, n)
            Return n
        End Function
        Public Sub Remove(node As UltraTreeNode)
            Dim t = Tree
            Inner.Remove(node)
            If t IsNot Nothing Then t.SelectedNodes.RemoveAll(Function(n) n Is node OrElse node.IsAncestorOf(n))
            If t IsNot Nothing Then t.OnNodeRemoved(node)
        End Sub
        Public Sub RemoveAt(index As Integer)
            Remove(Item(index))
        End Sub
        Public Sub Clear()
            Dim t = Tree
            Dim removed = Me.ToList()
            Inner.Clear()
            If t IsNot Nothing Then t.SelectedNodes.RemoveAll(Function(n) removed.Any(Function(r) r Is n OrElse r.IsAncestorOf(n)))
        End Sub
        Public Function IndexOf(node As UltraTreeNode) As Integer
            Return Inner.IndexOf(node)
        End Function
        Public Function IndexOf(key As String) As Integer
            Return Inner.IndexOfKey(key)
        End Function
        Public Function Exists(key As String) As Boolean
            Return Inner.IndexOfKey(key) >= 0
        End Function
        Public Function Contains(node As UltraTreeNode) As Boolean
            Return Inner.Contains(node)
        End Function
        ''' <summary>Orders the nodes as Override.Sort asks, by Override.SortComparer (else by text), then the collections below them.</summary>
        Public Sub SortAll()
            If Override.Sort = SortType.Ascending OrElse Override.Sort = SortType.Descending Then
                Dim custom = Override.SortComparer
                Dim sorted = Me.OrderBy(Function(n) n, Comparer(Of UltraTreeNode).Create(Function(a, b) If(custom Is Nothing, String.Compare(a.Text, b.Text), custom.Compare(a, b)))).ToList()
                If Override.Sort = SortType.Descending Then sorted.Reverse()
                For i = 0 To sorted.Count - 1
                    If Inner(i) IsNot sorted(i) Then DirectCast(sorted(i), TreeNode).Remove() : Inner.Insert(i, sorted(i))
                Next
            End If
            For Each n In Me : n.Nodes.SortAll() : Next
        End Sub
        Public Function GetEnumerator() As NodeEnumerator
            Return New NodeEnumerator(Inner.Cast(Of UltraTreeNode)())
        End Function
        Private Function GetEnumerator2() As IEnumerator(Of UltraTreeNode) Implements IEnumerable(Of UltraTreeNode).GetEnumerator
            Return GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class SelectedNodesCollection
        Inherits List(Of UltraTreeNode)
        Public Sub New()
        End Sub
        Public Sub New(nodes As IEnumerable(Of UltraTreeNode))
            MyBase.New(nodes)
        End Sub
        Public ReadOnly Property All As Object()
            Get
                Return Me.Cast(Of Object).ToArray()
            End Get
        End Property
        ''' <summary>
        ''' Does nothing here, so the nodes stay in the order they were added to the list, unlike
        ''' Infragistics, which orders them by their position in the tree.
        ''' </summary>
        Public Sub SortByPosition()
        End Sub
        Public Overloads Sub AddRange(nodes As IEnumerable(Of UltraTreeNode), clearExisting As Boolean)
            If clearExisting Then Clear()
            For Each n In nodes
                If Not Contains(n) Then Add(n)
            Next
        End Sub
        Public Shadows Function GetEnumerator() As NodeEnumerator
            Return New NodeEnumerator(Me.ToList())
        End Function
    End Class

    ''' <summary>Enumerates the nodes of one collection (not their children).</summary>
    Public Class NodeEnumerator
        Implements IEnumerator(Of UltraTreeNode)
        Private ReadOnly m_All As List(Of UltraTreeNode)
        Private m_Index As Integer = -1
        Public Sub New(nodes As IEnumerable(Of UltraTreeNode))
            m_All = nodes.ToList()
        End Sub
        Public ReadOnly Property Current As UltraTreeNode Implements IEnumerator(Of UltraTreeNode).Current
            Get
                Return m_All(m_Index)
            End Get
        End Property
        Private ReadOnly Property Current1 As Object Implements IEnumerator.Current
            Get
                Return Current
            End Get
        End Property
        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            m_Index += 1
            Return m_Index < m_All.Count
        End Function
        Public Sub Reset() Implements IEnumerator.Reset
            m_Index = -1
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
#End Region

#Region "UI elements"
    Public Class TreeNodeUIElement
        Inherits UIElement
        Public Sub New(parent As UIElement, node As UltraTreeNode)
            MyBase.New(parent)
            Me.Node = node
        End Sub
        Public ReadOnly Property Node As UltraTreeNode
    End Class
    Public Class ColumnHeaderAreaUIElement
        Inherits UIElement
        Public Sub New(parent As UIElement, node As UltraTreeNode)
            MyBase.New(parent)
            Me.Node = node
        End Sub
        Public ReadOnly Property Node As UltraTreeNode
    End Class
    Public Class PreNodeAreaUIElement
        Inherits UIElement
        Public Sub New(parent As UIElement)
            MyBase.New(parent)
        End Sub
        Public Overridable ReadOnly Property SelectableItem As Infragistics.Shared.ISelectableItem
            Get
                Return Nothing
            End Get
        End Property
    End Class
    Public Class NonSelectablePreNodeAreaUIElement
        Inherits PreNodeAreaUIElement
        Public Sub New(parent As UIElement)
            MyBase.New(parent)
        End Sub
    End Class
    Public Class ExpansionIndicatorUIElement
        Inherits UIElement
        Public Sub New(parent As UIElement)
            MyBase.New(parent)
        End Sub
    End Class
    Public Class NodeTextUIElement
        Inherits UIElement
        Public Sub New(parent As UIElement)
            MyBase.New(parent)
        End Sub
    End Class
#End Region

#Region "The tree"
    ''' <summary>A tree of UltraTreeNodes on a Windows Forms TreeView.</summary>
    Public Class UltraTree
        Inherits TreeView
        Implements ISupportInitialize

        Private ReadOnly m_Nodes As TreeNodesCollection
        Private ReadOnly m_Images As New ImageList() With {.ColorDepth = ColorDepth.Depth32Bit}
        Private ReadOnly m_ImageKeys As New Dictionary(Of Image, String)
        Private m_Selecting As Boolean
        Private m_Activating As Boolean
        Friend Const BlankKey As String = "__blank"

        Public Sub New()
            m_Nodes = New TreeNodesCollection(Me)
            HideSelection = False
            m_Images.Images.Add(BlankKey, New Bitmap(16, 16))
            ImageList = m_Images
            ImageKey = BlankKey
            SelectedImageKey = BlankKey
        End Sub

        Public Shadows ReadOnly Property Nodes As TreeNodesCollection
            Get
                Return m_Nodes
            End Get
        End Property
        Public ReadOnly Property SelectedNodes As New SelectedNodesCollection()
        Public Property Override As New Override()
        Public ReadOnly Property NodeLevelOverrides As New OverrideCollection()
        Public ReadOnly Property ColumnSettings As New ColumnSettings()
        Public Property DisplayStyle As UltraTreeDisplayStyle
        Public Property ViewStyle As ViewStyle
        Public Property ScrollBounds As ScrollBounds
        Public Property HideExpansionIndicators As HideExpansionIndicators
        Public Property Appearance As AppearanceBase = New Appearance()
        Public Property Appearances As New AppearancesCollection()
        Public Property ImageTransparentColor As Color
        Public Property ImageList As ImageList
            Get
                Return MyBase.ImageList
            End Get
            Set(value As ImageList)
                If value Is Nothing Then value = m_Images
                If value IsNot m_Images Then
                    For Each k As String In value.Images.Keys
                        If Not m_Images.Images.ContainsKey(k) AndAlso k <> "" Then m_Images.Images.Add(k, value.Images(k))
                    Next
                    m_SourceImages = value
                End If
                MyBase.ImageList = m_Images
            End Set
        End Property
        Private m_SourceImages As ImageList
        Public Property NodeConnectorColor As Color
        Public Property NodeConnectorStyle As Integer
        Public Property UseAppStyling As Boolean
        Public Property UseOsThemes As DefaultableBoolean
        Public Property UseFlatMode As DefaultableBoolean
        Public Property UseHotTracking As DefaultableBoolean
        Public Property ExpansionIndicatorColor As Color
        Public Property Indent As Integer
            Get
                Return MyBase.Indent
            End Get
            Set(value As Integer)
                If value > 0 Then MyBase.Indent = value
            End Set
        End Property
        Public ReadOnly Property IndentResolved As Integer
            Get
                Return MyBase.Indent
            End Get
        End Property
        Public Property LeftImagesSize As Size
        Public Property RightImagesSize As Size
        Public Property ScrollBarLook As Object
        Public Property Scrollbars As Scrollbar
        Private m_CreationFilter As IUIElementCreationFilter
        ''' <summary>The stand-in makes no UI elements for a creation filter to change. A filter set on a tree without root lines
        ''' (the skin's, which adds the root nodes' expansion indicators) shows the roots' plus/minus instead.</summary>
        Public Property CreationFilter As IUIElementCreationFilter
            Get
                Return m_CreationFilter
            End Get
            Set(value As IUIElementCreationFilter)
                m_CreationFilter = value
                If value IsNot Nothing Then ShowRootLines = True
            End Set
        End Property
        ''' <summary>
        ''' Kept but never called here. Infragistics passes its elements' drawing through the draw
        ''' filter.
        ''' </summary>
        Public Property DrawFilter As IUIElementDrawFilter
        Public Property SynchronizedCheckedState As Boolean
        Public Property AllowAutoDragScrolling As Boolean = True
        Public Property AutoDragExpandDelay As Integer
        Public Property ExpansionIndicatorSize As Size
        Public Property NodeLevelOverridesResolved As Boolean
        Public Property TextRenderingMode As TextRenderingMode
        Public Property ExpansionIndicatorImageCollapsed As Image
        Public Property ExpansionIndicatorImageExpanded As Image
        Public Property UIElement As UIElement = New UIElement()

        Public Property ActiveNode As UltraTreeNode
            Get
                Return TryCast(SelectedNode, UltraTreeNode)
            End Get
            Set(value As UltraTreeNode)
                m_Activating = True
                Try
                    SelectedNode = value
                Finally
                    m_Activating = False
                End Try
            End Set
        End Property

        Public Property TopNode As UltraTreeNode
            Get
                Return TryCast(MyBase.TopNode, UltraTreeNode)
            End Get
            Set(value As UltraTreeNode)
                MyBase.TopNode = value
            End Set
        End Property

        Public Shadows Event AfterSelect As AfterNodeSelectEventHandler
        Public Shadows Event BeforeSelect As BeforeNodeSelectEventHandler
        Public Shadows Event AfterExpand As AfterNodeChangedEventHandler
        Public Shadows Event BeforeExpand As BeforeNodeChangedEventHandler
        Public Shadows Event AfterCollapse As AfterNodeChangedEventHandler
        Public Shadows Event BeforeCollapse As BeforeNodeChangedEventHandler
        Public Shadows Event AfterLabelEdit As AfterNodeChangedEventHandler
        Public Shadows Event BeforeLabelEdit As BeforeNodeChangedEventHandler
        Public Event AfterActivate As AfterNodeChangedEventHandler
        Public Event AfterCheck As AfterNodeChangedEventHandler
        Public Event NodeAdded As AfterNodeChangedEventHandler
        Public Event NodeAdding As EventHandler(Of CancelableNodeAddingEventArgs)
        Public Event NodeRemoved As EventHandler(Of NodeRemovedEventArgs)
        Public Event SelectionDragStart As EventHandler
        Public Event MouseEnterElement As EventHandler(Of UIElementEventArgs)
        Public Event MouseLeaveElement As EventHandler(Of UIElementEventArgs)
        Public Event BeforeCellEnterEditMode As EventHandler(Of BeforeCellEnterEditModeEventArgs)
        Public Event BeforeCellExitEditMode As EventHandler(Of BeforeCellExitEditModeEventArgs)
        Public Event AfterCellExitEditMode As EventHandler(Of AfterCellExitEditModeEventArgs)
        Public Event AfterCellActivate As EventHandler(Of AfterCellActivateEventArgs)
        Public Event BatchUpdateStarted As EventHandler
        Public Event BatchUpdateFinished As EventHandler
        Public Shadows Event PropertyChanged As EventHandler(Of PropertyChangedEventArgs)

        Friend ReadOnly Property BlankImageKey As String
            Get
                Return BlankKey
            End Get
        End Property

        Friend Function ResolveImage(value As Object) As Image
            If TypeOf value Is Image Then Return DirectCast(value, Image)
            Dim source = If(m_SourceImages, m_Images)
            If TypeOf value Is Integer AndAlso CInt(value) >= 0 AndAlso CInt(value) < source.Images.Count Then Return source.Images(CInt(value))
            If TypeOf value Is String AndAlso source.Images.ContainsKey(CStr(value)) Then Return source.Images(CStr(value))
            Return Nothing
        End Function

        Friend Function ImageKeyOf(img As Image) As String
            Dim key As String = Nothing
            If Not m_ImageKeys.TryGetValue(img, key) Then
                key = "img" & m_ImageKeys.Count
                m_ImageKeys(img) = key
                m_Images.Images.Add(key, New Bitmap(img))
            End If
            Return key
        End Function

        Public Function GetNodeFromPoint(point As Point) As UltraTreeNode
            Return TryCast(GetNodeAt(point), UltraTreeNode)
        End Function

        Public Function GetNodeFromPoint(x As Integer, y As Integer) As UltraTreeNode
            Return TryCast(GetNodeAt(x, y), UltraTreeNode)
        End Function

        Public Function GetNodeByKey(key As String) As UltraTreeNode
            Dim found = MyBase.Nodes.Find(key, True)
            Return If(found.Length = 0, Nothing, TryCast(found(0), UltraTreeNode))
        End Function

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            OnBeginInit()
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            ApplyOverride()
        End Sub

        ''' <summary>A Windows Forms tree shows check boxes on all nodes or none: on all when the tree's or a root node's style has them.</summary>
        Friend Sub ApplyOverride()
            LabelEdit = Override.LabelEdit = DefaultableBoolean.True
            ' Only the tree's override and the root nodes' overrides count here.
            ' NodeLevelOverrides and the overrides of deeper nodes never turn check boxes on,
            ' though Infragistics honours a check-box style set on them for those nodes.
            CheckBoxes = {Override}.Concat(Nodes.Select(Function(n) n.Override)).Any(Function(o) o.NodeStyle = NodeStyle.CheckBox OrElse o.NodeStyle = NodeStyle.CheckBoxTriState)
            If Override.Sort = SortType.Ascending Then Sorted = True
        End Sub

        Protected Overrides Sub OnHandleCreated(e As EventArgs)
            ApplyOverride()
            MyBase.OnHandleCreated(e)
        End Sub

        Friend Function OnNodeAdding(node As UltraTreeNode) As Boolean
            Dim e As New CancelableNodeAddingEventArgs(node)
            RaiseEvent NodeAdding(Me, e)
            Return Not e.Cancel
        End Function

        Friend Sub OnNodeAdded(node As UltraTreeNode)
            RaiseEvent NodeAdded(Me, New NodeEventArgs(node))
        End Sub

        Friend Sub OnNodeRemoved(node As UltraTreeNode)
            RaiseEvent NodeRemoved(Me, New NodeRemovedEventArgs(node))
        End Sub

        Friend Sub SelectFromCode(node As UltraTreeNode)
            m_Selecting = True
            Try
                SelectedNode = node
            Finally
                m_Selecting = False
            End Try
        End Sub

        Protected Overrides Sub OnBeforeSelect(e As TreeViewCancelEventArgs)
            MyBase.OnBeforeSelect(e)
            Dim node = TryCast(e.Node, UltraTreeNode)
            If m_Selecting OrElse m_Activating OrElse node Is Nothing Then Return
            Dim args As New BeforeSelectEventArgs(New SelectedNodesCollection({node}))
            RaiseEvent BeforeSelect(Me, args)
            e.Cancel = args.Cancel
        End Sub

        Protected Overrides Sub OnAfterSelect(e As TreeViewEventArgs)
            MyBase.OnAfterSelect(e)
            Dim node = TryCast(e.Node, UltraTreeNode)
            If node Is Nothing Then Return
            ' Setting ActiveNode only activates the node; a click or Selected selects it too.
            If Not m_Selecting AndAlso Not m_Activating Then
                SelectedNodes.Clear()
                SelectedNodes.Add(node)
            End If
            RaiseEvent AfterActivate(Me, New NodeEventArgs(node))
            If Not m_Activating Then RaiseEvent AfterSelect(Me, New SelectEventArgs(SelectedNodes))
        End Sub

        Protected Overrides Sub OnBeforeExpand(e As TreeViewCancelEventArgs)
            MyBase.OnBeforeExpand(e)
            Dim args As New CancelableNodeEventArgs(TryCast(e.Node, UltraTreeNode))
            OnBeforeExpand(args)
            e.Cancel = args.Cancel
        End Sub

        Protected Overrides Sub OnAfterExpand(e As TreeViewEventArgs)
            MyBase.OnAfterExpand(e)
            RaiseEvent AfterExpand(Me, New NodeEventArgs(TryCast(e.Node, UltraTreeNode)))
        End Sub

        Protected Overrides Sub OnBeforeCollapse(e As TreeViewCancelEventArgs)
            MyBase.OnBeforeCollapse(e)
            Dim args As New CancelableNodeEventArgs(TryCast(e.Node, UltraTreeNode))
            RaiseEvent BeforeCollapse(Me, args)
            e.Cancel = args.Cancel
        End Sub

        Protected Overrides Sub OnAfterCollapse(e As TreeViewEventArgs)
            MyBase.OnAfterCollapse(e)
            RaiseEvent AfterCollapse(Me, New NodeEventArgs(TryCast(e.Node, UltraTreeNode)))
        End Sub

        Protected Overrides Sub OnBeforeLabelEdit(e As NodeLabelEditEventArgs)
            MyBase.OnBeforeLabelEdit(e)
            Dim args As New CancelableNodeEventArgs(TryCast(e.Node, UltraTreeNode))
            RaiseEvent BeforeLabelEdit(Me, args)
            e.CancelEdit = args.Cancel
        End Sub

        ''' <summary>Sets the edited text on the node before raising AfterLabelEdit, as the Infragistics tree does.</summary>
        Protected Overrides Sub OnAfterLabelEdit(e As NodeLabelEditEventArgs)
            MyBase.OnAfterLabelEdit(e)
            Dim cell = m_EditingCell
            m_EditingCell = Nothing
            If cell IsNot Nothing Then LabelEdit = Override.LabelEdit = DefaultableBoolean.True
            If e.CancelEdit OrElse e.Label Is Nothing Then Return
            e.CancelEdit = True
            e.Node.Text = e.Label
            If cell IsNot Nothing Then cell.Value = e.Label : OnAfterCellExitEditMode(New AfterCellExitEditModeEventArgs(cell))
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(New PropChangeInfo(Me, PropertyIds.Nodes, New PropChangeInfo(e.Node, PropertyIds.Text, Nothing))))
            RaiseEvent AfterLabelEdit(Me, New NodeEventArgs(TryCast(e.Node, UltraTreeNode)))
        End Sub

        Protected Overrides Sub OnAfterCheck(e As TreeViewEventArgs)
            MyBase.OnAfterCheck(e)
            OnAfterCheck(New NodeEventArgs(TryCast(e.Node, UltraTreeNode)))
        End Sub

        Protected Overridable Overloads Sub OnAfterCheck(e As NodeEventArgs)
            RaiseEvent AfterCheck(Me, e)
        End Sub

        Protected Overridable Overloads Sub OnBeforeExpand(e As CancelableNodeEventArgs)
            RaiseEvent BeforeExpand(Me, e)
        End Sub

        Protected Overridable Sub OnAfterCellExitEditMode(e As AfterCellExitEditModeEventArgs)
            RaiseEvent AfterCellExitEditMode(Me, e)
        End Sub

        Protected Overridable Sub OnSelectionDragStart()
            RaiseEvent SelectionDragStart(Me, EventArgs.Empty)
        End Sub

        Protected Overridable Sub OnBeginInit()
        End Sub

        Public Property ActiveCell As UltraTreeNodeCell
        Private m_EditingCell As UltraTreeNodeCell

        ''' <summary>Raises BeforeCellEnterEditMode, then edits the cell in the node's label editor; the edited text becomes the node's text
        ''' and the cell's value, and AfterCellExitEditMode follows.</summary>
        Friend Function EnterCellEditMode(cell As UltraTreeNodeCell) As Boolean
            Dim e As New BeforeCellEnterEditModeEventArgs(cell)
            RaiseEvent BeforeCellEnterEditMode(Me, e)
            If e.Cancel Then Return False
            ActiveCell = cell
            m_EditingCell = cell
            LabelEdit = True
            cell.Node.BeginEdit()
            Return True
        End Function
        Public Property HotTrackingNode As UltraTreeNode
        Public Property SelectionBehavior As SelectionBehavior

        Private m_DragNode As UltraTreeNode
        Private m_DragBox As Rectangle

        ''' <summary>A left press on a node may start a drag.</summary>
        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            m_DragNode = If(e.Button = MouseButtons.Left, TryCast(GetNodeAt(e.Location), UltraTreeNode), Nothing)
            m_DragBox = New Rectangle(e.X - SystemInformation.DragSize.Width \ 2, e.Y - SystemInformation.DragSize.Height \ 2, SystemInformation.DragSize.Width, SystemInformation.DragSize.Height)
        End Sub

        ''' <summary>With hot tracking on, the node whose text is under the mouse is the hot-tracked node (not over its
        ''' expansion indicator). Moved past the drag size with the left button down, the pressed node (selected, as the press
        ''' selects it) starts the selection's drag.</summary>
        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            Dim hot = TryCast(GetNodeAt(e.Location), UltraTreeNode)
            If Override.HotTracking = DefaultableBoolean.True Then HotTrackingNode = If(hot IsNot Nothing AndAlso hot.Bounds.Contains(e.Location), hot, Nothing)
            MyBase.OnMouseMove(e)
            If m_DragNode IsNot Nothing AndAlso e.Button = MouseButtons.Left AndAlso Not m_DragBox.Contains(e.Location) Then
                Dim node = m_DragNode
                m_DragNode = Nothing
                If Not SelectedNodes.Contains(node) Then SelectedNode = node
                OnSelectionDragStart()
            End If
        End Sub

        ''' <summary>Ends an update with every node laid out again, as Infragistics' tree does. Mono's tree lays its rows out again
        ''' only when a change it saw in view asked for it: a node expanded below the rows in view (the object tree's first show
        ''' opens the selected object's groups inside an update) does not ask, and the nodes after it kept their rows.</summary>
        Public Shadows Sub EndUpdate()
            GetType(TreeView).GetField("update_needed", System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic)?.SetValue(Me, True)
            MyBase.EndUpdate()
        End Sub

        ''' <summary>Sorts inside an update: Mono's tree numbers its rows again from the node before one it takes out, which
        ''' in a closed group keeps a stale row, so the nodes after that group took rows from the top again.</summary>
        Public Sub RefreshSort()
            If Sorted Then Sort()
            Dim active = ActiveNode
            m_Activating = True
            Try
                BeginUpdate()
                Nodes.SortAll()
                EndUpdate()
                If active IsNot Nothing AndAlso SelectedNode IsNot active Then SelectedNode = active
            Finally
                m_Activating = False
            End Try
        End Sub

        ''' <summary>Sorts again when the collection asks for a sort; the stand-in tree sorts all its nodes at once.</summary>
        Public Sub RefreshSort(nodes As TreeNodesCollection)
            If nodes.Override.Sort = SortType.Ascending OrElse nodes.Override.Sort = SortType.Descending Then
                Sort()
            Else
                RefreshSort()
            End If
        End Sub

        ''' <summary>
        ''' Only EnterEditMode and ExitEditMode act here. ToggleExpansion does nothing and shift and
        ''' ctrl are ignored, unlike Infragistics, which toggles the active node's expansion.
        ''' </summary>
        Public Sub PerformAction(action As UltraTreeAction, shift As Boolean, ctrl As Boolean)
            Select Case action
                Case UltraTreeAction.EnterEditMode
                    If SelectedNode IsNot Nothing Then SelectedNode.BeginEdit()
                Case UltraTreeAction.ExitEditMode
                    If SelectedNode IsNot Nothing Then SelectedNode.EndEdit(False)
            End Select
        End Sub
        ''' <summary>
        ''' Never raised here, even when OnAfterLabelEdit sets a cell's Value, unlike Infragistics,
        ''' which raises it when a cell's value changes.
        ''' </summary>
        Public Event CellValueChanged As EventHandler(Of CellValueChangedEventArgs)

        ''' <summary>The column set a node shows: its own override's, else its level's, else the tree's root set.</summary>
        Friend Function ColumnSetOf(node As UltraTreeNode) As UltraTreeColumnSet
            If node.Override.ColumnSet IsNot Nothing Then Return node.Override.ColumnSet
            If node.Level < NodeLevelOverrides.Count AndAlso NodeLevelOverrides(node.Level).ColumnSet IsNot Nothing Then Return NodeLevelOverrides(node.Level).ColumnSet
            Return ColumnSettings.RootColumnSet
        End Function

        ''' <summary>Draws the cells of a node in the columns of its column set (the first column takes the width the others leave).</summary>
        Protected Overrides Sub OnDrawNode(e As DrawTreeNodeEventArgs)
            Dim node = TryCast(e.Node, UltraTreeNode)
            Dim columns = If(node Is Nothing, New List(Of UltraTreeNodeColumn), ColumnSetOf(node).Columns.Where(Function(c) c.Visible).ToList())
            If columns.Count = 0 Then e.DrawDefault = True : Return
            Dim widthOf = Function(c As UltraTreeNodeColumn) If(c.LayoutInfo.PreferredLabelSize.Width > 0, c.LayoutInfo.PreferredLabelSize.Width, c.Width)
            Dim x = e.Bounds.X
            Dim selected = (e.State And TreeNodeStates.Selected) <> 0
            e.Graphics.FillRectangle(If(selected, SystemBrushes.Highlight, New SolidBrush(BackColor)), x, e.Bounds.Y, ClientSize.Width - x, e.Bounds.Height)
            For Each column In columns
                Dim w = If(column Is columns(0), Math.Max(40, ClientSize.Width - x - columns.Skip(1).Sum(widthOf)), widthOf(column))
                Dim cell = node.Cells(column)
                Dim color = If(selected, SystemColors.HighlightText, If(cell.Appearance.ForeColor.IsEmpty, ForeColor, cell.Appearance.ForeColor))
                TextRenderer.DrawText(e.Graphics, cell.Text, cell.Appearance.FontData.ToFont(Font), New Rectangle(x, e.Bounds.Y, w, e.Bounds.Height), color, TextFormatFlags.EndEllipsis Or TextFormatFlags.VerticalCenter Or TextFormatFlags.NoPrefix)
                x += w
            Next
        End Sub

        ''' <summary>Sets Scrollable back to its default (scroll bars shown when needed).</summary>
        Public Sub ResetScrollable()
            Scrollable = True
        End Sub
    End Class

    Public Enum UltraTreeAction
        EnterEditMode
        ExitEditMode
        ToggleExpansion
    End Enum
#End Region

End Namespace

Namespace Infragistics.Win.UltraWinTree
    Public Class CellValueChangedEventArgs
        Inherits EventArgs
        Public Sub New(cell As UltraTreeNodeCell)
            Me.Cell = cell
        End Sub
        Public ReadOnly Property Cell As UltraTreeNodeCell
        Public ReadOnly Property Node As UltraTreeNode
            Get
                Return Cell.Node
            End Get
        End Property
        Public ReadOnly Property Column As UltraTreeNodeColumn
            Get
                Return Cell.Column
            End Get
        End Property
        Public ReadOnly Property CurrentValue As Object
            Get
                Return Cell.Value
            End Get
        End Property
    End Class
End Namespace
