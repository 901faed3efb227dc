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

    ''' <summary>
    ''' The device of the given unique identifier in the networks, in their order.
    ''' </summary>
    Public Overridable Function GetDeviceByUniqueIdentifier(uid As String) As IDevice
        For Each network As Network In Networks
            Dim found As IDevice = network.GetDeviceByUniqueIdentifier(uid)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

End Class

Partial Public MustInherit Class Device

    Public MustOverride ReadOnly Property IsEnabledForCommunication As Boolean Implements IDevice.IsEnabledForCommunication

    ''' <summary>
    ''' This device when the identifier is its own; each technology says what identifies a device.
    ''' </summary>
    Public Overridable Function GetDeviceByUniqueIdentifier(uid As String) As IDevice
        Return Nothing
    End Function

    Public MustOverride ReadOnly Property DatabaseFiles As GenericNetworkObjectCollection(Of DatabaseFile) Implements IDatabaseFileContainer.DatabaseFiles

End Class

Partial Public MustInherit Class DeviceFolder

    Public MustOverride ReadOnly Property Devices As GenericNetworkObjectCollection(Of Device) Implements IDeviceContainer.Devices

    Public MustOverride ReadOnly Property DeviceFolders As GenericNetworkObjectCollection(Of DeviceFolder) Implements IDeviceFolderContainer.DeviceFolders

    ''' <summary>
    ''' Searches the folders depth-first, then the devices; the first match wins.
    ''' </summary>
    Public Overridable Function GetDeviceByUniqueIdentifier(uid As String) As IDevice
        For Each folder As DeviceFolder In DeviceFolders
            Dim found As IDevice = folder.GetDeviceByUniqueIdentifier(uid)
            If found IsNot Nothing Then Return found
        Next
        For Each device As Device In Devices
            Dim found As IDevice = device.GetDeviceByUniqueIdentifier(uid)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

End Class

Partial Public MustInherit Class Network

    Public MustOverride ReadOnly Property Devices As GenericNetworkObjectCollection(Of Device) Implements IDeviceContainer.Devices

    Public MustOverride ReadOnly Property DeviceFolders As GenericNetworkObjectCollection(Of DeviceFolder) Implements IDeviceFolderContainer.DeviceFolders

    ''' <summary>
    ''' Searches the folders depth-first, then the devices; the first match wins.
    ''' </summary>
    Public Overridable Function GetDeviceByUniqueIdentifier(uid As String) As IDevice
        For Each folder As DeviceFolder In DeviceFolders
            Dim found As IDevice = folder.GetDeviceByUniqueIdentifier(uid)
            If found IsNot Nothing Then Return found
        Next
        For Each device As Device In Devices
            Dim found As IDevice = device.GetDeviceByUniqueIdentifier(uid)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    Public MustOverride ReadOnly Property DatabaseFiles As GenericNetworkObjectCollection(Of DatabaseFile) Implements IDatabaseFileContainer.DatabaseFiles

End Class
