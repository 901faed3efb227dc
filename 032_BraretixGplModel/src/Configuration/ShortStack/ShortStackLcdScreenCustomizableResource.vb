' Models an LCD screen resource whose settings live in a separate config holder rather than the
' property list. The holder keeps a list of favorite-group entries, matched by name to the
' resource manager's favorite groups and kept in step through list insert, remove and move events
' and per-group rename handlers; each change raises FavoriteGroupChanged. Before configuration
' data is produced or written, the holder's about-page image bytes are copied into the
' AboutPageImage binary property. A device write is skipped when the controller's stored CRC
' equals the CRC inside those bytes. The holder has its own backup for Save, Cancel and
' HasChanged, and is serialized under its own key.
Imports System.Runtime.Serialization
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports System.ComponentModel
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Serialization.Xml
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data
Imports Braretix.Shared.Tools

Namespace Configuration.ShortStack
    <Serializable(), Description("Lcd Screen")> _
    <DefaultResourceMode(ResourceMode.SingleIndex Or ResourceMode.SingleResource Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed Or ResourceMode.Dynamic)> _
    <ResourceConfigurationInfo("LcdCustomConfig")> _
    Public Class ShortStackLcdScreenCustomizableResource
        Inherits ShortStackResource
        Implements ILcdCustomizableResource

        ''' <summary>
        ''' Not field-serialized; GetObjectData writes it under "LcdScreenConfigHolder" and
        ''' SetObjectData restores it.
        ''' </summary>
        <NonSerialized()> _
        Private m_ConfigurationHolder As LcdScreenCustomizableConfigHolder

        ''' <summary>
        ''' Taken by Save and InitChanges and restored by Cancel; HasChanged compares against it. It
        ''' stays Nothing until one of those runs.
        ''' </summary>
        <NonSerialized()> _
        Private m_ConfigurationHolderBackup As LcdScreenCustomizableConfigHolder

        Public ReadOnly Property ConfigHolder As LcdScreenCustomizableConfigHolder Implements ILcdCustomizableResource.ConfigHolder
            Get
                ' Created on first access, so callers of ConfigHolder never get Nothing.
                If m_ConfigurationHolder Is Nothing Then
                    m_ConfigurationHolder = New LcdScreenCustomizableConfigHolder()
                End If

                Return m_ConfigurationHolder
            End Get
        End Property

        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Initializes the object's properties.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            Properties.Add(New BinaryProperty(Me, "AboutPageImage"))
            ' BuildImageData regenerates the value from the holder before each use.
            AboutPageImage.CanBeSerialized = False
            AboutPageImage.AutoPadding = False

            Save()
        End Sub

        Private ReadOnly Property AboutPageImage As BinaryProperty
            Get
                Return CType(Properties("AboutPageImage"), BinaryProperty)
            End Get
        End Property

        Protected Overrides Sub InternalSetupResource()
            MyBase.InternalSetupResource()

            Dim entry As MemoryMapEntry = CType(DirectCast(DevicePlatform, ShortStackPlatform).DeviceTemplate.GetComponent(GetType(MemoryMapComponent)), MemoryMapComponent).GetEntry("LcdCustomConfig")
            ' Fixes the property length to the element length of the "LcdCustomConfig" entry, the
            ' same entry GetControllerCrc reads from.
            AboutPageImage.NumberOfBytes = entry.ElementLength
        End Sub

        Protected Overrides Sub OnResourceManagerChanged(ByVal oldManager As ResourceManager, ByVal newManager As ResourceManager)
            MyBase.OnResourceManagerChanged(oldManager, newManager)

            ' Handlers are detached from the old manager so groups it owns stop affecting this
            ' resource.
            If oldManager IsNot Nothing Then
                RemoveHandler oldManager.Favorites.Groups.Inserted, AddressOf OnFavoritesGroupAdded
                RemoveHandler oldManager.Favorites.Groups.Removed, AddressOf OnFavoritesGroupRemoved
                RemoveHandler oldManager.Favorites.Groups.Moved, AddressOf OnFavoritesGroupMoved
            End If

            If newManager IsNot Nothing Then
                AddHandler newManager.Favorites.Groups.Inserted, AddressOf OnFavoritesGroupAdded
                AddHandler newManager.Favorites.Groups.Removed, AddressOf OnFavoritesGroupRemoved
                AddHandler newManager.Favorites.Groups.Moved, AddressOf OnFavoritesGroupMoved

                ' Adds entries for any groups that do not have one yet; it never removes entries.
                SynchronizeFavoritesGroups()
            End If
        End Sub

        Private Sub OnFavoritesGroupAdded(ByVal sender As Object, ByVal e As PowerListEventArgs(Of FavoriteGroup))
            ' An entry is added only when none has that name, so names are not duplicated.
            If FindFavoriteGroupInfo(e.Element.Name.Value) Is Nothing Then
                ConfigHolder.FavoriteGroups.Add(New LcdScreenFavoriteGroupInfo(e.Element.Name.Value))
            End If

            ' The rename handler is attached even when an entry already existed.
            AddHandler e.Element.Name.ValueChanged, AddressOf OnFavoritesGroupRenamed

            RaiseEvent FavoriteGroupChanged(Me, e)
        End Sub

        Private Sub OnFavoritesGroupRenamed(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
            Dim groupInfo As LcdScreenFavoriteGroupInfo
            ' If the new name already has an entry, the old-name entry is dropped, which merges
            ' them. Otherwise it is renamed in place. For groups A and B, renaming A to B leaves a
            ' single B entry.
            groupInfo = FindFavoriteGroupInfo(CStr(e.OldValue))
            If FindFavoriteGroupInfo(CStr(e.NewValue)) IsNot Nothing Then
                ConfigHolder.FavoriteGroups.Remove(groupInfo)
            ElseIf groupInfo IsNot Nothing Then
                groupInfo.GroupName = CStr(e.NewValue)
            End If

            RaiseEvent FavoriteGroupChanged(Me, e)
        End Sub

        Private Sub OnFavoritesGroupRemoved(ByVal sender As Object, ByVal e As PowerListEventArgs(Of FavoriteGroup))
            Dim info As LcdScreenFavoriteGroupInfo = FindFavoriteGroupInfo(e.Element.Name.Value)

            If info IsNot Nothing Then
                ConfigHolder.FavoriteGroups.Remove(info)
            End If
            ' Detached even when no entry was found for the group.
            RemoveHandler e.Element.Name.ValueChanged, AddressOf OnFavoritesGroupRenamed

            RaiseEvent FavoriteGroupChanged(Me, e)
        End Sub

        Public Event FavoriteGroupChanged(ByVal sender As Object, ByVal e As EventArgs)

        Private Sub OnFavoritesGroupMoved(ByVal sender As Object, ByVal e As PowerListMoveEventArgs(Of FavoriteGroup))
            ' Relies on the holder's list being in the same order as the manager's groups, so the
            ' same indices apply.
            MoveFavorite(e.CurrentIndex, e.NewIndex)

            RaiseEvent FavoriteGroupChanged(Me, e)
        End Sub

        Private Sub MoveFavorite(ByVal currentIndex As Integer, ByVal newIndex As Integer)
            ' Removes the entry, then reinserts it; an index at or past the shrunken count appends
            ' it. Moving 0 to 2 in three entries leaves a count of 2, so the entry is appended
            ' last.
            Dim extTypeInfo As LcdScreenFavoriteGroupInfo = ConfigHolder.FavoriteGroups(currentIndex)
            ConfigHolder.FavoriteGroups.RemoveAt(currentIndex)

            If newIndex >= ConfigHolder.FavoriteGroups.Count Then
                ConfigHolder.FavoriteGroups.Add(extTypeInfo)
            Else
                ConfigHolder.FavoriteGroups.Insert(newIndex, extTypeInfo)
            End If
        End Sub

        Private Function FindFavoriteGroupInfo(ByVal groupName As String) As LcdScreenFavoriteGroupInfo
            ' Case-sensitive ordinal comparison; the first entry with that name is returned.
            For i As Integer = 0 To ConfigHolder.FavoriteGroups.Count - 1
                If String.Equals(ConfigHolder.FavoriteGroups(i).GroupName, groupName) Then
                    Return ConfigHolder.FavoriteGroups(i)
                End If
            Next

            Return Nothing
        End Function

        Private Sub SynchronizeFavoritesGroups()
            For Each group As FavoriteGroup In ResourceManager.Favorites.Groups
                If FindFavoriteGroupInfo(group.Name.Value) Is Nothing Then
                    ConfigHolder.FavoriteGroups.Add(New LcdScreenFavoriteGroupInfo(group.Name.Value))
                End If
                ' Removing before adding keeps at most one rename subscription per group when sync
                ' runs again after a manager change or deserialization.
                RemoveHandler group.Name.ValueChanged, AddressOf OnFavoritesGroupRenamed
                AddHandler group.Name.ValueChanged, AddressOf OnFavoritesGroupRenamed
            Next
        End Sub

        Private Sub SortFavoritesGroups()
            SortFavoritesGroups(Project)
        End Sub

        ''' <summary>
        ''' Moves the entry for the group at position i to index i; entries without a group fall
        ''' behind. For holder C,A,B and groups A,B,C: A moves to 0, giving A,C,B; then B moves to
        ''' 1, giving A,B,C.
        ''' </summary>
        Private Sub SortFavoritesGroups(ByVal prj As Project)
            Dim collection As FavoriteGroupCollection = prj.ResourceManager.Favorites.Groups
            For i As Integer = 0 To collection.Count - 1
                Dim realGroup As FavoriteGroup = collection(i)
                Dim currentGroup As LcdScreenFavoriteGroupInfo = FindFavoriteGroupInfo(realGroup.Name.Value)
                If currentGroup IsNot Nothing Then
                    MoveFavorite(ConfigHolder.FavoriteGroups.IndexOf(currentGroup), i)
                End If
            Next
        End Sub

        Public Overrides Function GetConfigurationData() As IResourceConfigurationData
            ' Refreshes the image first, so the returned data reflects the current holder.
            BuildImageData()

            Return MyBase.GetConfigurationData()
        End Function

        Protected Overrides Sub InternalConfigureDevice(ByVal platform As Platform)
            BuildImageData()

            ' Bytes 4 to 7 of the image hold its CRC in ConfigurationEndianness, so the image must
            ' be at least 8 bytes long.
            Dim aboutImageCRC As Integer = BinaryConverter.ToInt32(ArrayTools.GetRange(AboutPageImage.Value, 4, 4), ConfigurationEndianness)

            ' When offline, nothing is written and no error is raised.
            If DevicePlatform.DeviceIsOnline Then
                If GetControllerCrc() <> aboutImageCRC Then
                    ' AutoPadding is off during the base write and restored in Finally, even if
                    ' the write throws.
                    Dim currentAutopaddingValue As Boolean = AboutPageImage.AutoPadding
                    AboutPageImage.AutoPadding = False
                    Try
                        MyBase.InternalConfigureDevice(platform)
                    Finally
                        AboutPageImage.AutoPadding = currentAutopaddingValue
                    End Try
                End If
            End If
        End Sub

        Private Function GetControllerCrc() As Integer
            ' Uses this type's ResourceConfigurationInfo attribute ("LcdCustomConfig") to find the
            ' memory-map entry, then reads 4 bytes at offset plus 4, the same place the image
            ' keeps its CRC.
            Dim configInfoAttribute As ResourceConfigurationInfoAttribute = CType(MyBase.GetType().GetCustomAttributes(GetType(ResourceConfigurationInfoAttribute), True)(0), ResourceConfigurationInfoAttribute)

            Dim fileId As MemoryMapEntry = CType(DirectCast(DevicePlatform, ShortStackPlatform).DeviceTemplate.GetComponent(GetType(MemoryMapComponent)), MemoryMapComponent).GetEntry(configInfoAttribute.ComponentName)
            Dim offset As Integer = CInt(fileId.FileOffset + 4)

            Return BinaryConverter.ToInt32(DevicePlatform.Device.GetService(Of ILonService).ReadFtpFile(fileId.FileId, offset, 4), ConfigurationEndianness)
        End Function

        Private Sub BuildImageData()
            Dim data As Byte() = ConfigHolder.GetAboutPageImageBinaryData()
            If data Is Nothing Then
                ' A Nothing result becomes an empty array, so the property value is never Nothing.
                AboutPageImage.Value = New Byte() {}
            Else
                AboutPageImage.Value = data
            End If
        End Sub

        ''' <summary>
        ''' Serializes the object's data.
        ''' </summary>
        ''' <param name="info">The SerializationInfo to populate with data. </param>
        ''' <param name="context">The destination for this serialization.</param>
        Protected Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            'Serialize the Base Class
            MyBase.GetObjectData(info, context)

            info.AddValue("LcdScreenConfigHolder", ConfigHolder)

            If ConfigHolder.UsePasswords Then
                ' Written only when UsePasswords is set, as an OuterableObject at the path
                ' "Info\FavoritesGroupsSecurity.xml".
                info.AddValue("FavoritesGroupsSecurity", New OuterableObject("Info\FavoritesGroupsSecurity.xml", ConfigHolder.GetFavoritesGroupsSecurityXml()))
            End If
        End Sub

        Protected Overrides Sub SetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo)
            MyBase.SetObjectData(info)
            ' The backup stays Nothing until InitChanges runs after deserialization.
            m_ConfigurationHolder = CType(info.GetValue("LcdScreenConfigHolder", GetType(LcdScreenCustomizableConfigHolder)), LcdScreenCustomizableConfigHolder)
        End Sub

        Protected Overrides Sub OnDeserializationProcessCompleted(ByVal context As DeserializationStreamingContext)
            MyBase.OnDeserializationProcessCompleted(context)

            If Project IsNot Nothing Then
                ' Subscribes through the Project's manager, then syncs and sorts. InitChanges
                ' makes the loaded state the baseline, so HasChanged compares later edits against
                ' it.
                AddHandler Project.ResourceManager.Favorites.Groups.Inserted, AddressOf OnFavoritesGroupAdded
                AddHandler Project.ResourceManager.Favorites.Groups.Removed, AddressOf OnFavoritesGroupRemoved
                AddHandler Project.ResourceManager.Favorites.Groups.Moved, AddressOf OnFavoritesGroupMoved

                SynchronizeFavoritesGroups()
                SortFavoritesGroups()

                InitChanges()
            End If
        End Sub

        Protected Friend Overrides Sub NotifyRelationRemoved(ByVal relation As ResourceRelationship)
            If relation IsNot Nothing Then
                ' Deletes itself only when it is the target of the removed relation; the base
                ' handler is not called.
                If relation.ToResource Is Me Then
                    relation.ToResource.Delete()
                End If
            End If
        End Sub

        Public Overrides Sub CopyTo(ByVal resource As ConfigurableResource)
            MyBase.CopyTo(resource)

            If TypeOf resource Is ILcdCustomizableResource Then
                ' The target receives the holder's Clone, not this instance.
                CType(resource, ILcdCustomizableResource).SetConfigHolder(ConfigHolder.Clone())
            End If
        End Sub

        Private Sub SetConfigHolder(ByVal holder As LcdScreenCustomizableConfigHolder) Implements ILcdCustomizableResource.SetConfigHolder
            m_ConfigurationHolder = holder
        End Sub

#Region "Init/Save/Cancel"
        Public Overrides Sub Save()
            If m_ConfigurationHolder IsNot Nothing Then
                ' The backup is taken through Clone before the base Save, and only when a holder
                ' has been created.
                m_ConfigurationHolderBackup = m_ConfigurationHolder.Clone()
            End If

            MyBase.Save()
        End Sub

        Public Overrides Sub Cancel()
            If m_ConfigurationHolderBackup IsNot Nothing Then
                ' Restores a clone of the backup, so the backup stays intact for a further Cancel.
                m_ConfigurationHolder = m_ConfigurationHolderBackup.Clone()
            End If

            MyBase.Cancel()
        End Sub

        Public Overrides Function HasChanged() As Boolean
            Return ConfigHolder.IsDifferent(m_ConfigurationHolderBackup) OrElse MyBase.HasChanged()
        End Function

        ''' <summary>
        ''' Sets the holder baseline without calling the base Save.
        ''' </summary>
        Public Sub InitChanges() Implements ILcdCustomizableResource.InitChanges
            If m_ConfigurationHolder IsNot Nothing Then
                m_ConfigurationHolderBackup = m_ConfigurationHolder.Clone()
            End If
        End Sub
#End Region
    End Class
End Namespace
