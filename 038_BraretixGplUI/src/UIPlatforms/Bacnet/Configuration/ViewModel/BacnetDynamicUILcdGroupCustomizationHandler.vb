' Adds preview and permission controls to the LCD screen resource's property groups in a dynamic
' property UI, and keeps group tools in step with the screen's user list. CanCustomizeGroupControl
' picks out the groups it handles. On its first match it also captures that LCD screen view model
' and subscribes to its property-change event, so any such change rebuilds the host UI.
' CustomizeGroupControl then adds a preview or permissions control to the group's table layout,
' or, for the users group, records the group against the users collection and watches that
' collection for inserts and removals. Dispose removes both kinds of subscription and clears the
' recorded groups.
Imports System.Collections.Generic

Imports Scheduling = Braretix.Gpl.Model.Configuration.Common.Scheduling
Imports Braretix.Gpl.Model.Configuration.Bacnet.ViewModel
Imports System.Windows.Forms
Imports Braretix.Shared.Properties
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports Braretix.Shared.Collections

Namespace UIPlatforms.Bacnet.Configuration.ViewModel


    ''' <summary>
    ''' Customizes the lcd resource groups
    ''' </summary>
    Partial Public Class BacnetDynamicUILcdGroupCustomizationHandler
        Inherits DynamicUICustomizationHandler

#Region "Fields"
        ''' <summary>
        ''' Set once, from the first LCD screen view model seen in CanCustomizeGroupControl. It is
        ''' the only object whose ViewModelProppertiesChanged event this handler subscribes to.
        ''' </summary>
        Private m_Resource As BacnetLcdScreenResourceViewModel = Nothing
        ''' <summary>
        ''' Maps each subscribed users collection to the property group that displays it, so the
        ''' collection's events can find the panel whose tools need refreshing. Entries are added in
        ''' CustomizeGroupControl and removed only in Dispose.
        ''' </summary>
        Private ReadOnly m_UsersGroupInfo As New Dictionary(Of ObjectPropertyContainerCollection(Of CommonLcdScreenUserInfo), PropertyGroup)

#End Region


