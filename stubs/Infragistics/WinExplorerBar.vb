' Stand-in for Infragistics.Win.UltraWinExplorerBar (the commercial Infragistics explorer bar):
' the called members only. The bar is a TreeView: its groups are root nodes, their items children.
Imports System.ComponentModel
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinExplorerBar

    ''' <summary>
    ''' Every change to the groups or their items clears and refills the TreeView's nodes through
    ''' Rebuild, and each node's Tag points back at its group or item. Selecting, expanding,
    ''' collapsing, label editing and right clicking those nodes are turned into the bar's events.
    ''' Rebuild holds back the select, expand and collapse events while it runs.
    ''' </summary>
    Public Enum UltraExplorerBarViewStyle
        [Default]
        Standard
        XP
        Office2003
        Office2007
        VisualStudio2005
        Office2010
    End Enum
    Public Enum UltraExplorerBarStyle
        ExplorerBar
        Listbar
        OutlookNavigationPane
        Toolbox
        VisualStudio2005Toolbox
    End Enum
    Public Enum ItemDragStyle
        [Default]
        None
        WithinGroup
        WithinAndAcrossGroups
    End Enum
    Public Enum ItemStyle
        [Default]
        Button
        Label
        StateButton
        OptionButton
        Separator
    End Enum
    Public Enum ItemSortType
        [Default]
        None
        Ascending
        Descending
    End Enum
    Public Enum NavigationPaneExpandedState
        [Default]
        Expanded
        Collapsed
    End Enum

    ''' <summary>
    ''' The appearance and settings classes in this file only hold their values, and nothing here
    ''' reads them to draw. In the library they change how groups and items look and behave.
    ''' </summary>
    Public Class AppearancesHolder
        Public Property Appearance As AppearanceBase = New Appearance()
        Public Property ActiveAppearance As AppearanceBase = New Appearance()
        Public Property HotTrackAppearance As AppearanceBase = New Appearance()
        Public Property EditAppearance As AppearanceBase = New Appearance()
        Public Property HeaderAppearance As AppearanceBase = New Appearance()
        Public Property ItemAreaAppearance As AppearanceBase = New Appearance()
        Public Property HasAppearance As Boolean = True
        Public Property ActiveHeaderAppearance As AppearanceBase = New Appearance()
        Public Property HeaderHotTrackAppearance As AppearanceBase = New Appearance()
        Public Property SelectedHeaderAppearance As AppearanceBase = New Appearance()
        Public Property NavigationPaneHeaderAppearance As AppearanceBase = New Appearance()
    End Class

    Public Class ItemSettings
        Public Property AllowDragCopy As ItemDragStyle
        Public Property AllowDragMove As ItemDragStyle
        Public Property AllowEdit As DefaultableBoolean
        Public Property Style As ItemStyle
        Public Property HotTracking As DefaultableBoolean
        Public Property ShowToolTips As DefaultableBoolean
        Public Property AppearancesSmall As New AppearancesHolder()
        Public Property AppearancesLarge As New AppearancesHolder()
        Public Property SeparatorStyle As Integer
        Public Property UseDefaultImage As DefaultableBoolean
        Public Property Indent As Integer
    End Class

    Public Class UltraExplorerBarGroupSettings
        Public Property ShowExpansionIndicator As DefaultableBoolean
        Public Property HeaderButtonStyle As UIElementButtonStyle
        Public Property ItemSort As ItemSortType
        Public Property AllowEdit As DefaultableBoolean
        Public Property AllowDrag As DefaultableBoolean
        Public Property Style As Integer
        Public Property AppearancesSmall As New AppearancesHolder()
        Public Property AppearancesLarge As New AppearancesHolder()
        Public Property HeaderVisible As DefaultableBoolean
        Public Property AllowItemDrop As DefaultableBoolean
        Public Property TabAreaAppearance As AppearanceBase = New Appearance()
    End Class

    Public Class UltraExplorerBarItem
        Inherits KeyedSubObjectBase
        Friend m_Node As TreeNode
        Friend m_Group As UltraExplorerBarGroup
        Private m_Text As String
        Public Sub New()
        End Sub
        Public Sub New(key As String)
            Me.Key = key
        End Sub
        Public Property Text As String
            Get
                Return m_Text
            End Get
            Set(value As String)
                m_Text = value
                If m_Node IsNot Nothing Then m_Node.Text = value
            End Set
        End Property
        Public Property Settings As New ItemSettings()
        ''' <summary>
        ''' Returns Settings as they are, without merging them with the bar's ItemSettings or
        ''' defaults as the library does, so values left at Default stay Default.
        ''' </summary>
        Public ReadOnly Property SettingsResolved As ItemSettings
            Get
                Return Settings
            End Get
        End Property
        Public Property Checked As Boolean
        Public Property Visible As Boolean = True
        Public Property ToolTipText As String
        Public ReadOnly Property Group As UltraExplorerBarGroup
            Get
                Return m_Group
            End Get
        End Property
        Public ReadOnly Property Index As Integer
            Get
                Return If(m_Group Is Nothing, -1, m_Group.Items.IndexOf(Me))
            End Get
        End Property
        Public Sub EnterEditMode()
            If m_Node IsNot Nothing AndAlso m_Node.TreeView IsNot Nothing Then
                m_Node.TreeView.LabelEdit = True
                m_Node.BeginEdit()
            End If
        End Sub
        ' Starts editing the item's text in place.
        Public Sub Rename()
            EnterEditMode()
        End Sub
    End Class

    Public Class ItemsCollection
        Inherits KeyedSubObjectsCollectionBase(Of UltraExplorerBarItem)
        Private ReadOnly m_Group As UltraExplorerBarGroup
        Friend Sub New(group As UltraExplorerBarGroup)
            m_Group = group
        End Sub
        Public Overloads Function Add(key As String, text As String) As UltraExplorerBarItem
            Dim i As New UltraExplorerBarItem(key) With {.Text = text}
            Add(i)
            Return i
        End Function
        Public Overloads Function Add() As UltraExplorerBarItem
            Dim i As New UltraExplorerBarItem()
            Add(i)
            Return i
        End Function
        Public Overloads Sub AddRange(items As UltraExplorerBarItem())
            MyBase.AddRange(items)
        End Sub
        Protected Overrides Sub OnItemAdded(item As UltraExplorerBarItem)
            item.m_Group = m_Group
            m_Group.Changed()
        End Sub
        Protected Overrides Sub OnItemRemoved(item As UltraExplorerBarItem)
            m_Group.Changed()
        End Sub
        Public Overloads Function Add(key As String) As UltraExplorerBarItem
            Return Add(key, key)
        End Function
    End Class

    Public Class UltraExplorerBarGroup
        Inherits KeyedSubObjectBase
        Friend m_Bar As UltraExplorerBar
        Friend m_Node As TreeNode
        Private m_Text As String
        Public Sub New()
            Items = New ItemsCollection(Me)
        End Sub
        Public Sub New(key As String)
            Me.New()
            Me.Key = key
        End Sub
        Public ReadOnly Property Items As ItemsCollection
        Public Property Text As String
            Get
                Return m_Text
            End Get
            Set(value As String)
                m_Text = value
                If m_Node IsNot Nothing Then m_Node.Text = value
            End Set
        End Property
        Public Property Settings As New UltraExplorerBarGroupSettings()
        Public Property Visible As Boolean = True
        ''' <summary>
        ''' Setting this does not expand or collapse the node until the next Rebuild, unlike the
        ''' library, where the group expands or collapses at once.
        ''' </summary>
        Public Property Expanded As Boolean = True
        Public Property Container As Control
        Public ReadOnly Property Index As Integer
            Get
                Return If(m_Bar Is Nothing, -1, m_Bar.Groups.IndexOf(Me))
            End Get
        End Property
        Public Property Selected As Boolean
            Get
                Return m_Bar IsNot Nothing AndAlso m_Bar.SelectedGroup Is Me
            End Get
            Set(value As Boolean)
                If value AndAlso m_Bar IsNot Nothing Then m_Bar.SelectedGroup = Me
            End Set
        End Property
        Friend Sub Changed()
            If m_Bar IsNot Nothing Then m_Bar.Rebuild()
        End Sub
    End Class

    Public Class GroupsCollection
        Inherits KeyedSubObjectsCollectionBase(Of UltraExplorerBarGroup)
        Private ReadOnly m_Bar As UltraExplorerBar
        Friend Sub New(bar As UltraExplorerBar)
            m_Bar = bar
        End Sub
        Public Overloads Function Add(key As String, text As String) As UltraExplorerBarGroup
            Dim g As New UltraExplorerBarGroup(key) With {.Text = text}
            Add(g)
            Return g
        End Function
        Public Overloads Function Add() As UltraExplorerBarGroup
            Dim g As New UltraExplorerBarGroup()
            Add(g)
            Return g
        End Function
        Public Overloads Sub AddRange(groups As UltraExplorerBarGroup())
            MyBase.AddRange(groups)
        End Sub
        Protected Overrides Sub OnItemAdded(item As UltraExplorerBarGroup)
            item.m_Bar = m_Bar
            m_Bar.Rebuild()
        End Sub
        Protected Overrides Sub OnItemRemoved(item As UltraExplorerBarGroup)
            m_Bar.Rebuild()
        End Sub
        Public Overloads Function Add(key As String) As UltraExplorerBarGroup
            Return Add(key, key)
        End Function
    End Class

    Public Class ItemEventArgs
        Inherits EventArgs
        Public Sub New(item As UltraExplorerBarItem)
            Me.Item = item
        End Sub
        Public ReadOnly Property Item As UltraExplorerBarItem
    End Class
    Public Delegate Sub ItemEventHandler(sender As Object, e As ItemEventArgs)

    Public Class GroupEventArgs
        Inherits EventArgs
        Public Sub New(group As UltraExplorerBarGroup)
            Me.Group = group
        End Sub
        Public ReadOnly Property Group As UltraExplorerBarGroup
    End Class
    Public Delegate Sub GroupEventHandler(sender As Object, e As GroupEventArgs)

    Public Class CancelableContextMenuInitializingEventArgs
        Inherits CancelEventArgs
        Public Sub New(item As UltraExplorerBarItem, group As UltraExplorerBarGroup, contextMenu As ContextMenu)
            Me.Item = item
            Me.Group = group
            Me.ContextMenu = contextMenu
        End Sub
        Public ReadOnly Property Item As UltraExplorerBarItem
        Public ReadOnly Property Group As UltraExplorerBarGroup
        Public Property ContextMenu As ContextMenu
    End Class
    Public Delegate Sub CancelableContextMenuInitializingEventHandler(sender As Object, e As CancelableContextMenuInitializingEventArgs)

    ''' <summary>Groups of items, shown as a tree (groups at the root).</summary>
    Public Class UltraExplorerBar
        Inherits TreeView
        Implements ISupportInitialize

        Private m_Building As Boolean
        Private m_SelectedGroup As UltraExplorerBarGroup

        Public Sub New()
            Groups = New GroupsCollection(Me)
            HideSelection = False
            FullRowSelect = True
            ShowLines = False
        End Sub

        Public ReadOnly Property Groups As GroupsCollection
        Public Property ItemSettings As New ItemSettings()
        Public Property GroupSettings As New UltraExplorerBarGroupSettings()
        Public Property Style As UltraExplorerBarStyle
        Public Property ViewStyle As UltraExplorerBarViewStyle
        Public Property ShowDefaultContextMenu As Boolean = True
        Public Property AcceptsFocus As DefaultableBoolean
        Public Property DrawFilter As IUIElementDrawFilter
        Public Property CreationFilter As IUIElementCreationFilter
        Public Property Appearance As AppearanceBase = New Appearance()
        Public Property UseAppStyling As Boolean
        Public Property NavigationPaneExpandedState As NavigationPaneExpandedState
        Public Property GroupSpacing As Integer
        Private m_BorderStyle As UIElementBorderStyle
        ''' <summary>The border: none, or a single line for every other style.</summary>
        Public Shadows Property BorderStyle As UIElementBorderStyle
            Get
                Return m_BorderStyle
            End Get
            Set(value As UIElementBorderStyle)
                m_BorderStyle = value
                MyBase.BorderStyle = If(value = UIElementBorderStyle.None, System.Windows.Forms.BorderStyle.None, System.Windows.Forms.BorderStyle.FixedSingle)
            End Set
        End Property

        Public Event ActiveItemChanged As ItemEventHandler
        Public Event ItemClick As ItemEventHandler
        Public Event ItemExitedEditMode As ItemEventHandler
        Public Event GroupExpanded As GroupEventHandler
        Public Event GroupCollapsed As GroupEventHandler
        Public Event SelectedGroupChanged As GroupEventHandler
        Public Event ContextMenuInitializing As CancelableContextMenuInitializingEventHandler

        Public Property SelectedGroup As UltraExplorerBarGroup
            Get
                If m_SelectedGroup Is Nothing AndAlso Groups.Count > 0 Then Return Groups(0)
                Return m_SelectedGroup
            End Get
            Set(value As UltraExplorerBarGroup)
                m_SelectedGroup = value
                RaiseEvent SelectedGroupChanged(Me, New GroupEventArgs(value))
            End Set
        End Property

        Public Property ActiveItem As UltraExplorerBarItem
            Get
                Return If(SelectedNode Is Nothing, Nothing, TryCast(SelectedNode.Tag, UltraExplorerBarItem))
            End Get
            Set(value As UltraExplorerBarItem)
                If value IsNot Nothing AndAlso value.m_Node IsNot Nothing Then SelectedNode = value.m_Node
            End Set
        End Property

        Public Function ItemFromPoint(point As Point) As UltraExplorerBarItem
            Return ItemFromPoint(point, False)
        End Function

        Public Function ItemFromPoint(x As Integer, y As Integer) As UltraExplorerBarItem
            Return ItemFromPoint(New Point(x, y), False)
        End Function

        Public Function ItemFromPoint(point As Point, ignoreItemAreaClientRect As Boolean) As UltraExplorerBarItem
            Dim n = GetNodeAt(point)
            Return If(n Is Nothing, Nothing, TryCast(n.Tag, UltraExplorerBarItem))
        End Function

        Public Function GroupFromPoint(point As Point) As UltraExplorerBarGroup
            Dim n = GetNodeAt(point)
            If n Is Nothing Then Return Nothing
            If TypeOf n.Tag Is UltraExplorerBarGroup Then Return DirectCast(n.Tag, UltraExplorerBarGroup)
            Return DirectCast(n.Tag, UltraExplorerBarItem).Group
        End Function

        ''' <summary>Makes the nodes of the groups and items again.</summary>
        Friend Sub Rebuild()
            m_Building = True
            Dim active = ActiveItem
            MyBase.BeginUpdate()
            Try
                Nodes.Clear()
                ' Every group and item gets a node whatever its Visible value, so hidden groups
                ' and items still show here, unlike the library.
                For Each g In Groups
                    Dim gn As New TreeNode(If(g.Text, g.Key)) With {.Tag = g}
                    g.m_Node = gn
                    For Each i In g.Items
                        Dim n As New TreeNode(If(i.Text, i.Key)) With {.Tag = i}
                        i.m_Node = n
                        gn.Nodes.Add(n)
                    Next
                    Nodes.Add(gn)
                    If g.Expanded Then gn.Expand()
                Next
                If active IsNot Nothing AndAlso active.m_Node IsNot Nothing Then SelectedNode = active.m_Node
            Finally
                MyBase.EndUpdate()
                m_Building = False
            End Try
        End Sub

        Protected Overrides Sub OnAfterSelect(e As TreeViewEventArgs)
            MyBase.OnAfterSelect(e)
            If m_Building Then Return
            Dim item = TryCast(e.Node.Tag, UltraExplorerBarItem)
            If item IsNot Nothing Then
                If item.Group IsNot m_SelectedGroup Then SelectedGroup = item.Group
                RaiseEvent ActiveItemChanged(Me, New ItemEventArgs(item))
                RaiseEvent ItemClick(Me, New ItemEventArgs(item))
            ElseIf TypeOf e.Node.Tag Is UltraExplorerBarGroup Then
                SelectedGroup = DirectCast(e.Node.Tag, UltraExplorerBarGroup)
            End If
        End Sub

        Protected Overrides Sub OnAfterExpand(e As TreeViewEventArgs)
            MyBase.OnAfterExpand(e)
            Dim g = TryCast(e.Node.Tag, UltraExplorerBarGroup)
            If g Is Nothing OrElse m_Building Then Return
            g.Expanded = True
            RaiseEvent GroupExpanded(Me, New GroupEventArgs(g))
        End Sub

        Protected Overrides Sub OnAfterCollapse(e As TreeViewEventArgs)
            MyBase.OnAfterCollapse(e)
            Dim g = TryCast(e.Node.Tag, UltraExplorerBarGroup)
            If g Is Nothing OrElse m_Building Then Return
            g.Expanded = False
            RaiseEvent GroupCollapsed(Me, New GroupEventArgs(g))
        End Sub

        Protected Overrides Sub OnAfterLabelEdit(e As NodeLabelEditEventArgs)
            MyBase.OnAfterLabelEdit(e)
            LabelEdit = False
            Dim item = TryCast(e.Node.Tag, UltraExplorerBarItem)
            If item Is Nothing OrElse e.CancelEdit OrElse e.Label Is Nothing Then Return
            e.CancelEdit = True
            item.Text = e.Label
            RaiseEvent ItemExitedEditMode(Me, New ItemEventArgs(item))
        End Sub

        ''' <summary>Right click: asks for the context menu of the item or group under the mouse and shows it.</summary>
        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            If e.Button <> MouseButtons.Right Then Return
            Dim args As New CancelableContextMenuInitializingEventArgs(ItemFromPoint(e.Location), GroupFromPoint(e.Location), Nothing)
            RaiseEvent ContextMenuInitializing(Me, args)
            If Not args.Cancel AndAlso args.ContextMenu IsNot Nothing Then args.ContextMenu.Show(Me, e.Location)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            Rebuild()
        End Sub
        Public Property UseOsThemes As DefaultableBoolean
        Public Function GetItemByKey(key As String) As UltraExplorerBarItem
            For Each g In Groups
                For Each i In g.Items
                    If String.Equals(i.Key, key, StringComparison.OrdinalIgnoreCase) Then Return i
                Next
            Next
            Return Nothing
        End Function
    End Class

End Namespace
