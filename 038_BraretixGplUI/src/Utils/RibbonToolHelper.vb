Imports System.Collections.Generic
Imports System.Windows.Forms
Imports Braretix.Shared.Runtime
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes
Imports Infragistics.Win.UltraWinToolbars

Namespace Utils
''' <summary>
''' Wraps one Ribbon and its ToolbarsManager. The Add methods return the existing item when the key
''' is already present, so calling them twice with the same key is harmless.
''' </summary>
Public Class RibbonToolHelper
    Public ReadOnly Property Ribbon As Ribbon
        Get
            Return m_Ribbon
        End Get
    End Property
    Private m_Ribbon As Ribbon

    Sub New(ribbon As Ribbon)
        Me.m_Ribbon = ribbon
    End Sub

#Region "Tool Instance Management"

    ''' <summary>
    ''' Returns False when no tool with this key is registered. Otherwise it removes whichever
    ''' manager tool holds the key, which need not be the instance passed in.
    ''' </summary>
    Private Function UnregisterTool(tool As ToolBase) As Boolean
        If (Not Ribbon.ToolbarsManager.Tools.Exists(tool.Key)) Then
            Return False
        End If

        Ribbon.ToolbarsManager.Tools.Remove(Ribbon.ToolbarsManager.Tools(tool.Key))

        Return True

    End Function

    ''' <summary>
    ''' The newest tool with a key replaces any earlier one, so the key stays unique in the manager.
    ''' The return value is the index from Tools.Add.
    ''' </summary>
    Private Function RegisterTool(tool As ToolBase) As Integer

        tool.SharedProps.ShowInCustomizer = False

        'When a tool is added more than one time to a toolbar manager, a number is appended to its key to avoid conflict.
        'The clipboard interface is entirely controlled by keyboard shortcuts and is not customizable.
        'Adding multiple tools with the same key makes functions crash when invoking item by key.
        UnregisterTool(tool)

        Return Ribbon.ToolbarsManager.Tools.Add(tool)

    End Function

    ''' <summary>
    ''' T must have a public constructor that takes only the key string, or Activator.CreateInstance
    ''' fails. The returned tool is already registered, and it replaces any earlier tool with the
    ''' same key.
    ''' </summary>
    Public Function CreateTool(Of T As ToolBase)(toolKey As String, caption As String, image As Image, clickCallback As ToolClickEventHandler) As T

        Dim tool As T = Activator.CreateInstance(GetType(T), toolKey)
        tool.SharedProps.Caption = caption

        If (Not image Is Nothing) Then

            ' Width decides the slot: a 32-pixel image goes to the large appearance, a 16-pixel
            ' one to the small. AddRibbonGroupTool later sizes the button from this choice.
            If (image.Width > 16) Then
                CType(tool.SharedProps, ToolPropsBase).AppearancesLarge.Appearance.Image = image
            Else
                CType(tool.SharedProps, ToolPropsBase).AppearancesSmall.Appearance.Image = image
            End If

        End If

        If (Not clickCallback Is Nothing) Then
            AddHandler tool.ToolClick, clickCallback
        End If

        RegisterTool(tool)

        Return tool

    End Function

    Public Function CreateButtonTool(toolKey As String, caption As String, image As Image, clickCallback As ToolClickEventHandler) As ButtonTool

        Return CreateTool(Of ButtonTool)(toolKey, caption, image, clickCallback)

    End Function

    Public Function CreateStateTool(toolKey As String, caption As String, image As Image, checkedState As Boolean, clickCallback As ToolClickEventHandler) As StateButtonTool

        Dim stateTool = CreateTool(Of StateButtonTool)(toolKey, caption, image, clickCallback)
        stateTool.Checked = checkedState

        Return stateTool

    End Function

    Public Function CreatePopupTool(toolKey As String, caption As String, image As Image, tools As IEnumerable(Of ToolBase)) As PopupMenuTool
        Return CreatePopupTool(toolKey, caption, image, tools, Nothing)
    End Function

    Public Function CreatePopupTool(toolKey As String, caption As String, image As Image, tools As IEnumerable(Of ToolBase), clickCallback As ToolClickEventHandler) As PopupMenuTool
        'Help register
        '▪ * If you want to bind the  Click of PopupMenuTool you should use this only if you want 
        '   the user to be able to customize the PopupMenuTool.
        '▪ * one Key must be specified for you item you want to be customizable by the end user.

        Dim popupTool = CreateTool(Of PopupMenuTool)(toolKey, caption, image, clickCallback)
        ' Segmented style is used only when a click callback exists; otherwise the default arrow
        ' style is kept.
        If Not clickCallback Is Nothing Then
            popupTool.DropDownArrowStyle = DropDownArrowStyle.SegmentedStateButton
        End If
        popupTool.Tools.AddRange(tools)

        Return popupTool

    End Function

    Public Function CreateSegmentedPopupTool(toolKey As String, caption As String, image As Image, tools As IEnumerable(Of ToolBase), clickCallback As ToolClickEventHandler) As PopupMenuTool

        Dim popupTool = CreateTool(Of PopupMenuTool)(toolKey, caption, image, clickCallback)
        popupTool.DropDownArrowStyle = DropDownArrowStyle.Segmented
        popupTool.Tools.AddRange(tools)

        Return popupTool

    End Function

#End Region

#Region "Ribbon Structure"

    ''' <summary>
    ''' When contextName already exists, contextCaption is ignored and the existing group is
    ''' returned. The customization hook runs in both cases.
    ''' </summary>
    Public Function AddRibbonContext(contextCaption As String, contextName As String) As ContextualTabGroup

        'Help register
        '▪ * contextName like ToolKey must be unique in the all application.

        Dim contextGroup As ContextualTabGroup = Nothing

        'Add a context if it doesn't exists
        If Not Me.Ribbon.ContextualTabGroups.Exists(contextName) Then

            contextGroup = New ContextualTabGroup(contextName, contextCaption)
            Me.Ribbon.ContextualTabGroups.Add(contextGroup)

            ' Turns off trimming so the contextual group caption is never cut short.
            contextGroup.CaptionAppearance.TextTrimming = Infragistics.Win.TextTrimming.None

        Else
            'Get current context group
            contextGroup = Me.Ribbon.ContextualTabGroups.Item(contextName)
        End If

        CustomizablePropertyManager.InvokeMethod("ContextualTabGroup", contextGroup)

        Return contextGroup

    End Function

    Public Function AddRibbonContextTab(context As ContextualTabGroup, tabName As String) As RibbonTab

        'Help register
        '▪ *  tabName like ToolKey must be unique in the all application.

        Dim tab As RibbonTab

        ' Only this context's tabs are checked for the name, but a new tab is added to the
        ' ribbon-wide Tabs collection.
        If Not context.Tabs.Exists(tabName) Then
            tab = New RibbonTab(tabName, tabName)
            context.Ribbon.Tabs.Add(tab)
            ' The tab is linked to the context only after it is in Ribbon.Tabs; that link is what
            ' makes it appear in context.Tabs.
            tab.ContextualTabGroup = context
        Else
            tab = context.Tabs.Item(tabName)
        End If

        Return tab

    End Function
    ''' <summary>
    ''' Add a new ribbon tab
    ''' </summary>
    Public Function AddRibbonTab(tabName As String) As RibbonTab
        'Help register
        '▪ *  tabName like ToolKey must be unique in the all application.
        'Try to get the tab
        Dim tab As RibbonTab
        If Not Me.Ribbon.Tabs.Exists(tabName) Then
            ' The name is used as both key and caption.
            tab = New RibbonTab(tabName, tabName)
            Me.Ribbon.Tabs.Add(tab)

        Else
            'If the tab is already added, we get it
            tab = Me.Ribbon.Tabs.Item(tabName)
        End If

        Return tab

    End Function

    Public Function AddRibbonTabGroup(tab As RibbonTab, groupName As String) As RibbonGroup
        Dim group As RibbonGroup
        If Not tab.Groups.Exists(groupName) Then
            ' The name is used as both key and caption.
            group = New RibbonGroup(groupName, groupName)
            tab.Groups.Add(group)
        Else
            group = tab.Groups.Item(groupName)
        End If

        Return group

    End Function

    ''' <summary>
    ''' The tool must already be registered, because the group adds it by key. The returned value is
    ''' the group's instance, not the shared tool.
    ''' </summary>
    Public Function AddRibbonGroupTool(group As RibbonGroup, tool As ToolBase, firstInGroup As Boolean) As ToolBase

        'Add tool in the right group
        Dim instanceTool = group.Tools.AddTool(tool.Key)

        'Set toolbar grouping
        instanceTool.InstanceProps.IsFirstInGroup = firstInGroup

        'Set size
        If Not CType(tool.SharedProps, ToolPropsBase).AppearancesLarge.Appearance.Image Is Nothing Then
            ' A large image exists only when CreateTool got an image wider than 16 pixels.
            instanceTool.InstanceProps.PreferredSizeOnRibbon = RibbonToolSize.Large
        Else
            instanceTool.InstanceProps.PreferredSizeOnRibbon = RibbonToolSize.Normal
        End If

        ' The first tool that brings an image sets the group's collapsed image, using the small
        ' image before the large one. If the tool has neither, the image stays empty and the next
        ' tool gets the chance.
        If group.Settings.CollapsedAppearance.Image Is Nothing Then
            If CType(tool.SharedProps, ToolPropsBase).AppearancesSmall.Appearance.Image IsNot Nothing Then
                group.Settings.CollapsedAppearance.Image = CType(tool.SharedProps, ToolPropsBase).AppearancesSmall.Appearance.Image
            Else
                group.Settings.CollapsedAppearance.Image = CType(tool.SharedProps, ToolPropsBase).AppearancesLarge.Appearance.Image
            End If
        End If

        Return instanceTool

    End Function

    ''' <summary>
    ''' The tool must already be registered, because it is added by key.
    ''' </summary>
    Public Function AddTabItemTool(tool As ToolBase, firstInGroup As Boolean) As ToolBase

        'Add tool in the tab item toolbar
        Dim instanceTool = Ribbon.TabItemToolbar.Tools.AddTool(tool.Key)
        instanceTool.InstanceProps.IsFirstInGroup = firstInGroup

        Return instanceTool

    End Function

    Public Sub RemoveRibbonContexts(unregisterTools As Boolean)

        For Each context As ContextualTabGroup In Me.Ribbon.ContextualTabGroups.All
            RemoveRibbonContext(context, unregisterTools)
        Next

    End Sub

    Public Sub RemoveRibbonContext(contextName As String, unregisterTools As Boolean)

        If Me.Ribbon.ContextualTabGroups.Exists(contextName) Then
            RemoveRibbonContext(Me.Ribbon.ContextualTabGroups.Item(contextName), unregisterTools)
        End If

    End Sub

    ''' <summary>
    ''' The hook runs only when exactly two contextual groups exist before this removal.
    ''' </summary>
    Public Sub RemoveRibbonContext(ByVal context As ContextualTabGroup, unregisterTools As Boolean)

        'If we emptied the document tab the reompose maincokpit because "retour edition" button will
        'be hidden and the ribbon height will be smaller, so in order to get the right MainCockpit
        'margin, must be recomposed.
        If Me.Ribbon.ContextualTabGroups.Count = 2 Then
            CustomizablePropertyManager.InvokeMethod("RemoveContextualTabGroup", context)
        End If

        ' Tabs go first, because AddRibbonContextTab also put them in Ribbon.Tabs and removing
        ' only the group would leave them there.
        RemoveRibbonContextTabs(context, unregisterTools)
        Me.Ribbon.ContextualTabGroups.Remove(context)

    End Sub

    Public Sub RemoveRibbonContextTabs(context As ContextualTabGroup, unregisterTools As Boolean)

        For Each tab As RibbonTab In context.Tabs.All
            RemoveRibbonContextTab(context, tab, unregisterTools)
        Next

    End Sub

    Public Sub RemoveRibbonContextTab(context As ContextualTabGroup, tabName As String, unregisterTools As Boolean)
        'Remove the context page complete
        If context.Tabs.Exists(tabName) Then
            RemoveRibbonContextTab(context, context.Tabs(tabName), unregisterTools)
        End If

    End Sub

    Public Sub RemoveRibbonContextTab(context As ContextualTabGroup, tab As RibbonTab, unregisterTools As Boolean)

        RemoveRibbonTabGroups(tab, unregisterTools)

        ' The tab is removed from both collections it was added to in AddRibbonContextTab.
        context.Tabs.Remove(tab)
        Me.Ribbon.Tabs.Remove(tab)

    End Sub

    Public Sub RemoveRibbonTabs(unregisterTools As Boolean)
        'Remove the tab complete
        For Each tab As RibbonTab In Me.Ribbon.Tabs.All
            RemoveRibbonTab(tab, unregisterTools)
        Next

    End Sub

    Public Sub RemoveRibbonTab(tabName As String, unregisterTools As Boolean)
        'Remove the tab complete
        If Me.Ribbon.Tabs.Exists(tabName) Then
            RemoveRibbonTab(Me.Ribbon.Tabs(tabName), unregisterTools)
        End If

    End Sub

    Public Sub RemoveRibbonTab(tab As RibbonTab, unregisterTools As Boolean)

        ' Groups and their tools are removed before the tab itself.
        RemoveRibbonTabGroups(tab, unregisterTools)

        Me.Ribbon.Tabs.Remove(tab)

    End Sub

    Public Sub RemoveRibbonTabGroups(tab As RibbonTab, unregisterTools As Boolean)

        For Each group As RibbonGroup In tab.Groups.All
            RemoveRibbonTabGroup(tab, group, unregisterTools)
        Next

    End Sub

    Public Sub RemoveRibbonTabGroup(tab As RibbonTab, groupName As String, unregisterTools As Boolean)

        If tab.Groups.Exists(groupName) Then
            RemoveRibbonTabGroup(tab, tab.Groups.Item(groupName), unregisterTools)
        End If

    End Sub

    Public Sub RemoveRibbonTabGroup(tab As RibbonTab, group As RibbonGroup, unregisterTools As Boolean)

        RemoveRibbonGroupTools(group, unregisterTools)

        tab.Groups.Remove(group)

    End Sub

    Public Sub RemoveRibbonGroupTools(group As RibbonGroup, unregisterTools As Boolean)

        ' Each item here is the group's instance tool; unregistering uses its key.
        For Each backupTool In group.Tools.All
            RemoveRibbonGroupTool(group, backupTool, unregisterTools)
        Next

    End Sub

    Public Sub RemoveRibbonGroupTool(group As RibbonGroup, toolKey As String, unregisterTools As Boolean)

        If group.Tools.Exists(toolKey) Then
            RemoveRibbonGroupTool(group, group.Tools(toolKey), unregisterTools)
        End If

    End Sub

    Public Sub RemoveRibbonGroupTool(group As RibbonGroup, tool As ToolBase, unregisterTools As Boolean)

        If unregisterTools Then
            ' This removes the manager-wide tool under this key, not just this group's instance.
            ' Other groups showing the same key depend on that tool.
            UnregisterTool(tool)
        End If

        group.Tools.Remove(tool)

    End Sub

#End Region

End Class
End Namespace
