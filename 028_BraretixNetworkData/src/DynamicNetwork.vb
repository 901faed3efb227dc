''' <summary>
''' Two containers, a device folder and a network, each keep a list of sub-folders and a list of
''' devices and expose those lists directly as DeviceFolders and Devices. Both constructors register
''' the two lists with the base object through AddChildList, folders first and devices second.
''' </summary>
Public Class DynamicDeviceFolder
    Inherits DynamicNetworkObject
    Implements IDeviceFolder

    Dim m_DeviceFolders As List(Of IDeviceFolder) = New List(Of IDeviceFolder)
    Dim m_Devices As List(Of IDevice) = New List(Of IDevice)

    ReadOnly Property DeviceFolders() As List(Of IDeviceFolder) Implements Data.INetworkObjectCollection.DeviceFolders
        Get
            Return m_DeviceFolders
        End Get
    End Property

    ReadOnly Property Devices() As List(Of IDevice) Implements Data.INetworkObjectCollection.Devices
        Get
            Return m_Devices
        End Get
    End Property

    Public Sub New()
        Me.New(Nothing)
    End Sub

    Public Sub New(ByVal owner As INetworkObject)
        MyBase.New(owner)
        ' The same list instances that the properties return are registered here, so anything
        ' added through DeviceFolders or Devices lands in the lists the base object holds.
        AddChildList(m_DeviceFolders)
        AddChildList(Me.m_Devices)
    End Sub
End Class

Public Class DynamicNetwork
    Inherits DynamicNetworkObject
    Implements INetwork

    Dim m_DeviceFolders As List(Of IDeviceFolder) = New List(Of IDeviceFolder)
    Dim m_Devices As List(Of IDevice) = New List(Of IDevice)

    ReadOnly Property DeviceFolders() As List(Of IDeviceFolder) Implements Data.INetworkObjectCollection.DeviceFolders
        Get
            Return m_DeviceFolders
        End Get
    End Property

    ReadOnly Property Devices() As List(Of IDevice) Implements Data.INetworkObjectCollection.Devices
        Get
            Return m_Devices
        End Get
    End Property

    Public Sub New()
        Me.New(Nothing)
    End Sub

    Public Sub New(ByVal owner As INetworkObject)
        MyBase.New(owner)
        ' As in the folder, both lists are handed over in the same order, folders before devices.
        AddChildList(m_DeviceFolders)
        AddChildList(Me.m_Devices)
    End Sub
End Class
