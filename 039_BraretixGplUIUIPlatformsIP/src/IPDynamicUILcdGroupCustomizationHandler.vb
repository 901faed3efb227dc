' Adds LCD screen previews and a favorites-permissions control to the property groups of an LCD
' screen resource. It also watches the screen's user list so that group tools are refreshed when
' that list becomes empty or non-empty. CanCustomizeGroupControl accepts a group by looking at its
' first property's owner. CustomizeGroupControl appends each control as a new row of the container
' panel. For the Users group it also records the collection-to-group pair and subscribes to
' Inserted and Removed. The handlers use that map to find the group and ask the
' IPResourceConfigurationManager for a tools refresh. Dispose unsubscribes every recorded
' collection and clears the map.
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Collections

Public Class IPDynamicUILcdGroupCustomizationHandler
    Inherits DynamicUICustomizationHandler

    ''' <summary>
    ''' Each users collection subscribed to, mapped to the group that displays it; it is the only
    ''' record of subscriptions, so Dispose relies on it to unsubscribe.
    ''' </summary>
    Private m_UsersGroupInfo As Dictionary(Of ObjectPropertyContainerCollection(Of LcdScreenUserInfo), PropertyGroup)

    Public Sub New(ByVal dynamicUIControl As PropertyContainerDynamicUI)
        MyBase.New(dynamicUIControl)
        m_UsersGroupInfo = New Dictionary(Of ObjectPropertyContainerCollection(Of LcdScreenUserInfo), PropertyGroup)
    End Sub

    Private ReadOnly Property UsersGroupInfo As Dictionary(Of ObjectPropertyContainerCollection(Of LcdScreenUserInfo), PropertyGroup)
        Get
            Return m_UsersGroupInfo
        End Get
    End Property

    ''' <summary>
    ''' Only the group controls are customized; the property editors are left as they are.
    ''' </summary>
    Public Overrides ReadOnly Property CustomizesPropertyEditors As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides Function CanCustomizePropertyEditor(ByVal prop As ObjectProperty, ByVal editor As PropertyEditor) As Boolean
        Return False
    End Function

    Public Overrides Sub CustomizePropertyEditor(ByVal prop As ObjectProperty, ByVal editor As PropertyEditor)
    End Sub

    Public Overrides ReadOnly Property CustomizesGroupControl As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' An empty group is rejected first, so Item(0) below is always present. A group is accepted if
    ''' it holds any of the screen's four line, favorites or users properties.
    ''' </summary>
    Public Overrides Function CanCustomizeGroupControl(ByVal group As PropertyGroup, ByVal filteredProps As List(Of ObjectProperty), ByVal container As Control) As Boolean
        If group.Properties.Count = 0 Then
            Return False
        End If

        If Not TypeOf (group.Properties.Item(0).Owner) Is IPLcdScreenResource Then
            Return False
        End If

        Dim lcdScreen As IPLcdScreenResource = DirectCast(group.Properties.Item(0).Owner, IPLcdScreenResource)
        Return group.Properties.Contains(lcdScreen.MainScreenLines) OrElse
            group.Properties.Contains(lcdScreen.AboutScreenLines) OrElse
            group.Properties.Contains(lcdScreen.FavoritesGroups) OrElse
            group.Properties.Contains(lcdScreen.Users)
    End Function

    ''' <summary>
    ''' Assumes CanCustomizeGroupControl accepted the group and that the container is a
    ''' TableLayoutPanel; otherwise the DirectCast calls throw.
    ''' </summary>
    Public Overrides Sub CustomizeGroupControl(ByVal group As PropertyGroup, ByVal props As List(Of ObjectProperty), ByVal container As Control)
        Dim lcdScreen As IPLcdScreenResource = DirectCast(group.Properties.Item(0).Owner, IPLcdScreenResource)


        If group.Properties.Contains(lcdScreen.MainScreenLines) Then
            Dim mainScreenPreview As New LcdMainScreenPreview()
            mainScreenPreview.Resource = lcdScreen
            mainScreenPreview.UpdateLcdScreenPreview()
            ' A row is added and the new control is moved to index RowCount - 1, which matches the
            ' new last row when the panel holds one control per row. For example, a panel with 3
            ' rows becomes 4 and the preview goes to index 3.
            DirectCast(container, TableLayoutPanel).RowCount += 1
            DirectCast(container, TableLayoutPanel).Controls.Add(mainScreenPreview)
            DirectCast(container, TableLayoutPanel).Controls.SetChildIndex(mainScreenPreview, DirectCast(container, TableLayoutPanel).RowCount - 1)
        End If

        If group.Properties.Contains(lcdScreen.AboutScreenLines) Then
            Dim aboutScreenPreview As New LcdAboutScreenPreview()
            aboutScreenPreview.ServiceProvider = DynamicUIControl.TreeManager
            aboutScreenPreview.DefaultImage = IPLcdScreenResource.DefaultAboutImage
            aboutScreenPreview.Resource = lcdScreen
            aboutScreenPreview.UpdateLcdScreenPreview()
            DirectCast(container, TableLayoutPanel).RowCount += 1
            DirectCast(container, TableLayoutPanel).Controls.Add(aboutScreenPreview)
            DirectCast(container, TableLayoutPanel).Controls.SetChildIndex(aboutScreenPreview, DirectCast(container, TableLayoutPanel).RowCount - 1)
        End If

        If group.Properties.Contains(lcdScreen.FavoritesGroups) Then
            ' The permissions control is added only when at least one favorites group exists; with
            ' zero, no row is added.
            If lcdScreen.FavoritesGroups.Value.Count > 0 Then
                Dim favoritesGroupsPermissions As New LcdScreenFavoritesGroupsPermissions()
                favoritesGroupsPermissions.Resource = lcdScreen
                DirectCast(container, TableLayoutPanel).RowCount += 1
                DirectCast(container, TableLayoutPanel).Controls.Add(favoritesGroupsPermissions)
                DirectCast(container, TableLayoutPanel).Controls.SetChildIndex(favoritesGroupsPermissions, DirectCast(container, TableLayoutPanel).RowCount - 1)
            End If

        End If
        If group.Properties.Contains(lcdScreen.Users) Then
            ' The same collection must not be registered twice, since Dictionary.Add throws
            ' ArgumentException on a duplicate key.
            UsersGroupInfo.Add(lcdScreen.Users.Value, group)
            RegisterUsersGroupCustomizationHandlers(lcdScreen.Users.Value)
        End If
    End Sub

    Private Sub RegisterUsersGroupCustomizationHandlers(ByVal users As ObjectPropertyContainerCollection(Of LcdScreenUserInfo))
        AddHandler users.Inserted, AddressOf OnUserAdded
        AddHandler users.Removed, AddressOf OnUserRemoved
    End Sub

    Private Sub UnregisterUsersGroupCustomizationHandlers(ByVal users As ObjectPropertyContainerCollection(Of LcdScreenUserInfo))
        RemoveHandler users.Inserted, AddressOf OnUserAdded
        RemoveHandler users.Removed, AddressOf OnUserRemoved
    End Sub

    Private Sub OnUserAdded(ByVal sender As Object, ByVal e As PowerListEventArgs(Of LcdScreenUserInfo))
        Dim collection As ObjectPropertyContainerCollection(Of LcdScreenUserInfo) = DirectCast(sender, ObjectPropertyContainerCollection(Of LcdScreenUserInfo))
        ' A count of 1 after an insert means the list was empty before, so only the empty-to-one
        ' transition triggers a refresh; adding a second user (count 2) does not.
        If collection.Count = 1 Then
            RefreshGroupTools(UsersGroupInfo(collection))
        End If
    End Sub

    Private Sub OnUserRemoved(ByVal sender As Object, ByVal e As PowerListEventArgs(Of LcdScreenUserInfo))
        Dim collection As ObjectPropertyContainerCollection(Of LcdScreenUserInfo) = DirectCast(sender, ObjectPropertyContainerCollection(Of LcdScreenUserInfo))
        ' A count of 0 after a removal means the last user was just removed.
        If collection.Count = 0 Then
            RefreshGroupTools(UsersGroupInfo(collection))
        End If
    End Sub

    ''' <summary>
    ''' The tree manager must be an IPResourceConfigurationManager; the panel found for the group is
    ''' passed along in the event args.
    ''' </summary>
    Private Sub RefreshGroupTools(ByVal group As PropertyGroup)
        Dim panel As LabeledPropertyGroupPanel = LabeledPropertyGroupPanel.FindLabeledPropertyGroupPanel(DynamicUIControl, group, True)
        DirectCast(DynamicUIControl.TreeManager, IPResourceConfigurationManager).NotifyGroupToolsRefreshRequested(New Common.LabeledPropertyGroupPanelEventArgs(panel))
    End Sub

    Public Overrides Sub Dispose()
        ' A second Dispose does nothing. Handlers are removed before the map is cleared, because
        ' the map is the only list of subscribed collections.
        If Not IsDisposed Then
            For Each group As KeyValuePair(Of ObjectPropertyContainerCollection(Of LcdScreenUserInfo), PropertyGroup) In UsersGroupInfo
                UnregisterUsersGroupCustomizationHandlers(group.Key)
            Next
            UsersGroupInfo.Clear()
            MyBase.Dispose()
        End If
    End Sub
End Class
