' Represents a device folder in the AX network tree that keeps its own name and handle and exposes
' devices and subfolders as two collections built with AX loaders. Each constructor creates both
' collections, the device one with a folder-type device loader and the subfolder one with a
' folder-collection loader, and adds each to SubObjects. The XML constructor also reads the handle
' and name from attributes of the given node. Calling RemoveDevice always throws.
Imports Braretix.Network.Data.Lon.ComponentModel
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Xml

Namespace Lon.AX
    ''' <seealso cref="Braretix.Network.Data.Lon.DeviceFolder" />
    ''' <seealso cref="IAXEntity" />
    Public Class AXDeviceFolder
        Inherits LonDeviceFolder
        Implements IAXEntity

        ' Fields the members below read and write.
        Private m_DeviceFolders As GenericNetworkObjectCollection(Of DeviceFolder)
        Private m_Devices As GenericNetworkObjectCollection(Of Device)
        Private m_Handle As String
        Private m_Name As String


        ''' <summary>
        ''' Backed only by m_Name, which the owner-only constructor never assigns, so a folder built
        ''' that way has no name until one is set here.
        ''' </summary>
        Public Overrides Property Name As String
            Get
                Return Me.m_Name
            End Get
            Set(value As String)
                Me.m_Name = value
            End Set
        End Property

        Public ReadOnly Property Handle As String
            Get
                ' The handle is empty for folders built with the owner-only constructor.
                Return Me.m_Handle
            End Get
        End Property

        ''' <summary>
        ''' Returns the collection created in the constructor; the field is only ever assigned
        ''' there, so callers always get the same instance.
        ''' </summary>
        Public Overrides ReadOnly Property Devices As GenericNetworkObjectCollection(Of Device)
            Get
                Return Me.m_Devices
            End Get
        End Property

        Public Overrides ReadOnly Property DeviceFolders As GenericNetworkObjectCollection(Of DeviceFolder)
            Get
                Return Me.m_DeviceFolders
            End Get
        End Property

        Public Sub New(ByVal owner As IDeviceFolderContainer)
            MyBase.New(owner)
            ' Both constructors register devices and subfolders as loader-backed collections in
            ' SubObjects.
            Dim dcl As New AXDeviceCollectionLoader(AXDeviceCollectionLoaderType.Folder)

            ' Me is passed as the collection's owner, and the same instance is also added to
            ' SubObjects.
            Me.m_Devices = New GenericNetworkObjectCollection(Of Device)(Me, "Devices", dcl)
            Me.SubObjects.Add(Me.m_Devices)

            Dim dfl As New AXDeviceFolderCollectionLoader()


            Me.m_DeviceFolders = New GenericNetworkObjectCollection(Of DeviceFolder)(Me, "DeviceFolders", dfl)
            Me.SubObjects.Add(Me.m_DeviceFolders)
        End Sub
        Public Sub New(ByVal owner As IDeviceFolderContainer, ByVal xmlNode As System.Xml.XmlNode)
            MyBase.New(owner)
            ' Attribute names come from the descriptions of NetworkTreeBuildOptions members. A
            ' missing attribute yields an empty string.
            Me.m_Handle = XmlTools.GetAttributeValue(EnumTools.GetEnumMemberDescription(GetType(NetworkTreeBuildOptions), NetworkTreeBuildOptions.Handle), xmlNode, String.Empty)
            ' Read from the same node as the handle, so a node lacking both attributes yields a
            ' folder whose handle and name are both empty strings.
            Me.m_Name = XmlTools.GetAttributeValue(EnumTools.GetEnumMemberDescription(GetType(NetworkTreeBuildOptions), NetworkTreeBuildOptions.Name), xmlNode, String.Empty)

            Dim dcl As New AXDeviceCollectionLoader(AXDeviceCollectionLoaderType.Folder)

            Me.m_Devices = New GenericNetworkObjectCollection(Of Device)(Me, "Devices", dcl)
            Me.SubObjects.Add(Me.m_Devices)

            Dim dfl As New AXDeviceFolderCollectionLoader()
            Me.m_DeviceFolders = New GenericNetworkObjectCollection(Of DeviceFolder)(Me, "DeviceFolders", dfl)
            Me.SubObjects.Add(Me.m_DeviceFolders)
        End Sub

        ''' <summary>
        ''' Throws for any argument, including a device held in Devices.
        ''' </summary>
        Public Overrides Sub RemoveDevice(ByVal device As LonDevice)
            ' Removing devices is not supported here.
            Throw New NotSupportedException()
        End Sub

    End Class
End Namespace
