' Stand-in for Infragistics.Win.UltraWinTabControl, Infragistics.Win.UltraWinTabs and
' Infragistics.Win.UltraWinTabbedMdi (the commercial Infragistics tab controls): the called members
' only. The tab control shows a strip of tab buttons and the selected tab's page; the tabbed MDI
' manager shows the MDI children as tabs of the MDI parent.
Imports System.ComponentModel
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinTabs
    Public Enum TabLayoutStyle
        [Default]
        SingleRowAutoSize
        SingleRowFixed
        SingleRowSizeToFit
        MultiRowAutoSize
        MultiRowSizeToFit
    End Enum
    Public Enum TabCloseButtonLocation
        [Default]
        None
        Tab
        HeaderArea
        BeforeTabs
        AfterTabs
    End Enum
    Public Enum ScrollButtonTypes
        [Default]
        None
        NextPagePreviousPage
        PreviousNextArrow
        FirstLast
        All
    End Enum
    Public Enum TabOrientation
        [Default]
        TopLeft
        TopRight
        BottomLeft
        BottomRight
        LeftTop
        LeftBottom
        RightTop
        RightBottom
    End Enum
    ''' <summary>The strip of tab headers of a tab control.</summary>
    Public Class TabHeaderAreaUIElement
        Inherits UIElement
        Public Sub New(parent As UIElement)
            MyBase.New(parent)
        End Sub
    End Class
    Public Class TabItemUIElement
        Inherits UIElement
        Public Sub New(parent As UIElement)
            MyBase.New(parent)
        End Sub
        Public Property TabItem As Object
    End Class
End Namespace

Namespace Infragistics.Win.UltraWinTabControl

    Public Enum UltraTabControlStyle
        [Default]
        Flat
        PropertyPage
        PropertyPageFlat
        StateButtons
        Excel
        VisualStudio
        Office2003
        Wizard
        VisualStudio2005
        OneNote
        Office2007Ribbon
        VisioTabStrip
        VistaTabStrip
        Office2010
        Office2010Backstage
    End Enum
    Public Enum ViewStyle
        [Default]
        Standard
        Office2003
        Office2007
        VisualStudio2005
        Office2010
    End Enum

    Public Class SelectedTabChangedEventArgs
        Inherits EventArgs
        Public Sub New(tab As UltraTab, previousSelectedTab As UltraTab)
            Me.Tab = tab
            Me.PreviousSelectedTab = previousSelectedTab
        End Sub
        Public ReadOnly Property Tab As UltraTab
        Public ReadOnly Property PreviousSelectedTab As UltraTab
    End Class
    Public Delegate Sub SelectedTabChangedEventHandler(sender As Object, e As SelectedTabChangedEventArgs)

    Public Class SelectedTabChangingEventArgs
        Inherits CancelEventArgs
        Public Sub New(tab As UltraTab)
            Me.Tab = tab
        End Sub
        Public ReadOnly Property Tab As UltraTab
    End Class
    Public Delegate Sub SelectedTabChangingEventHandler(sender As Object, e As SelectedTabChangingEventArgs)

    ''' <summary>The page of one tab: a panel holding the tab's controls.</summary>
    Public Class UltraTabPageControl
        Inherits Panel
        Public Property Tab As UltraTab
    End Class

    ''' <summary>The controls shown on every page.</summary>
    Public Class UltraTabSharedControlsPage
        Inherits UltraTabPageControl
    End Class

    Public Class UltraTab
        Inherits KeyedSubObjectBase
        Friend m_Control As UltraTabControl
        Private m_Page As UltraTabPageControl
        Private m_Text As String
        Private m_Visible As Boolean = True
        Private m_Enabled As Boolean = True
        Friend m_Button As ToolStripButton
        Public Sub New()
        End Sub
        Public Sub New(key As String)
            Me.Key = key
        End Sub
        Public Property TabPage As UltraTabPageControl
            Get
                Return m_Page
            End Get
            Set(value As UltraTabPageControl)
                m_Page = value
                If value IsNot Nothing Then value.Tab = Me
            End Set
        End Property
        Public Property Text As String
            Get
                Return m_Text
            End Get
            Set(value As String)
                m_Text = value
                If m_Button IsNot Nothing Then m_Button.Text = value
            End Set
        End Property
        Public Property Visible As Boolean
            Get
                Return m_Visible
            End Get
            Set(value As Boolean)
                m_Visible = value
                If m_Button IsNot Nothing Then m_Button.Visible = value
            End Set
        End Property
        Public Property Enabled As Boolean
            Get
                Return m_Enabled
            End Get
            Set(value As Boolean)
                m_Enabled = value
                If m_Button IsNot Nothing Then m_Button.Enabled = value
            End Set
        End Property
        Public Property ToolTipText As String
        ''' <summary>
        ''' The tab's appearances, ToolTipText and FixedWidth are only kept in this stub, and the
        ''' tab's button shows none of them. Infragistics draws and sizes the tab by them and shows
        ''' its tool tip.
        ''' </summary>
        Public Property Appearance As AppearanceBase = New Appearance()
        Public Property ActiveAppearance As AppearanceBase = New Appearance()
        Public Property SelectedAppearance As AppearanceBase = New Appearance()
        Public Property ClientAreaAppearance As AppearanceBase = New Appearance()
        Public Property FixedWidth As Integer
        Public ReadOnly Property TabControl As UltraTabControl
            Get
                Return m_Control
            End Get
        End Property
        Public ReadOnly Property Index As Integer
            Get
                Return If(m_Control Is Nothing, -1, m_Control.Tabs.IndexOf(Me))
            End Get
        End Property
        Public Property Selected As Boolean
            Get
                Return m_Control IsNot Nothing AndAlso m_Control.SelectedTab Is Me
            End Get
            Set(value As Boolean)
                If value AndAlso m_Control IsNot Nothing Then m_Control.SelectedTab = Me
            End Set
        End Property
        ''' <summary>
        ''' In this stub Active is just Selected. In Infragistics the active tab, the one with the
        ''' input focus, can differ from the selected tab, whose page is shown.
        ''' </summary>
        Public Property Active As Boolean
            Get
                Return Selected
            End Get
            Set(value As Boolean)
                Selected = value
            End Set
        End Property
        Public Sub Dispose()
            If m_Control IsNot Nothing Then m_Control.Tabs.Remove(Me)
        End Sub
    End Class

    Public Class UltraTabsCollection
        Inherits KeyedSubObjectsCollectionBase(Of UltraTab)
        Private ReadOnly m_Control As UltraTabControl
        Friend Sub New(control As UltraTabControl)
            m_Control = control
        End Sub
        ''' <summary>Adds a tab with a new page.</summary>
        Public Overloads Function Add(key As String, text As String) As UltraTab
            Dim t As New UltraTab(key) With {.Text = text, .TabPage = New UltraTabPageControl()}
            m_Control.Controls.Add(t.TabPage)
            Add(t)
            Return t
        End Function
        Public Overloads Function Add(key As String) As UltraTab
            Return Add(key, key)
        End Function
        Public Overloads Function Add() As UltraTab
            Return Add(Nothing, String.Empty)
        End Function
        ''' <summary>Inserts a tab with a new page at the index.</summary>
        Public Overloads Function Insert(index As Integer) As UltraTab
            Dim t As New UltraTab() With {.Text = String.Empty, .TabPage = New UltraTabPageControl()}
            m_Control.Controls.Add(t.TabPage)
            Insert(index, t)
            Return t
        End Function
        Public Overloads Sub AddRange(tabs As UltraTab())
            MyBase.AddRange(tabs)
        End Sub
        Protected Overrides Sub OnItemAdded(item As UltraTab)
            item.m_Control = m_Control
            m_Control.TabsChanged()
        End Sub
        Protected Overrides Sub OnItemRemoved(item As UltraTab)
            If item.TabPage IsNot Nothing Then m_Control.Controls.Remove(item.TabPage)
            m_Control.TabsChanged()
        End Sub
        Public Shadows Function GetEnumerator() As TabEnumerator
            Return New TabEnumerator(Me)
        End Function

        Public Class TabEnumerator
            Implements IEnumerator
            Private ReadOnly m_Tabs As UltraTabsCollection
            Private m_Index As Integer = -1
            Public Sub New(tabs As UltraTabsCollection)
                m_Tabs = tabs
            End Sub
            Public ReadOnly Property Current As UltraTab
                Get
                    Return m_Tabs(m_Index)
                End Get
            End Property
            Private ReadOnly Property Current1 As Object Implements IEnumerator.Current
                Get
                    Return Current
                End Get
            End Property
            Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
                m_Index += 1
                Return m_Index < m_Tabs.Count
            End Function
            Public Sub Reset() Implements IEnumerator.Reset
                m_Index = -1
            End Sub
        End Class
    End Class

    ''' <summary>Tabs with pages: a strip of tab buttons (none in the Wizard style) over the selected page.</summary>
    Public Class UltraTabControl
        Inherits Panel
        Implements ISupportInitialize

        Private ReadOnly m_Strip As New ToolStrip() With {.Dock = DockStyle.Top, .GripStyle = ToolStripGripStyle.Hidden, .RenderMode = ToolStripRenderMode.System}
        Private m_Selected As UltraTab
        Private m_Style As UltraTabControlStyle

        Public Sub New()
            Tabs = New UltraTabsCollection(Me)
            Controls.Add(m_Strip)
        End Sub

        Public ReadOnly Property Tabs As UltraTabsCollection
        Public Property SharedControlsPage As UltraTabSharedControlsPage
        Public Property ViewStyle As ViewStyle
        Public Property TabLayoutStyle As Infragistics.Win.UltraWinTabs.TabLayoutStyle
        Public Property TabOrientation As Infragistics.Win.UltraWinTabs.TabOrientation
        Public Property CloseButtonLocation As Infragistics.Win.UltraWinTabs.TabCloseButtonLocation
        Public Property ScrollButtonTypes As Infragistics.Win.UltraWinTabs.ScrollButtonTypes
        ''' <summary>
        ''' These appearance, layout and style settings, down to DrawFilter and CreationFilter, are
        ''' only kept here. The tabs are plain tool strip buttons over the page, whatever
        ''' TabOrientation holds, and neither filter is ever called. Infragistics draws, places and
        ''' sizes its tabs by these settings and calls the filters while it makes and draws its
        ''' elements.
        ''' </summary>
        Public Property Appearance As AppearanceBase = New Appearance()
        Public Property ActiveTabAppearance As AppearanceBase = New Appearance()
        Public Property SelectedTabAppearance As AppearanceBase = New Appearance()
        Public Property ClientAreaAppearance As AppearanceBase = New Appearance()
        Public Property HotTrackAppearance As AppearanceBase = New Appearance()
        Public Property TabHeaderAreaAppearance As AppearanceBase = New Appearance()
        Public Property TabPadding As Size
        Public Property MinTabWidth As Integer
        Public Property UseAppStyling As Boolean
        Public Property UseOsThemes As DefaultableBoolean
        Public Property ShowButtonSeparators As Boolean
        Public Property ShowTabListButton As DefaultableBoolean
        Public Property InterTabSpacing As Integer
        Public Property UseHotTracking As DefaultableBoolean
        Public Property TabButtonStyle As UIElementButtonStyle
        Public Property TabsPerRow As Integer
        Public Property DrawFilter As IUIElementDrawFilter
        Public Property CreationFilter As IUIElementCreationFilter

        Public Property Style As UltraTabControlStyle
            Get
                Return m_Style
            End Get
            Set(value As UltraTabControlStyle)
                m_Style = value
                m_Strip.Visible = value <> UltraTabControlStyle.Wizard
            End Set
        End Property

        Public ReadOnly Property TabPages As IEnumerable(Of UltraTabPageControl)
            Get
                Return Tabs.Select(Function(t) t.TabPage).Where(Function(p) p IsNot Nothing).ToList()
            End Get
        End Property

        Public Event SelectedTabChanged As SelectedTabChangedEventHandler
        Public Event SelectedTabChanging As SelectedTabChangingEventHandler
        Public Event ActiveTabChanged As SelectedTabChangedEventHandler

        Public Property SelectedTab As UltraTab
            Get
                Return m_Selected
            End Get
            Set(value As UltraTab)
                If value Is m_Selected Then Return
                Dim changing As New SelectedTabChangingEventArgs(value)
                RaiseEvent SelectedTabChanging(Me, changing)
                If changing.Cancel Then Return
                Dim previous = m_Selected
                m_Selected = value
                ShowSelected()
                Dim e As New SelectedTabChangedEventArgs(value, previous)
                RaiseEvent SelectedTabChanged(Me, e)
                ' ActiveTabChanged comes with every selection change here, because the active tab
                ' is always the selected one in this stub.
                RaiseEvent ActiveTabChanged(Me, e)
            End Set
        End Property

        Public Property ActiveTab As UltraTab
            Get
                Return SelectedTab
            End Get
            Set(value As UltraTab)
                SelectedTab = value
            End Set
        End Property

        Public Property SelectedIndex As Integer
            Get
                Return If(m_Selected Is Nothing, -1, Tabs.IndexOf(m_Selected))
            End Get
            Set(value As Integer)
                SelectedTab = If(value < 0 OrElse value >= Tabs.Count, Nothing, Tabs(value))
            End Set
        End Property

        Public ReadOnly Property TabCount As Integer
            Get
                Return Tabs.Count
            End Get
        End Property

        Public Sub SelectTab(tab As UltraTab)
            SelectedTab = tab
        End Sub

        Public Sub PerformAction(action As UltraTabControlAction)
            Select Case action
                ' SelectFirstTab and SelectLastTab match no case and do nothing in this stub.
                ' Infragistics selects the first or last tab for them.
                Case UltraTabControlAction.SelectNextTab : If SelectedIndex + 1 < Tabs.Count Then SelectedIndex += 1
                Case UltraTabControlAction.SelectPreviousTab : If SelectedIndex > 0 Then SelectedIndex -= 1
            End Select
        End Sub

        Friend Sub TabsChanged()
            m_Strip.Items.Clear()
            For Each t In Tabs
                Dim tab = t
                Dim b As New ToolStripButton(t.Text) With {.Visible = t.Visible, .Enabled = t.Enabled, .CheckOnClick = False}
                AddHandler b.Click, Sub() SelectedTab = tab
                t.m_Button = b
                m_Strip.Items.Add(b)
            Next
            If m_Selected Is Nothing OrElse Not Tabs.Contains(m_Selected) Then
                m_Selected = Tabs.FirstOrDefault()
            End If
            ShowSelected()
        End Sub

        Private Sub ShowSelected()
            For Each t In Tabs
                If t.m_Button IsNot Nothing Then t.m_Button.Checked = t Is m_Selected
                If t.TabPage Is Nothing Then Continue For
                If t Is m_Selected Then
                    t.TabPage.Dock = DockStyle.Fill
                    t.TabPage.Visible = True
                    t.TabPage.BringToFront()
                Else
                    t.TabPage.Visible = False
                End If
            Next
            ' Each time the selection is shown, the shared controls page is hidden, so its
            ' controls appear on no tab in this stub. In Infragistics they appear on every page.
            If SharedControlsPage IsNot Nothing Then SharedControlsPage.Visible = False
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            TabsChanged()
        End Sub
        Public ReadOnly Property TabPageMargins As New Infragistics.Win.Misc.GroupBoxContentPadding()
        ''' <summary>
        ''' A new element is made on each read, holding at most the header area's element.
        ''' Infragistics keeps a full tree of elements for the tabs and pages.
        ''' </summary>
        Public ReadOnly Property UIElement As UIElement
            Get
                Dim element As New UIElement() With {.Rect = ClientRectangle, .Control = Me}
                If m_Strip.Visible Then element.ChildElements.Add(New Infragistics.Win.UltraWinTabs.TabHeaderAreaUIElement(element) With {.Rect = m_Strip.Bounds, .Control = Me})
                Return element
            End Get
        End Property
    End Class

    Public Enum UltraTabControlAction
        SelectNextTab
        SelectPreviousTab
        SelectFirstTab
        SelectLastTab
    End Enum

    ''' <summary>A strip of tabs without pages.</summary>
    Public Class UltraTabStripControl
        Inherits UltraTabControl
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinTabbedMdi

    Public Enum ViewStyle
        [Default]
        Standard
        Office2003
        VisualStudio2005
        Office2007
        Office2010
    End Enum
    Public Enum DefaultableTabScrollButtons
        [Default]
        None
        Rightmost
        Always
    End Enum

    Public Class MdiTabSettings
        Public Property DisplayFormIcon As DefaultableBoolean
        Public Property AllowClose As DefaultableBoolean
        Public Property TabAppearance As AppearanceBase = New Appearance()
        Public Property SelectedTabAppearance As AppearanceBase = New Appearance()
        Public Property ActiveTabAppearance As AppearanceBase = New Appearance()
        Public Property HotTrackTabAppearance As AppearanceBase = New Appearance()
        Public Property CloseButtonVisibility As Integer
    End Class

    Public Class MdiTabGroupSettings
        Public Property CloseButtonLocation As Infragistics.Win.UltraWinTabs.TabCloseButtonLocation
        Public Property ScrollButtons As DefaultableTabScrollButtons
        Public Property ScrollButtonTypes As Infragistics.Win.UltraWinTabs.ScrollButtonTypes
        Public Property TabAreaAppearance As AppearanceBase = New Appearance()
        Public Property ShowCloseButton As DefaultableBoolean
        Public Property TabStyle As Integer
        Public Property HotTrackCloseButtonAppearance As AppearanceBase = New Appearance()
    End Class

    ''' <summary>The tab of one MDI child form.</summary>
    Public Class MdiTab
        Inherits KeyedSubObjectBase
        Friend ReadOnly m_Manager As UltraTabbedMdiManager
        Friend m_Button As ToolStripButton
        Friend Sub New(manager As UltraTabbedMdiManager, form As Form)
            m_Manager = manager
            Me.Form = form
            Key = form.Name
        End Sub
        Public ReadOnly Property Form As Form
        Public Property Text As String
            Get
                Return Form.Text
            End Get
            Set(value As String)
                Form.Text = value
            End Set
        End Property
        Public Property ToolTip As String
        Public Property Settings As New MdiTabSettings()
        Public Property Image As Image
        Public ReadOnly Property TabGroup As MdiTabGroup
            Get
                Return m_Manager.TabGroups.FirstOrDefault()
            End Get
        End Property
        Public Sub Close()
            Form.Close()
        End Sub
        Public Sub Activate()
            Form.Activate()
        End Sub
        Public ReadOnly Property IsFormActive As Boolean
            Get
                Return m_Manager.MdiParent IsNot Nothing AndAlso m_Manager.MdiParent.ActiveMdiChild Is Form
            End Get
        End Property
    End Class

    Public Class MdiTabEventArgs
        Inherits EventArgs
        Public Sub New(tab As MdiTab)
            Me.Tab = tab
        End Sub
        Public ReadOnly Property Tab As MdiTab
    End Class
    Public Delegate Sub MdiTabEventHandler(sender As Object, e As MdiTabEventArgs)

    Public Class CancelableMdiTabEventArgs
        Inherits CancelEventArgs
        Public Sub New(tab As MdiTab)
            Me.Tab = tab
        End Sub
        Public ReadOnly Property Tab As MdiTab
    End Class
    Public Delegate Sub CancelableMdiTabEventHandler(sender As Object, e As CancelableMdiTabEventArgs)

    Public Class MdiTabGroup
        Inherits KeyedSubObjectBase
        Private ReadOnly m_Manager As UltraTabbedMdiManager
        Friend Sub New(manager As UltraTabbedMdiManager)
            m_Manager = manager
        End Sub
        Public ReadOnly Property Tabs As List(Of MdiTab)
            Get
                Return m_Manager.AllTabs()
            End Get
        End Property
        Public ReadOnly Property SelectedTab As MdiTab
            Get
                Return m_Manager.ActiveTab
            End Get
        End Property
        Public Property Settings As New MdiTabGroupSettings()
    End Class

    ''' <summary>Shows the MDI children of a form maximized, with a strip of tabs to switch between them.</summary>
    Public Class UltraTabbedMdiManager
        Inherits Component
        Implements ISupportInitialize

        Private m_Parent As Form
        Private ReadOnly m_Tabs As New Dictionary(Of Form, MdiTab)
        Private ReadOnly m_Strip As New ToolStrip() With {.Dock = DockStyle.Top, .GripStyle = ToolStripGripStyle.Hidden}
        Private ReadOnly m_Group As MdiTabGroup

        Public Sub New()
            m_Group = New MdiTabGroup(Me)
        End Sub
        Public Sub New(container As IContainer)
            Me.New()
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        ''' <summary>
        ''' ViewStyle, the tab and group settings, the appearances and ImageList are only kept here.
        ''' Each child's tab is a plain tool strip button with the form's text, with no image, tool
        ''' tip or close button. Infragistics draws its tabs by these settings.
        ''' </summary>
        Public Property ViewStyle As ViewStyle
        Public Property TabSettings As New MdiTabSettings()
        Public Property TabGroupSettings As New MdiTabGroupSettings()
        Public Property SplitterAppearance As AppearanceBase = New Appearance()
        Public Property Appearance As AppearanceBase = New Appearance()
        Public Property Enabled As Boolean = True
        Public Property UseAppStyling As Boolean
        Public Property AllowHorizontalTabGroups As Boolean
        Public Property AllowVerticalTabGroups As Boolean
        Public Property ImageList As ImageList

        Public Event TabActivated As MdiTabEventHandler
        Public Event TabSelected As MdiTabEventHandler
        Public Event TabDisplayed As MdiTabEventHandler
        Public Event InitializeTab As MdiTabEventHandler
        Public Event TabClosed As MdiTabEventHandler
        Public Event TabClosing As CancelableMdiTabEventHandler

        Public ReadOnly Property TabGroups As List(Of MdiTabGroup)
            Get
                ' This stub has one group only and returns it in a new list on each read.
                ' Infragistics can split the children into several horizontal or vertical tab
                ' groups.
                Return New List(Of MdiTabGroup) From {m_Group}
            End Get
        End Property

        Friend Function AllTabs() As List(Of MdiTab)
            Return m_Tabs.Values.ToList()
        End Function

        Public Property MdiParent As Form
            Get
                Return m_Parent
            End Get
            Set(value As Form)
                If m_Parent IsNot Nothing Then RemoveHandler m_Parent.MdiChildActivate, AddressOf ChildActivated
                m_Parent = value
                If value Is Nothing Then Return
                AddHandler value.MdiChildActivate, AddressOf ChildActivated
                value.Controls.Add(m_Strip)
                m_Strip.BringToFront()
            End Set
        End Property

        Public ReadOnly Property ActiveTab As MdiTab
            Get
                If m_Parent Is Nothing OrElse m_Parent.ActiveMdiChild Is Nothing Then Return Nothing
                Return TabFromForm(m_Parent.ActiveMdiChild)
            End Get
        End Property

        Public Function TabFromForm(form As Form) As MdiTab
            If form Is Nothing Then Return Nothing
            Dim t As MdiTab = Nothing
            If m_Tabs.TryGetValue(form, t) Then Return t
            ' In this stub a child's tab is made here, the first time that child of the parent is
            ' asked about; activation asks through ChildActivated. Infragistics adds a tab as each
            ' MDI child is shown.
            If m_Parent Is Nothing OrElse form.MdiParent IsNot m_Parent Then Return Nothing
            Return AddTab(form)
        End Function

        Private Function AddTab(form As Form) As MdiTab
            Dim tab As New MdiTab(Me, form)
            m_Tabs(form) = tab
            RaiseEvent InitializeTab(Me, New MdiTabEventArgs(tab))
            Dim b As New ToolStripButton(form.Text)
            tab.m_Button = b
            AddHandler b.Click, Sub() form.Activate()
            AddHandler form.TextChanged, Sub() b.Text = form.Text
            AddHandler form.FormClosing, Sub(s, e)
                                             Dim args As New CancelableMdiTabEventArgs(tab)
                                             RaiseEvent TabClosing(Me, args)
                                             If args.Cancel Then e.Cancel = True
                                         End Sub
            AddHandler form.FormClosed, Sub()
                                            m_Tabs.Remove(form)
                                            m_Strip.Items.Remove(b)
                                            RaiseEvent TabClosed(Me, New MdiTabEventArgs(tab))
                                        End Sub
            m_Strip.Items.Add(b)
            If m_Parent IsNot Nothing AndAlso m_Parent.IsHandleCreated Then
                m_Parent.BeginInvoke(New MethodInvoker(Sub() If Not form.IsDisposed Then form.WindowState = FormWindowState.Maximized))
            Else
                form.WindowState = FormWindowState.Maximized
            End If
            RaiseEvent TabDisplayed(Me, New MdiTabEventArgs(tab))
            Return tab
        End Function

        Private Sub ChildActivated(sender As Object, e As EventArgs)
            Dim child = m_Parent.ActiveMdiChild
            If child Is Nothing Then Return
            Dim tab = TabFromForm(child)
            For Each t In m_Tabs.Values
                If t.m_Button IsNot Nothing Then t.m_Button.Checked = t Is tab
            Next
            RaiseEvent TabSelected(Me, New MdiTabEventArgs(tab))
            RaiseEvent TabActivated(Me, New MdiTabEventArgs(tab))
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
        ''' <summary>
        ''' Never raised in this stub, whose tabs have no context menu. Infragistics raises it
        ''' before a tab's context menu is shown.
        ''' </summary>
        Public Event InitializeContextMenu As MdiTabContextMenuEventHandler
    End Class

    Public Class MdiTabContextMenuEventArgs
        Inherits EventArgs
        Public Sub New(contextMenu As Infragistics.Win.IGControls.IGContextMenu)
            Me.ContextMenu = contextMenu
        End Sub
        Public ReadOnly Property ContextMenu As Infragistics.Win.IGControls.IGContextMenu
    End Class
    Public Delegate Sub MdiTabContextMenuEventHandler(sender As Object, e As MdiTabContextMenuEventArgs)

End Namespace
