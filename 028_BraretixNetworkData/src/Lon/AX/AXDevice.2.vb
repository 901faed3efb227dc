Imports System.Xml
Imports Braretix.[Shared].Tools
Imports Braretix.[Shared].Xml
Imports Braretix.Network.Data.Lon.AX.Protocol
Imports Braretix.Network.Data.Lon.Xif

Namespace Lon.AX
	''' <summary>
	''' Device folder on an AX server. Sub-devices and sub-folders are loaded on first access.
	''' Devices cannot be removed through the folder.
	''' </summary>
	Public Class AXDeviceFolder
		Inherits LonDeviceFolder
		Implements IAXEntity

#Region "Fields"

		' The name of the folder
		Protected m_Name As String

		Protected m_Handle As String


		''' <summary>
		''' Subdevices held in this folder
		''' </summary>
		Protected m_Devices As GenericNetworkObjectCollection(Of Device)

		''' <summary>
		''' device folders held in this folder
		''' </summary>
		Protected m_DeviceFolders As GenericNetworkObjectCollection(Of DeviceFolder)

#End Region

#Region "Properties"

		' Overrides the name since in AX the devices can be renamed.
		Public Overrides Property Name() As String
			Get
				Return m_Name
			End Get
			Set
				m_Name = value
			End Set
		End Property


		''' <summary>
		''' Gets the handle.
		''' </summary>
		''' <value>
		''' The handle.
		''' </value>
		Public ReadOnly Property Handle() As String
			Get
				Return m_Handle
			End Get
		End Property

		''' <summary>
		''' Gets the subdevices held in this folder
		''' </summary>
		Public Overrides ReadOnly Property Devices() As GenericNetworkObjectCollection(Of Device)
			Get
				Return m_Devices
			End Get
		End Property

		''' <summary>
		''' Gets the device folders held in this folder
		''' </summary>
		Public Overrides ReadOnly Property DeviceFolders() As GenericNetworkObjectCollection(Of DeviceFolder)
			Get
				Return m_DeviceFolders
			End Get
		End Property

#End Region

#Region "Constructors"

		Public Sub New(owner As IDeviceFolderContainer)
			MyBase.New(owner)

			' The properties return these fields with no null check, so both constructors must
			' create them.
			Dim devicesLoader = New AXDeviceCollectionLoader(AXDeviceCollectionLoaderType.Folder)
			m_Devices = New GenericNetworkObjectCollection(Of Device)(Me, "Devices", devicesLoader)
			SubObjects.Add(m_Devices)

			Dim deviceFoldersLoader = New AXDeviceFolderCollectionLoader()
			m_DeviceFolders = New GenericNetworkObjectCollection(Of DeviceFolder)(Me, "DeviceFolders", deviceFoldersLoader)
			SubObjects.Add(m_DeviceFolders)

		End Sub

		''' <summary>
		''' Initializes a new instance of the <see cref="AXDeviceFolder"/> class.
		''' </summary>
		''' <param name="owner">The owner.</param>
		''' <param name="xmlNode">The XML node that contains data on the device folder.</param>
		Public Sub New(owner As IDeviceFolderContainer, ByVal xmlNode As XmlNode)
			MyBase.New(owner)

			Dim handleAttribute As String = EnumTools.GetEnumMemberDescription(GetType(NetworkTreeBuildOptions), NetworkTreeBuildOptions.Handle)
			' Missing attributes give empty strings, and an empty handle matches only an empty
			' uid.
			m_Handle = XmlTools.GetAttributeValue(handleAttribute, xmlNode, String.Empty)

			Dim nameAttribute As String = EnumTools.GetEnumMemberDescription(GetType(NetworkTreeBuildOptions), NetworkTreeBuildOptions.Name)
			m_Name = XmlTools.GetAttributeValue(nameAttribute, xmlNode, String.Empty)

			Dim devicesLoader = New AXDeviceCollectionLoader(AXDeviceCollectionLoaderType.Folder)
			m_Devices = New GenericNetworkObjectCollection(Of Device)(Me, "Devices", devicesLoader)
			SubObjects.Add(m_Devices)

			Dim deviceFoldersLoader = New AXDeviceFolderCollectionLoader()
			m_DeviceFolders = New GenericNetworkObjectCollection(Of DeviceFolder)(Me, "DeviceFolders", deviceFoldersLoader)
			SubObjects.Add(m_DeviceFolders)

		End Sub

#End Region


#Region "Database Load/Save"

		''' <summary>
		''' Removes a device from the folder.
		''' </summary>
		''' <param name="device">The device.</param>
		Public Overrides Sub RemoveDevice(device As LonDevice)
			' Callers must expect NotSupportedException when removing a device from an AX folder.
			Throw New NotSupportedException()
		End Sub


#End Region


		''' <inheritdoc />
		Public Overrides Function GetDeviceByUniqueIdentifier(uid As String) As IDevice

			' Searches the folder itself, then sub-folders depth-first, then its own devices. The
			' first match wins.
			If (uid.Equals(Handle, StringComparison.InvariantCultureIgnoreCase)) Then
				Return Me
			End If

			For Each f As AXDeviceFolder In DeviceFolders
				Dim device = f.GetDeviceByUniqueIdentifier(uid)
				If (device IsNot Nothing) Then
					Return device
				End If
			Next

			For Each d As AXDevice In Devices
				Dim device = d.GetDeviceByUniqueIdentifier(uid)
				If (device IsNot Nothing) Then
					Return device
				End If
			Next

			Return Nothing

		End Function
	End Class


	''' <summary>
	''' One element of an AX configuration property. It can hold its own format, otherwise it uses
	''' the property's. It also keeps its byte offset within the property's memory.
	''' </summary>
	Public Class AXConfigurationPropertyElement
		Inherits ConfigurationPropertyElement

