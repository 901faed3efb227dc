' Keeps an LCD screen's customizable settings on a BACnet resource. A config holder carries the
' settings, and before the device is configured or configuration data is read, the holder is
' turned into the binary AboutPageImage property. When configuring, four bytes of that image are
' compared with the same four bytes read from the controller's file. The base write runs only when
' the device is online and the two values differ. The class also mirrors the project's favorite
' groups into the holder's FavoriteGroups list, keeping names and order in step through list and
' rename events. Save, Cancel, InitChanges and HasChanged manage a cloned backup of the holder
' alongside the base resource's change tracking.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Common.Transform
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Shared
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Serialization.Xml
Imports Braretix.Shared.Tools

Namespace Configuration.Bacnet
<Serializable>
<Description("Lcd Screen")>
<DefaultResourceMode(ResourceMode.SingleIndex Or ResourceMode.SingleResource Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed)>
<ResourceConfigurationInfo("LcdCustomConfig")>
Public Class BacnetLcdScreenCustomizableResource
    Inherits BacnetResource
    Implements ILcdCustomizableResource

    ''' <summary>
    ''' Created on first use by ConfigHolder, and replaced by SetObjectData, SetConfigHolder and
    ''' Cancel; GetObjectData writes it explicitly under "LcdScreenConfigHolder".
    ''' </summary>
    <NonSerialized>
    Private m_ConfigurationHolder As LcdScreenCustomizableConfigHolder

    ''' <summary>
    ''' Snapshot taken by Save and InitChanges and restored by Cancel; HasChanged compares the live
    ''' holder with it.
    ''' </summary>
    <NonSerialized>
    Private m_ConfigurationHolderBackup As LcdScreenCustomizableConfigHolder

    Public Event FavoriteGroupChanged(sender As Object, e As EventArgs)

    ''' <summary>
    ''' Never returns Nothing: an empty holder is created on first access, so BuildImageData and the
    ''' favorite-group handlers use it without checks.
    ''' </summary>
    Public ReadOnly Property ConfigHolder As LcdScreenCustomizableConfigHolder Implements ILcdCustomizableResource.ConfigHolder
        Get
            If m_ConfigurationHolder Is Nothing Then
                m_ConfigurationHolder = New LcdScreenCustomizableConfigHolder()
            End If
            Return m_ConfigurationHolder
        End Get
    End Property

    Private ReadOnly Property AboutPageImage As BinaryProperty
        Get
            Return CType(Properties("AboutPageImage"), BinaryProperty)
        End Get
    End Property

    Public Sub New(index As Integer)
        MyBase.New(index)
    End Sub

    Protected Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub


    ''' <summary>
    ''' The image property is kept out of normal serialization because BuildImageData rebuilds its
    ''' bytes from the holder; Save then records this initial state as the baseline for HasChanged
    ''' and Cancel.
    ''' </summary>
    Protected Overrides Sub InitializeProperties()
        Properties.Add(New BinaryProperty(Me, "AboutPageImage"))
        Me.AboutPageImage.CanBeSerialized = False
        Me.AboutPageImage.AutoPadding = False
        Save()
    End Sub

    ''' <summary>
    ''' The image length comes from the memory map entry "LcdCustomConfig", the same name as the
    ''' class's ResourceConfigurationInfo attribute, so DevicePlatform must be a BacnetPlatform
    ''' whose template has a MemoryMapComponent.
    ''' </summary>
    Protected Overrides Sub InternalSetupResource()
        MyBase.InternalSetupResource()
        Dim memoryMap = CType(CType(DevicePlatform, BacnetPlatform).DeviceTemplate.GetComponent(GetType(MemoryMapComponent)), MemoryMapComponent)

        Me.AboutPageImage.NumberOfBytes = memoryMap.GetEntry("LcdCustomConfig").ElementLength
    End Sub

    ''' <summary>
    ''' Rebuilds the image from the holder first, so the returned data reflects the current
    ''' settings.
    ''' </summary>
    Public Overrides Function GetConfigurationData() As IResourceConfigurationData
        BuildImageData()
        Return MyBase.GetConfigurationData()
    End Function

    Protected Overrides Sub InternalConfigureDevice(platform As Platform)
        BuildImageData()

        ' Bytes 4 to 7 of the freshly built image are read as an Int32 in the configuration
        ' endianness; GetControllerCrc reads the same slice from the device file.
        Dim controllerCrc = BinaryConverter.ToInt32(ArrayTools.GetRange(AboutPageImage.Value,
                                                                        4,
                                                                        4),
                                                    ConfigurationEndianness)

        ' Because of AndAlso, the device file is read only when the device is online; an offline
        ' device is skipped without error, and an equal value means nothing is written.
        If DevicePlatform.DeviceIsOnline AndAlso GetControllerCrc() <> controllerCrc Then
            ' AutoPadding is turned off for the base write and restored in Finally, so the
            ' property's setting is the same afterwards whether or not the write throws.
            Dim backupAutoPadding = AboutPageImage.AutoPadding
            AboutPageImage.AutoPadding = False
            Try
                MyBase.InternalConfigureDevice(platform)
            Finally
                AboutPageImage.AutoPadding = backupAutoPadding
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Moves the three list subscriptions from the old manager's favorite groups to the new
    ''' manager's, so the holder follows only the current manager; the sync then adds entries for
    ''' groups that already exist.
    ''' </summary>
    Protected Overrides Sub OnResourceManagerChanged(oldManager As ResourceManager, newManager As ResourceManager)
        MyBase.OnResourceManagerChanged(oldManager, newManager)

        If oldManager IsNot Nothing Then
            RemoveHandler oldManager.Favorites.Groups.Inserted, AddressOf OnFavoritesGroupAdded
            RemoveHandler oldManager.Favorites.Groups.Removed, AddressOf OnFavoritesGroupRemoved
            RemoveHandler oldManager.Favorites.Groups.Moved, AddressOf OnFavoritesGroupMoved
        End If

        If newManager IsNot Nothing Then
            AddHandler newManager.Favorites.Groups.Inserted, AddressOf OnFavoritesGroupAdded
            AddHandler newManager.Favorites.Groups.Removed, AddressOf OnFavoritesGroupRemoved
            AddHandler newManager.Favorites.Groups.Moved, AddressOf OnFavoritesGroupMoved

            'synchronize existing favorite groups with the favorite groups config holder
            SynchronizeFavoritesGroups()
        End If
    End Sub

    ''' <summary>
    ''' Adds a holder entry only when none has the same name, so duplicate names share one entry;
    ''' the rename handler is attached to each inserted group.
    ''' </summary>
    Private Sub OnFavoritesGroupAdded(sender As Object, e As PowerListEventArgs(Of FavoriteGroup))
        If FindFavoriteGroupInfo(e.Element.Name.Value) Is Nothing Then
            ConfigHolder.FavoriteGroups.Add(New LcdScreenFavoriteGroupInfo(e.Element.Name.Value))
        End If
        AddHandler e.Element.Name.ValueChanged, AddressOf OnFavoritesGroupRenamed

        RaiseEvent FavoriteGroupChanged(Me, e)
    End Sub

    ''' <summary>
    ''' If the new name already has an entry, the entry for the old name is dropped rather than
    ''' renamed, keeping one entry per name. Example: renaming A to B while B already has an entry
    ''' leaves only B's entry.
    ''' </summary>
    Private Sub OnFavoritesGroupRenamed(sender As Object, e As PropertyValueChangedEventArgs)
        Dim groupInfo = FindFavoriteGroupInfo(CStr(e.OldValue))
        If FindFavoriteGroupInfo(CStr(e.NewValue)) IsNot Nothing Then
            'a group with the same name already exists in the config holder
            'remove the group info element
            ConfigHolder.FavoriteGroups.Remove(groupInfo)
        ElseIf groupInfo IsNot Nothing Then
            'rename the group info element
            groupInfo.GroupName = CStr(e.NewValue)
        End If
        RaiseEvent FavoriteGroupChanged(Me, e)
    End Sub

    ''' <summary>
    ''' Detaching the rename handler stops a removed group from changing the holder.
    ''' </summary>
    Private Sub OnFavoritesGroupRemoved(sender As Object, e As PowerListEventArgs(Of FavoriteGroup))
        Dim groupInfo = FindFavoriteGroupInfo(e.Element.Name.Value)
        If groupInfo IsNot Nothing Then
            ConfigHolder.FavoriteGroups.Remove(groupInfo)
        End If
        RemoveHandler e.Element.Name.ValueChanged, AddressOf OnFavoritesGroupRenamed

        RaiseEvent FavoriteGroupChanged(Me, e)
    End Sub

    Private Sub OnFavoritesGroupMoved(sender As Object, e As PowerListMoveEventArgs(Of FavoriteGroup))
        MoveFavorite(e.CurrentIndex, e.NewIndex)

        RaiseEvent FavoriteGroupChanged(Me, e)
    End Sub

    ''' <summary>
    ''' Removes the entry and then reinserts it; an index at or past the end of the shortened list
    ''' appends. Example: with 3 entries, moving index 0 to 2 leaves 2 entries after the removal,
    ''' then 2 &gt;= 2, so the entry is appended.
    ''' </summary>
    Private Sub MoveFavorite(currentIndex As Integer, newIndex As Integer)
        Dim info = ConfigHolder.FavoriteGroups(currentIndex)
        ConfigHolder.FavoriteGroups.RemoveAt(currentIndex)
        If newIndex >= ConfigHolder.FavoriteGroups.Count Then
            ConfigHolder.FavoriteGroups.Add(info)
        Else
            ConfigHolder.FavoriteGroups.Insert(newIndex, info)
        End If
    End Sub

    ''' <summary>
    ''' Linear, case-sensitive ordinal match on GroupName that returns the first match or Nothing.
    ''' </summary>
    Private Function FindFavoriteGroupInfo(groupName As String) As LcdScreenFavoriteGroupInfo
        For i = 0 To ConfigHolder.FavoriteGroups.Count - 1
            If String.Equals(ConfigHolder.FavoriteGroups(i).GroupName, groupName) Then
                Return ConfigHolder.FavoriteGroups(i)
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Removing each handler before adding it means repeated calls leave one rename subscription
    ''' per group instead of stacking them. Holder entries for groups that no longer exist are not
    ''' removed here.
    ''' </summary>
    Private Sub SynchronizeFavoritesGroups()
        For Each group In ResourceManager.Favorites.Groups
            If FindFavoriteGroupInfo(group.Name.Value) Is Nothing Then
                ConfigHolder.FavoriteGroups.Add(New LcdScreenFavoriteGroupInfo(group.Name.Value))
            End If
            RemoveHandler group.Name.ValueChanged, AddressOf OnFavoritesGroupRenamed
            AddHandler group.Name.ValueChanged, AddressOf OnFavoritesGroupRenamed
        Next
    End Sub

    Private Sub SortFavoritesGroups()
        SortFavoritesGroups(Project)
    End Sub

    ''' <summary>
    ''' Moves each matching holder entry to the index of its group in the project list. Example:
    ''' groups [X, Y] with holder [Y, X]: at i=0, X moves from 1 to 0, giving [X, Y]; at i=1, Y
    ''' moves from 1 to 1, so nothing changes.
    ''' </summary>
    Private Sub SortFavoritesGroups(prj As Project)
        Dim groups = prj.ResourceManager.Favorites.Groups
        For i = 0 To groups.Count - 1
            Dim favoriteGroup = groups(i)
            Dim groupInfo = FindFavoriteGroupInfo(favoriteGroup.Name.Value)
            If groupInfo IsNot Nothing Then
                MoveFavorite(ConfigHolder.FavoriteGroups.IndexOf(groupInfo), i)
            End If
        Next
    End Sub

    Private Function GetControllerCrc() As Integer
        ' The memory-map entry name is taken from the first ResourceConfigurationInfo attribute on
        ' the runtime type; inherited attributes are included.
        Dim attributes = CType(Me.GetType.GetCustomAttributes(GetType(ResourceConfigurationInfoAttribute), True)(0), ResourceConfigurationInfoAttribute)
        Dim entry = CType(CType(DevicePlatform, BacnetPlatform).DeviceTemplate.GetComponent(GetType(MemoryMapComponent)), MemoryMapComponent).GetEntry(attributes.ComponentName)

        ' Reads 4 bytes at the entry's file offset plus 4 from the device file through the
        ' device's BACnet service, matching the slice taken from the local image.
        Dim crcOffset = entry.FileOffset + 4
        Dim crcSize = 4
        Return BinaryConverter.ToInt32(CType(DevicePlatform.Device, INetworkObject).GetService(Of IBacnetService)().GetObject(Of DeviceFile)(entry.FileId).ReadFile(crcOffset, crcSize, True), ConfigurationEndianness)
    End Function

    Private Sub BuildImageData()
        Dim imageData As Byte() = ConfigHolder.GetAboutPageImageBinaryData()

        ' A holder that yields no data gives an empty array rather than Nothing as the property
        ' value.
        If imageData Is Nothing Then
            Me.AboutPageImage.Value = New Byte() {}
        Else
            Me.AboutPageImage.Value = imageData
        End If
    End Sub

    ''' <summary>
    ''' Besides the holder, a security XML is attached as an OuterableObject with the path
    ''' Info\FavoritesGroupsSecurity.xml, but only when the holder uses passwords.
    ''' </summary>
    Protected Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
        MyBase.GetObjectData(info, context)
        info.AddValue("LcdScreenConfigHolder", ConfigHolder)
        If ConfigHolder.UsePasswords Then
            info.AddValue("FavoritesGroupsSecurity", New OuterableObject("Info\FavoritesGroupsSecurity.xml", ConfigHolder.GetFavoritesGroupsSecurityXml()))
        End If
    End Sub

    Protected Overrides Sub SetObjectData(info As SerializationInfo)
        MyBase.SetObjectData(info)
        ' Only the holder is restored here; the backup stays empty until InitChanges runs in
        ' OnDeserializationProcessCompleted.
        m_ConfigurationHolder = CType(info.GetValue("LcdScreenConfigHolder", GetType(LcdScreenCustomizableConfigHolder)), LcdScreenCustomizableConfigHolder)
    End Sub

    ''' <summary>
    ''' After loading, subscribes to the project's favorite group list, syncs and sorts the holder
    ''' to match, then takes the backup so the sync and sort do not count as changes. Without a
    ''' project, none of this happens.
    ''' </summary>
    Protected Overrides Sub OnDeserializationProcessCompleted(context As DeserializationStreamingContext)
        MyBase.OnDeserializationProcessCompleted(context)
        If Project IsNot Nothing Then
            AddHandler Project.ResourceManager.Favorites.Groups.Inserted, AddressOf OnFavoritesGroupAdded
            AddHandler Project.ResourceManager.Favorites.Groups.Removed, AddressOf OnFavoritesGroupRemoved
            AddHandler Project.ResourceManager.Favorites.Groups.Moved, AddressOf OnFavoritesGroupMoved

            'synchronize existing favorite groups with the favorite groups config holder
            SynchronizeFavoritesGroups()
            SortFavoritesGroups()

            InitChanges()
        End If
    End Sub

    ''' <summary>
    ''' The target gets a clone, so later edits to either holder leave the other untouched; targets
    ''' that are not ILcdCustomizableResource get only the base copy.
    ''' </summary>
    Public Overrides Sub CopyTo(resource As ConfigurableResource)
        MyBase.CopyTo(resource)

        If TypeOf resource Is ILcdCustomizableResource Then
            CType(resource, ILcdCustomizableResource).SetConfigHolder(Me.ConfigHolder.Clone())
        End If
    End Sub

    Private Sub ILcdCustomizableResource_SetConfigHolder(holder As LcdScreenCustomizableConfigHolder) Implements ILcdCustomizableResource.SetConfigHolder
        m_ConfigurationHolder = holder
    End Sub

    ''' <summary>
    ''' Deletes this resource when a removed relation points to it; the base implementation is not
    ''' called.
    ''' </summary>
    Protected Friend Overrides Sub NotifyRelationRemoved(relation As ResourceRelationship)
        If relation IsNot Nothing AndAlso relation.ToResource Is Me Then
            relation.ToResource.Delete()
        End If
    End Sub

    ''' <summary>
    ''' The holder is cloned before the base save; if the holder was never created, no snapshot is
    ''' taken.
    ''' </summary>
    Public Overrides Sub Save()
        If m_ConfigurationHolder IsNot Nothing Then
            m_ConfigurationHolderBackup = m_ConfigurationHolder.Clone()
        End If
        MyBase.Save()
    End Sub

    Public Overrides Sub Cancel()
        If m_ConfigurationHolderBackup IsNot Nothing Then
            ' A clone of the backup is restored, so later edits to ConfigHolder do not change
            ' the backup.
            m_ConfigurationHolder = m_ConfigurationHolderBackup.Clone()
        End If
        MyBase.Cancel()
    End Sub

    ''' <summary>
    ''' The holder comparison runs first; the base check runs only when the holder matches its
    ''' backup.
    ''' </summary>
    Public Overrides Function HasChanged() As Boolean
        Return (Me.ConfigHolder.IsDifferent(m_ConfigurationHolderBackup) OrElse MyBase.HasChanged())
    End Function

    ''' <summary>
    ''' Takes the same holder snapshot as Save without calling the base Save.
    ''' </summary>
    Public Sub InitChanges() Implements ILcdCustomizableResource.InitChanges
        'memorise the current state of the configurable resource before modifications
        If m_ConfigurationHolder IsNot Nothing Then
            m_ConfigurationHolderBackup = m_ConfigurationHolder.Clone()
        End If
    End Sub
End Class

End Namespace
