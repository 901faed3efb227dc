' Adds LCD-screen controls under the property groups of an LCD screen resource and keeps the users
' group's tools current. CanCustomizeGroupControl accepts a group whose first property belongs to
' an LCD screen resource view model and which holds the main screen lines, about screen lines,
' favorites groups or users property. The first time it accepts one, it subscribes to that
' resource's change event, which rebuilds the whole dynamic UI. CustomizeGroupControl then appends
' previews or a permissions control as new bottom rows of the group's table layout. For the users
' property it records the collection-to-group link and watches inserts and removals. Dispose
' removes every subscription.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports Braretix.Gpl.Model.Configuration.ShortStack.ViewModel
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.UI.UIPlatforms.Common
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree

Namespace UIPlatforms.ShortStack.Configuration.ViewModel
    ''' <summary>
    ''' Special UI handling for the LCD screen property groups
    ''' </summary>
    Partial Public Class ShortStackDynamicUILcdGroupCustomizationHandler
        Inherits DynamicUICustomizationHandler

        ''' <summary>
        ''' Only group controls are customized; property editors are left as created.
        ''' </summary>
        Public Overrides ReadOnly Property CustomizesPropertyEditors As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Always False, so this handler never changes any property editor.
        ''' </summary>
        Public Overrides Function CanCustomizePropertyEditor(ByVal prop As ObjectProperty, ByVal editor As PropertyEditor) As Boolean
            Return False
        End Function

        Public Overrides Sub CustomizePropertyEditor(ByVal prop As ObjectProperty, ByVal editor As PropertyEditor)
        End Sub

        ''' <summary>
        ''' The first LCD screen resource accepted by CanCustomizeGroupControl. Later resources do
        ''' not replace it, so only this one's change event is subscribed.
        ''' </summary>
        Private m_Resource As ShortStackLcdScreenResourceViewModel

        ''' <summary>
        ''' Maps each watched users collection to the group that shows it. It is filled in
        ''' CustomizeGroupControl, looked up by event sender in OnUserAdded and OnUserRemoved, and
        ''' emptied in Dispose. Dictionary.Add throws ArgumentException if the same collection is
        ''' added again before Dispose clears the map.
        ''' </summary>
        Private m_UsersGroupInfo As New Dictionary(Of ObjectPropertyContainerCollection(Of CommonLcdScreenUserInfo), PropertyGroup)

        Public Overrides ReadOnly Property CustomizesGroupControl As Boolean
            Get
                Return True
            End Get
        End Property

        Private ReadOnly Property UsersGroupInfo As Dictionary(Of ObjectPropertyContainerCollection(Of CommonLcdScreenUserInfo), PropertyGroup)
            Get
                Return m_UsersGroupInfo
            End Get
        End Property

        Public Sub New(ByVal dynamicUIControl As PropertyContainerDynamicUI)
            MyBase.New(dynamicUIControl)
        End Sub

        Public Overrides Function CanCustomizeGroupControl(ByVal group As PropertyGroup,
                                                           ByVal filteredProps As List(Of ObjectProperty),
                                                           ByVal container As System.Windows.Forms.Control) As Boolean
            ' An empty group has no owner to inspect, and the index 0 access below would fail on
            ' it.
            If group.Properties.Count = 0 Then
                Return False
            Else
                ' The type test comes first, so the TryCast below cannot return Nothing.
                If TypeOf group.Properties(0).Owner IsNot ShortStackLcdScreenResourceViewModel Then
                    Return False
                End If

                Dim ownerResource = TryCast(group.Properties(0).Owner, ShortStackLcdScreenResourceViewModel)
                ' Subscribe only once for the life of this handler, however many groups are
                ' accepted.
                If m_Resource Is Nothing Then
                    m_Resource = ownerResource
                    AddHandler m_Resource.ViewModelProppertiesChanged, AddressOf OnVisibleChanged
                End If


                ' One matching property is enough. CustomizeGroupControl tests each of the four
                ' again, so a group holding several of them gets several controls.
                Return (group.Properties.Contains(ownerResource.MainScreenLines) OrElse
                     group.Properties.Contains(ownerResource.AboutScreenLines) OrElse
                     group.Properties.Contains(ownerResource.FavoritesGroups) OrElse
                     group.Properties.Contains(ownerResource.Users))
            End If
        End Function

        Public Overrides Sub CustomizeGroupControl(ByVal group As PropertyGroup,
                                                   ByVal props As List(Of ObjectProperty),
                                                   ByVal container As System.Windows.Forms.Control)
            ' Relies on CanCustomizeGroupControl having accepted this group, so the group has a
            ' first property and the cast succeeds.
            Dim ownerResource = TryCast(group.Properties(0).Owner, ShortStackLcdScreenResourceViewModel)


            If group.Properties.Contains(ownerResource.MainScreenLines) Then
                Dim mainScreenPreview = New LcdMainScreenPreview
                mainScreenPreview.Resource = ownerResource
                ' Draws the preview from the resource's current values before it is shown.
                mainScreenPreview.UpdateLcdScreenPreview()

                ' Implicit narrowing: the container must really be a TableLayoutPanel, or this
                ' assignment throws InvalidCastException.
                Dim container2 As TableLayoutPanel = container

                ' Adds an empty bottom row for the new control.
                container2.RowCount += 1

                container2.Controls.Add(mainScreenPreview)
                ' Makes the control last in layout order, assuming one control per row. With 3
                ' rows and 3 children, RowCount becomes 4 and the control gets index 3, so it
                ' lands in the new fourth row.
                container2.Controls.SetChildIndex(mainScreenPreview, container2.RowCount - 1)
            End If

            If group.Properties.Contains(ownerResource.AboutScreenLines) Then
                Dim aboutScreenPreview = New LcdAboutScreenPreview
                ' The about preview also needs the tree manager as its service provider and a
                ' default image to show.
                aboutScreenPreview.ServiceProvider = DynamicUIControl.TreeManager
                aboutScreenPreview.DefaultImage = LcdScreenCustomizableConfigHolder.DefaultAboutImage
                aboutScreenPreview.Resource = ownerResource
                aboutScreenPreview.UpdateLcdScreenPreview()

                Dim container2 As TableLayoutPanel = container

                container2.RowCount += 1

                container2.Controls.Add(aboutScreenPreview)
                container2.Controls.SetChildIndex(aboutScreenPreview, container2.RowCount - 1)
            End If

            ' The permissions control is added only when at least one favorite group exists. With
            ' an empty list this group gets no extra row.
            If group.Properties.Contains(ownerResource.FavoritesGroups) AndAlso
                    CType(ownerResource.FavoritesGroups.Value, PowerList(Of CommonLcdScreenFavoriteGroupInfo)).Count > 0 Then
                Dim favoritesGroupsPermissions = New LcdScreenFavoritesGroupsPermissions
                favoritesGroupsPermissions.Resource = ownerResource

                Dim container2 As TableLayoutPanel = container

                container2.RowCount += 1

                container2.Controls.Add(favoritesGroupsPermissions)
                container2.Controls.SetChildIndex(favoritesGroupsPermissions, container2.RowCount - 1)
            End If

            If group.Properties.Contains(ownerResource.Users) Then
                ' The collection itself is the key, so the Inserted and Removed handlers can find
                ' the group from the event sender.
                UsersGroupInfo.Add(ownerResource.Users.Value, group)
                RegisterUsersGroupCustomizationHandlers(ownerResource.Users.Value)
            End If
        End Sub

        ''' <summary>
        ''' The screen's shown properties changed: the editors are built again.
        ''' </summary>
        Private Sub OnVisibleChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Rebuilds the whole dynamic UI, not only the LCD groups.
            DynamicUIControl.BuildUI()
        End Sub

        Public Overrides Sub Dispose()
            ' The handler is removed only when a resource was actually subscribed.
            If DynamicUIControl IsNot Nothing AndAlso m_Resource IsNot Nothing Then
                RemoveHandler m_Resource.ViewModelProppertiesChanged, AddressOf OnVisibleChanged
            End If
            ' Every recorded users collection is unsubscribed before the map is cleared, so no
            ' collection keeps calling into a disposed handler.
            For Each kvp As KeyValuePair(Of ObjectPropertyContainerCollection(Of CommonLcdScreenUserInfo), PropertyGroup) In UsersGroupInfo
                UnregisterUsersGroupCustomizationHandlers(kvp.Key)
            Next
            UsersGroupInfo.Clear()
            MyBase.Dispose()
        End Sub

        Private Sub RegisterUsersGroupCustomizationHandlers(ByVal users As ObjectPropertyContainerCollection(Of CommonLcdScreenUserInfo))
            AddHandler users.Inserted, AddressOf OnUserAdded
            AddHandler users.Removed, AddressOf OnUserRemoved
        End Sub

        Private Sub UnregisterUsersGroupCustomizationHandlers(ByVal users As ObjectPropertyContainerCollection(Of CommonLcdScreenUserInfo))
            RemoveHandler users.Inserted, AddressOf OnUserAdded
            RemoveHandler users.Removed, AddressOf OnUserRemoved
        End Sub

        Private Sub OnUserAdded(ByVal sender As Object, ByVal e As PowerListEventArgs(Of CommonLcdScreenUserInfo))
            Dim users As ObjectPropertyContainerCollection(Of CommonLcdScreenUserInfo) = sender

            ' Refreshes only on the change from empty to one user. Inserting a second user (count
            ' 2) changes nothing.
            If users.Count = 1 Then
                ' The sender can only be a collection subscribed in CustomizeGroupControl, so it
                ' is always a key in the map.
                RefreshGroupTools(UsersGroupInfo(users))
            End If
        End Sub

        Private Sub OnUserRemoved(ByVal sender As Object, ByVal e As PowerListEventArgs(Of CommonLcdScreenUserInfo))
            Dim users As ObjectPropertyContainerCollection(Of CommonLcdScreenUserInfo) = sender

            ' Refreshes only when the last user is removed.
            If users.Count = 0 Then
                RefreshGroupTools(UsersGroupInfo(users))
            End If
        End Sub

        Private Sub RefreshGroupTools(ByVal group As PropertyGroup)
            ' Finds the labeled panel that shows the group and asks the tree manager to refresh
            ' its tools. The tree manager must be a ShortStackResourceConfigurationTreeManager, or
            ' the cast throws.
            Dim labeledPropertyGroupPanel As LabeledPropertyGroupPanel = LabeledPropertyGroupPanel.FindLabeledPropertyGroupPanel(DynamicUIControl, group, True)
            CType(DynamicUIControl.TreeManager, ShortStackResourceConfigurationTreeManager).NotifyGroupToolsRefreshRequested(New LabeledPropertyGroupPanelEventArgs(labeledPropertyGroupPanel))
        End Sub
    End Class
End Namespace
