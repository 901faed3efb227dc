' Stand-in for Infragistics.Win.UltraWinDock (the commercial Infragistics docking manager): the
' called members only. Each docked area becomes a panel on its side of the host control (with a
' splitter) showing its panes as tabs; the designer's docking-area windows are left hidden.
Imports System.ComponentModel
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinDock

#Region "Enumerations"
    Public Enum DockedLocation
        NotDocked
        DockedLeft
        DockedRight
        DockedTop
        DockedBottom
        Floating
    End Enum
    Public Enum ChildPaneStyle
        [Default]
        HorizontalSplit
        VerticalSplit
        TabGroup
        SlidingGroup
    End Enum
    Public Enum WindowStyle
        [Default]
        Standard
        VisualStudio2005
        Office2003
        Office2007
        Office2010
        Spy
        FloatingCaption
        DockedSliding
        VisualStudio2008
    End Enum
    Public Enum DragWindowStyle
        [Default]
        Standard
        LayeredWindow
        ExactWindow
        TranslucentTabGroup
        LayeredWindowWithIndicators
    End Enum
    Public Enum AnimationSpeed
        StandardSpeed
        Fast
        Slow
        VeryFast166Ms
    End Enum
    Public Enum CaptionStyle
        [Default]
        Standard
        ButtonsVisible
    End Enum
    Public Enum DockedState
        Docked
        Floating
    End Enum
#End Region

