' Restyles an UltraDockManager and every pane it reaches, using appearance managers borrowed from
' a tree appearance manager plus a separate splitter manager. Execute styles the default group,
' pane and navigator settings, the unpinned tab area and the splitter bar. It then walks the
' control panes and each dock area, recursing through group panes and handing UltraTree controls
' to the tree manager. It also hooks mouse enter and leave so that context menus opened over tabs,
' captions or panes get the VisualStudio2008 style.
Imports Infragistics.Win.IGControls
Imports Infragistics.Win


''' <summary>
''' Gestionnaire de relooking de fenetre accrochable
''' </summary>
''' <remarks></remarks>
Public Class UltraDockWindowsManager
    Inherits Action
    ''' <summary>
    ''' Context menus whose Popup event is currently hooked. They are added on right click and
    ''' unhooked and cleared when the pointer leaves a tab, caption, unpinned area or pane element.
    ''' </summary>
    Private m_ListMenu As New List(Of IGContextMenu)
    ''' <summary>
    ''' While this is False, the optional navigator and pane appearances are restyled only when the
    ''' settings already report having them.
    ''' </summary>
    Private m_ForcingAppearance As Boolean = False
#Region "Implementation"
    ''' <summary>
    ''' Appearance a appliquer
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Appearance() As UltraAppearanceManager
    ''' <summary>
    ''' Appearance des elements selectionne
    ''' </summary>
    ''' <remarks></remarks>
    Public Property SelectedAppearance() As UltraAppearanceManager
    ''' <summary>
    ''' Appearance pour l'evenement survol
    ''' </summary>
    ''' <remarks></remarks>
    Public Property HotTrackAppearance() As UltraAppearanceManager
    ''' <summary>
    ''' Apparence de la barre de separation
    ''' </summary>
    ''' <remarks></remarks>
    Public Property SplitterBarAppearance() As UltraAppearanceManager
    ''' <summary>
    ''' Apparence de l'arbre
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Tree() As UltraTreeAppearancesManager
#End Region
    ''' <summary>
    ''' Constructeur par defaut
    ''' </summary>
    ''' <param name="tree"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal tree As UltraTreeAppearancesManager, ByVal splitterApp As UltraAppearanceManager)
        ' The dock panes share the tree manager's own appearance managers, so tree and panes get
        ' identical colors. A Nothing tree fails here on the first read.
        Me.Appearance = tree.Appearance
        Me.SelectedAppearance = tree.SelectedAppearance
        Me.HotTrackAppearance = tree.HotTrackAppearance
        Me.SplitterBarAppearance = splitterApp
        Me.Tree = tree
    End Sub
    ''' <summary>
    ''' Applique le relooking de regroupement d'onglets en mode mdi child
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub Execute(ByVal value As Object, ByVal ParamArray params() As Object)
        ' Any other value, including Nothing, is ignored without error.
        If value IsNot Nothing AndAlso TypeOf value Is Infragistics.Win.UltraWinDock.UltraDockManager Then
            Dim dockM As Infragistics.Win.UltraWinDock.UltraDockManager = DirectCast(value, Infragistics.Win.UltraWinDock.UltraDockManager)
            ' These handlers are added on every call to Execute with a dock manager.
            AddHandler dockM.MouseEnterElement, AddressOf OnMouseEnterElement
            AddHandler dockM.MouseLeaveElement, AddressOf OnMouseLeaveElement

            'Group default
            Me.SetGroupSettings(dockM.DefaultGroupSettings)
            ' Defaults are styled first, so panes that inherit from them pick up the skin even if
            ' they are not reached below.
            Me.SetPaneSettings(dockM.DefaultPaneSettings)
            'Navigation
            Me.SetNavigatorSettings(dockM.NavigatorSettings)
            'Pane invisible
            Me.Appearance.Execute(dockM.UnpinnedTabAreaAppearance)
            'Application pour la separation
            Me.SplitterBarAppearance.Execute(dockM.SplitterBarAppearance)

            'Panes
            For Each pane As Infragistics.Win.UltraWinDock.DockablePaneBase In dockM.ControlPanes
                ' Control panes are styled here, and those inside dock areas are styled again
                ' through SetPaneBase; the second pass writes the same values.
                Me.SetPaneSettings(pane.Settings)
            Next

            'DockWindows y compris celle du domaine
            For Each dockWindows As Infragistics.Win.UltraWinDock.DockAreaPane In dockM.DockAreas
                ' Each dock area has its own settings and also default settings for the panes it
                ' holds, and both are restyled.
                Me.SetPaneSettings(dockWindows.Settings)
                Me.SetPaneSettings(dockWindows.DefaultPaneSettings)
                'Panes 
                For Each pane As Infragistics.Win.UltraWinDock.DockablePaneBase In dockWindows.Panes
                    ' SetPaneBase recurses, so panes nested in groups at any depth are reached.
                    Me.SetPaneBase(pane)
                Next
            Next
        End If
    End Sub
    ''' <summary>
    ''' Applique le relooking pour l'element DockablePaneBase de la fenetre accrochable
    ''' </summary>
    ''' <param name="paneBase">pane</param>
    ''' <remarks></remarks>
    Private Sub SetPaneBase(ByVal paneBase As Infragistics.Win.UltraWinDock.DockablePaneBase)
        ' Select Case True runs the first branch whose TypeOf test holds. Pane types that are
        ' neither control panes nor group panes are skipped.
        Select Case True
            Case TypeOf paneBase Is Infragistics.Win.UltraWinDock.DockableControlPane
                Dim ctrlPane As Infragistics.Win.UltraWinDock.DockableControlPane = DirectCast(paneBase, Infragistics.Win.UltraWinDock.DockableControlPane)
                Me.SetPaneSettings(ctrlPane.Settings)
                ' Only UltraTree controls are handed to the tree manager; other hosted controls
                ' keep their look.
                If TypeOf ctrlPane.Control Is Infragistics.Win.UltraWinTree.UltraTree Then
                    Me.Tree.Execute(ctrlPane.Control)
                End If
            Case TypeOf paneBase Is Infragistics.Win.UltraWinDock.DockableGroupPane
                ' Recursion stops at control panes, since only group panes have children to walk.
                For Each pn As Infragistics.Win.UltraWinDock.DockablePaneBase In DirectCast(paneBase, Infragistics.Win.UltraWinDock.DockableGroupPane).Panes
                    Me.SetPaneBase(pn)
                Next

        End Select
    End Sub
    ''' <summary>
    ''' Applique le relooking sur les propriétés DockablePaneBase d'une fenetre accrochable
    ''' </summary>
    ''' <param name="settings"></param>
    ''' <remarks></remarks>
    Private Sub SetGroupSettings(ByVal settings As Infragistics.Win.UltraWinDock.GroupSettings)
        ' Only the tab area of the default group settings is restyled.
        Me.Appearance.Execute(settings.TabAreaAppearance)
    End Sub
    ''' <summary>
    ''' Applique le relooking sur les propriétés de spane de navigation
    ''' </summary>
    ''' <param name="settings"></param>
    ''' <remarks></remarks>
    Private Sub SetNavigatorSettings(ByVal settings As Infragistics.Win.UltraWinDock.NavigatorSettings)
        ' Each navigator appearance is restyled only if it already exists or forcing is on. All of
        ' them use the main appearance except the selected item, which uses SelectedAppearance.
        If settings.HasAppearance OrElse Me.m_ForcingAppearance Then
            Me.Appearance.Execute(settings.Appearance)
        End If
        If settings.HasFooterAreaAppearance OrElse Me.m_ForcingAppearance Then
            Me.Appearance.Execute(settings.FooterAreaAppearance)
        End If
        If settings.HasHeaderAreaAppearance OrElse Me.m_ForcingAppearance Then
            Me.Appearance.Execute(settings.HeaderAreaAppearance)
        End If
        If settings.HasHotTrackedItemAreaAppearance OrElse Me.m_ForcingAppearance Then
            Me.Appearance.Execute(settings.HotTrackedItemAreaAppearance)
        End If
        If settings.HasItemAppearance OrElse Me.m_ForcingAppearance Then
            Me.Appearance.Execute(settings.ItemAppearance)
        End If
        If settings.HasItemDescriptionAreaAppearance OrElse Me.m_ForcingAppearance Then
            Me.Appearance.Execute(settings.ItemDescriptionAreaAppearance)
        End If
        If settings.HasItemDescriptionBodyAppearance OrElse Me.m_ForcingAppearance Then
            Me.Appearance.Execute(settings.ItemDescriptionBodyAppearance)
        End If
        If settings.HasItemDescriptionHeaderAppearance OrElse Me.m_ForcingAppearance Then
            Me.Appearance.Execute(settings.ItemDescriptionHeaderAppearance)
        End If

        If settings.HasListHeaderAppearance OrElse Me.m_ForcingAppearance Then
            Me.Appearance.Execute(settings.ListHeaderAppearance)
        End If
        If settings.HasSelectedItemAppearance OrElse Me.m_ForcingAppearance Then
            Me.SelectedAppearance.Execute(settings.SelectedItemAppearance)
        End If
    End Sub

    ''' <summary>
    ''' Applique le relooking sur les propriétés de panes
    ''' </summary>
    ''' <param name="settings"></param>
    ''' <remarks></remarks>
    Private Sub SetPaneSettings(ByVal settings As Infragistics.Win.UltraWinDock.PaneSettings)
        ' These twelve appearances are styled unconditionally. Captions and the active caption use
        ' the selected appearance, hot-tracked captions and tabs use the hot-track appearance, and
        ' the rest use the main one.
        Me.SelectedAppearance.Execute(settings.ActiveCaptionAppearance)
        Me.Appearance.Execute(settings.ActivePaneAppearance)
        Me.Appearance.Execute(settings.Appearance)
        Me.Appearance.Execute(settings.PaneAppearance)
        Me.Appearance.Execute(settings.TabAppearance)
        Me.Appearance.Execute(settings.ActiveTabAppearance)
        Me.Appearance.Execute(settings.SelectedTabAppearance)
        Me.HotTrackAppearance.Execute(settings.HotTrackingCaptionAppearance)
        Me.Appearance.Execute(settings.CaptionAppearance)
        Me.HotTrackAppearance.Execute(settings.HotTrackingTabAppearance)
        Me.Appearance.Execute(settings.HotTrackingSlidingGroupAppearance)
        Me.Appearance.Execute(settings.ActiveSlidingGroupAppearance)
        ' These four are guarded by their Has checks in the same way as the navigator settings.
        If settings.HasHorizontalCaptionGrabHandleAppearance OrElse Me.m_ForcingAppearance Then
            Me.Appearance.Execute(settings.HorizontalCaptionGrabHandleAppearance)
        End If
        If settings.HasSelectedSlidingGroupAppearance OrElse Me.m_ForcingAppearance Then
            Me.Appearance.Execute(settings.SelectedSlidingGroupAppearance)
        End If

        If settings.HasSlidingGroupAppearance OrElse Me.m_ForcingAppearance Then
            Me.Appearance.Execute(settings.SlidingGroupAppearance)
        End If
        If settings.HasVerticalCaptionGrabHandleAppearance OrElse Me.m_ForcingAppearance Then
            Me.Appearance.Execute(settings.VerticalCaptionGrabHandleAppearance)
        End If
    End Sub
    ''' <summary>
    ''' Remet à zero les propriété d'apparence d'une fenetre accrochable
    ''' </summary>
    ''' <param name="settings"></param>
    ''' <remarks></remarks>
    Private Sub RestorePaneSettings(ByVal settings As Infragistics.Win.UltraWinDock.PaneSettings)
        ' Clears each pane appearance back to Nothing, touching only those whose Has check reports
        ' that one is set.
        If settings.HasActiveCaptionAppearance Then
            settings.ActiveCaptionAppearance = Nothing
        End If
        If settings.HasAppearance Then
            settings.Appearance = Nothing
        End If
        If settings.HasPaneAppearance Then
            settings.PaneAppearance = Nothing
        End If
        If settings.HasTabAppearance Then
            settings.TabAppearance = Nothing
        End If
        If settings.HasActiveTabAppearance Then
            settings.ActiveTabAppearance = Nothing
        End If
        If settings.HasSelectedTabAppearance Then
            settings.SelectedTabAppearance = Nothing
        End If
        If settings.HasHotTrackingCaptionAppearance Then
            settings.HotTrackingCaptionAppearance = Nothing
        End If
        If settings.HasActiveSlidingGroupAppearance Then
            settings.ActiveSlidingGroupAppearance = Nothing
        End If
        If settings.HasCaptionAppearance Then
            settings.CaptionAppearance = Nothing
        End If
        If settings.HasHorizontalCaptionGrabHandleAppearance Then
            settings.HorizontalCaptionGrabHandleAppearance = Nothing
        End If
        If settings.HasHotTrackingSlidingGroupAppearance Then
            settings.HotTrackingSlidingGroupAppearance = Nothing
        End If
        If settings.HasHotTrackingTabAppearance Then
            settings.HotTrackingTabAppearance = Nothing
        End If
        If settings.HasSelectedSlidingGroupAppearance Then
            settings.SelectedSlidingGroupAppearance = Nothing
        End If
        If settings.HasSlidingGroupAppearance Then
            settings.SlidingGroupAppearance = Nothing
        End If
        If settings.HasVerticalCaptionGrabHandleAppearance Then
            settings.VerticalCaptionGrabHandleAppearance = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Menu contextuel 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OnMouseEnterElement(ByVal sender As Object, ByVal e As UIElementEventArgs)
        ' Mouse-down tracking starts only for these four element types. Entering any other element
        ' does nothing.
        Select Case True
            Case TypeOf e.Element Is Infragistics.Win.UltraWinTabs.TabItemUIElement _
            OrElse TypeOf e.Element Is Infragistics.Win.UltraWinDock.PaneCaptionUIElement _
            OrElse TypeOf e.Element Is Infragistics.Win.UltraWinDock.UnpinnedTabAreaUIElement _
            OrElse TypeOf e.Element Is Infragistics.Win.UltraWinDock.PaneUIElement
                ' The handler goes on the element's owning control, so right clicks anywhere on
                ' that control reach OnMouseDown until the pointer leaves one of these elements.
                AddHandler e.Element.Control.MouseDown, AddressOf OnMouseDown
        End Select
    End Sub
    ''' <summary>
    ''' Menu contextuel
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OnMouseLeaveElement(ByVal sender As Object, ByVal e As UIElementEventArgs)
        Select Case True
            Case TypeOf e.Element Is Infragistics.Win.UltraWinTabs.TabItemUIElement _
            OrElse TypeOf e.Element Is Infragistics.Win.UltraWinDock.PaneCaptionUIElement _
            OrElse TypeOf e.Element Is Infragistics.Win.UltraWinDock.UnpinnedTabAreaUIElement _
            OrElse TypeOf e.Element Is Infragistics.Win.UltraWinDock.PaneUIElement

                ' Leaving unhooks MouseDown and the Popup handler of every recorded menu, so a
                ' menu keeps its style hook only between a right click and the next leave.
                RemoveHandler e.Element.Control.MouseDown, AddressOf OnMouseDown
                For Each ctx As ContextMenu In Me.m_ListMenu
                    RemoveHandler ctx.Popup, AddressOf OnPopup
                Next
                Me.m_ListMenu.Clear()
        End Select
    End Sub
    ''' <summary>
    ''' Menu contextuel
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OnMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        ' Only right clicks matter, because those are the ones that open the control's context
        ' menu.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            If DirectCast(sender, Control).ContextMenu IsNot Nothing Then
                Dim ctxMenu As ContextMenu = DirectCast(sender, Control).ContextMenu
                ' Plain ContextMenu instances are ignored, since only IGContextMenu has a Style to
                ' set. The Contains check keeps a menu from getting a second Popup handler.
                Dim igCtx As IGContextMenu = TryCast(ctxMenu, IGContextMenu)
                If igCtx IsNot Nothing AndAlso Not Me.m_ListMenu.Contains(igCtx) Then
                    Me.m_ListMenu.Add(igCtx)
                    AddHandler igCtx.Popup, AddressOf OnPopup
                End If
            End If
        End If
    End Sub
    Private Sub OnPopup(ByVal sender As Object, ByVal e As EventArgs)
        ' The style is set each time the menu pops up, just before it is shown.
        If TypeOf sender Is IGContextMenu Then
            DirectCast(sender, IGContextMenu).Style = MenuStyle.VisualStudio2008
        End If
    End Sub
End Class