#Region "Constructor"

        ''' <summary>
        ''' Creates a customization handler.
        ''' </summary>
        ''' <param name="dynamicUIControl">The <see cref="Braretix.Network.Win.ObjectTree.PropertyContainerDynamicUI"/> control
        ''' hosting the UI that will be customized.</param>
        Public Sub New(ByVal dynamicUIControl As PropertyContainerDynamicUI)
            MyBase.New(dynamicUIControl)
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' Only group controls are customized; property editors are left as created.
        ''' </summary>
        Public Overrides ReadOnly Property CustomizesPropertyEditors As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Always declines, which matches CustomizesPropertyEditors returning False, so
        ''' CustomizePropertyEditor below is left empty.
        ''' </summary>
        Public Overrides Function CanCustomizePropertyEditor(ByVal prop As ObjectProperty, ByVal editor As PropertyEditor) As Boolean
            Return False
        End Function

        Public Overrides Sub CustomizePropertyEditor(ByVal prop As ObjectProperty, ByVal editor As PropertyEditor)
        End Sub

        Public Overrides ReadOnly Property CustomizesGroupControl() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Gets the user group info 
        ''' </summary>
        Private ReadOnly Property UsersGroupInfo() As Dictionary(Of ObjectPropertyContainerCollection(Of CommonLcdScreenUserInfo), PropertyGroup)
            Get
                Return Me.m_UsersGroupInfo
            End Get
        End Property

#End Region

#Region "Methods"

        Public Overrides Function CanCustomizeGroupControl(ByVal group As PropertyGroup, ByVal filteredProps As List(Of ObjectProperty), ByVal container As Control) As Boolean
            Dim lcdScreen As BacnetLcdScreenResourceViewModel
            ' An empty group has no owner to inspect. Otherwise the owner of the first property
            ' stands for the whole group.
            If group.Properties.Count = 0 Then Return False
            lcdScreen = TryCast(group.Properties(0).Owner, BacnetLcdScreenResourceViewModel)
            If lcdScreen Is Nothing Then Return False

            ' The screen view model can only be reached through a group's properties, so the
            ' subscription is made here. The Nothing check keeps it to a single registration.
            If m_Resource Is Nothing Then
                m_Resource = lcdScreen
                AddHandler m_Resource.ViewModelProppertiesChanged, AddressOf OnVisibleChanged
            End If
            ' Only the groups handled in CustomizeGroupControl are claimed: any group holding the
            ' screen's MainScreenLines, AboutScreenLines, FavoritesGroups or Users property.
            Return group.Properties.Contains(lcdScreen.MainScreenLines) OrElse
                    group.Properties.Contains(lcdScreen.AboutScreenLines) OrElse
                    group.Properties.Contains(lcdScreen.FavoritesGroups) OrElse
                    group.Properties.Contains(lcdScreen.Users)
        End Function

        Public Overrides Sub CustomizeGroupControl(ByVal group As PropertyGroup, ByVal props As List(Of ObjectProperty), ByVal container As Control)
            Dim lcdScreen As BacnetLcdScreenResourceViewModel
            ' CType rather than TryCast relies on CanCustomizeGroupControl having already
            ' confirmed a non-empty group owned by an LCD screen view model.
            lcdScreen = CType(group.Properties(0).Owner, BacnetLcdScreenResourceViewModel)

            ' Each added control gets a fresh row: RowCount grows by one and the new control is
            ' moved to child index RowCount - 1. The container must be a TableLayoutPanel, or the
            ' CType throws.
            If group.Properties.Contains(lcdScreen.MainScreenLines) Then
                Dim preview As LcdMainScreenPreview = New LcdMainScreenPreview()
                preview.Resource = lcdScreen
                preview.UpdateLcdScreenPreview()
                Dim container_TableLayoutPanel As TableLayoutPanel = CType(container, TableLayoutPanel)
                container_TableLayoutPanel.RowCount += 1
                container_TableLayoutPanel.Controls.Add(preview)
                container_TableLayoutPanel.Controls.SetChildIndex(preview, container_TableLayoutPanel.RowCount - 1)
            End If

            If group.Properties.Contains(lcdScreen.AboutScreenLines) Then
                Dim preview As LcdAboutScreenPreview = New LcdAboutScreenPreview()
                ' The about preview also gets the tree manager as its service provider and a
                ' default image, both set before UpdateLcdScreenPreview runs.
                preview.ServiceProvider = Me.DynamicUIControl.TreeManager
                preview.DefaultImage = DirectCast(LcdScreenCustomizableConfigHolder.DefaultAboutImage, Image)
                preview.Resource = lcdScreen
                preview.UpdateLcdScreenPreview()
                Dim container_TableLayoutPanel As TableLayoutPanel = CType(container, TableLayoutPanel)
                container_TableLayoutPanel.RowCount += 1
                container_TableLayoutPanel.Controls.Add(preview)
                container_TableLayoutPanel.Controls.SetChildIndex(preview, container_TableLayoutPanel.RowCount - 1)
            End If

            ' The permissions viewer is added only when at least one favorites group exists; an
            ' empty list adds no row.
            If group.Properties.Contains(lcdScreen.FavoritesGroups) AndAlso lcdScreen.FavoritesGroups.Value.Count > 0 Then
                Dim AccessViewer As LcdScreenFavoritesGroupsPermissions = New LcdScreenFavoritesGroupsPermissions()
                AccessViewer.Resource = lcdScreen
                Dim container_TableLayoutPanel As TableLayoutPanel = CType(container, TableLayoutPanel)
                container_TableLayoutPanel.RowCount += 1
                container_TableLayoutPanel.Controls.Add(AccessViewer)
                container_TableLayoutPanel.Controls.SetChildIndex(AccessViewer, container_TableLayoutPanel.RowCount - 1)
            End If

            If group.Properties.Contains(lcdScreen.Users) Then
                ' Each users collection may be recorded once between Disposes, since
                ' Dictionary.Add throws on a repeated key. Recording comes before subscribing, so
                ' the events can always find the group.
                Me.UsersGroupInfo.Add(lcdScreen.Users.Value, group)
                Me.RegisterUsersGroupCustomizationHandlers(lcdScreen.Users.Value)
            End If
        End Sub

        ''' <summary>
        ''' Disposes managed resources, unregistering events, and possibly customizing
        ''' a resource.
        ''' </summary>
        ''' <remarks>Be sure to set the <see cref="DynamicUICustomizationHandler.DynamicUIControl"/>
        ''' reference to <see langword="Nothing"/> after unregistering events here.</remarks>
        ''' <summary>
        ''' The screen's shown properties changed: the editors are built again.
        ''' </summary>
        Private Sub OnVisibleChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Rebuilds the whole host control rather than patching single editors or groups.
            DynamicUIControl.BuildUI()
        End Sub

        Public Overrides Sub Dispose()
            If Me.DynamicUIControl IsNot Nothing AndAlso Me.m_Resource IsNot Nothing Then RemoveHandler Me.m_Resource.ViewModelProppertiesChanged, AddressOf OnVisibleChanged

            ' Every recorded users collection is unsubscribed before the map is cleared, so those
            ' collections no longer reference this handler.
            For Each kvp As KeyValuePair(Of ObjectPropertyContainerCollection(Of CommonLcdScreenUserInfo), PropertyGroup) In Me.UsersGroupInfo
                Me.UnregisterUsersGroupCustomizationHandlers(kvp.Key)
            Next

            Me.UsersGroupInfo.Clear()

            ' Call the base class implementation.
            Call MyBase.Dispose()
        End Sub

        ''' <summary>
        ''' Registers users group customization handlers.
        ''' </summary>
        ''' <param name="users">The concerned list of users.</param>
        Private Sub RegisterUsersGroupCustomizationHandlers(ByVal users As ObjectPropertyContainerCollection(Of CommonLcdScreenUserInfo))
            ' Both events are needed: an insert can make an empty list non-empty, and a removal
            ' can empty it.
            AddHandler users.Inserted, AddressOf OnUserAdded
            AddHandler users.Removed, AddressOf OnUserRemoved
        End Sub

        ''' <summary>
        ''' UnRegisters users group customization handlers.
        ''' </summary>
        ''' <param name="users">The concerned list of users.</param>
        Private Sub UnregisterUsersGroupCustomizationHandlers(ByVal users As ObjectPropertyContainerCollection(Of CommonLcdScreenUserInfo))
            RemoveHandler users.Inserted, AddressOf OnUserAdded
            RemoveHandler users.Removed, AddressOf OnUserRemoved
        End Sub

        ''' <summary>
        ''' Occurs when a user is added to a <see cref="LcdScreenResource"/>.
        ''' </summary>
        ''' <param name="sender">The sender of the event.</param>
        ''' <param name="e">The <see cref="PowerListEventArgs(Of CommonLcdScreenUserInfo)"/>.</param>
        Private Sub OnUserAdded(ByVal sender As Object, ByVal e As PowerListEventArgs(Of CommonLcdScreenUserInfo))
            Dim users As ObjectPropertyContainerCollection(Of CommonLcdScreenUserInfo) = CType(sender, ObjectPropertyContainerCollection(Of CommonLcdScreenUserInfo))
            ' Only the change from zero to one user triggers a refresh. For example, inserting
            ' into a list of two makes Count 3 and returns early.
            If users.Count <> 1 Then Exit Sub
            ' The indexer throws for an unrecorded collection, but only collections recorded in
            ' CustomizeGroupControl are subscribed.
            Me.RefreshGroupTools(Me.UsersGroupInfo(users))
        End Sub

        ''' <summary>
        ''' Occurs when a user is removed to a <see cref="LcdScreenResource"/>.
        ''' </summary>
        ''' <param name="sender">The sender of the event.</param>
        ''' <param name="e">The <see cref="PowerListEventArgs(Of CommonLcdScreenUserInfo)"/>.</param>
        Private Sub OnUserRemoved(ByVal sender As Object, ByVal e As PowerListEventArgs(Of CommonLcdScreenUserInfo))
            Dim users As ObjectPropertyContainerCollection(Of CommonLcdScreenUserInfo) = CType(sender, ObjectPropertyContainerCollection(Of CommonLcdScreenUserInfo))
            ' Mirrors OnUserAdded: only the removal that empties the list, with Count going from 1
            ' to 0, triggers a refresh.
            If users.Count <> 0 Then Exit Sub
            Me.RefreshGroupTools(Me.UsersGroupInfo(users))
        End Sub

        ''' <summary>
        ''' Refreshes the group tools.
        ''' </summary>
        ''' <param name="group">The group to refresh.</param>
        Private Sub RefreshGroupTools(ByVal group As PropertyGroup)
            ' Finds the labeled panel that shows the group inside the host control, then asks the
            ' Bacnet tree manager to refresh that panel's tools. The cast throws if the tree
            ' manager is of another type.
            Dim plg As LabeledPropertyGroupPanel = LabeledPropertyGroupPanel.FindLabeledPropertyGroupPanel(Me.DynamicUIControl, group, True)
            CType(Me.DynamicUIControl.TreeManager, BacnetResourceConfigurationTreeManager).NotifyGroupToolsRefreshRequested(New UIPlatforms.Common.LabeledPropertyGroupPanelEventArgs(plg))
        End Sub

#End Region
    End Class
End Namespace
