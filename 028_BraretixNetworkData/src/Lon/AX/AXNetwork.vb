' Represents an AX network as the root of its devices, device folders and database files, and
' passes most operations on to the AX object server's communication layer. Devices and folders get
' collection loaders at construction. The database-file collection is created and filled from the
' server only on first access to DatabaseFiles. Opening and closing do nothing, the network always
' reports itself open, and transactions are not supported.
Imports Braretix.Shared.ComponentModel
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Xml
Imports Braretix.Network.Data.Lon.AX.Protocol
Imports System.Xml
Namespace Lon.AX
    Partial Public Class AXNetwork
        Inherits LonNetwork
        Implements IAXEntity

        ' Fields the members below read and write.
        Private m_DatabaseFiles As GenericNetworkObjectCollection(Of DatabaseFile)
        Private m_DeviceFolders As GenericNetworkObjectCollection(Of DeviceFolder)
        Private m_Devices As GenericNetworkObjectCollection(Of Device)
        Private m_Handle As String
        Private m_InterfaceName As String
        Private m_Name As String

#Region "Nested"

#End Region


#Region "Fields"

#End Region


#Region "Properties"
        Public Overrides Property Name As String
            Get
                Return m_Name
            End Get
            Set(value As String)
                m_Name = value
            End Set
        End Property

        Public ReadOnly Property InterfaceName As String
            Get
                Return m_InterfaceName
            End Get
        End Property

        Public ReadOnly Property Handle As String
            Get
                Return m_Handle
            End Get
        End Property

        Public Overrides ReadOnly Property IsOpen As Boolean
            Get
                ' No open state is tracked, and InternalOpen and InternalClose are empty, so this
                ' is always True.
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property Devices As GenericNetworkObjectCollection(Of Device)
            Get
                Return m_Devices
            End Get
        End Property

        Public Overrides ReadOnly Property DeviceFolders As GenericNetworkObjectCollection(Of DeviceFolder)
            Get
                Return m_DeviceFolders
            End Get
        End Property

        ''' <summary>
        ''' The collection is registered as a sub-object before LoadDatabaseFileList asks the
        ''' communication layer to fill it. Once the field is set, later reads skip the load, so the
        ''' server list is fetched once per network instance.
        ''' </summary>
        Public Overrides ReadOnly Property DatabaseFiles As GenericNetworkObjectCollection(Of DatabaseFile)
            Get
                If (m_DatabaseFiles Is Nothing) Then
                    m_DatabaseFiles = New GenericNetworkObjectCollection(Of DatabaseFile)(Me, "Database Files")
                    Me.SubObjects.Add(m_DatabaseFiles)

                    ' Files must be added after they are loaded (as they could be already present).
                    LoadDatabaseFileList()
                End If
                Return m_DatabaseFiles
            End Get
        End Property

#End Region


#Region "Construction"

        ''' <summary>
        ''' Builds only the device and folder collections. Name, Handle and InterfaceName stay
        ''' Nothing with this constructor.
        ''' </summary>
        Public Sub New(owner As AXObjectServer)
            MyBase.New(owner)

            ' Devices collection.
            Dim devicesLoader As AXDeviceCollectionLoader = New AXDeviceCollectionLoader(AXDeviceCollectionLoaderType.Folder)
            ' Devices use a Folder-type loader, and both collections are handed loaders rather
            ' than filled here.
            m_Devices = New GenericNetworkObjectCollection(Of Device)(Me, "Devices", devicesLoader)
            Me.SubObjects.Add(m_Devices)

            Dim deviceFoldersLoader As AXDeviceFolderCollectionLoader = New AXDeviceFolderCollectionLoader
            m_DeviceFolders = New GenericNetworkObjectCollection(Of DeviceFolder)(Me, "DeviceFolders", deviceFoldersLoader)
            Me.SubObjects.Add(m_DeviceFolders)
        End Sub

        ''' <summary>
        ''' Reads Name, Handle and interface name from node attributes whose names are the
        ''' descriptions of the matching NetworkTreeBuildOptions members. A missing attribute yields
        ''' an empty string. The collections are then built the same way as in the other
        ''' constructor.
        ''' </summary>
        Public Sub New(owner As AXObjectServer, xmlNode As XmlNode)
            MyBase.New(owner)

            Dim descriptorElementName As String = EnumTools.GetEnumMemberDescription(GetType(NetworkTreeBuildOptions), NetworkTreeBuildOptions.Name)
            m_Name = XmlTools.GetAttributeValue(descriptorElementName, xmlNode, String.Empty)

            descriptorElementName = EnumTools.GetEnumMemberDescription(GetType(NetworkTreeBuildOptions), NetworkTreeBuildOptions.Handle)
            m_Handle = XmlTools.GetAttributeValue(descriptorElementName, xmlNode, String.Empty)

            descriptorElementName = EnumTools.GetEnumMemberDescription(GetType(NetworkTreeBuildOptions), NetworkTreeBuildOptions.NetworkInterfaceName)
            m_InterfaceName = XmlTools.GetAttributeValue(descriptorElementName, xmlNode, String.Empty)

            ' Devices collection.
            Dim devicesLoader As AXDeviceCollectionLoader = New AXDeviceCollectionLoader(AXDeviceCollectionLoaderType.Folder)
            m_Devices = New GenericNetworkObjectCollection(Of Device)(Me, "Devices", devicesLoader)
            Me.SubObjects.Add(m_Devices)

            Dim deviceFoldersLoader As AXDeviceFolderCollectionLoader = New AXDeviceFolderCollectionLoader
            m_DeviceFolders = New GenericNetworkObjectCollection(Of DeviceFolder)(Me, "DeviceFolders", deviceFoldersLoader)
            Me.SubObjects.Add(m_DeviceFolders)
        End Sub

#End Region


#Region "Methods"

#Region "Protected"
        Protected Overrides Sub InternalOpen()
        End Sub

        Protected Overrides Sub InternalClose()
        End Sub

        ''' <summary>
        ''' Transactions are unavailable on this network, so start, cancel and commit all throw
        ''' NotSupportedException.
        ''' </summary>
        Public Overrides Sub StartTransaction()
            Throw New NotSupportedException()
        End Sub

        Public Overrides Sub CancelTransaction()
            Throw New NotSupportedException()
        End Sub

        Public Overrides Sub CommitTransaction()
            Throw New NotSupportedException()
        End Sub

#End Region


#Region "Public"
        ''' <summary>
        ''' Transfers run one device at a time in argument order, and an empty list does nothing. An
        ''' exception on one device, such as a failed cast to AXDevice, leaves the later devices
        ''' untouched.
        ''' </summary>
        Public Overrides Sub WriteFtpDataToDevices(transfer As FileTransfer, ParamArray devices() As LonDevice)
            For Each device As LonDevice In devices
                WriteFtpDataToDevice(transfer, device)
            Next
        End Sub

        Private Sub WriteFtpDataToDevice(transfer As FileTransfer, device As LonDevice)
            CType(Me.ObjectServer, AXObjectServer).CommunicationLayer.WriteFtpDataToDevice(CType(device, AXDevice), transfer)
        End Sub

        Public Overrides Sub ReadFtpDataFromDevice(transfer As FileTransfer, device As LonDevice)
            CType(Me.ObjectServer, AXObjectServer).CommunicationLayer.ReadFtpDataFromDevice(CType(device, AXDevice), transfer)
        End Sub

        Public Overrides Sub ModifyNetworkVariableBindings(actions As ICollection(Of NetworkVariableBindingAction))
            CType(Me.ObjectServer, AXObjectServer).CommunicationLayer.ModifyNetworkVariableBindings(actions)
        End Sub

        ''' <summary>
        ''' Reading DatabaseFiles here first triggers the one-time server load if it has not run
        ''' yet, so the new file joins the existing list.
        ''' </summary>
        Public Overrides Function AddDatabaseFile(filename As String) As DatabaseFile
            Dim DatabaseFile As AXDatabaseFile = New AXDatabaseFile(Me, filename)
            Me.DatabaseFiles.Add(DatabaseFile)
            Return DatabaseFile
        End Function

        ''' <summary>
        ''' Acts on the server only. The local DatabaseFiles collection is not changed here.
        ''' </summary>
        Public Overrides Sub RemoveDatabaseFile(filename As String)
            CType(Me.ObjectServer, AXObjectServer).CommunicationLayer.RemoveDatabaseFile(Me, filename)
        End Sub

        Private Sub LoadDatabaseFileList()
            CType(Me.ObjectServer, AXObjectServer).CommunicationLayer.LoadDatabaseFileList(Me)
        End Sub

#End Region

#End Region

    End Class
End Namespace
