' Describes a BACnet object by its device and object identity. It also tests whether the object
' has a priority table or a given property, configures the device for a platform, and returns that
' platform. HasPriorityTable takes a BacnetObjectPriorityTableCheckMethod that selects how the
' check is made.
Imports Braretix.Network.Data.Bacnet

Namespace Configuration.Bacnet
Public Interface IBacnetObjectInfoProvider

    ReadOnly Property DisplayName As String
    ReadOnly Property IsRemote As Boolean
    ReadOnly Property DeviceInstance As Integer
    ReadOnly Property ObjectType As ObjectType
    ReadOnly Property ObjectInstance As Integer

    Function GetObjectIdentifier() As ObjectIdentifier
    Function HasPriorityTable(remoteOption As BacnetObjectPriorityTableCheckMethod) As Boolean
    Function HasPropertyIdentifier(propertyId As PropertyIdentifier) As Boolean
    Sub ConfigureDevice(platform As Platforms.Platform)
    Function GetDevicePlatform() As Platforms.Platform
    Function IsOperableConfiguration() As Boolean

End Interface
End Namespace