#Region "Fields"

		Protected m_Index As Integer

		Protected m_BcsName As String

		Protected m_Format As TypeFormatInfo

		' This offset is the number of bytes between the start of the memory of the configuration property (csv) 
		' and the start of its element.
		Protected m_MemoryOffset As Integer

#End Region

#Region "Properties"

		Public Overrides ReadOnly Property Index() As Integer
			Get
				' Taken from the element's current position in the list, not from m_Index, so it
				' follows any reordering of Elements.
				Return ConfigurationProperty.Elements.IndexOf(Me)
			End Get
		End Property

		Public ReadOnly Property BcsName() As String
			Get
				' An NCI-backed property with a linked variable uses that variable's BCS name
				' instead of the stored one.
				If ConfigurationProperty.IsNci AndAlso (ConfigurationProperty.LinkedNci IsNot Nothing) Then
					Return CType(ConfigurationProperty.LinkedNci, AXNetworkVariable).BcsName
				End If

				Return m_BcsName
			End Get
		End Property

		Public Overrides ReadOnly Property Format() As TypeFormatInfo
			Get
				' Until a format is pinned, the element follows the property's format.
				If m_Format Is Nothing Then
					Return ConfigurationProperty.Format
				End If

				Return m_Format
			End Get
		End Property

		Public Overrides ReadOnly Property MemoryOffset As Integer
			Get
				Return m_MemoryOffset
			End Get
		End Property

#End Region

#Region "Constructor"

		Public Sub New(configurationProperty As AXConfigurationProperty, ByVal index As Integer, ByVal bcsName As String)
			MyBase.New(configurationProperty)

			m_Index = index
			m_BcsName = bcsName
		End Sub

		Public Sub New(configurationProperty As AXConfigurationProperty, ByVal index As Integer, ByVal bcsName As String, ByVal memoryOffset As Integer)
			MyBase.New(configurationProperty)

			m_Index = index
			m_BcsName = bcsName
			m_MemoryOffset = memoryOffset
		End Sub

#End Region

		Protected Overrides Function GetRawValueFromServer(forceReadFromDevice As Boolean) As Byte()
			' The value read is also cached in m_RawValue.
			m_RawValue = CType(ObjectServer, AXObjectServer).CommunicationLayer.ReadConfigurationPropertyElementValue(Me, forceReadFromDevice)

			' Return the raw value, it is already set on the field node by the base implementation
			Return m_RawValue
		End Function

		''' <summary>
		''' Sends the CPS value to the server.
		''' </summary>
		Private Sub SendRawValueToServer()
			CType(ObjectServer, AXObjectServer).CommunicationLayer.WriteConfigurationPropertyElementValue(Me)
		End Sub


		''' <summary>
		''' Sets the cached raw value without a server call.
		''' </summary>
		Friend Sub FastSetRawValue(ByVal value As Byte())
			m_RawValue = value
		End Sub

		''' <summary>
		''' Saves the cps to the server.
		''' </summary>
		Public Overrides Sub Save(force As Boolean)
			If RootFieldCreated Then
				If force OrElse HasValueChanged() Then
					SendRawValueToServer()
					RootFieldNode.RawValueHolder.Save()
				End If
			End If
		End Sub

		Public Overrides Sub ChangeFormat(ByVal newFormat As TypeFormatInfo, ByVal permanent As Boolean)
			' Nothing resets the format. Otherwise only a format of the same size is accepted;
			' anything else is ignored silently.
			If newFormat Is Nothing OrElse (newFormat.TypeRootNode IsNot Nothing AndAlso newFormat.TypeRootNode.NodeInfo.Size = Length) Then
				If Format <> newFormat Then
					m_Format = newFormat
					ResetRootField()
				End If
			End If
		End Sub


		''' <summary>
		''' Resets the format.
		''' </summary>
		Public Overrides Sub ResetFormat()
			ChangeFormat(Nothing)
		End Sub

		Protected Overrides Sub AfterRootFieldNodeCreated()
			' Pins the resolved format once the root field exists. From then on, later property
			' format changes no longer reach this element.
			m_Format = Format
		End Sub

	End Class

End Namespace
