' Stand-in for Infragistics.Win.UltraWinToolbars (the commercial Infragistics toolbars and ribbon):
' the called members only. The manager shows its ribbon tabs and application menu as the form's
' menu strip, its toolbars as tool strips, and raises ToolClick with the clicked tool.
Imports System.ComponentModel
Imports Infragistics.Shared
Imports System.Runtime.Serialization

Namespace Infragistics.Win.UltraWinToolbars

#Region "Enumerations"
    Public Enum DockedPosition
        Top
        Bottom
        Left
        Right
        Floating
    End Enum
    Public Enum ToolbarStyle
        [Default]
        Office2000
        OfficeXP
        Office2003
        VisualStudio2005
        WindowsXPCommandBar
        WindowsXP
        Office2007
        Office2010
        Office2013
    End Enum
    Public Enum ToolDisplayStyle
        [Default]
        ImageAndText
        ImageOnlyOnToolbars
        ImageOnlyOnMenus
        TextOnlyAlways
        TextOnlyInMenus
        DefaultForToolType
    End Enum
    Public Enum RibbonToolSize
        [Default]
        ImageOnly
        Normal
        Large
    End Enum
    Public Enum StateButtonToolbarDisplayStyle
        [Default]
        Glyph
        StateButton
    End Enum
    Public Enum StateButtonMenuDisplayStyle
        [Default]
        DisplayCheckmark
        DisplayToolImage
    End Enum
    Public Enum RuntimeCustomizationOptions
        None = 0
        AllowAltClickToolDragging = 1
        AllowCustomizeDialog = 2
        AllowImageEditing = 4
        AllowToolbarsListMenu = 8
        All = 15
    End Enum
    Public Enum DropDownArrowStyle
        [Default]
        None
        Standard
        Segmented
        SegmentedStateButton
    End Enum
    Public Enum GrabHandleStyle
        [Default]
        None
        Hidden
        Standard
        VisualStudio2005
        Raised
    End Enum
    Public Enum MenuAnimationStyle
        [Default]
        None
        Fade
        Slide
        Unfold
        Random
    End Enum
    Public Enum FileMenuStyle
        [Default]
        None
        ApplicationMenu
        ApplicationMenu2010
    End Enum
    Public Enum RibbonGroupLayoutAlignment
        [Default]
        Top
        Center
        Near
        Far
    End Enum
    Public Enum RibbonDisplayMode
        [Default]
        Normal
        Standard
        Minimized
        MinimizedToTabs
        AutoHide
    End Enum
    Public Enum DockWithinContainerBaseType
        Unknown
        Form
        UserControl
        Panel
    End Enum
#End Region

#Region "Events"
    Public Class ToolClickEventArgs
        Inherits EventArgs
        Public Sub New(tool As ToolBase, listToolItem As ListToolItem)
            Me.Tool = tool
            Me.ListToolItem = listToolItem
        End Sub
        Public ReadOnly Property Tool As ToolBase
        Public ReadOnly Property ListToolItem As ListToolItem
    End Class
    Public Delegate Sub ToolClickEventHandler(sender As Object, e As ToolClickEventArgs)

    Public Class ToolEventArgs
        Inherits EventArgs
        Public Sub New(tool As ToolBase)
            Me.Tool = tool
        End Sub
        Public ReadOnly Property Tool As ToolBase
    End Class
    Public Delegate Sub ToolEventHandler(sender As Object, e As ToolEventArgs)

    Public Class BeforeToolDropdownEventArgs
        Inherits CancelEventArgs
        Public Sub New(tool As ToolBase)
            Me.Tool = tool
        End Sub
        Public ReadOnly Property Tool As ToolBase
        ''' <summary>
        ''' Nothing reads ShowFullMenus here, and menus always show all their tools. Infragistics
        ''' uses it to choose between the full menu and only the recently used tools.
        ''' </summary>
        Public Property ShowFullMenus As Boolean = True
    End Class
    Public Delegate Sub BeforeToolDropdownEventHandler(sender As Object, e As BeforeToolDropdownEventArgs)
#End Region

