' Members of the base network classes that their subclasses override and the interfaces ask for.

Partial Public MustInherit Class DataObjectServer

    Public MustOverride ReadOnly Property IsOpen As Boolean Implements Services.IConnectionService.IsOpen

    ''' <summary>
    ''' A server is always enabled for communication; whether it is open is told by IsOpen.
    ''' </summary>
    Private ReadOnly Property IsEnabledForCommunication As Boolean Implements Services.IConnectionService.IsEnabledForCommunication
        Get
            Return True
        End Get
    End Property

    Public MustOverride ReadOnly Property DatabaseFiles As GenericNetworkObjectCollection(Of DatabaseFile) Implements IDatabaseFileContainer.DatabaseFiles

End Class

Partial Public MustInherit Class Device

    Public MustOverride ReadOnly Property IsEnabledForCommunication As Boolean

    Public MustOverride ReadOnly Property DatabaseFiles As GenericNetworkObjectCollection(Of DatabaseFile) Implements IDatabaseFileContainer.DatabaseFiles

End Class

Partial Public MustInherit Class DeviceFolder

    Public MustOverride ReadOnly Property Devices As GenericNetworkObjectCollection(Of Device) Implements IDeviceContainer.Devices

    Public MustOverride ReadOnly Property DeviceFolders As GenericNetworkObjectCollection(Of DeviceFolder) Implements IDeviceFolderContainer.DeviceFolders

End Class

Partial Public MustInherit Class Network

    Public MustOverride ReadOnly Property Devices As GenericNetworkObjectCollection(Of Device) Implements IDeviceContainer.Devices

    Public MustOverride ReadOnly Property DeviceFolders As GenericNetworkObjectCollection(Of DeviceFolder) Implements IDeviceFolderContainer.DeviceFolders

    Public MustOverride ReadOnly Property DatabaseFiles As GenericNetworkObjectCollection(Of DatabaseFile) Implements IDatabaseFileContainer.DatabaseFiles

End Class
