#Region "Imports"

Imports System.Xml
Imports Braretix.Network.Data.BcpProtocol.v3.Database
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Xml

#End Region

''' <summary>
''' The constructors the object server and the handled-object loader build devices with.
''' </summary>
Partial Public Class BacnetDevice

#Region "Constructor"

	''' <summary>
	''' The handled-object loader creates devices through Activator with this (owner, handle,
	''' nodeInfo) signature. The device's network properties come from the server's network tree
	''' read from this device's handle.
	''' </summary>
	Public Sub New(owner As IDeviceContainer, handle As String, nodeInfo As GetNodeInfoSuccessResponse)
		MyBase.New(owner)
		Me.m_Handle = handle

		Dim server As BacnetObjectServer = TryCast(Me.ObjectServer, BacnetObjectServer)
		If server IsNot Nothing AndAlso server.IsOpen Then
			Dim tree As New XmlDocument()
			tree.XmlResolver = Nothing
			tree.LoadXml(server.GetNetworkTree(DatabaseTreeBuildMode.Recursive, handle, NetworkTreeBuildOptions.All))
			Dim deviceNode As XmlNode = tree.SelectSingleNode("//Dev")
			If deviceNode IsNot Nothing Then Me.ReadXmlNode(deviceNode)
		End If
		' The node info name, when given, is the one the database shows.
		If nodeInfo IsNot Nothing Then Me.m_Name = nodeInfo.ObjectName

		Me.InitializeCollections()
		Me.AddService(Me)
		' The device is reached through the BCP server: the server's connection is the device's.
		Me.AddService(Me.ObjectServer)
	End Sub

	''' <summary>
	''' Builds a device from its "Dev" node of the network tree.
	''' </summary>
	Public Sub New(owner As IDeviceContainer, xmlNode As XmlNode)
		MyBase.New(owner)
		Me.ReadXmlNode(xmlNode)
		Me.InitializeCollections()
		Me.AddService(Me)
		' The device is reached through the BCP server: the server's connection is the device's.
		Me.AddService(Me.ObjectServer)
	End Sub

	''' <summary>
	''' Reads the device attributes of a network tree node; their names are the descriptions of
	''' the NetworkTreeBuildOptions members. A missing attribute leaves the field as it is.
	''' The MAC address is written as hexadecimal digits, two a byte.
	''' </summary>
	Private Sub ReadXmlNode(xmlNode As XmlNode)
		Me.m_Handle = XmlTools.GetAttributeValue(AttributeName(NetworkTreeBuildOptions.Handle), xmlNode, Me.m_Handle)
		Me.m_Name = XmlTools.GetAttributeValue(AttributeName(NetworkTreeBuildOptions.Name), xmlNode, Me.m_Name)
		Me.m_DeviceInstance = CInt(XmlTools.GetAttributeValue(AttributeName(NetworkTreeBuildOptions.DeviceInstance), xmlNode, Me.m_DeviceInstance))
		Me.m_NetworkNumber = CInt(XmlTools.GetAttributeValue(AttributeName(NetworkTreeBuildOptions.NetworkNumber), xmlNode, Me.m_NetworkNumber))
		Me.m_ModelType = XmlTools.GetAttributeValue(AttributeName(NetworkTreeBuildOptions.ModelType), xmlNode, Me.m_ModelType)
		Me.m_VendorIdentifier = CType(CInt(XmlTools.GetAttributeValue(AttributeName(NetworkTreeBuildOptions.VendorId), xmlNode, CInt(Me.m_VendorIdentifier))), VendorIdentifier)
		Me.m_IsBcpDevice = CBool(XmlTools.GetAttributeValue(AttributeName(NetworkTreeBuildOptions.IsBcpDevice), xmlNode, Me.m_IsBcpDevice))
		Me.m_State = CType(CInt(XmlTools.GetAttributeValue(AttributeName(NetworkTreeBuildOptions.DeviceState), xmlNode, CInt(Me.m_State))), DeviceStatus)

		Dim mac As String = XmlTools.GetAttributeValue(AttributeName(NetworkTreeBuildOptions.MacAddress), xmlNode, String.Empty)
		If mac.Length > 0 Then
			Dim bytes(mac.Length \ 2 - 1) As Byte
			For index As Integer = 0 To bytes.Length - 1
				bytes(index) = Convert.ToByte(mac.Substring(index * 2, 2), 16)
			Next
			Me.m_MacAddress = bytes
		End If
	End Sub

	Private Shared Function AttributeName(ByVal member As NetworkTreeBuildOptions) As String
		Return EnumTools.GetEnumMemberDescription(GetType(NetworkTreeBuildOptions), member)
	End Function

	''' <summary>
	''' The objects are listed from the device's object list, the files from the device's
	''' database directory (its handle).
	''' </summary>
	Private Sub InitializeCollections()
		Me.m_Objects = New GenericNetworkObjectCollection(Of StandardBacnetObject)(Me, "Objects", New BacnetObjectsCollectionLoader() With {.SkipDeviceObject = True})
		' The device object is there from the start: the loader reads the object list through it.
		Me.m_Objects.FastAdd(New DeviceObject(Me, New ObjectIdentifier(ObjectType.Device, Me.m_DeviceInstance)))
		Me.AddSubObjectCollection(Me.m_Objects)

		Me.m_DatabaseFiles = New GenericNetworkObjectCollection(Of DatabaseFile)(Me, "Files", New BacnetDatabaseFilesCollectionLoader(Me.Handle))
		Me.AddSubObjectCollection(Me.m_DatabaseFiles)
	End Sub

#End Region

End Class