#Region "Settings and props"
    ''' <summary>The small or large appearance of a tool.</summary>
    Public Class ToolAppearances
        Public Property Appearance As AppearanceBase = New Appearance()
        Public Property AppearanceOnMenu As AppearanceBase = New Appearance()
        Public Property AppearanceOnToolbar As AppearanceBase = New Appearance()
        Public Property HotTrackAppearance As AppearanceBase = New Appearance()
        Public Property PressedAppearance As AppearanceBase = New Appearance()
        Public ReadOnly Property Image As Image
            Get
                Return TryCast(Appearance.Image, Image)
            End Get
        End Property
    End Class

    ''' <summary>The images of a tool, shared or per instance.</summary>
    Public MustInherit Class ToolPropsBase
        Public Property AppearancesSmall As New ToolAppearances()
        Public Property AppearancesLarge As New ToolAppearances()
    End Class

    ''' <summary>What all instances of one tool (all tools of one key) share.</summary>
    Public Class SharedProps
        Inherits ToolPropsBase
        Friend ReadOnly Items As New List(Of ToolStripItem)
        Friend Owner As ToolBase
        Private m_Caption As String
        Private m_Enabled As Boolean = True
        Private m_Visible As Boolean = True
        Private m_ToolTipText As String

        Public Property Caption As String
            Get
                Return m_Caption
            End Get
            Set(value As String)
                m_Caption = value
                For Each i In Items : i.Text = ToolBase.MenuText(value) : Next
            End Set
        End Property
        Public Property Enabled As Boolean
            Get
                Return m_Enabled
            End Get
            Set(value As Boolean)
                m_Enabled = value
                For Each i In Items : i.Enabled = value : Next
            End Set
        End Property
        Public Property Visible As Boolean
            Get
                Return m_Visible
            End Get
            Set(value As Boolean)
                m_Visible = value
                For Each i In Items : i.Visible = value : Next
            End Set
        End Property
        Public Property ToolTipText As String
            Get
                Return m_ToolTipText
            End Get
            Set(value As String)
                m_ToolTipText = value
                For Each i In Items : i.ToolTipText = value : Next
            End Set
        End Property
        Public Property Category As String = String.Empty
        Public Property Tag As Object
        Public Property Shortcut As Shortcut
        Public Property DisplayStyle As ToolDisplayStyle
        Public Property ShowInCustomizer As Boolean = True
        Public Property DescriptionOnMenu As String
        Public Property Priority As Integer
        Public Property CustomizerCaption As String
        Public Property Width As Integer

        ''' <summary>The tools of this key in the toolbars, menus and ribbon groups.</summary>
        Public ReadOnly Property ToolInstances As ToolsCollection
            Get
                Dim r As New ToolsCollection(Nothing) With {.IsView = True}
                Dim m = If(Owner Is Nothing, Nothing, Owner.ToolbarsManager)
                If m IsNot Nothing Then r.AddRange(m.AllInstances().Where(Function(t) String.Equals(t.Key, Owner.Key, StringComparison.OrdinalIgnoreCase)))
                Return r
            End Get
        End Property
    End Class

    ''' <summary>What one instance of a tool holds for itself.</summary>
    Public Class ToolInstanceProps
        Inherits ToolPropsBase
        Public Property IsFirstInGroup As Boolean
        Public Property MinimumSizeOnRibbon As RibbonToolSize
        Public Property MaximumSizeOnRibbon As RibbonToolSize
        Public Property PreferredSizeOnRibbon As RibbonToolSize
        Public Property Caption As String
        Public Property Tag As Object
        Public Property DisplayStyle As ToolDisplayStyle
        Public Property Visible As DefaultableBoolean
        Public Property Width As Integer
    End Class

    Public Class ToolbarSettings
        Public Property AllowCustomize As DefaultableBoolean
        Public Property AllowFloating As DefaultableBoolean
        Public Property AllowHiding As DefaultableBoolean
        Public Property AllowDockTop As DefaultableBoolean
        Public Property AllowDockBottom As DefaultableBoolean
        Public Property AllowDockLeft As DefaultableBoolean
        Public Property AllowDockRight As DefaultableBoolean
        Public Property GrabHandleStyle As GrabHandleStyle
        Public Property ToolDisplayStyle As ToolDisplayStyle
        Public Property ShowToolTips As DefaultableBoolean
        Public Property UseLargeImages As DefaultableBoolean
        Public Property Appearance As AppearanceBase = New Appearance()
        Public Property ToolAppearance As AppearanceBase = New Appearance()
        Public Property HotTrackAppearance As AppearanceBase = New Appearance()
        Public Property PressedAppearance As AppearanceBase = New Appearance()
        Public Property EditAppearance As AppearanceBase = New Appearance()
        Public Property DockedAppearance As AppearanceBase = New Appearance()
        Public Property FloatingAppearance As AppearanceBase = New Appearance()
        Public Property TabAppearance As AppearanceBase = New Appearance()
        Public Property SelectedTabAppearance As AppearanceBase = New Appearance()
        Public Property HotTrackTabAppearance As AppearanceBase = New Appearance()
        Public Property CollapsedAppearance As AppearanceBase = New Appearance()
        Public Property CaptionAppearance As AppearanceBase = New Appearance()
        Public Property HasAppearance As Boolean = True
        Public Property HasToolAppearance As Boolean = True
        Public Property HasHotTrackAppearance As Boolean = True
        Public Property HasPressedAppearance As Boolean = True
        Public Property HasEditAppearance As Boolean = True
        Public Property HasDockedAppearance As Boolean = True
        Public Property HasFloatingAppearance As Boolean = True
        Public Property ShowInCustomizer As DefaultableBoolean
        Public Property FillEntireRow As DefaultableBoolean
        Public Property SelectedAppearance As AppearanceBase = New Appearance()
        Public Property TabItemAppearance As AppearanceBase = New Appearance()
        Public Property HotTrackTabItemAppearance As AppearanceBase = New Appearance()
        Public Property HotTrackSelectedTabItemAppearance As AppearanceBase = New Appearance()
    End Class
#End Region

#Region "Tools"
    ''' <summary>A tool: a button, a state button, a popup menu, a list, a label...</summary>
    Public MustInherit Class ToolBase
        Inherits KeyedSubObjectBase
        Private m_SharedProps As New SharedProps()
        Friend m_Manager As UltraToolbarsManager
        Friend m_Collection As ToolsCollection

        Public Sub New(key As String)
            Me.Key = key
            m_SharedProps.Owner = Me
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            Me.New(info.GetString("Key"))
        End Sub

        Friend Shared Function MenuText(caption As String) As String
            Return caption
        End Function

        Public ReadOnly Property ToolbarsManager As UltraToolbarsManager
            Get
                If m_Manager IsNot Nothing Then Return m_Manager
                If m_Collection IsNot Nothing Then Return m_Collection.Manager
                Return Nothing
            End Get
        End Property

        ''' <summary>The root tool of this key (the one in the manager's Tools), else this tool.</summary>
        Friend Function Root() As ToolBase
            Dim m = ToolbarsManager
            If m IsNot Nothing AndAlso m_Collection IsNot m.Tools Then
                Dim i = m.Tools.IndexOf(Key)
                If i >= 0 Then Return m.Tools(i)
            End If
            Return Me
        End Function

        Public ReadOnly Property SharedProps As SharedProps
            Get
                Dim r = Root()
                If r IsNot Me Then Return r.SharedProps
                Return m_SharedProps
            End Get
        End Property
        <EditorBrowsable(EditorBrowsableState.Never)>
        Public ReadOnly Property SharedPropsInternal As SharedProps
            Get
                Return SharedProps
            End Get
        End Property
        Public ReadOnly Property InstanceProps As New ToolInstanceProps()
        Public ReadOnly Property IsRootTool As Boolean
            Get
                Return Root() Is Me
            End Get
        End Property
        Public ReadOnly Property OwningToolbar As UltraToolbar
            Get
                Return If(m_Collection Is Nothing, Nothing, TryCast(m_Collection.Owner, UltraToolbar))
            End Get
        End Property
        Public ReadOnly Property OwningMenu As PopupMenuTool
            Get
                Return If(m_Collection Is Nothing, Nothing, TryCast(m_Collection.Owner, PopupMenuTool))
            End Get
        End Property
        Public ReadOnly Property Owner As Object
            Get
                Return If(m_Collection Is Nothing, Nothing, m_Collection.Owner)
            End Get
        End Property
        Public ReadOnly Property EnabledResolved As Boolean
            Get
                Return SharedProps.Enabled
            End Get
        End Property
        Public ReadOnly Property VisibleResolved As Boolean
            Get
                Return SharedProps.Visible AndAlso InstanceProps.Visible <> DefaultableBoolean.False
            End Get
        End Property
        Public ReadOnly Property CaptionResolved As String
            Get
                Return If(InstanceProps.Caption, SharedProps.Caption)
            End Get
        End Property

        ''' <summary>A new instance of this tool (same type and key) for a toolbar, menu or group.</summary>
        Friend Function CreateInstance() As ToolBase
            Return Clone(True)
        End Function

        ''' <summary>A copy of this tool; cloneNewInstance asks for a new instance of the key.</summary>
        Protected Overridable Function Clone(cloneNewInstance As Boolean) As ToolBase
            ' A derived tool without a (key) constructor is cloned as the tool type it derives from.
            Dim type = Me.GetType()
            While type.GetConstructor({GetType(String)}) Is Nothing
                type = type.BaseType
            End While
            Dim t = DirectCast(Activator.CreateInstance(type, Key), ToolBase)
            t.InitializeFrom(Me, cloneNewInstance)
            Return t
        End Function

        Protected Overridable Sub InitializeFrom(source As ToolBase, cloneNewInstance As Boolean)
            Key = source.Key
        End Sub

        Protected Overridable Function GetMenuUIElement(tool As ToolBase, parentElement As UIElement, menuItemContext As Object) As UIElement
            Return New PopupMenuItemUIElement(parentElement, menuItemContext)
        End Function

        Public Event ToolClick As ToolClickEventHandler

        ''' <summary>Raises ToolClick on this tool and on its manager.</summary>
        Protected Overridable Sub OnToolClick()
            Dim e As New ToolClickEventArgs(Me, Nothing)
            RaiseEvent ToolClick(Me, e)
            Dim m = ToolbarsManager
            If m IsNot Nothing Then m.OnToolClick(e)
        End Sub

        Friend Sub RaiseToolClick(e As ToolClickEventArgs)
            RaiseEvent ToolClick(Me, e)
        End Sub

        Public Property CustomizedImage As Image
        Public ReadOnly Property Index As Integer
            Get
                Return If(m_Collection Is Nothing, -1, m_Collection.IndexOf(Me))
            End Get
        End Property
    End Class

    Public Class ButtonTool
        Inherits ToolBase
        Public Sub New(key As String)
            MyBase.New(key)
        End Sub
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub
    End Class

    Public Class LabelTool
        Inherits ToolBase
        Public Sub New(key As String)
            MyBase.New(key)
        End Sub
    End Class

    Public Class StateButtonTool
        Inherits ButtonTool
        Private m_Checked As Boolean
        Public Sub New(key As String)
            MyBase.New(key)
        End Sub
        Public Sub New(key As String, optionSetKey As String)
            MyBase.New(key)
            Me.OptionSetKey = optionSetKey
        End Sub
        Public Property MenuDisplayStyle As StateButtonMenuDisplayStyle
        Public Property ToolbarDisplayStyle As StateButtonToolbarDisplayStyle
        Public Property OptionSetKey As String
        Public Property OptionSet As OptionSet
            Get
                Dim m = ToolbarsManager
                If OptionSetKey Is Nothing OrElse m Is Nothing OrElse Not m.OptionSets.Exists(OptionSetKey) Then Return Nothing
                Return m.OptionSets(OptionSetKey)
            End Get
            Set(value As OptionSet)
                OptionSetKey = If(value Is Nothing, Nothing, value.Key)
            End Set
        End Property
        ''' <summary>Shared by all the instances of the key; setting it raises ToolClick like a click.</summary>
        Public Property Checked As Boolean
            Get
                Dim r = TryCast(Root(), StateButtonTool)
                If r IsNot Nothing AndAlso r IsNot Me Then Return r.Checked
                Return m_Checked
            End Get
            Set(value As Boolean)
                Dim r = TryCast(Root(), StateButtonTool)
                If r IsNot Nothing AndAlso r IsNot Me Then
                    r.Checked = value
                    Return
                End If
                If m_Checked = value Then Return
                m_Checked = value
                For Each i In SharedProps.Items.OfType(Of ToolStripMenuItem)() : i.Checked = value : Next
                For Each i In SharedProps.Items.OfType(Of ToolStripButton)() : i.Checked = value : Next
                Dim m = ToolbarsManager
                If value AndAlso m IsNot Nothing Then
                    Dim setKey = OptionSetKey
                    If Not String.IsNullOrEmpty(setKey) Then
                        For Each other In m.Tools.OfType(Of StateButtonTool)()
                            If other IsNot Me AndAlso other.OptionSetKey = setKey Then other.Checked = False
                        Next
                    End If
                End If
                Dim args As New ToolClickEventArgs(Me, Nothing)
                RaiseToolClick(args)
                If m IsNot Nothing Then m.OnToolClick(args)
            End Set
        End Property
        ''' <summary>
        ''' Like Infragistics, this sets the state without raising ToolClick. Unlike Infragistics,
        ''' it leaves the check marks of strip items that were already made as they were, until the
        ''' strips are built again.
        ''' </summary>
        Public Sub InitializeChecked(value As Boolean)
            Dim r = DirectCast(Root(), StateButtonTool)
            r.m_Checked = value
        End Sub
    End Class

    Public Class PopupMenuTool
        Inherits ToolBase
        Private ReadOnly m_Tools As ToolsCollection
        Public Sub New(key As String)
            MyBase.New(key)
            m_Tools = New ToolsCollection(Me)
        End Sub
        ''' <summary>The menu's tools, shared by all instances of the key.</summary>
        Public ReadOnly Property Tools As ToolsCollection
            Get
                Dim r = TryCast(Root(), PopupMenuTool)
                If r IsNot Nothing AndAlso r IsNot Me Then Return r.Tools
                Return m_Tools
            End Get
        End Property
        Public Property DropDownArrowStyle As DropDownArrowStyle
        Public Property Settings As New ToolbarSettings()
        Public Property AllowTearaway As Boolean
        Public ReadOnly Property IsOpen As Boolean
            Get
                Return SharedProps.Items.OfType(Of ToolStripDropDownItem).Any(Function(i) i.DropDown.Visible)
            End Get
        End Property
        Public Sub ClosePopup()
            For Each i In SharedProps.Items.OfType(Of ToolStripDropDownItem) : i.HideDropDown() : Next
        End Sub
        ''' <summary>
        ''' This opens a new context menu at the mouse position, not under the tool's own item.
        ''' Infragistics drops the menu down from the tool where it sits on its toolbar.
        ''' </summary>
        Public Sub DropDown()
            Dim m = ToolbarsManager
            If m IsNot Nothing Then m.ShowPopup(Key)
        End Sub
        Private m_Checked As Boolean
        ''' <summary>A segmented state button's state; setting it raises ToolClick like a click.</summary>
        Public Property Checked As Boolean
            Get
                Return m_Checked
            End Get
            Set(value As Boolean)
                If m_Checked = value Then Return
                m_Checked = value
                OnToolClick()
            End Set
        End Property
        Public Event BeforeToolDropdown As BeforeToolDropdownEventHandler
        Friend Sub RaiseBeforeToolDropdown(e As BeforeToolDropdownEventArgs)
            RaiseEvent BeforeToolDropdown(Me, e)
        End Sub
        Public Sub ShowPopup()
            DropDown()
        End Sub
        Public Sub ShowPopup(location As Point)
            Dim m = ToolbarsManager
            If m IsNot Nothing Then m.ShowPopup(Key, location)
        End Sub
    End Class

    Public Class ListToolItem
        Inherits KeyedSubObjectBase
        Public Sub New()
        End Sub
        Public Sub New(key As String)
            Me.Key = key
        End Sub
        Public Sub New(key As String, text As String)
            Me.Key = key
            Me.Text = text
        End Sub
        Public Sub New(key As String, text As String, checked As Boolean)
            Me.New(key, text)
            Me.Checked = checked
        End Sub
        Public Property Text As String
        Public Property Checked As Boolean
        Public Property Appearance As AppearanceBase = New Appearance()
        Public Property Value As Object
        Public Property Index As Integer
        Public Property IsFirstInGroup As Boolean
        Public Property Enabled As Boolean = True
    End Class

    Public Class ListToolItemsCollection
        Inherits KeyedSubObjectsCollectionBase(Of ListToolItem)
        Public Overloads Function Add(key As String, text As String) As ListToolItem
            Dim i As New ListToolItem(key, text)
            MyBase.Add(i)
            Return i
        End Function
        Public Overloads Function Add(key As String, text As String, checked As Boolean) As ListToolItem
            Dim i As New ListToolItem(key, text, checked)
            MyBase.Add(i)
            Return i
        End Function
        Public Overloads Function Add(text As String) As ListToolItem
            Dim i As New ListToolItem(Nothing, text)
            MyBase.Add(i)
            Return i
        End Function
        Protected Overrides Sub OnItemAdded(item As ListToolItem)
            For n = 0 To Count - 1 : Me(n).Index = n : Next
        End Sub
    End Class

    ''' <summary>A tool showing a list of items, each clickable.</summary>
    Public Class ListTool
        Inherits ToolBase
        Private ReadOnly m_Items As New ListToolItemsCollection()
        Public Sub New(key As String)
            MyBase.New(key)
        End Sub
        Public ReadOnly Property ListToolItems As ListToolItemsCollection
            Get
                Dim r = TryCast(Root(), ListTool)
                If r IsNot Nothing AndAlso r IsNot Me Then Return r.ListToolItems
                Return m_Items
            End Get
        End Property
        Public Property DisplayCheckmarks As DefaultableBoolean
        Public Property MaxItemsToDisplay As Integer
        Public Property MoreItemsText As String
        Public Property SelectedItemIndex As Integer = -1
        Public Property SelectedItem As ListToolItem
            Get
                If SelectedItemIndex < 0 OrElse SelectedItemIndex >= ListToolItems.Count Then Return Nothing
                Return ListToolItems(SelectedItemIndex)
            End Get
            Set(value As ListToolItem)
                SelectedItemIndex = If(value Is Nothing, -1, ListToolItems.IndexOf(value))
            End Set
        End Property
        Public Property DisplayCheckmark As Boolean
        <EditorBrowsable(EditorBrowsableState.Never)>
        Public ReadOnly Property ListToolItemsInternal As ListToolItemsCollection
            Get
                Return ListToolItems
            End Get
        End Property
    End Class

    Public Class MdiWindowListTool
        Inherits ToolBase
        Public Sub New(key As String)
            MyBase.New(key)
        End Sub
        ''' <summary>
        ''' Displays is only kept. The drop-down lists the open MDI children and nothing else, while
        ''' Infragistics also adds the window commands it selects, such as cascade and tile.
        ''' </summary>
        Public Property Displays As Integer
    End Class

    ''' <summary>A tool dropping down a control.</summary>
    Public Class PopupControlContainerTool
        Inherits ToolBase
        Public Sub New(key As String)
            MyBase.New(key)
        End Sub
        Public Property Control As Control
        Public Property PopupControl As Control
            Get
                Return Control
            End Get
            Set(value As Control)
                Control = value
            End Set
        End Property
        Public Property DropDownArrowStyle As DropDownArrowStyle
        Public Property ControlName As String
    End Class

    Public Class ControlContainerTool
        Inherits ToolBase
        Public Sub New(key As String)
            MyBase.New(key)
        End Sub
        Public Property Control As Control
    End Class

    Public Class TextBoxTool
        Inherits ToolBase
        Public Sub New(key As String)
            MyBase.New(key)
        End Sub
        ''' <summary>
        ''' Text is only kept. The tool shows as a plain button or menu item with its caption, with
        ''' no edit box, and ToolValueChanged is never raised. Infragistics shows an editable text
        ''' box.
        ''' </summary>
        Public Property Text As String
    End Class

    Public Class ComboBoxTool
        Inherits ToolBase
        Public Sub New(key As String)
            MyBase.New(key)
        End Sub
        ''' <summary>
        ''' The value list, Value, SelectedIndex and Text are only kept. The tool shows as a plain
        ''' button or menu item with no combo box. Infragistics shows a drop-down list to choose
        ''' from.
        ''' </summary>
        Public Property ValueList As New ValueList()
        Public Property Value As Object
        Public Property SelectedIndex As Integer = -1
        Public Property Text As String
        Public Property DropDownStyle As DropDownStyle
    End Class

    Public Class ToolsCollection
        Inherits KeyedSubObjectsCollectionBase(Of ToolBase)
        Friend ReadOnly Owner As Object
        Friend m_Manager As UltraToolbarsManager

        Friend Sub New(owner As Object)
            Me.Owner = owner
        End Sub

        ''' <summary>The manager of this collection, found through its owner.</summary>
        Friend ReadOnly Property Manager As UltraToolbarsManager
            Get
                If m_Manager IsNot Nothing Then Return m_Manager
                If TypeOf Owner Is UltraToolbarsManager Then Return DirectCast(Owner, UltraToolbarsManager)
                If TypeOf Owner Is ToolBase Then Return DirectCast(Owner, ToolBase).ToolbarsManager
                If TypeOf Owner Is UltraToolbarBase Then Return DirectCast(Owner, UltraToolbarBase).ToolbarsManager
                If TypeOf Owner Is RibbonGroup Then Return DirectCast(Owner, RibbonGroup).ToolbarsManager
                Return Nothing
            End Get
        End Property

        ''' <summary>Adds a tool and returns its index, as Infragistics' Add does.</summary>
        Public Overloads Function Add(tool As ToolBase) As Integer
            MyBase.Add(tool)
            Return Count - 1
        End Function

        ''' <summary>Adds an instance of the manager's tool of this key.</summary>
        Public Function AddTool(key As String) As ToolBase
            Return InsertTool(Count, key)
        End Function

        Public Function InsertTool(index As Integer, key As String) As ToolBase
            Dim m = Manager
            If m Is Nothing OrElse Not m.Tools.Exists(key) Then Throw New ArgumentException("No tool with the key " & key)
            Dim t = m.Tools(key).CreateInstance()
            Insert(index, t)
            Return t
        End Function

        Public Function AddToolRange(keys As String()) As ToolBase()
            Return keys.Select(Function(k) AddTool(k)).ToArray()
        End Function

        Public Overloads Sub AddRange(tools As ToolBase())
            MyBase.AddRange(tools)
        End Sub

        ''' <summary>Removing a tool from the manager removes the tool of its key with all its instances (toolbars, menus).</summary>
        Public Overloads Function Remove(tool As ToolBase) As Boolean
            Dim m = TryCast(Owner, UltraToolbarsManager)
            If m Is Nothing OrElse Not Exists(tool.Key) Then Return MyBase.Remove(tool)
            For Each t In m.AllInstances().Where(Function(i) i.Key = tool.Key AndAlso i.m_Collection IsNot Me) : t.m_Collection?.Remove(t) : Next
            Remove(tool.Key)
            Return True
        End Function

        Friend IsView As Boolean

        Protected Overrides Sub OnItemAdded(item As ToolBase)
            If IsView Then Return
            item.m_Collection = Me
            Dim m = Manager
            If m IsNot Nothing Then m.Invalidate()
        End Sub

        Protected Overrides Sub OnItemRemoved(item As ToolBase)
            If IsView Then Return
            If item.m_Collection Is Me Then item.m_Collection = Nothing
            ' A tool gone from the manager (Remove, or RemoveAt by index) leaves every menu and toolbar too.
            Dim root = TryCast(Owner, UltraToolbarsManager)
            If root IsNot Nothing AndAlso Not Exists(item.Key) Then
                For Each t In root.AllInstances().Where(Function(i) i.Key = item.Key AndAlso i.m_Collection IsNot Me) : t.m_Collection?.Remove(t) : Next
            End If
            Dim m = Manager
            If m IsNot Nothing Then m.Invalidate()
        End Sub
        Public Shadows Function GetEnumerator() As ToolEnumerator
            Return New ToolEnumerator(Me.ToList())
        End Function
    End Class

    Public Class OptionSet
        Inherits KeyedSubObjectBase
        Public Sub New(key As String)
            Me.Key = key
        End Sub
        Public Property AllowAllUp As Boolean = True
        ''' <summary>
        ''' Only kept here: checking a tool of the set doesn't change it. In Infragistics it gives
        ''' the set's checked tool.
        ''' </summary>
        Public Property SelectedTool As ToolBase
    End Class

    Public Class OptionSetCollection
        Inherits KeyedSubObjectsCollectionBase(Of OptionSet)
        Public Overloads Function Add(key As String) As OptionSet
            Dim o As New OptionSet(key)
            MyBase.Add(o)
            Return o
        End Function
        Public Overloads Function Add(allowAllUp As Boolean, key As String) As OptionSet
            Dim o As New OptionSet(key) With {.AllowAllUp = allowAllUp}
            MyBase.Add(o)
            Return o
        End Function
    End Class
