' Stand-in for Infragistics.Win.UltraWinListView (the commercial Infragistics list view): the
' called members only. The list view is a Windows Forms ListView showing its items in details view.
Imports System.ComponentModel
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinListView

    ''' <summary>
    ''' Every change to items, groups or sub item columns empties and refills the base ListView's
    ''' columns, groups and items in Rebuild, and each ListViewItem's Tag points back at its item.
    ''' BeginInit and EndInit hold these rebuilds back until initialization ends. Selecting or
    ''' double clicking rows raises the list view's events.
    ''' </summary>
    Public Enum UltraListViewStyle
        Details
        List
        Icons
        LargeIcons
        Thumbnails
        Tiles
    End Enum
    Public Enum Sorting
        None
        Ascending
        Descending
    End Enum
    Public Enum ColumnAutoSizeMode
        None
        Header
        VisibleItems
        AllItems
        VisibleItemsAndHeader
        AllItemsAndHeader
    End Enum
    Public Enum AutoFitColumns
        None
        ResizeAllColumns
        ExtendLastColumn
    End Enum

    ''' <summary>
    ''' Rebuild reads only Text and Width from a column; the other column properties are only
    ''' stored. Sorting, Format, NullText and the visibility settings therefore change nothing on
    ''' screen, unlike the library.
    ''' </summary>
    Public Class UltraListViewColumnBase
        Inherits KeyedSubObjectBase
        Public Property Text As String
        Public Property DataType As Type = GetType(String)
        Public Property Width As Integer = 100
        Public Property AllowSorting As DefaultableBoolean
        Public Property AllowSizing As DefaultableBoolean
        Public Property AllowMoving As DefaultableBoolean
        Public Property VisiblePositionInDetailsView As Integer
        Public Property VisibleInDetailsView As DefaultableBoolean
        Public Property Sorting As Sorting
        Public Property HeaderAppearance As AppearanceBase = New Appearance()
        Public Property SubItemAppearance As AppearanceBase = New Appearance()
        Public Property Format As String
        Public Property NullText As String
        Public Property ShowSortIndicators As DefaultableBoolean
        Public Property VisibleInTilesView As DefaultableBoolean
        Public Property VisibleInToolTip As DefaultableBoolean
    End Class

    Public Class UltraListViewMainColumn
        Inherits UltraListViewColumnBase
    End Class

    Public Class UltraListViewSubItemColumn
        Inherits UltraListViewColumnBase
        Public Sub New()
        End Sub
        Public Sub New(key As String)
            Me.Key = key
            Text = key
        End Sub
    End Class

    Public Class SubItemColumnsCollection
        Inherits KeyedSubObjectsCollectionBase(Of UltraListViewSubItemColumn)
        Public Overloads Function Add(key As String) As UltraListViewSubItemColumn
            Dim c As New UltraListViewSubItemColumn(key)
            Add(c)
            Return c
        End Function
        Public Overloads Sub AddRange(columns As UltraListViewSubItemColumn())
            MyBase.AddRange(columns)
        End Sub
    End Class

    Public Class UltraListViewSubItem
        Friend m_Collection As SubItemsCollection
        Private m_Value As Object
        ''' <summary>The value; a new value shows at once in the item's row.</summary>
        Public Property Value As Object
            Get
                Return m_Value
            End Get
            Set(value As Object)
                m_Value = value
                Dim row = m_Collection?.m_Owner?.m_Item
                If row Is Nothing Then Return
                Dim i = m_Collection.IndexOf(Me) + 1
                While row.SubItems.Count <= i : row.SubItems.Add("") : End While
                row.SubItems(i).Text = Text
            End Set
        End Property
        Public Property Tag As Object
        Public Property Appearance As AppearanceBase = New Appearance()
        Public ReadOnly Property Text As String
            Get
                Return If(Value Is Nothing, String.Empty, Value.ToString())
            End Get
        End Property
    End Class

    Public Class SubItemsCollection
        Inherits List(Of UltraListViewSubItem)
        Friend ReadOnly m_Owner As UltraListViewItem
        Friend Sub New(owner As UltraListViewItem)
            m_Owner = owner
        End Sub
        Public Overloads Function Add(value As Object) As UltraListViewSubItem
            Dim s As New UltraListViewSubItem() With {.Value = value, .m_Collection = Me}
            Add(s)
            Return s
        End Function
        ''' <summary>The sub item of the list view's column of this key (made when the item has none there yet).</summary>
        Default Public Overloads ReadOnly Property Item(columnKey As String) As UltraListViewSubItem
            Get
                Dim i = m_Owner.Control.SubItemColumns.IndexOf(columnKey)
                While Count <= i : Add(CObj(Nothing)) : End While
                Return Me(i)
            End Get
        End Property
    End Class

    ''' <summary>An item of the list view: a value (first column) and sub item values.</summary>
    Public Class UltraListViewItem
        Inherits KeyedSubObjectBase
        Friend m_Item As ListViewItem
        Friend m_View As UltraListView
        Public Sub New()
        End Sub
        Public Sub New(value As Object)
            Me.Value = value
        End Sub
        Public Sub New(value As Object, subItemValues As Object())
            Me.Value = value
            If subItemValues IsNot Nothing Then
                For Each v In subItemValues : SubItems.Add(v) : Next
            End If
        End Sub
        ''' <summary>
        ''' Setting Value after the item is added leaves its row text unchanged until the next
        ''' Rebuild, unlike the library, which shows the new value.
        ''' </summary>
        Public Property Value As Object
        Public ReadOnly Property SubItems As New SubItemsCollection(Me)
        Public Property Group As UltraListViewGroup
        Public Property Appearance As AppearanceBase = New Appearance()
        Public Property CheckState As CheckState
        ''' <summary>
        ''' Rebuild adds a row for every item, so an item with Visible set to False still shows
        ''' here, unlike the library.
        ''' </summary>
        Public Property Visible As Boolean = True
        Public ReadOnly Property Text As String
            Get
                Return If(Value Is Nothing, String.Empty, Value.ToString())
            End Get
        End Property
        Public ReadOnly Property Index As Integer
            Get
                Return If(m_View Is Nothing, -1, m_View.Items.IndexOf(Me))
            End Get
        End Property
        Public Property IsSelected As Boolean
            Get
                Return m_Item IsNot Nothing AndAlso m_Item.Selected
            End Get
            Set(value As Boolean)
                If m_Item IsNot Nothing Then m_Item.Selected = value
            End Set
        End Property
        Public Sub BringIntoView()
            If m_Item IsNot Nothing Then m_Item.EnsureVisible()
        End Sub
        ''' <summary>The list view the item belongs to; Nothing until it is added to one.</summary>
        Public ReadOnly Property Control As UltraListView
            Get
                Return m_View
            End Get
        End Property
    End Class

    Public Class UltraListViewItemsCollection
        Inherits KeyedSubObjectsCollectionBase(Of UltraListViewItem)
        Private ReadOnly m_View As UltraListView
        Friend Sub New(view As UltraListView)
            m_View = view
        End Sub
        Public Overloads Function Add(key As String, value As Object) As UltraListViewItem
            Dim i As New UltraListViewItem(value) With {.Key = key}
            Add(i)
            Return i
        End Function
        Public Overloads Sub AddRange(items As UltraListViewItem())
            MyBase.AddRange(items)
        End Sub
        ''' <summary>
        ''' The empty body sorts nothing, unlike the library, where this re-sorts the items.
        ''' </summary>
        Public Sub RefreshSort(resort As Boolean)
        End Sub
        Protected Overrides Sub OnItemAdded(item As UltraListViewItem)
            If m_View IsNot Nothing Then m_View.Rebuild()
        End Sub
        Protected Overrides Sub OnItemRemoved(item As UltraListViewItem)
            If m_View IsNot Nothing Then m_View.Rebuild()
        End Sub
    End Class

    Public Class UltraListViewGroup
        Inherits KeyedSubObjectBase
        Friend m_View As UltraListView
        Public Sub New()
        End Sub
        Public Sub New(key As String)
            Me.Key = key
        End Sub
        Public Property Text As String
        Public Property Visible As Boolean = True
        Public Property Appearance As AppearanceBase = New Appearance()
        ''' <summary>The list view's items of this group.</summary>
        Public ReadOnly Property Items As List(Of UltraListViewItem)
            Get
                If m_View Is Nothing Then Return New List(Of UltraListViewItem)
                Return m_View.Items.Where(Function(i) i.Group Is Me).ToList()
            End Get
        End Property
    End Class

    Public Class UltraListViewGroupsCollection
        Inherits KeyedSubObjectsCollectionBase(Of UltraListViewGroup)
        Private ReadOnly m_View As UltraListView
        Friend Sub New(view As UltraListView)
            m_View = view
        End Sub
        Public Overloads Function Add(key As String, text As String) As UltraListViewGroup
            Dim g As New UltraListViewGroup(key) With {.Text = text}
            Add(g)
            Return g
        End Function
        Public Overloads Sub AddRange(groups As UltraListViewGroup())
            MyBase.AddRange(groups)
        End Sub
        Protected Overrides Sub OnItemAdded(item As UltraListViewGroup)
            item.m_View = m_View
            m_View.Rebuild()
        End Sub
        Protected Overrides Sub OnItemRemoved(item As UltraListViewGroup)
            m_View.Rebuild()
        End Sub
    End Class

    Public Class ViewSettingsDetails
        Public Property FullRowSelect As Boolean = True
        Public Property ColumnHeaderStyle As HeaderStyle
        Public Property ColumnAutoSizeMode As ColumnAutoSizeMode
        Public Property AutoFitColumns As AutoFitColumns
        Public Property ImageSize As Size
        Public Property CheckBoxStyle As Integer
        Public Property ColumnsShowSortIndicators As Boolean
        Public Property SubItemColumnsVisibleByDefault As Boolean = True
    End Class

    Public Class ItemSettings
        Public Property Style As Integer
        Public Property HideSelection As Boolean
        Public Property AllowEdit As DefaultableBoolean
        Public Property AllowDragMove As DefaultableBoolean
        Public Property AllowDragCopy As DefaultableBoolean
        Public Property SelectionType As Integer
        Public Property HotTracking As Boolean
        Public Property Appearance As AppearanceBase = New Appearance()
        Public Property SelectedAppearance As AppearanceBase = New Appearance()
        Public Property ActiveAppearance As AppearanceBase = New Appearance()
        Public Property HotTrackingAppearance As AppearanceBase = New Appearance()
    End Class

    Public Class GroupSettings
        Public Property Appearance As AppearanceBase = New Appearance()
        Public Property HeaderAppearance As AppearanceBase = New Appearance()
    End Class

    Public Class ItemSelectionChangedEventArgs
        Inherits EventArgs
        Public Sub New(selectedItems As List(Of UltraListViewItem))
            Me.SelectedItems = selectedItems
        End Sub
        Public ReadOnly Property SelectedItems As List(Of UltraListViewItem)
    End Class
    Public Delegate Sub ItemSelectionChangedEventHandler(sender As Object, e As ItemSelectionChangedEventArgs)

    Public Class ItemEventArgs
        Inherits EventArgs
        Public Sub New(item As UltraListViewItem)
            Me.Item = item
        End Sub
        Public ReadOnly Property Item As UltraListViewItem
    End Class
    Public Delegate Sub ItemEventHandler(sender As Object, e As ItemEventArgs)

    ''' <summary>A list of items in columns, on a Windows Forms ListView (details view).</summary>
    Public Class UltraListView
        Inherits ListView
        Implements ISupportInitialize

        Private m_Initializing As Boolean
        Private m_Rebuilding As Boolean

        Public Sub New()
            Items = New UltraListViewItemsCollection(Me)
            Groups = New UltraListViewGroupsCollection(Me)
            MyBase.View = System.Windows.Forms.View.Details
            FullRowSelect = True
            HideSelection = False
            AddHandler SubItemColumns.CollectionChanged, Sub() Rebuild()
        End Sub

        Public Shadows ReadOnly Property Items As UltraListViewItemsCollection
        Public Shadows ReadOnly Property Groups As UltraListViewGroupsCollection
        Public ReadOnly Property MainColumn As New UltraListViewMainColumn()
        Public ReadOnly Property SubItemColumns As New SubItemColumnsCollection()
        Public ReadOnly Property ViewSettingsDetails As New ViewSettingsDetails()
        Public ReadOnly Property ItemSettings As New ItemSettings()
        Public ReadOnly Property GroupSettings As New GroupSettings()
        Public Property Appearance As AppearanceBase = New Appearance()
        ''' <summary>
        ''' Only stored; the ListView's own border does not change, unlike the library.
        ''' </summary>
        Public Shadows Property BorderStyle As UIElementBorderStyle
        Public Property GroupHeadersVisible As DefaultableBoolean
        Public Property UseAppStyling As Boolean
        Public Property ScrollBarLook As Object
        Public Property DrawFilter As IUIElementDrawFilter
        Public Property CreationFilter As IUIElementCreationFilter
        Public Property Text2 As String

        ''' <summary>
        ''' Only Details reads back as Details, and every other style reads back as List. Styles
        ''' other than Details and List show as LargeIcon. The library instead keeps and shows the
        ''' style that was set.
        ''' </summary>
        Public Shadows Property View As UltraListViewStyle
            Get
                Return If(MyBase.View = System.Windows.Forms.View.Details, UltraListViewStyle.Details, UltraListViewStyle.List)
            End Get
            Set(value As UltraListViewStyle)
                MyBase.View = If(value = UltraListViewStyle.Details, System.Windows.Forms.View.Details, If(value = UltraListViewStyle.List, System.Windows.Forms.View.List, System.Windows.Forms.View.LargeIcon))
            End Set
        End Property

        Public Shadows ReadOnly Property SelectedItems As List(Of UltraListViewItem)
            Get
                Return Items.Where(Function(i) i.m_Item IsNot Nothing AndAlso i.m_Item.Selected).ToList()
            End Get
        End Property

        Public Property ActiveItem As UltraListViewItem
            Get
                Return If(FocusedItem Is Nothing, Nothing, TryCast(FocusedItem.Tag, UltraListViewItem))
            End Get
            Set(value As UltraListViewItem)
                If value IsNot Nothing AndAlso value.m_Item IsNot Nothing Then FocusedItem = value.m_Item
            End Set
        End Property

        Public Shadows Event ItemSelectionChanged As ItemSelectionChangedEventHandler
        Public Event ItemActivated As ItemEventHandler
        Public Event ItemDoubleClick As ItemEventHandler

        Public Function ItemFromPoint(point As Point) As UltraListViewItem
            Dim hit = GetItemAt(point.X, point.Y)
            Return If(hit Is Nothing, Nothing, TryCast(hit.Tag, UltraListViewItem))
        End Function

        ''' <summary>Makes the columns, groups and items of the ListView again.</summary>
        Friend Sub Rebuild()
            If m_Initializing Then Return
            m_Rebuilding = True
            MyBase.BeginUpdate()
            Try
                Columns.Clear()
                Columns.Add(If(MainColumn.Text, String.Empty), MainColumn.Width)
                For Each c In SubItemColumns
                    Columns.Add(If(c.Text, c.Key), c.Width)
                Next
                MyBase.Groups.Clear()
                Dim groupMap As New Dictionary(Of UltraListViewGroup, ListViewGroup)
                For Each g In Groups
                    Dim lg As New ListViewGroup(g.Key, If(g.Text, g.Key))
                    groupMap(g) = lg
                    MyBase.Groups.Add(lg)
                Next
                MyBase.Items.Clear()
                For Each i In Items
                    Dim lvi As New ListViewItem(i.Text) With {.Tag = i}
                    For Each s In i.SubItems
                        lvi.SubItems.Add(s.Text)
                    Next
                    If i.Group IsNot Nothing AndAlso groupMap.ContainsKey(i.Group) Then lvi.Group = groupMap(i.Group)
                    i.m_Item = lvi
                    i.m_View = Me
                    MyBase.Items.Add(lvi)
                Next
            Finally
                MyBase.EndUpdate()
                m_Rebuilding = False
            End Try
        End Sub

        Protected Overrides Sub OnSelectedIndexChanged(e As EventArgs)
            MyBase.OnSelectedIndexChanged(e)
            If Not m_Rebuilding Then RaiseEvent ItemSelectionChanged(Me, New ItemSelectionChangedEventArgs(SelectedItems))
        End Sub

        Protected Overrides Sub OnDoubleClick(e As EventArgs)
            MyBase.OnDoubleClick(e)
            Dim a = ActiveItem
            If a IsNot Nothing Then RaiseEvent ItemDoubleClick(Me, New ItemEventArgs(a))
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            m_Initializing = True
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            m_Initializing = False
            Rebuild()
        End Sub
        Public ReadOnly Property GroupHeaderMargins As New Infragistics.Win.Misc.GroupBoxContentPadding()
        Public Function GroupFromPoint(point As Point) As UltraListViewGroup
            Dim i = ItemFromPoint(point)
            Return If(i Is Nothing, Nothing, i.Group)
        End Function
    End Class

End Namespace
