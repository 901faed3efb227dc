Imports Braretix.Network.Data.Lon.AX.Protocol
Imports System.Xml
Imports Braretix.[Shared].Tools
Imports Braretix.[Shared].Xml

Namespace Lon.AX
	''' <summary>
	''' Network held on an AX object server. Devices and device folders come from loaders when first
	''' read. Open and close do nothing, transactions throw, and device, binding and file work goes
	''' to the server's communication layer.
	''' </summary>
	Public Class AXNetwork
		Inherits LonNetwork
		Implements IAXEntity

#Region "Fields"
		Protected m_Name As String
		Protected m_InterfaceName As String
		Protected m_Handle As String
		Protected m_Devices As GenericNetworkObjectCollection(Of Device)

		Protected m_DeviceFolders As GenericNetworkObjectCollection(Of DeviceFolder)

#End Region

#Region "Properties"
		' Overrides the Name property because, in AX, the Network name can change.
		Public Overrides Property Name() As String
			Get
				Return m_Name
			End Get
			Set(value As String)
				m_Name = value
			End Set
		End Property

		Public ReadOnly Property InterfaceName() As String
			Get
				Return m_InterfaceName
			End Get
		End Property

		Public ReadOnly Property Handle() As String
			Get
				Return m_Handle
			End Get
		End Property

		Public Overrides ReadOnly Property IsOpen() As Boolean
			Get
				' always return true for AX networks.
				Return True
			End Get
		End Property


		''' <summary>
		''' Gets the devices.
		''' </summary>
		''' <value>The devices.</value>
		Public Overrides ReadOnly Property Devices() As GenericNetworkObjectCollection(Of Device)
			Get
				Return m_Devices
			End Get
		End Property


		''' <summary>
		''' Gets the device folders.
		''' </summary>
		''' <value>The Device Folders.</value>
		Public Overrides ReadOnly Property DeviceFolders() As GenericNetworkObjectCollection(Of DeviceFolder)
			Get
				Return m_DeviceFolders
			End Get
		End Property

#End Region

#Region "Not implemented on AX"
		Public Overrides ReadOnly Property DatabaseFiles() As GenericNetworkObjectCollection(Of DatabaseFile)
			Get
				' Built on first read, so the first access costs a server round trip to load the
				' list. After that the same collection is returned and it is registered in
				' SubObjects only once.
				If m_DatabaseFiles Is Nothing Then
					m_DatabaseFiles = New GenericNetworkObjectCollection(Of DatabaseFile)(Me, "Database Files")
					SubObjects.Add(m_DatabaseFiles)

					LoadDatabaseFileList()
				End If

				Return m_DatabaseFiles
			End Get
		End Property

#End Region

#Region "Constructors"

		''' <summary>
		''' Empty constructor for AXNetwork
		''' </summary>
		''' <param name="owner">The owner.</param>
		Public Sub New(owner As AXObjectServer)
			MyBase.New(owner)

			' Both constructors must set up these loader-backed collections the same way, since
			' the properties return the fields with no null check.
			Dim devicesLoader = New AXDeviceCollectionLoader(AXDeviceCollectionLoaderType.Folder)
			m_Devices = New GenericNetworkObjectCollection(Of Device)(Me, "Devices", devicesLoader)
			SubObjects.Add(m_Devices)

			Dim deviceFoldersLoader = New AXDeviceFolderCollectionLoader()
			m_DeviceFolders = New GenericNetworkObjectCollection(Of DeviceFolder)(Me, "DeviceFolders", deviceFoldersLoader)
			SubObjects.Add(m_DeviceFolders)

		End Sub

		''' <summary>
		''' Initializes a new instance of the <see cref="AXNetwork"/> class.
		''' </summary>
		''' <param name="owner">The owner.</param>
		''' <param name="xmlNode">The XML node that contains the network data.</param>
		Public Sub New(owner As AXObjectServer, ByVal xmlNode As XmlNode)
			MyBase.New(owner)

			'//get the AX network's unique id, encoded on sNetwork@name
			Dim nameAttribute As String = EnumTools.GetEnumMemberDescription(GetType(NetworkTreeBuildOptions), NetworkTreeBuildOptions.Name)
			' A missing attribute leaves the value empty rather than failing. An empty handle is
			' then matched only by an empty uid in GetDeviceByUniqueIdentifier.
			m_Name = XmlTools.GetAttributeValue(nameAttribute, xmlNode, String.Empty)

			'// Get the network's handle.
			Dim handleAttribute As String = EnumTools.GetEnumMemberDescription(GetType(NetworkTreeBuildOptions), NetworkTreeBuildOptions.Handle)
			m_Handle = XmlTools.GetAttributeValue(handleAttribute, xmlNode, String.Empty)

			Dim interfaceAttribute As String = EnumTools.GetEnumMemberDescription(GetType(NetworkTreeBuildOptions), NetworkTreeBuildOptions.NetworkInterfaceName)
			m_InterfaceName = XmlTools.GetAttributeValue(interfaceAttribute, xmlNode, String.Empty)

			Dim devicesLoader = New AXDeviceCollectionLoader(AXDeviceCollectionLoaderType.Folder)
			m_Devices = New GenericNetworkObjectCollection(Of Device)(Me, "Devices", devicesLoader)
			SubObjects.Add(m_Devices)

			Dim deviceFoldersLoader = New AXDeviceFolderCollectionLoader()
			m_DeviceFolders = New GenericNetworkObjectCollection(Of DeviceFolder)(Me, "DeviceFolders", deviceFoldersLoader)
			SubObjects.Add(m_DeviceFolders)

			' Database files can only be loaded when the network is opened.
		End Sub