#End Region

#Region "Toolbars and ribbon"
    Public MustInherit Class UltraToolbarBase
        Inherits KeyedSubObjectBase
        Friend m_Manager As UltraToolbarsManager
        Private ReadOnly m_Tools As ToolsCollection
        Protected Sub New(key As String)
            Me.Key = key
            m_Tools = New ToolsCollection(Me)
        End Sub
        Public ReadOnly Property Tools As ToolsCollection
            Get
                Return m_Tools
            End Get
        End Property
        Public ReadOnly Property NonInheritedTools As ToolsCollection
            Get
                Return m_Tools
            End Get
        End Property
        Public Overridable ReadOnly Property ToolbarsManager As UltraToolbarsManager
            Get
                Return m_Manager
            End Get
        End Property
        Public Property Settings As New ToolbarSettings()
        Public Property Text As String
    End Class

    ''' <summary>A tool bar, shown as a tool strip in its dock area.</summary>
    Public Class UltraToolbar
        Inherits UltraToolbarBase
        Private m_Visible As Boolean = True
        Friend m_Strip As ToolStrip
        Public Sub New(key As String)
            MyBase.New(key)
            Text = key
        End Sub
        Public Property DockedPosition As DockedPosition = DockedPosition.Top
        Public Property DockedColumn As Integer
        Public Property DockedRow As Integer
        Public Property FloatingLocation As Point
        Public Property FloatingSize As Size
        Public Property IsMainMenuBar As Boolean
        Public Property ShowInToolbarList As Boolean = True
        Public Property IsStockToolbar As Boolean
        Public Property Visible As Boolean
            Get
                Return m_Visible
            End Get
            Set(value As Boolean)
                m_Visible = value
                If m_Strip IsNot Nothing Then m_Strip.Visible = value
            End Set
        End Property
    End Class

    Public Class ToolbarsCollection
        Inherits KeyedSubObjectsCollectionBase(Of UltraToolbar)
        Private ReadOnly m_Manager As UltraToolbarsManager
        Friend Sub New(manager As UltraToolbarsManager)
            m_Manager = manager
        End Sub
        Public Overloads Function AddToolbar(key As String) As UltraToolbar
            Dim t As New UltraToolbar(key)
            Add(t)
            Return t
        End Function
        Protected Overrides Sub OnItemAdded(item As UltraToolbar)
            item.m_Manager = m_Manager
            m_Manager.Invalidate()
        End Sub
        Protected Overrides Sub OnItemRemoved(item As UltraToolbar)
            m_Manager.Invalidate()
        End Sub
        Public Shadows Function GetEnumerator() As ToolbarEnumerator
            Return New ToolbarEnumerator(Me)
        End Function

        Public Class ToolbarEnumerator
            Implements IEnumerator
            Private ReadOnly m_Toolbars As ToolbarsCollection
            Private m_Index As Integer = -1
            Public Sub New(toolbars As ToolbarsCollection)
                m_Toolbars = toolbars
            End Sub
            Public ReadOnly Property Current As UltraToolbar
                Get
                    Return m_Toolbars(m_Index)
                End Get
            End Property
            Private ReadOnly Property Current1 As Object Implements IEnumerator.Current
                Get
                    Return Current
                End Get
            End Property
            Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
                m_Index += 1
                Return m_Index < m_Toolbars.Count
            End Function
            Public Sub Reset() Implements IEnumerator.Reset
                m_Index = -1
            End Sub
        End Class
    End Class

    ''' <summary>A group of tools in a ribbon tab.</summary>
    Public Class RibbonGroup
        Inherits KeyedSubObjectBase
        Friend m_Tab As RibbonTab
        Private ReadOnly m_Tools As ToolsCollection
        Public Sub New(key As String)
            Me.Key = key
            m_Tools = New ToolsCollection(Me)
        End Sub
        Public Sub New(key As String, caption As String)
            Me.New(key)
            Me.Caption = caption
        End Sub
        Public ReadOnly Property Tools As ToolsCollection
            Get
                Return m_Tools
            End Get
        End Property
        Public Property Caption As String
        Public Property Visible As Boolean = True
        Public Property PreferredToolSize As RibbonToolSize
        Public Property LayoutAlignment As RibbonGroupLayoutAlignment
        Public Property Settings As New ToolbarSettings()
        Public ReadOnly Property Tab As RibbonTab
            Get
                Return m_Tab
            End Get
        End Property
        Public ReadOnly Property ToolbarsManager As UltraToolbarsManager
            Get
                If m_Tab Is Nothing OrElse m_Tab.m_Ribbon Is Nothing Then Return Nothing
                Return m_Tab.m_Ribbon.m_Manager
            End Get
        End Property
    End Class

    Public Class RibbonGroupCollection
        Inherits KeyedSubObjectsCollectionBase(Of RibbonGroup)
        Private ReadOnly m_Tab As RibbonTab
        Friend Sub New(tab As RibbonTab)
            m_Tab = tab
        End Sub
        Public Overloads Function Add(key As String) As RibbonGroup
            Dim g As New RibbonGroup(key)
            Add(g)
            Return g
        End Function
        Public Overloads Function Add(key As String, caption As String) As RibbonGroup
            Dim g As New RibbonGroup(key, caption)
            Add(g)
            Return g
        End Function
        Public Sub MoveItemToIndex(group As RibbonGroup, index As Integer)
            Remove(group)
            Insert(Math.Min(index, Count), group)
        End Sub
        Protected Overrides Sub OnItemAdded(item As RibbonGroup)
            item.m_Tab = m_Tab
            m_Tab.Changed()
        End Sub
        Protected Overrides Sub OnItemRemoved(item As RibbonGroup)
            m_Tab.Changed()
        End Sub
    End Class

    ''' <summary>A ribbon tab: shown as a top menu of the form's menu strip, its groups as sections.</summary>
    Public Class RibbonTab
        Inherits KeyedSubObjectBase
        Friend m_Ribbon As Ribbon
        Private m_Visible As Boolean = True
        Private m_Caption As String
        Friend m_Item As ToolStripMenuItem
        Public Sub New(key As String)
            Me.Key = key
            Groups = New RibbonGroupCollection(Me)
        End Sub
        Public Sub New(key As String, caption As String)
            Me.New(key)
            Me.Caption = caption
        End Sub
        Public ReadOnly Property Groups As RibbonGroupCollection
        Public Property Caption As String
            Get
                Return If(m_Caption, Key)
            End Get
            Set(value As String)
                m_Caption = value
                If m_Item IsNot Nothing Then m_Item.Text = value
            End Set
        End Property
        Public Property Visible As Boolean
            Get
                Return m_Visible
            End Get
            Set(value As Boolean)
                m_Visible = value
                If m_Item IsNot Nothing Then m_Item.Visible = value AndAlso (ContextualTabGroup Is Nothing OrElse ContextualTabGroup.Visible)
            End Set
        End Property
        Public Property ContextualTabGroup As ContextualTabGroup
        Public Property Settings As New ToolbarSettings()
        Public ReadOnly Property Ribbon As Ribbon
            Get
                Return m_Ribbon
            End Get
        End Property
        Friend Sub Changed()
            If m_Ribbon IsNot Nothing AndAlso m_Ribbon.m_Manager IsNot Nothing Then m_Ribbon.m_Manager.Invalidate()
        End Sub
    End Class

    Public Class RibbonTabCollection
        Inherits KeyedSubObjectsCollectionBase(Of RibbonTab)
        Private ReadOnly m_Ribbon As Ribbon
        Friend Sub New(ribbon As Ribbon)
            m_Ribbon = ribbon
        End Sub
        Public Overloads Function Add(key As String) As RibbonTab
            Dim t As New RibbonTab(key)
            Add(t)
            Return t
        End Function
        Public Overloads Function Add(key As String, caption As String) As RibbonTab
            Dim t As New RibbonTab(key, caption)
            Add(t)
            Return t
        End Function
        Protected Overrides Sub OnItemAdded(item As RibbonTab)
            item.m_Ribbon = m_Ribbon
            item.Changed()
        End Sub
        Protected Overrides Sub OnItemRemoved(item As RibbonTab)
            If m_Ribbon.m_Manager IsNot Nothing Then m_Ribbon.m_Manager.Invalidate()
        End Sub
    End Class

    ''' <summary>A set of ribbon tabs shown only in a context (e.g. drawing tools).</summary>
    Public Class ContextualTabGroup
        Inherits KeyedSubObjectBase
        Private m_Visible As Boolean = True
        Friend m_Ribbon As Ribbon
        Public Sub New(key As String)
            Me.Key = key
        End Sub
        Public Sub New(key As String, caption As String)
            Me.New(key)
            Me.Caption = caption
        End Sub
        Public Property Caption As String
        Public Property BaseColor As Color
        Public Property Appearance As AppearanceBase = New Appearance()
        Public Property Visible As Boolean
            Get
                Return m_Visible
            End Get
            Set(value As Boolean)
                m_Visible = value
                If m_Ribbon Is Nothing Then Return
                For Each t In m_Ribbon.Tabs.Where(Function(x) x.ContextualTabGroup Is Me)
                    t.Visible = t.Visible
                Next
            End Set
        End Property
        Public ReadOnly Property Tabs As ContextualTabGroupTabCollection
            Get
                Dim result As New ContextualTabGroupTabCollection()
                If m_Ribbon IsNot Nothing Then result.AddRange(m_Ribbon.Tabs.Where(Function(x) x.ContextualTabGroup Is Me))
                Return result
            End Get
        End Property
        Public Property CaptionAppearance As AppearanceBase = New Appearance()
        Public ReadOnly Property Ribbon As Ribbon
            Get
                Return m_Ribbon
            End Get
        End Property
        Public Property TabSettings As New ToolbarSettings()
    End Class

    ''' <summary>The tabs of a contextual tab group; removing one unlinks it from the group.</summary>
    Public Class ContextualTabGroupTabCollection
        Inherits KeyedSubObjectsCollectionBase(Of RibbonTab)
        Protected Overrides Sub OnItemRemoved(item As RibbonTab)
            item.ContextualTabGroup = Nothing
        End Sub
    End Class

    Public Class ContextualTabGroupCollection
        Inherits KeyedSubObjectsCollectionBase(Of ContextualTabGroup)
        Private ReadOnly m_Ribbon As Ribbon
        Friend Sub New(ribbon As Ribbon)
            m_Ribbon = ribbon
        End Sub
        Protected Overrides Sub OnItemAdded(item As ContextualTabGroup)
            item.m_Ribbon = m_Ribbon
        End Sub
    End Class

    Public Class ApplicationMenuToolArea
        Inherits UltraToolbarBase
        Private ReadOnly m_Menu As ApplicationMenu
        Friend Sub New(menu As ApplicationMenu, key As String)
            MyBase.New(key)
            m_Menu = menu
        End Sub
        Public Property MinWidth As Integer
        Public Overrides ReadOnly Property ToolbarsManager As UltraToolbarsManager
            Get
                Return m_Menu.m_Ribbon.m_Manager
            End Get
        End Property
        Public Property MaxWidth As Integer
    End Class

    Public Class ApplicationMenuToolAreaLeft
        Inherits ApplicationMenuToolArea
        Friend Sub New(menu As ApplicationMenu)
            MyBase.New(menu, "ToolAreaLeft")
        End Sub
    End Class

    Public Class ApplicationMenuToolAreaRight
        Inherits ApplicationMenuToolArea
        Friend Sub New(menu As ApplicationMenu)
            MyBase.New(menu, "ToolAreaRight")
        End Sub
    End Class

    ''' <summary>The ribbon's application (file) menu.</summary>
    Public Class ApplicationMenu
        Friend ReadOnly m_Ribbon As Ribbon
        Friend Sub New(ribbon As Ribbon)
            m_Ribbon = ribbon
            ToolAreaLeft = New ApplicationMenuToolAreaLeft(Me)
            ToolAreaRight = New ApplicationMenuToolAreaRight(Me)
            FooterToolbar = New ApplicationMenuToolArea(Me, "FooterToolbar")
        End Sub
        Public ReadOnly Property ToolAreaLeft As ApplicationMenuToolAreaLeft
        Public ReadOnly Property ToolAreaRight As ApplicationMenuToolAreaRight
        Public ReadOnly Property FooterToolbar As ApplicationMenuToolArea
        Public Property Appearance As AppearanceBase = New Appearance()
    End Class

    Public Class QuickAccessToolbar
        Inherits UltraToolbarBase
        Private ReadOnly m_Ribbon As Ribbon
        Friend Sub New(ribbon As Ribbon)
            MyBase.New("QuickAccessToolbar")
            m_Ribbon = ribbon
        End Sub
        Public Property Visible As Boolean = True
        Public Overrides ReadOnly Property ToolbarsManager As UltraToolbarsManager
            Get
                Return m_Ribbon.m_Manager
            End Get
        End Property
    End Class

    ''' <summary>The ribbon of the toolbars manager.</summary>
    Public Class Ribbon
        Friend ReadOnly m_Manager As UltraToolbarsManager
        Private m_Visible As Boolean
        Friend Sub New(manager As UltraToolbarsManager)
            m_Manager = manager
            Tabs = New RibbonTabCollection(Me)
            ContextualTabGroups = New ContextualTabGroupCollection(Me)
            ApplicationMenu = New ApplicationMenu(Me)
            QuickAccessToolbar = New QuickAccessToolbar(Me)
            TabItemToolbar = New QuickAccessToolbar(Me)
        End Sub
        Public ReadOnly Property Tabs As RibbonTabCollection
        Public ReadOnly Property NonInheritedRibbonTabs As RibbonTabCollection
            Get
                Return Tabs
            End Get
        End Property
        Public ReadOnly Property ContextualTabGroups As ContextualTabGroupCollection
        Public ReadOnly Property NonInheritedContextualTabGroups As ContextualTabGroupCollection
            Get
                Return ContextualTabGroups
            End Get
        End Property
        Public ReadOnly Property ApplicationMenu As ApplicationMenu
        Public ReadOnly Property QuickAccessToolbar As QuickAccessToolbar
        Public ReadOnly Property TabItemToolbar As QuickAccessToolbar
        Public Property ApplicationMenuButtonImage As Image
        Public Property CaptionAreaAppearance As AppearanceBase = New Appearance()
        Public Property CaptionAreaActiveAppearance As AppearanceBase = New Appearance()
        Public Property FileMenuButtonAppearance As AppearanceBase = New Appearance()
        Public Property FileMenuButtonHotTrackAppearance As AppearanceBase = New Appearance()
        Public Property FileMenuButtonCaption As String = "File"
        Public Property FileMenuStyle As FileMenuStyle
        Public Property DisplayMode As RibbonDisplayMode
        Public Property AllowAutoHide As DefaultableBoolean
        Public Property AllowMinimize As Boolean = True
        Public Property GroupSettings As New ToolbarSettings()
        Public Property TabSettings As New ToolbarSettings()
        Public Property TabAreaAppearance As AppearanceBase = New Appearance()
        Public Property SelectedTab As RibbonTab
        Public Property Visible As Boolean
            Get
                Return m_Visible
            End Get
            Set(value As Boolean)
                m_Visible = value
                m_Manager.Invalidate()
            End Set
        End Property
        Public ReadOnly Property ToolbarsManager As UltraToolbarsManager
            Get
                Return m_Manager
            End Get
        End Property
    End Class
#End Region

#Region "Dock areas and the manager"
    ''' <summary>The area of the form a manager's strips dock into.</summary>
    Public Class UltraToolbarsDockArea
        Inherits Panel
        Private m_Position As DockedPosition
        Public Sub New()
            AutoSize = True
            AutoSizeMode = AutoSizeMode.GrowAndShrink
        End Sub
        Public Property ToolbarsManager As UltraToolbarsManager
        Public Property DockedPosition As DockedPosition
            Get
                Return m_Position
            End Get
            Set(value As DockedPosition)
                m_Position = value
                Select Case value
                    Case DockedPosition.Top : Dock = DockStyle.Top
                    Case DockedPosition.Bottom : Dock = DockStyle.Bottom
                    Case DockedPosition.Left : Dock = DockStyle.Left
                    Case DockedPosition.Right : Dock = DockStyle.Right
                End Select
            End Set
        End Property
        Public Property AlphaBlendMode As AlphaBlendMode
        Public Property InitialResizeAreaExtent As Integer
    End Class

    ''' <summary>Holds the tools, toolbars and ribbon of a form; shows them as strips and raises
    ''' ToolClick, BeforeToolDropdown when they are used.</summary>
    Public Class UltraToolbarsManager
        Inherits Component
        Implements ISupportInitialize

        Private m_Container As Control
        Private m_Initializing As Boolean
        Private m_Built As Boolean
        Private m_RebuildPending As Boolean
        Private m_Menu As MenuStrip
        Private ReadOnly m_Strips As New List(Of ToolStrip)
        Private ReadOnly m_ContextMenus As New Dictionary(Of Control, String)

        ''' <summary>The menu bar the manager makes. Mono keeps a menu bar whose menu was closed with Escape as the strip that takes the next
        ''' key or click, and asks it for its handle then; disposed (its window closed), it lets go of them first.</summary>
        Private Class ManagerMenuStrip
            Inherits MenuStrip
            Protected Overrides Sub Dispose(disposing As Boolean)
                GetType(ToolStrip).GetProperty("KeyboardActive", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)?.SetValue(Me, False)
                MyBase.Dispose(disposing)
            End Sub
        End Class

        Public Sub New()
            Tools = New ToolsCollection(Me)
            Tools.m_Manager = Me
            Toolbars = New ToolbarsCollection(Me)
            Ribbon = New Ribbon(Me)
        End Sub

        Public Sub New(container As IContainer)
            Me.New()
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public ReadOnly Property Tools As ToolsCollection
        Public ReadOnly Property Toolbars As ToolbarsCollection
        Public ReadOnly Property Ribbon As Ribbon
        Public ReadOnly Property OptionSets As New OptionSetCollection()
        ''' <summary>
        ''' Style and the other look and behaviour settings are only kept here. This covers the menu
        ''' animation, tool tip, lock, customization and Enabled settings. The strips are drawn by
        ''' Windows Forms, always show tool tips and can't be moved by the user. Infragistics draws
        ''' and runs its toolbars by these settings.
        ''' </summary>
        Public Property Style As ToolbarStyle
        Public Property ShowFullMenusDelay As Integer
        Public Property DesignerFlags As Integer
        Public Property DockWithinContainerBaseType As Type
        Public Property RuntimeCustomizationOptions As RuntimeCustomizationOptions
        Public Property ShowToolTips As Boolean = True
        Public Property ShowShortcutsInToolTips As Boolean
        Public Property ShowQuickCustomizeButton As Boolean = True
        Public Property MenuAnimationStyle As MenuAnimationStyle
        Public Property SettingsKey As String
        Public Property LockToolbars As Boolean
        Public Property Office2007UICompatibility As Boolean
        Public Property UseAppStyling As Boolean
        Public Property ImageListSmall As ImageList
        Public Property ImageListLarge As ImageList
        Public Property ImageSizeSmall As Size = New Size(16, 16)
        Public Property ImageSizeLarge As Size = New Size(32, 32)
        Public Property CreationFilter As IUIElementCreationFilter
        Public Property DrawFilter As IUIElementDrawFilter
        Public Property ToolbarSettings As New ToolbarSettings()
        Public Property MenuSettings As New ToolbarSettings()
        Public Property Appearance As AppearanceBase = New Appearance()
        Public Property Enabled As Boolean = True

        Public Event ToolClick As ToolClickEventHandler
        Public Event BeforeToolDropdown As BeforeToolDropdownEventHandler
        Public Event AfterToolCloseup As ToolEventHandler
        ''' <summary>
        ''' Never raised in this stub, whose text box and combo box tools have no editor.
        ''' Infragistics raises it when such a tool's value changes.
        ''' </summary>
        Public Event ToolValueChanged As ToolEventHandler

        Public Property DockWithinContainer As Control
            Get
                Return m_Container
            End Get
            Set(value As Control)
                m_Container = value
                If value IsNot Nothing Then
                    AddHandler value.HandleCreated, Sub() Build()
                    If Not m_Initializing Then Build()
                End If
            End Set
        End Property

        Friend Sub OnToolClick(e As ToolClickEventArgs)
            RaiseEvent ToolClick(Me, e)
        End Sub

        Friend Sub OnBeforeToolDropdown(e As BeforeToolDropdownEventArgs)
            RaiseEvent BeforeToolDropdown(Me, e)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            m_Initializing = True
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            m_Initializing = False
            If m_Container IsNot Nothing Then Build()
        End Sub

        Public Sub BeginUpdate()
            m_Initializing = True
        End Sub

        Public Sub EndUpdate()
            EndInit()
        End Sub

        ''' <summary>Every tool of the toolbars, ribbon groups, menus and application menu.</summary>
        Friend Function AllInstances() As List(Of ToolBase)
            Dim r As New List(Of ToolBase)
            Dim add As Action(Of ToolsCollection) = Nothing
            add = Sub(c)
                      For Each t In c
                          r.Add(t)
                          If TypeOf t Is PopupMenuTool AndAlso t.IsRootTool Then add(DirectCast(t, PopupMenuTool).Tools)
                      Next
                  End Sub
            For Each tb In Toolbars : add(tb.Tools) : Next
            For Each rt In Ribbon.Tabs
                For Each g In rt.Groups : add(g.Tools) : Next
            Next
            add(Ribbon.ApplicationMenu.ToolAreaLeft.Tools)
            add(Ribbon.ApplicationMenu.ToolAreaRight.Tools)
            add(Ribbon.ApplicationMenu.FooterToolbar.Tools)
            add(Ribbon.QuickAccessToolbar.Tools)
            For Each t In Tools.OfType(Of PopupMenuTool)() : add(t.Tools) : Next
            Return r
        End Function

        ''' <summary>Schedules the strips to be made again after a change of tools, toolbars or tabs.</summary>
        Friend Sub Invalidate()
            If Not m_Built OrElse m_Initializing OrElse m_RebuildPending Then Return
            If m_Container Is Nothing OrElse Not m_Container.IsHandleCreated Then
                m_Built = False
                Return
            End If
            m_RebuildPending = True
            m_Container.BeginInvoke(New MethodInvoker(Sub()
                                                          m_RebuildPending = False
                                                          m_Built = False
                                                          Build()
                                                      End Sub))
        End Sub

        Private Function FindDockArea(position As DockedPosition) As Control
            If m_Container Is Nothing Then Return Nothing
            For Each c As Control In m_Container.Controls
                Dim a = TryCast(c, UltraToolbarsDockArea)
                If a IsNot Nothing AndAlso a.DockedPosition = position AndAlso (a.ToolbarsManager Is Nothing OrElse a.ToolbarsManager Is Me) Then Return a
            Next
            Return m_Container
        End Function

        ''' <summary>Makes the menu strip (ribbon tabs, application menu) and one tool strip per toolbar.</summary>
        Private Sub Build()
            If m_Built OrElse m_Initializing OrElse m_Container Is Nothing OrElse m_Container.IsDisposed Then Return
            m_Built = True
            For Each t In Tools : t.SharedProps.Items.Clear() : Next
            If m_Menu IsNot Nothing Then
                m_Menu.Parent?.Controls.Remove(m_Menu)
                m_Menu.Dispose()
                m_Menu = Nothing
            End If
            For Each s In m_Strips
                s.Parent?.Controls.Remove(s)
                s.Dispose()
            Next
            m_Strips.Clear()

            Dim topArea = FindDockArea(DockedPosition.Top)
            Dim stripsTop As New List(Of ToolStrip)
            ' DockedColumn is not used: each toolbar gets a strip of its own, so toolbars of one
            ' row stack on separate rows. Infragistics places them side by side in their row by
            ' column.
            For Each tb In Toolbars.OrderByDescending(Function(x) x.DockedRow)
                ' A floating toolbar is docked at the top here, and FloatingLocation and
                ' FloatingSize are not used. Infragistics shows it in a window of its own at that
                ' place and size.
                Dim area = FindDockArea(If(tb.DockedPosition = DockedPosition.Floating, DockedPosition.Top, tb.DockedPosition))
                Dim strip As ToolStrip = If(tb.IsMainMenuBar, New ManagerMenuStrip(), New ToolStrip())
                strip.Text = tb.Text
                strip.Visible = tb.Visible
                strip.GripStyle = ToolStripGripStyle.Hidden
                Select Case tb.DockedPosition
                    Case DockedPosition.Bottom : strip.Dock = DockStyle.Bottom
                    Case DockedPosition.Left : strip.Dock = DockStyle.Left
                    Case DockedPosition.Right : strip.Dock = DockStyle.Right
                    Case Else : strip.Dock = DockStyle.Top
                End Select
                For Each t In tb.Tools
                    AddItems(strip.Items, t, Not tb.IsMainMenuBar AndAlso Not TypeOf strip Is MenuStrip)
                Next
                tb.m_Strip = strip
                m_Strips.Add(strip)
                area.Controls.Add(strip)
            Next

            If Ribbon.Visible Then
                ' The tabs and tools flow onto further rows where the window is narrower than they are (a tool shown by its caption is wide).
                m_Menu = New ManagerMenuStrip() With {.Dock = DockStyle.Top, .Text = "Ribbon", .LayoutStyle = ToolStripLayoutStyle.Flow}
                Dim am = Ribbon.ApplicationMenu
                If am.ToolAreaLeft.Tools.Count + am.ToolAreaRight.Tools.Count + am.FooterToolbar.Tools.Count > 0 Then
                    Dim file As New ToolStripMenuItem(Ribbon.FileMenuButtonCaption)
                    For Each area In New UltraToolbarBase() {am.ToolAreaLeft, am.ToolAreaRight, am.FooterToolbar}
                        If area.Tools.Count > 0 AndAlso file.DropDownItems.Count > 0 Then file.DropDownItems.Add(New ToolStripSeparator())
                        For Each t In area.Tools : AddItems(file.DropDownItems, t, False) : Next
                    Next
                    m_Menu.Items.Add(file)
                End If
                For Each rt In Ribbon.Tabs
                    Dim item As New ToolStripMenuItem(rt.Caption)
                    rt.m_Item = item
                    item.Visible = rt.Visible AndAlso (rt.ContextualTabGroup Is Nothing OrElse rt.ContextualTabGroup.Visible)
                    For Each g In rt.Groups
                        If item.DropDownItems.Count > 0 Then item.DropDownItems.Add(New ToolStripSeparator())
                        For Each t In g.Tools : AddItems(item.DropDownItems, t, False) : Next
                    Next
                    m_Menu.Items.Add(item)
                Next
                ' The quick access toolbar's tools sit on the menu bar after the tab menus here.
                ' Infragistics shows them in their own bar above or below the ribbon.
                For Each t In Ribbon.QuickAccessToolbar.Tools.Concat(Ribbon.TabItemToolbar.Tools) : AddItems(m_Menu.Items, t, True) : Next
                ' The quick access toolbar's quick customize drop-down: More Commands... opens the customize dialog.
                If ShowQuickCustomizeButton Then
                    Dim quick As New ToolStripMenuItem(ChrW(&H25BE)) With {.ToolTipText = "Customize Quick Access Toolbar"}
                    quick.DropDownItems.Add("More Commands...", Nothing, Sub() Customize())
                    m_Menu.Items.Add(quick)
                End If
                topArea.Controls.Add(m_Menu)
                Dim f = TryCast(m_Container, Form)
                If f IsNot Nothing Then f.MainMenuStrip = m_Menu
            End If
            If TypeOf topArea Is UltraToolbarsDockArea Then topArea.PerformLayout()
        End Sub

        ''' <summary>Adds the strip item(s) of a tool: one item, or a list tool's items.</summary>
        Private Sub AddItems(items As ToolStripItemCollection, tool As ToolBase, onToolbar As Boolean)
            tool.m_Manager = If(tool.m_Manager, Me)
            Dim root = tool.Root()
            If tool.InstanceProps.IsFirstInGroup AndAlso items.Count > 0 Then items.Add(New ToolStripSeparator())
            If TypeOf root Is ListTool Then
                Dim list = DirectCast(root, ListTool)
                For Each li In list.ListToolItems
                    Dim listItem = li
                    Dim mi As New ToolStripMenuItem(li.Text) With {.Checked = li.Checked, .Image = TryCast(li.Appearance.Image, Image)}
                    AddHandler mi.Click, Sub()
                                             Dim args As New ToolClickEventArgs(tool, listItem)
                                             tool.RaiseToolClick(args)
                                             RaiseEvent ToolClick(Me, args)
                                         End Sub
                    items.Add(mi)
                Next
                Return
            End If
            Dim item = CreateItem(tool, root, onToolbar)
            items.Add(item)
            root.SharedProps.Items.RemoveAll(Function(i) i.Owner Is Nothing)
            root.SharedProps.Items.Add(item)
        End Sub

        Private Function ToolImage(tool As ToolBase, root As ToolBase) As Image
            ' Large images are looked up in ImageListSmall too, and only as a last choice after
            ' the small ones. Infragistics takes large images from ImageListLarge.
            For Each a In New Object() {tool.InstanceProps.AppearancesSmall.Appearance.Image, root.SharedProps.AppearancesSmall.Appearance.Image, root.SharedProps.AppearancesLarge.Appearance.Image}
                If TypeOf a Is Image Then Return DirectCast(a, Image)
                If a IsNot Nothing AndAlso ImageListSmall IsNot Nothing Then
                    If TypeOf a Is Integer AndAlso CInt(a) >= 0 AndAlso CInt(a) < ImageListSmall.Images.Count Then Return ImageListSmall.Images(CInt(a))
                    If TypeOf a Is String AndAlso ImageListSmall.Images.ContainsKey(CStr(a)) Then Return ImageListSmall.Images(CStr(a))
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>Whether the image draws nothing (every pixel transparent): a tool with such an image shows its caption.</summary>
        Private Shared Function IsBlank(image As Image) As Boolean
            Dim bmp = TryCast(image, Bitmap)
            If bmp Is Nothing Then Return False
            For y = 0 To bmp.Height - 1
                For x = 0 To bmp.Width - 1
                    If bmp.GetPixel(x, y).A <> 0 Then Return False
                Next
            Next
            Return True
        End Function

        Private Function CreateItem(tool As ToolBase, root As ToolBase, onToolbar As Boolean) As ToolStripItem
            Dim sp = root.SharedProps
            Dim text = If(tool.InstanceProps.Caption, sp.Caption)
            Dim item As ToolStripItem
            If TypeOf root Is PopupMenuTool OrElse TypeOf root Is PopupControlContainerTool OrElse TypeOf root Is MdiWindowListTool Then
                Dim dd As ToolStripDropDownItem = If(onToolbar, CType(New ToolStripDropDownButton(text), ToolStripDropDownItem), New ToolStripMenuItem(text))
                FillDropDown(dd, root)
                AddHandler dd.DropDownOpening, Sub()
                                                   Dim e As New BeforeToolDropdownEventArgs(tool)
                                                   Dim p = TryCast(root, PopupMenuTool)
                                                   If p IsNot Nothing Then p.RaiseBeforeToolDropdown(e)
                                                   RaiseEvent BeforeToolDropdown(Me, e)
                                                   FillDropDown(dd, root)
                                               End Sub
                AddHandler dd.DropDownClosed, Sub() RaiseEvent AfterToolCloseup(Me, New ToolEventArgs(tool))
                item = dd
            ElseIf TypeOf root Is LabelTool Then
                item = If(onToolbar, CType(New ToolStripLabel(text), ToolStripItem), New ToolStripMenuItem(text) With {.Enabled = False})
            ElseIf onToolbar Then
                Dim b As New ToolStripButton(text)
                If TypeOf root Is StateButtonTool Then b.Checked = DirectCast(root, StateButtonTool).Checked
                AddHandler b.Click, Sub() Click(tool, root)
                item = b
            Else
                Dim mi As New ToolStripMenuItem(text)
                If TypeOf root Is StateButtonTool Then mi.Checked = DirectCast(root, StateButtonTool).Checked
                ' Shortcut keys work only through menu items in this stub, so a tool shown only on
                ' toolbars, or nowhere, has no working shortcut. Infragistics handles a tool's
                ' shortcut wherever the tool is placed.
                If sp.Shortcut <> Shortcut.None Then mi.ShortcutKeys = CType(sp.Shortcut, Keys)
                AddHandler mi.Click, Sub() Click(tool, root)
                item = mi
            End If
            item.Image = ToolImage(tool, root)
            If onToolbar AndAlso item.Image IsNot Nothing AndAlso Not IsBlank(item.Image) AndAlso sp.DisplayStyle <> ToolDisplayStyle.ImageAndText AndAlso sp.DisplayStyle <> ToolDisplayStyle.TextOnlyAlways Then item.DisplayStyle = ToolStripItemDisplayStyle.Image
            If sp.DisplayStyle = ToolDisplayStyle.TextOnlyAlways Then item.DisplayStyle = ToolStripItemDisplayStyle.Text
            item.Enabled = sp.Enabled AndAlso Not TypeOf root Is LabelTool OrElse (TypeOf root Is LabelTool AndAlso onToolbar)
            item.Visible = sp.Visible AndAlso tool.InstanceProps.Visible <> DefaultableBoolean.False
            item.ToolTipText = If(sp.ToolTipText, text)
            item.Tag = tool
            Return item
        End Function

        Private Sub Click(tool As ToolBase, root As ToolBase)
            Dim s = TryCast(root, StateButtonTool)
            If s IsNot Nothing Then
                Dim setKey = s.OptionSetKey
                Dim allowAllUp = setKey Is Nothing OrElse Not OptionSets.Exists(setKey) OrElse OptionSets(setKey).AllowAllUp
                If Not s.Checked OrElse allowAllUp Then
                    s.Checked = Not s.Checked
                    If tool IsNot root Then tool.RaiseToolClick(New ToolClickEventArgs(tool, Nothing))
                    Return
                End If
            End If
            Dim args As New ToolClickEventArgs(tool, Nothing)
            tool.RaiseToolClick(args)
            If root IsNot tool Then root.RaiseToolClick(args)
            RaiseEvent ToolClick(Me, args)
        End Sub

        Private Sub FillDropDown(dd As ToolStripDropDownItem, root As ToolBase)
            dd.DropDownItems.Clear()
            If TypeOf root Is PopupMenuTool Then
                For Each t In DirectCast(root, PopupMenuTool).Tools : AddItems(dd.DropDownItems, t, False) : Next
            ElseIf TypeOf root Is PopupControlContainerTool Then
                Dim c = DirectCast(root, PopupControlContainerTool).Control
                If c IsNot Nothing Then dd.DropDownItems.Add(New ToolStripControlHost(c))
            ElseIf TypeOf root Is MdiWindowListTool Then
                Dim f = TryCast(m_Container, Form)
                If f IsNot Nothing AndAlso f.IsMdiContainer Then
                    For Each child In f.MdiChildren
                        Dim c = child
                        Dim mi As New ToolStripMenuItem(child.Text) With {.Checked = child Is f.ActiveMdiChild}
                        AddHandler mi.Click, Sub() c.Activate()
                        dd.DropDownItems.Add(mi)
                    Next
                End If
            End If
            If dd.DropDownItems.Count = 0 Then dd.DropDownItems.Add(New ToolStripMenuItem("(empty)") With {.Enabled = False})
        End Sub

        ''' <summary>Shows the popup menu tool of this key at the mouse position.</summary>
        Public Sub ShowPopup(key As String)
            ShowPopup(key, Control.MousePosition)
        End Sub

        Public Sub ShowPopup(key As String, owner As Control)
            ShowPopup(key, Control.MousePosition)
        End Sub

        Public Sub ShowPopup(key As String, screenPoint As Point)
            Dim menu = CreateContextMenu(key)
            If menu Is Nothing Then Return
            menu.Show(screenPoint)
        End Sub

        Private Function CreateContextMenu(key As String) As ContextMenuStrip
            If Not Tools.Exists(key) Then Return Nothing
            Dim popup = TryCast(Tools(key), PopupMenuTool)
            If popup Is Nothing Then Return Nothing
            Dim e As New BeforeToolDropdownEventArgs(popup)
            popup.RaiseBeforeToolDropdown(e)
            RaiseEvent BeforeToolDropdown(Me, e)
            If e.Cancel Then Return Nothing
            Dim menu As New ContextMenuStrip()
            For Each t In popup.Tools : AddItems(menu.Items, t, False) : Next
            AddHandler menu.Closed, Sub() RaiseEvent AfterToolCloseup(Me, New ToolEventArgs(popup))
            Return menu
        End Function

        ''' <summary>Makes the popup menu tool of this key the control's context menu.</summary>
        Public Sub SetContextMenuUltra(control As Control, key As String)
            If control Is Nothing Then Return
            Dim had = m_ContextMenus.ContainsKey(control)
            If key Is Nothing Then
                m_ContextMenus.Remove(control)
            Else
                m_ContextMenus(control) = key
            End If
            If Not had Then
                AddHandler control.MouseUp, Sub(s, e)
                                                If e.Button <> MouseButtons.Right Then Return
                                                Dim k As String = Nothing
                                                If m_ContextMenus.TryGetValue(control, k) Then
                                                    Dim menu = CreateContextMenu(k)
                                                    If menu IsNot Nothing Then menu.Show(control, e.Location)
                                                End If
                                            End Sub
            End If
        End Sub

        Public Function GetContextMenuUltra(control As Control) As String
            Dim k As String = Nothing
            m_ContextMenus.TryGetValue(control, k)
            Return k
        End Function
        Public Property AlphaBlendMode As AlphaBlendMode
        Public Property AlwaysShowMenusExpanded As DefaultableBoolean
        Public Property Visible As Boolean = True
        ''' <summary>
        ''' Both are empty in this stub, so nothing is saved or loaded. Infragistics stores and
        ''' restores the toolbar layout and customizations under SettingsKey.
        ''' </summary>
        Public Sub SaveComponentSettings()
        End Sub
        Public Sub LoadComponentSettings()
        End Sub
        ''' <summary>
        ''' Shows the customize dialog: its Toolbars page lists the toolbars of the toolbar list (checking one shows
        ''' it), its Commands page the tools shown in the customizer by category. BeforeDisplayCustomizeDialog gets
        ''' the form first and may cancel it.
        ''' </summary>
        Public Sub Customize()
            ' The Commands page only lists the tools here. Infragistics' customize dialog lets
            ' them be dragged onto toolbars and menus.
            Using form As New Form() With {.Text = "Customize", .FormBorderStyle = FormBorderStyle.FixedDialog, .MinimizeBox = False, .MaximizeBox = False,
                                           .StartPosition = FormStartPosition.CenterParent, .ClientSize = New Size(460, 360)}
                Dim tabs As New TabControl() With {.Name = "tabCustomize", .Location = New Point(8, 8), .Size = New Size(444, 308)}
                Dim toolbars As New CheckedListBox() With {.Name = "lstToolbars", .Dock = DockStyle.Fill, .CheckOnClick = True}
                For Each toolbar In Me.Toolbars.Cast(Of UltraToolbar)().Where(Function(t) t.ShowInToolbarList)
                    toolbars.Items.Add(toolbar.Text, toolbar.Visible)
                Next
                AddHandler toolbars.ItemCheck, Sub(s, e) Me.Toolbars.Cast(Of UltraToolbar)().Where(Function(t) t.ShowInToolbarList).ElementAt(e.Index).Visible = (e.NewValue = CheckState.Checked)
                Dim toolbarsPage As New TabPage("Toolbars")
                toolbarsPage.Controls.Add(toolbars)
                Dim commands = Me.Tools.Cast(Of ToolBase)().Where(Function(t) t.SharedProps.ShowInCustomizer).ToList()
                Dim categoryOf = Function(t As ToolBase) If(String.IsNullOrEmpty(t.SharedProps.Category), "Unassigned", t.SharedProps.Category)
                Dim categories As New ListBox() With {.Name = "lstCategories", .Location = New Point(6, 24), .Size = New Size(170, 250)}
                categories.Items.AddRange(commands.Select(categoryOf).Distinct().OrderBy(Function(c) c).ToArray())
                Dim commandList As New ListBox() With {.Name = "lstCommands", .Location = New Point(184, 24), .Size = New Size(244, 250)}
                AddHandler categories.SelectedIndexChanged, Sub(s, e)
                                                                 commandList.Items.Clear()
                                                                 For Each tool In commands.Where(Function(t) categoryOf(t) = CStr(categories.SelectedItem))
                                                                     commandList.Items.Add(If(tool.SharedProps.CustomizerCaption, If(tool.SharedProps.Caption, tool.Key)).Replace("&", ""))
                                                                 Next
                                                             End Sub
                Dim commandsPage As New TabPage("Commands")
                commandsPage.Controls.AddRange(New Control() {New Label() With {.Text = "Categories:", .Location = New Point(6, 6), .AutoSize = True}, categories,
                                                              New Label() With {.Text = "Commands:", .Location = New Point(184, 6), .AutoSize = True}, commandList})
                tabs.TabPages.AddRange({toolbarsPage, commandsPage})
                If categories.Items.Count > 0 Then categories.SelectedIndex = 0
                Dim close As New Button() With {.Text = "Close", .DialogResult = DialogResult.OK, .Location = New Point(377, 326)}
                form.Controls.AddRange(New Control() {tabs, close})
                form.AcceptButton = close
                form.CancelButton = close
                Dim args As New BeforeDisplayCustomizeDialogEventArgs(form)
                RaiseEvent BeforeDisplayCustomizeDialog(Me, args)
                If Not args.Cancel Then form.ShowDialog(If(m_Container IsNot Nothing, m_Container.FindForm(), Nothing))
            End Using
        End Sub
        ''' <summary>
        ''' Never raised in this stub, which has no toolbar list menu. Infragistics raises it before
        ''' that menu drops down.
        ''' </summary>
        Public Event BeforeToolbarListDropdown As BeforeToolbarListDropdownEventHandler
        Public Event BeforeDisplayCustomizeDialog As BeforeDisplayCustomizeDialogEventHandler
    End Class
#End Region

End Namespace

Namespace Infragistics.Win.UltraWinToolbars
    ''' <summary>The element of a menu item (the stand-in shows menu items as strip items).</summary>
    Public Class PopupMenuItemUIElement
        Inherits UIElement
        Public Sub New(parent As UIElement, menuItemContext As Object)
            MyBase.New(parent)
            PrimaryContext = menuItemContext
        End Sub
    End Class
    ''' <summary>The element of the application menu's header.</summary>
    Public Class ApplicationMenuHeaderUIElement
        Inherits UIElement
        Public Sub New(parent As UIElement)
            MyBase.New(parent)
        End Sub
    End Class
End Namespace

Namespace Infragistics.Win.UltraWinToolbars
    Public Class ToolEnumerator
        Implements IEnumerator(Of ToolBase)
        Private ReadOnly m_Tools As List(Of ToolBase)
        Private m_Index As Integer = -1
        Public Sub New(tools As List(Of ToolBase))
            m_Tools = tools
        End Sub
        Public ReadOnly Property Current As ToolBase Implements IEnumerator(Of ToolBase).Current
            Get
                Return m_Tools(m_Index)
            End Get
        End Property
        Private ReadOnly Property Current1 As Object Implements IEnumerator.Current
            Get
                Return Current
            End Get
        End Property
        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            m_Index += 1
            Return m_Index < m_Tools.Count
        End Function
        Public Sub Reset() Implements IEnumerator.Reset
            m_Index = -1
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace

Namespace Infragistics.Win.UltraWinToolbars
    Public Class BeforeToolbarListDropdownEventArgs
        Inherits System.ComponentModel.CancelEventArgs
        Public Property ShowQuickAccessToolbarAddRemoveMenuItem As Boolean = True
        Public Property ShowQuickAccessToolbarPositionMenuItem As Boolean = True
        Public Property ShowCustomizeMenuItem As Boolean = True
    End Class
    Public Delegate Sub BeforeToolbarListDropdownEventHandler(sender As Object, e As BeforeToolbarListDropdownEventArgs)
End Namespace

Namespace Infragistics.Win.UltraWinToolbars
    Public Class BeforeDisplayCustomizeDialogEventArgs
        Inherits System.ComponentModel.CancelEventArgs
        Public Sub New(customizerForm As Form)
            Me.CustomizerForm = customizerForm
        End Sub
        Public ReadOnly Property CustomizerForm As Form
    End Class
    Public Delegate Sub BeforeDisplayCustomizeDialogEventHandler(sender As Object, e As BeforeDisplayCustomizeDialogEventArgs)
End Namespace