#Region "Settings and events"
    Public Class PaneSettings
        Public Property TabAppearance As AppearanceBase = New Appearance()
        Public Property ActiveTabAppearance As AppearanceBase = New Appearance()
        Public Property SelectedTabAppearance As AppearanceBase = New Appearance()
        Public Property HotTrackingTabAppearance As AppearanceBase = New Appearance()
        Public Property CaptionAppearance As AppearanceBase = New Appearance()
        Public Property ActiveCaptionAppearance As AppearanceBase = New Appearance()
        Public Property HotTrackingCaptionAppearance As AppearanceBase = New Appearance()
        Public Property Appearance As AppearanceBase = New Appearance()
        Public Property BorderStylePane As UIElementBorderStyle
        Public Property CaptionStyle As CaptionStyle
        Public Property AllowClose As DefaultableBoolean
        Public Property AllowPin As DefaultableBoolean
        Public Property AllowFloating As DefaultableBoolean
        Public Property AllowDockLeft As DefaultableBoolean
        Public Property AllowDockRight As DefaultableBoolean
        Public Property AllowDockTop As DefaultableBoolean
        Public Property AllowDockBottom As DefaultableBoolean
        Public Property AllowDragging As DefaultableBoolean
        Public Property AllowResize As DefaultableBoolean
        Public Property AllowMaximize As DefaultableBoolean
        Public Property AllowMinimize As DefaultableBoolean
        Public Property ShowCaption As DefaultableBoolean
        Public Property TabWidth As Integer
        Public Property TabStyle As Integer
        Public Property DoubleClickAction As Integer
        Public Property ActivePaneAppearance As AppearanceBase = New Appearance()
        Public Property PaneAppearance As AppearanceBase = New Appearance()
        Public Property SlidingGroupAppearance As AppearanceBase = New Appearance()
        Public Property ActiveSlidingGroupAppearance As AppearanceBase = New Appearance()
        Public Property SelectedSlidingGroupAppearance As AppearanceBase = New Appearance()
        Public Property HotTrackingSlidingGroupAppearance As AppearanceBase = New Appearance()
        Public Property HorizontalCaptionGrabHandleAppearance As AppearanceBase = New Appearance()
        Public Property VerticalCaptionGrabHandleAppearance As AppearanceBase = New Appearance()
        Public Property HasActiveSlidingGroupAppearance As Boolean = True
        Public Property HasCaptionAppearance As Boolean = True
        Public Property HasHorizontalCaptionGrabHandleAppearance As Boolean = True
        Public Property HasVerticalCaptionGrabHandleAppearance As Boolean = True
        Public Property HasHotTrackingSlidingGroupAppearance As Boolean = True
        Public Property HasHotTrackingTabAppearance As Boolean = True
        Public Property HasSelectedSlidingGroupAppearance As Boolean = True
        Public Property HasSlidingGroupAppearance As Boolean = True
        Public Property HasActiveCaptionAppearance As Boolean = True
        Public Property HasAppearance As Boolean = True
        Public Property HasPaneAppearance As Boolean = True
        Public Property HasTabAppearance As Boolean = True
        Public Property HasActiveTabAppearance As Boolean = True
        Public Property HasSelectedTabAppearance As Boolean = True
        Public Property HasHotTrackingCaptionAppearance As Boolean = True
        Public Property TabAreaAppearance As AppearanceBase = New Appearance()
        ''' <summary>Puts every setting back to its default.</summary>
        Public Sub Reset()
            SettingsReset.Reset(Me)
        End Sub
    End Class

    Friend Module SettingsReset
        ''' <summary>Copies every settable property of a new instance of the settings' type onto them.</summary>
        Friend Sub Reset(settings As Object)
            Dim defaults = Activator.CreateInstance(settings.GetType())
            For Each p In settings.GetType().GetProperties()
                If p.CanWrite AndAlso p.CanRead AndAlso p.GetIndexParameters().Length = 0 Then p.SetValue(settings, p.GetValue(defaults))
            Next
        End Sub
    End Module

    Public Class GroupSettings
        Inherits PaneSettings
    End Class

    Public Class NavigatorSettings
        Public Property SelectedItemAppearance As AppearanceBase = New Appearance()
        Public Property Appearance As AppearanceBase = New Appearance()
        Public Property Enabled As Boolean = True
        Public Property HasAppearance As Boolean = True
        Public Property FooterAreaAppearance As AppearanceBase = New Appearance()
        Public Property HasFooterAreaAppearance As Boolean = True
        Public Property HeaderAreaAppearance As AppearanceBase = New Appearance()
        Public Property HasHeaderAreaAppearance As Boolean = True
        Public Property HotTrackedItemAreaAppearance As AppearanceBase = New Appearance()
        Public Property HasHotTrackedItemAreaAppearance As Boolean = True
        Public Property ItemAppearance As AppearanceBase = New Appearance()
        Public Property HasItemAppearance As Boolean = True
        Public Property ItemDescriptionAreaAppearance As AppearanceBase = New Appearance()
        Public Property HasItemDescriptionAreaAppearance As Boolean = True
        Public Property ItemDescriptionBodyAppearance As AppearanceBase = New Appearance()
        Public Property HasItemDescriptionBodyAppearance As Boolean = True
        Public Property ItemDescriptionHeaderAppearance As AppearanceBase = New Appearance()
        Public Property HasItemDescriptionHeaderAppearance As Boolean = True
        Public Property ListHeaderAppearance As AppearanceBase = New Appearance()
        Public Property HasListHeaderAppearance As Boolean = True
        Public Property HasSelectedItemAppearance As Boolean = True
        ''' <summary>Puts every setting back to its default.</summary>
        Public Sub Reset()
            SettingsReset.Reset(Me)
        End Sub
    End Class

    Public Class ControlPaneEventArgs
        Inherits EventArgs
        Public Sub New(pane As DockableControlPane)
            Me.Pane = pane
        End Sub
        Public ReadOnly Property Pane As DockableControlPane
    End Class
    Public Delegate Sub ControlPaneEventHandler(sender As Object, e As ControlPaneEventArgs)

    Public Class PaneEventArgs
        Inherits EventArgs
        Public Sub New(pane As DockablePaneBase)
            Me.Pane = pane
        End Sub
        Public ReadOnly Property Pane As DockablePaneBase
    End Class
    Public Delegate Sub PaneEventHandler(sender As Object, e As PaneEventArgs)

    Public Class CancelablePaneEventArgs
        Inherits CancelEventArgs
        Public Sub New(pane As DockablePaneBase)
            Me.Pane = pane
        End Sub
        Public ReadOnly Property Pane As DockablePaneBase
    End Class
    Public Delegate Sub CancelablePaneEventHandler(sender As Object, e As CancelablePaneEventArgs)
#End Region

#Region "Panes"
    Public MustInherit Class DockablePaneBase
        Inherits KeyedSubObjectBase
        Friend m_Parent As DockableGroupPane
        Public Property Text As String
        Public Property TextTab As String
        Public Property Settings As New PaneSettings()
        Public Property Size As Size
        Public Property FlyoutSize As Size
        Public Property Pinned As Boolean = True
        Public Property Id As Guid = Guid.NewGuid()
        Public ReadOnly Property Parent As DockableGroupPane
            Get
                Return m_Parent
            End Get
        End Property
        Public ReadOnly Property DockAreaPane As DockAreaPane
            Get
                Dim p As DockablePaneBase = Me
                While p IsNot Nothing AndAlso Not TypeOf p Is DockAreaPane
                    p = p.m_Parent
                End While
                Return DirectCast(p, DockAreaPane)
            End Get
        End Property
        Public ReadOnly Property Manager As UltraDockManager
            Get
                Dim a = DockAreaPane
                Return If(a Is Nothing, Nothing, a.m_Manager)
            End Get
        End Property
        Public ReadOnly Property DockedState As DockedState
            Get
                Dim a = DockAreaPane
                Return If(a IsNot Nothing AndAlso a.DockedLocation = DockedLocation.Floating, DockedState.Floating, DockedState.Docked)
            End Get
        End Property
        Public ReadOnly Property IsInView As Boolean
            Get
                Return Not Closed
            End Get
        End Property
        Public ReadOnly Property IsVisible As Boolean
            Get
                Return Not Closed
            End Get
        End Property
        Public Overridable Property Closed As Boolean
        Public Sub Close()
            Closed = True
        End Sub
        Public Overridable Sub Show()
            Closed = False
        End Sub
        Public Overridable Sub Activate()
            Show()
        End Sub
        ''' <summary>
        ''' Only the Pinned flag changes in this stub and no layout runs, so the pane stays in its
        ''' tab; in Infragistics, unpinning moves a pane to the unpinned tab area where it slides
        ''' out on demand.
        ''' </summary>
        Public Sub Pin()
            Pinned = True
        End Sub
        Public Sub Unpin()
            Pinned = False
        End Sub
    End Class

    ''' <summary>A pane holding one control.</summary>
    Public Class DockableControlPane
        Inherits DockablePaneBase
        Private m_Control As Control
        Private m_Closed As Boolean
        Friend m_Page As TabPage
        Public Sub New()
        End Sub
        Public Sub New(control As Control)
            Me.Control = control
        End Sub
        Public Sub New(key As String, control As Control)
            Me.Key = key
            Me.Control = control
        End Sub
        ''' <summary>
        ''' Only the id is kept in this stub; the floating and docked parent ids and indexes are
        ''' ignored, whereas Infragistics uses them to place the pane back in its floating and
        ''' docked groups.
        ''' </summary>
        Public Sub New(id As Guid, floatingParentId As Guid, floatingIndex As Integer, dockedParentId As Guid, dockedIndex As Integer)
            Me.Id = id
        End Sub
        Public Property Control As Control
            Get
                Return m_Control
            End Get
            Set(value As Control)
                m_Control = value
                If value IsNot Nothing AndAlso String.IsNullOrEmpty(Key) Then Key = value.Name
            End Set
        End Property
        Public Property OriginalControlBounds As Rectangle
        Public Property OriginalControlIndex As Integer
        Public Property OriginalControlParent As Control
        Public Overrides Property Closed As Boolean
            Get
                Return m_Closed
            End Get
            Set(value As Boolean)
                m_Closed = value
                Dim m = Manager
                If m IsNot Nothing Then m.Layout()
            End Set
        End Property
        Public Overrides Sub Activate()
            Show()
            If m_Page IsNot Nothing AndAlso TypeOf m_Page.Parent Is TabControl Then DirectCast(m_Page.Parent, TabControl).SelectedTab = m_Page
            Dim m = Manager
            If m IsNot Nothing Then m.OnPaneActivate(Me)
        End Sub
    End Class

    Public Class DockablePanesCollection
        Inherits KeyedSubObjectsCollectionBase(Of DockablePaneBase)
        Private ReadOnly m_Owner As DockableGroupPane
        Friend Sub New(owner As DockableGroupPane)
            m_Owner = owner
        End Sub
        Public Overloads Sub Insert(pane As DockablePaneBase, index As Integer)
            MyBase.Insert(index, pane)
        End Sub
        Public Overloads Sub AddRange(panes As DockablePaneBase())
            MyBase.AddRange(panes)
        End Sub
        Protected Overrides Sub OnItemAdded(item As DockablePaneBase)
            item.m_Parent = m_Owner
            Dim m = m_Owner.Manager
            If m IsNot Nothing Then m.Layout()
        End Sub
        Protected Overrides Sub OnItemRemoved(item As DockablePaneBase)
            Dim m = m_Owner.Manager
            If item.m_Parent Is m_Owner Then item.m_Parent = Nothing
            If m IsNot Nothing Then m.Layout()
        End Sub
    End Class

    Public Class DockableGroupPane
        Inherits DockablePaneBase
        Public Sub New()
            Panes = New DockablePanesCollection(Me)
        End Sub
        Public Sub New(id As Guid, floatingParentId As Guid, floatingIndex As Integer, dockedParentId As Guid, dockedIndex As Integer)
            Me.New()
            Me.Id = id
        End Sub
        Public ReadOnly Property Panes As DockablePanesCollection
        Public Property ChildPaneStyle As ChildPaneStyle
        Public ReadOnly Property HasChildPanes As Boolean
            Get
                Return Panes.Count > 0
            End Get
        End Property
        Public Property SelectedTabIndex As Integer
    End Class

    ''' <summary>The panes docked on one side of the host (or floating).</summary>
    Public Class DockAreaPane
        Inherits DockableGroupPane
        Friend m_Manager As UltraDockManager
        Private m_Location As DockedLocation
        Public Sub New(location As DockedLocation)
            m_Location = location
        End Sub
        Public Sub New(location As DockedLocation, id As Guid)
            Me.New(location)
            Me.Id = id
        End Sub
        Public Property DockedLocation As DockedLocation
            Get
                Return m_Location
            End Get
            Set(value As DockedLocation)
                m_Location = value
                If m_Manager IsNot Nothing Then m_Manager.Layout()
            End Set
        End Property
        Public Property FloatingLocation As Point
        Public Property DockedBefore As Guid
        Public Property DefaultPaneSettings As New PaneSettings()
    End Class

    Public Class DockAreasCollection
        Inherits KeyedSubObjectsCollectionBase(Of DockAreaPane)
        Private ReadOnly m_Manager As UltraDockManager
        Friend Sub New(manager As UltraDockManager)
            m_Manager = manager
        End Sub
        Public Overloads Function Add(location As DockedLocation) As DockAreaPane
            Dim a As New DockAreaPane(location)
            Add(a)
            Return a
        End Function
        Public Overloads Sub AddRange(areas As DockAreaPane())
            MyBase.AddRange(areas)
        End Sub
        Protected Overrides Sub OnItemAdded(item As DockAreaPane)
            item.m_Manager = m_Manager
            m_Manager.Layout()
        End Sub
        Protected Overrides Sub OnItemRemoved(item As DockAreaPane)
            m_Manager.Layout()
        End Sub
    End Class

    ''' <summary>The control panes of a manager, by index, key or control.</summary>
    Public Class DockableControlPanesCollection
        Implements IEnumerable(Of DockableControlPane)
        Private ReadOnly m_Manager As UltraDockManager
        Friend Sub New(manager As UltraDockManager)
            m_Manager = manager
        End Sub
        Private Function All() As List(Of DockableControlPane)
            Return m_Manager.AllControlPanes()
        End Function
        Default Public ReadOnly Property Item(index As Integer) As DockableControlPane
            Get
                Return All()(index)
            End Get
        End Property
        Default Public ReadOnly Property Item(key As String) As DockableControlPane
            Get
                Return All().FirstOrDefault(Function(p) String.Equals(p.Key, key, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property
        Default Public ReadOnly Property Item(control As Control) As DockableControlPane
            Get
                Return All().FirstOrDefault(Function(p) p.Control Is control)
            End Get
        End Property
        Public ReadOnly Property Count As Integer
            Get
                Return All().Count
            End Get
        End Property
        Public Function Exists(key As String) As Boolean
            Return Item(key) IsNot Nothing
        End Function
        Public Function GetEnumerator() As IEnumerator(Of DockableControlPane) Implements IEnumerable(Of DockableControlPane).GetEnumerator
            Return All().GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class
#End Region

#Region "Designer windows"
    ''' <summary>Windows the designer makes for the docking layout; the stand-in lays out its own panels and keeps these hidden.</summary>
    Public Class DockWindowBase
        Inherits Panel
        Public Sub New()
            Visible = False
        End Sub
        Public Property Owner As UltraDockManager
        Protected Overrides Sub SetVisibleCore(value As Boolean)
            MyBase.SetVisibleCore(False)
        End Sub
    End Class
    Public Class WindowDockingArea
        Inherits DockWindowBase
    End Class
    Public Class DockableWindow
        Inherits DockWindowBase
        Public Property Pane As DockablePaneBase
    End Class
    Public Class UnpinnedTabArea
        Inherits DockWindowBase
    End Class
    Public Class AutoHideControl
        Inherits DockWindowBase
    End Class
    Public Class PaneUIElement
        Inherits UIElement
        Public Sub New(parent As UIElement)
            MyBase.New(parent)
        End Sub
        Public Property Pane As DockablePaneBase
    End Class
    Public Class PaneCaptionUIElement
        Inherits UIElement
        Public Sub New(parent As UIElement)
            MyBase.New(parent)
        End Sub
        Public Property Pane As DockablePaneBase
    End Class
    Public Class UnpinnedTabAreaUIElement
        Inherits UIElement
        Public Sub New(parent As UIElement)
            MyBase.New(parent)
        End Sub
    End Class
#End Region

#Region "Manager"
    ''' <summary>Docks control panes on the sides of its host control.</summary>
    Public Class UltraDockManager
        Inherits Component
        Implements ISupportInitialize

        Private m_Host As Control
        Private m_Initializing As Boolean
        Private ReadOnly m_Panels As New List(Of Control)
        Private m_Active As DockableControlPane

        Public Sub New()
            DockAreas = New DockAreasCollection(Me)
            ControlPanes = New DockableControlPanesCollection(Me)
        End Sub
        Public Sub New(container As IContainer)
            Me.New()
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public ReadOnly Property DockAreas As DockAreasCollection
        Public ReadOnly Property ControlPanes As DockableControlPanesCollection
        Public Property WindowStyle As WindowStyle
        Public Property DragWindowStyle As DragWindowStyle
        Public Property AnimationSpeed As AnimationSpeed
        Public Property AnimationEnabled As Boolean = True
        Public Property AutoHideDelay As Integer
        Public Property CompressUnpinnedTabs As Boolean
        Public Property SettingsKey As String
        Public Property DefaultPaneSettings As New PaneSettings()
        Public Property DefaultGroupSettings As New GroupSettings()
        Public Property NavigatorSettings As New NavigatorSettings()
        Public Property UnpinnedTabStyle As Integer
        Public Property ShowCloseButton As Boolean = True
        Public Property ShowPinButton As Boolean = True
        Public Property ShowDisabledButtons As Boolean
        Public Property ShowMaximizeButton As Boolean
        Public Property SaveSettings As Boolean
        Public Property UseAppStyling As Boolean
        Public Property CaptionStyle As CaptionStyle
        Public Property ImageSizeTab As Size
        Public Property LayoutStyle As Integer
        Public Property UseDefaultContextMenus As Boolean = True
        Public Property Appearance As AppearanceBase = New Appearance()
        Public Property DrawFilter As IUIElementDrawFilter
        Public Property CreationFilter As IUIElementCreationFilter

        Public Event PaneActivate As ControlPaneEventHandler
        Public Event PaneDeactivate As ControlPaneEventHandler
        ''' <summary>
        ''' In this stub there are no caption buttons, and no code raises this event or
        ''' BeforePaneButtonClick, unlike Infragistics, which raises them when a pane's caption
        ''' button is clicked.
        ''' </summary>
        Public Event AfterPaneButtonClick As PaneEventHandler
        Public Event BeforePaneButtonClick As CancelablePaneEventHandler
        Public Event AfterHideFlyout As ControlPaneEventHandler
        ''' <summary>
        ''' Never raised in this stub, even when DockedLocation changes and the layout is rebuilt;
        ''' Infragistics raises it after a pane's docked position changes.
        ''' </summary>
        Public Event AfterDockChange As PaneEventHandler
        Public Event InitializePane As ControlPaneEventHandler

        Public Property HostControl As Control
            Get
                Return m_Host
            End Get
            Set(value As Control)
                m_Host = value
                Layout()
            End Set
        End Property

        Public ReadOnly Property ActivePane As DockableControlPane
            Get
                If m_Active Is Nothing OrElse m_Active.Control Is Nothing OrElse Not m_Active.Control.ContainsFocus Then Return Nothing
                Return m_Active
            End Get
        End Property

        Public Function PaneFromControl(control As Control) As DockableControlPane
            Return ControlPanes(control)
        End Function

        Friend Function AllControlPanes() As List(Of DockableControlPane)
            Dim r As New List(Of DockableControlPane)
            Dim add As Action(Of DockableGroupPane) = Nothing
            add = Sub(g)
                      For Each p In g.Panes
                          If TypeOf p Is DockableControlPane Then
                              If Not r.Contains(p) Then r.Add(DirectCast(p, DockableControlPane))
                          ElseIf TypeOf p Is DockableGroupPane Then
                              add(DirectCast(p, DockableGroupPane))
                          End If
                      Next
                  End Sub
            For Each a In DockAreas : add(a) : Next
            Return r
        End Function

        Friend Sub OnPaneActivate(pane As DockableControlPane)
            If m_Active IsNot Nothing AndAlso m_Active IsNot pane Then RaiseEvent PaneDeactivate(Me, New ControlPaneEventArgs(m_Active))
            m_Active = pane
            RaiseEvent PaneActivate(Me, New ControlPaneEventArgs(pane))
        End Sub

        ''' <summary>
        ''' Empty in this stub, so no saved layout is read even with SaveSettings on and a
        ''' SettingsKey set; Infragistics restores the persisted docking layout here.
        ''' </summary>
        Public Sub LoadComponentSettings()
        End Sub

        ''' <summary>
        ''' Empty in this stub, so nothing is written; Infragistics persists the current docking
        ''' layout under the SettingsKey when SaveSettings is on.
        ''' </summary>
        Public Sub SaveComponentSettings()
        End Sub

        Public Sub ShowAll()
            For Each p In AllControlPanes() : p.Show() : Next
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            m_Initializing = True
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            m_Initializing = False
            Layout()
        End Sub

        ''' <summary>Makes one panel per docked area, holding its open control panes as tabs.</summary>
        Friend Shadows Sub Layout()
            If m_Initializing OrElse m_Host Is Nothing Then Return
            m_Host.SuspendLayout()
            For Each p In m_Panels
                p.Parent?.Controls.Remove(p)
            Next
            m_Panels.Clear()
            For Each area In DockAreas
                ' Floating areas get no window at all in this stub, so their panes are not shown,
                ' whereas Infragistics shows them in a floating window at FloatingLocation.
                If area.DockedLocation = DockedLocation.Floating OrElse area.DockedLocation = DockedLocation.NotDocked Then Continue For
                Dim panes = New List(Of DockableControlPane)
                Dim add As Action(Of DockableGroupPane) = Nothing
                add = Sub(g)
                          For Each p In g.Panes
                              If TypeOf p Is DockableControlPane Then
                                  panes.Add(DirectCast(p, DockableControlPane))
                              ElseIf TypeOf p Is DockableGroupPane Then
                                  add(DirectCast(p, DockableGroupPane))
                              End If
                          Next
                      End Sub
                add(area)
                Dim open = panes.Where(Function(p) Not p.Closed AndAlso p.Control IsNot Nothing).ToList()
                If open.Count = 0 Then Continue For
                Dim tabs As New TabControl() With {.Dock = DockStyle.Fill, .Alignment = TabAlignment.Bottom}
                For Each p In open
                    Dim pane = p
                    Dim page As New TabPage(If(p.TextTab, p.Text))
                    p.m_Page = page
                    p.Control.Parent?.Controls.Remove(p.Control)
                    p.Control.Dock = DockStyle.Fill
                    p.Control.Visible = True
                    page.Controls.Add(p.Control)
                    AddHandler p.Control.Enter, Sub() OnPaneActivate(pane)
                    tabs.TabPages.Add(page)
                Next
                Dim holder As New Panel()
                Dim caption As New Label() With {.Dock = DockStyle.Top, .Height = 18, .Text = If(open(0).Text, String.Empty), .BackColor = SystemColors.ActiveCaption, .ForeColor = SystemColors.ActiveCaptionText}
                AddHandler tabs.SelectedIndexChanged, Sub()
                                                          If tabs.SelectedTab IsNot Nothing Then caption.Text = tabs.SelectedTab.Text
                                                      End Sub
                ' The area's selected tab is shown (and so its control loaded) first.
                Dim selected = If(area.SelectedTabIndex > 0 AndAlso area.SelectedTabIndex < area.Panes.Count, TryCast(area.Panes(area.SelectedTabIndex), DockableControlPane), Nothing)
                If selected IsNot Nothing AndAlso open.Contains(selected) Then tabs.SelectedTab = selected.m_Page
                If tabs.SelectedTab IsNot Nothing Then caption.Text = tabs.SelectedTab.Text
                holder.Controls.Add(tabs)
                holder.Controls.Add(caption)
                Dim splitter As New Splitter()
                Dim size = open.Select(Function(x) x.Size).FirstOrDefault(Function(s) Not s.IsEmpty)
                Select Case area.DockedLocation
                    Case DockedLocation.DockedLeft
                        holder.Dock = DockStyle.Left : splitter.Dock = DockStyle.Left : holder.Width = If(size.Width > 0, size.Width, 220)
                    Case DockedLocation.DockedRight
                        holder.Dock = DockStyle.Right : splitter.Dock = DockStyle.Right : holder.Width = If(size.Width > 0, size.Width, 220)
                    Case DockedLocation.DockedTop
                        holder.Dock = DockStyle.Top : splitter.Dock = DockStyle.Top : holder.Height = If(size.Height > 0, size.Height, 150)
                    Case Else
                        holder.Dock = DockStyle.Bottom : splitter.Dock = DockStyle.Bottom : holder.Height = If(size.Height > 0, size.Height, 150)
                End Select
                m_Host.Controls.Add(splitter)
                m_Host.Controls.Add(holder)
                m_Panels.Add(splitter)
                m_Panels.Add(holder)
            Next
            ' Docked panels take their place before the fill controls (MDI client) and after the toolbars.
            For Each p In m_Panels
                p.SendToBack()
            Next
            For Each c In m_Host.Controls.OfType(Of Control)().Where(Function(x) TypeOf x Is UltraWinToolbars.UltraToolbarsDockArea OrElse TypeOf x Is StatusStrip OrElse TypeOf x Is MenuStrip).ToList()
                c.SendToBack()
            Next
            m_Host.ResumeLayout()
        End Sub
        Public Property UnpinnedTabAreaAppearance As AppearanceBase = New Appearance()
        Public Property Enabled As Boolean = True
        Public Sub PinAll()
            For Each p In AllControlPanes() : p.Pinned = True : Next
        End Sub
        Public Sub UnpinAll()
            For Each p In AllControlPanes() : p.Pinned = False : Next
        End Sub
        Public Property SplitterBarAppearance As AppearanceBase = New Appearance()
        Public Event MouseEnterElement As EventHandler(Of UIElementEventArgs)
        Public Event MouseLeaveElement As EventHandler(Of UIElementEventArgs)
    End Class
#End Region

End Namespace