#End Region

#Region "Internal open and close implementation"

		Protected Overrides Sub InternalOpen()
			' Nothing to do as connection and other transactions are done on the IP layer.
		End Sub

		Protected Overrides Sub InternalClose()
			' Nothing to do as connection and other transactions are done on the IP layer.
		End Sub

#End Region

#Region "Not Supported"

		Public Overrides Sub StartTransaction()
			' Callers that start, cancel or commit transactions on an AX network must expect
			' NotSupportedException.
			Throw New NotSupportedException()
		End Sub

		Public Overrides Sub CancelTransaction()
			Throw New NotSupportedException()
		End Sub

		Public Overrides Sub CommitTransaction()
			Throw New NotSupportedException()
		End Sub

#End Region

#Region "FTP"

		'' Added to support the FTP of data to a device or a set of devices.
		'' Only LonDevices are supported in this method, as this method is called from the network tree code which doesn't 
		'' really support more advanced objects (there is special case code to handle LonWorks devices specifically)
		''
		'// This method is used to FTP to the LON target devices configuration properties data and static application data.
		Public Overrides Sub WriteFtpDataToDevices(ByVal transfer As FileTransfer, ByVal ParamArray devices As LonDevice())
			' Devices are sent one at a time in array order. If one transfer throws, the remaining
			' devices are skipped and those already written stay written. An empty array does
			' nothing.
			For Each device As LonDevice In devices
				WriteFtpDataToDevice(transfer, device)
			Next device
		End Sub

		Private Sub WriteFtpDataToDevice(ByVal transfer As FileTransfer, ByVal device As LonDevice)
			' ObjectServer must be an AXObjectServer, as the constructors require; any other
			' server raises InvalidCastException here.
			CType(ObjectServer, AXObjectServer).CommunicationLayer.WriteFtpDataToDevice(device, transfer)
		End Sub

		' Called to read the FTP data from the specified device.
		Public Overrides Sub ReadFtpDataFromDevice(ByVal transfer As FileTransfer, ByVal device As LonDevice)
			' use the communication layer to perform the FTP.
			CType(ObjectServer, AXObjectServer).CommunicationLayer.ReadFtpDataFromDevice(device, transfer)
		End Sub

#End Region

		Public Overrides Sub ModifyNetworkVariableBindings(ByVal actions As ICollection(Of NetworkVariableBindingAction))
			CType(ObjectServer, AXObjectServer).CommunicationLayer.ModifyNetworkVariableBindings(actions)
		End Sub

		Public Overrides Function AddDatabaseFile(ByVal filename As String) As DatabaseFile
			Dim file = New AXDatabaseFile(Me, filename)

			' Going through the property loads the existing list first, so the new file is added
			' to the loaded list.
			DatabaseFiles.Add(file)

			Return file
		End Function

		Public Overrides Sub RemoveDatabaseFile(ByVal filename As String)
			CType(ObjectServer, AXObjectServer).CommunicationLayer.RemoveDatabaseFile(Me, filename)
		End Sub

		Private Sub LoadDatabaseFileList()
			CType(ObjectServer, AXObjectServer).CommunicationLayer.LoadDatabaseFileList(Me)
		End Sub


		Public Overrides Function GetDeviceByUniqueIdentifier(ByVal uid As String) As IDevice
			' The search order is the network itself, then each folder depth-first, then the
			' top-level devices. The first match wins, so a repeated handle resolves to the
			' earliest one found. A Nothing uid throws.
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

			' No network, folder or device carried the identifier.
			Return Nothing

		End Function


	End Class
End Namespace
