Imports Braretix.Network.Data.Services

''' <summary>
''' A server giving access to networks of devices.
''' </summary>
Public Interface IObjectServer
    Inherits INetworkObject, IConnectionService

    ''' <summary>
    ''' The key under which access to the server is granted.
    ''' </summary>
    ReadOnly Property AccessKeyValue As String

End Interface

''' <summary>
''' The folders and devices directly under a network or a folder.
''' </summary>
Public Interface INetworkObjectCollection

    ReadOnly Property DeviceFolders() As List(Of IDeviceFolder)

    ReadOnly Property Devices() As List(Of IDevice)

End Interface

Public Interface INetwork
    Inherits INetworkObject, INetworkObjectCollection
End Interface

Public Interface IDeviceFolder
    Inherits INetworkObject, INetworkObjectCollection
End Interface

''' <summary>
''' An entity holding devices.
''' </summary>
Public Interface IDeviceContainer
    Inherits INetworkObject

    ReadOnly Property Devices() As GenericNetworkObjectCollection(Of Device)

End Interface

''' <summary>
''' An entity holding device folders.
''' </summary>
Public Interface IDeviceFolderContainer
    Inherits INetworkObject

    ReadOnly Property DeviceFolders() As GenericNetworkObjectCollection(Of DeviceFolder)

End Interface

''' <summary>
''' Decides which items an owned collection accepts.
''' </summary>
Public Interface IChildObjectCollectionManager

    Function IsChildValidInCollection(Of T As INetworkObject)(ByVal collection As GenericNetworkObjectCollection(Of T), ByVal child As INetworkObject) As Boolean

End Interface
