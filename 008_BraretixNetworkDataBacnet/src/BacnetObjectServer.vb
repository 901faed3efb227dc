Imports System.Net
Imports Braretix.Network.Data.BcpProtocol.v3.Database
Imports System.IO
Imports Braretix.Shared.Runtime
Imports Braretix.Network.Data.BcpProtocol.v3
Imports System.Xml
Imports Braretix.Network.Data.Bacnet.BcpProtocol.Database
Imports Braretix.Network.Data.Roles

Public Class BacnetObjectServer
    Inherits DataObjectServer
    Implements IBacnetDatabaseFileContainer, ISupportRoles

#Region "Constants"
    Const DefaultServerName = "Bacnet Object Server"
#End Region


#Region "Fields"
    Private m_Name As String
    'BACnet specific configuration parameters
    Private m_ServerEndPoint As IPEndPoint
    Private m_TunnelsEndPointInfo As List(Of Braretix.Network.Data.BcpProtocol.BcpTunnelEndPointInfo)
    Private WithEvents m_CommunicationManager As Bacnet.BcpProtocol.BacnetBcpCommunicationManager
    Private m_AuthenticationCode As String
    Private m_InitialDevice As BacnetDevice
    Private m_NetworkTreeRead As Boolean
    Private m_AutoLoadNetworkTree As Boolean
    Private m_Networks As GenericNetworkObjectCollection(Of Network)
    Private m_DatabaseFiles As GenericNetworkObjectCollection(Of DatabaseFile)
#End Region

#Region "Constructor"
    ''' <summary>
    ''' The networks are searched in the server database by type; the files are those of the
    ''' server's database directory.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        m_Name = DefaultServerName
        m_CommunicationManager = New BcpProtocol.BacnetBcpCommunicationManager()

        m_Networks = New GenericNetworkObjectCollection(Of Network)(Me, "Networks", New BacnetHandledObjectCollectionLoader("BacnetNetwork", GetType(BacnetNetwork)))
        AddSubObjectCollection(m_Networks)

        m_DatabaseFiles = New GenericNetworkObjectCollection(Of DatabaseFile)(Me, "Files", New BacnetDatabaseFilesCollectionLoader(Me.Directory))
        AddSubObjectCollection(m_DatabaseFiles)
    End Sub
#End Region

#Region "Properties"
    Public Overrides Property Name As String
        Get
            'If the communication manger is connected, the server name is the effective end point address.
            If Me.IsOpen Then
                ' While open, the name is built from ServerEndPoint, so ServerEndPoint must not be
                ' Nothing at that point.
                Return Me.GetServerEndPointName()
            End If
            'Return the set server name.
            Return m_Name
        End Get
        Set(value As String)
            m_Name = value
        End Set
    End Property
    Public Overrides ReadOnly Property IsOpen As Boolean
        Get
            'The server is considered open if the communication manager is connected.
            Return m_CommunicationManager.Connected
        End Get
    End Property
    Public Property ServerEndPoint As IPEndPoint
        Get
            Return m_ServerEndPoint
        End Get
        Set(value As IPEndPoint)
            m_ServerEndPoint = value
            ' Changing the end point always overwrites Name, so a name set earlier is lost.
            If m_ServerEndPoint IsNot Nothing Then
                Me.Name = m_ServerEndPoint.ToString()
            Else
                Me.Name = DefaultServerName
            End If
        End Set
    End Property
    Public Property AuthenticationCode As String
        Get
            Return m_AuthenticationCode
        End Get
        Set(value As String)
            m_AuthenticationCode = value
        End Set
    End Property
    Public Overrides ReadOnly Property QueryPath As String
        Get
            Return String.Empty
        End Get
    End Property
    Public ReadOnly Property CommunicationManager As BcpProtocol.BacnetBcpCommunicationManager
        Get
            Return m_CommunicationManager
        End Get
    End Property
    Public ReadOnly Property InitialDevice As BacnetDevice
        Get
            Return m_InitialDevice
        End Get
    End Property
    Public Property AutoLoadNetworkTree As Boolean
        Get
            Return m_AutoLoadNetworkTree
        End Get
        Set(value As Boolean)
            m_AutoLoadNetworkTree = value
        End Set
    End Property

    Public ReadOnly Property Handle As String Implements IBacnetDatabaseFileContainer.Handle
        Get
            Return "1"
        End Get
    End Property

    Private ReadOnly Property Directory As String Implements IBacnetDatabaseFileContainer.Directory
        Get
            ' This path is relative to the controller and is not a local file system path.
            Return "system\dbfiles"
        End Get
    End Property

    Public Overrides ReadOnly Property MaximumDatabaseFileSize As Integer
        Get
            ' No size limit is enforced for database files on this server.
            Return Integer.MaxValue
        End Get
    End Property

    Public Overrides ReadOnly Property Networks As GenericNetworkObjectCollection(Of Network)
        Get
            Return m_Networks
        End Get
    End Property

    Public Overrides ReadOnly Property DatabaseFiles() As GenericNetworkObjectCollection(Of DatabaseFile)
        Get
            Return m_DatabaseFiles
        End Get
    End Property

    Public Property TunnelsEndPointInfo() As List(Of Braretix.Network.Data.BcpProtocol.BcpTunnelEndPointInfo)
        Get
            Return m_TunnelsEndPointInfo
        End Get
        Set(value As List(Of Braretix.Network.Data.BcpProtocol.BcpTunnelEndPointInfo))
            m_TunnelsEndPointInfo = value
        End Set
    End Property
#End Region

#Region "Methods"
#Region "Connect / Disconnect"
    Protected Overrides Sub InternalOpen()
        'Open the communication manager.
        m_CommunicationManager.Connect(m_ServerEndPoint, m_AuthenticationCode, Me.TunnelsEndPointInfo)
        'Build network tree if applicable.
        If Me.AutoLoadNetworkTree Then
            Me.BuildNetwork()
        End If
    End Sub
    ''' <summary>
    ''' An already open server returns without reconnecting, so the new end point and credentials
    ''' are ignored and no event is raised.
    ''' </summary>
    Public Sub Open(serverEndPoint As IPEndPoint, username As String, password As String)
        'Verify the current connection state.
        If Me.IsOpen Then
            Return
        End If
        'Open the communication manager.
        m_CommunicationManager.Connect(serverEndPoint, username, password, Me.TunnelsEndPointInfo)
        ' The field is assigned only after Connect returns, so a failed connect keeps the previous
        ' end point. The field is set directly, so the Name setter is not called.
        m_ServerEndPoint = serverEndPoint
        'Build network tree if applicable.
        If Me.AutoLoadNetworkTree Then
            Me.BuildNetwork()
        End If
        'Raise connection state changed event.
        Me.OnConnectionStateChanged(New ConnectionStateChangedEventArgs(True, Me))
    End Sub
#End Region

#Region "BuildNetwork"
    Public Sub BuildNetwork()
        Me.BuildNetwork(False)
    End Sub

    ''' <summary>
    ''' Builds the network using the GetNetworkTreeMessage.
    ''' </summary>
    Public Sub BuildNetwork(forceRebuild As Boolean)
        'Verify that the network tree not already been read.
        If forceRebuild = False AndAlso Me.m_NetworkTreeRead = True Then
            Return
        End If
        Try
            'Execute a GetNetworkTree transaction.
            Dim xmlTree As String = Me.GetNetworkTree(DatabaseTreeBuildMode.Recursive, String.Empty, NetworkTreeBuildOptions.All)
            Me.BuildNetwork(xmlTree, forceRebuild)
        Catch ex As Exception
            ErrorManager.LogError(ex, "Unable to load the network tree. The error was: ")
            'Throw the error again.
            Throw
        End Try
    End Sub

    Public Sub BuildNetwork(xmlTree As String, forceRebuild As Boolean)
        'Verify that the network tree not already been read.
        If forceRebuild = False AndAlso Me.m_NetworkTreeRead = True Then
            Return
        End If
        'Load the tree in a XmlDocument.
        Dim xmlDocument As New XmlDocument()
        ' With no resolver, external DTDs and entities referenced by the tree XML are not fetched.
        xmlDocument.XmlResolver = Nothing
        xmlDocument.LoadXml(xmlTree)
        'Reinitialize the networks collection.
        m_NetworkTreeRead = False
        Me.Networks.Reinitialize()
        Me.Networks.CollectionLoader.Enabled = False
        'Select the available bacnet networks in the network tree.
        Dim networkNodes As XmlNodeList = xmlDocument.SelectNodes("/Tree/Net")
        '-Create the networks available.
        For Each networkNode As XmlNode In networkNodes
            Me.ReadNetworkFromXmlNode(networkNode)
        Next
        'Set the flag m_NetworkTreeRead to True.
        m_NetworkTreeRead = True
    End Sub


    Public Function GetNetworkTree(buildMode As DatabaseTreeBuildMode, startPointHandle As String, options As NetworkTreeBuildOptions) As String
        'Execute a GetNetworkTree transaction.
        Dim requestMessage As New GetNetworkTreeRequest()
        requestMessage.BuildMode = buildMode
        requestMessage.StartPointHandle = startPointHandle
        'Add the properties to be included in the request depending on the specified build options.
        Dim bitmap As Integer = 4095
        Dim counter As Integer
        Dim currentOption As NetworkTreeBuildOptions
        counter = 1
        Do While counter < bitmap
            currentOption = CType(options And counter, NetworkTreeBuildOptions)
            If currentOption <> NetworkTreeBuildOptions.None Then
                ' The flag's member name is used to look up its field, so each single bit tested
                ' must be a named member of NetworkTreeBuildOptions; a flag without a
                ' DescriptionAttribute is silently left out.
                Dim descriptions() As Object = GetType(NetworkTreeBuildOptions).GetField(currentOption.ToString()).GetCustomAttributes(GetType(System.ComponentModel.DescriptionAttribute), False)
                If descriptions.Length > 0 Then
                    requestMessage.PropertiesToInclude.Add(DirectCast(descriptions(0), System.ComponentModel.DescriptionAttribute).Description)
                End If
            End If
            ' Doubling walks one bit at a time: 1, 2, 4, ... 2048.
            counter <<= 1
        Loop
        'Execute the GetNetworkTree transaction.
        Dim getNetworkTreeTransaction As BcpTransaction = Me.CommunicationManager.CreateTransaction(requestMessage)
        getNetworkTreeTransaction.Execute()
        'Get the GetNetworkTreeSuccessResponse.
        Dim responseMessage As GetNetworkTreeSuccessResponse = DirectCast(getNetworkTreeTransaction.ResponseObject, GetNetworkTreeSuccessResponse)
        Return responseMessage.XmlTree
    End Function

    Private Sub ReadNetworkFromXmlNode(node As XmlNode)
        'Read the network node.
        Dim bacnetNetwork As New BacnetNetwork(Me, node)
        'Add the network in the collection.
        Me.Networks.FastAdd(bacnetNetwork)
        'Read the network child nodes.
        bacnetNetwork.DeviceFolders.CollectionLoader.Enabled = False
        bacnetNetwork.Devices.CollectionLoader.Enabled = False
        '-Folders
        Dim folderNodeList As XmlNodeList = node.SelectNodes("child::Fol")
        For Each xmlDirectoryNode As XmlNode In folderNodeList
            ReadDeviceFolderFromXmlNode(xmlDirectoryNode, bacnetNetwork)
        Next
        '-Devices
        Dim devicesNodeList As XmlNodeList = node.SelectNodes("child::Dev")
        For Each xmlFileNode As XmlNode In devicesNodeList
            Me.ReadDeviceFromXmlNode(xmlFileNode, bacnetNetwork)
        Next
    End Sub

    Private Sub ReadDeviceFolderFromXmlNode(node As XmlNode, parent As IDeviceFolderContainer)
        'Read the folder node.
        Dim bacnetDeviceFolder As New BacnetDeviceFolder(parent, node)
        'Add the folder in the collection.
        parent.DeviceFolders.FastAdd(bacnetDeviceFolder)
        'Read the folder child nodes.
        bacnetDeviceFolder.DeviceFolders.CollectionLoader.Enabled = False
        bacnetDeviceFolder.Devices.CollectionLoader.Enabled = False
        '-Folders
        Dim folderNodeList As XmlNodeList = node.SelectNodes("child::Fol")
        For Each xmlDirectoryNode As XmlNode In folderNodeList
            ReadDeviceFolderFromXmlNode(xmlDirectoryNode, bacnetDeviceFolder)
        Next
        '-Devices
        Dim devicesNodeList As XmlNodeList = node.SelectNodes("child::Dev")
        For Each xmlFileNode As XmlNode In devicesNodeList
            Me.ReadDeviceFromXmlNode(xmlFileNode, bacnetDeviceFolder)
        Next
    End Sub

    Private Sub ReadDeviceFromXmlNode(node As XmlNode, parent As IDeviceContainer)
        'Read the device node.
        Dim bacnetDevice As New BacnetDevice(parent, node)
        'Add the device in the collection.
        parent.Devices.FastAdd(bacnetDevice)
    End Sub
#End Region

#Region "LoadInitialDevice"
    Protected Overrides Sub InternalClose()
        'Close the communication manager.
        Me.m_CommunicationManager.Disconnect()
        'Reset the network and initial device fields.
        m_NetworkTreeRead = False
        m_InitialDevice = Nothing
    End Sub

    ''' <summary>
    ''' The result can be Nothing when the tree was read but has no device with this handle.
    ''' </summary>
    Public Function LoadInitialDevice(deviceHandle As String) As BacnetDevice
        'Check if the network tree was read and that the initial device was found.
        If m_NetworkTreeRead Then
            '-Find the initial device in the network tree.
            LoadInitialDeviceFromNetworkTree(deviceHandle)
        Else
            '-Find the initial device by reading it from the server.
            LoadInitialDeviceFromTransaction(deviceHandle)
        End If
        'Return the initial device object.
        Return m_InitialDevice
    End Function

    ''' <summary>
    ''' m_InitialDevice is overwritten for every network, so it ends as Nothing when no network
    ''' holds the handle.
    ''' </summary>
    Private Sub LoadInitialDeviceFromNetworkTree(deviceHandle As String)
        m_InitialDevice = Nothing
        For Each network As BacnetNetwork In Me.Networks
            m_InitialDevice = DirectCast(Me.GetDeviceFromHandle(network, deviceHandle), BacnetDevice)
            If m_InitialDevice IsNot Nothing Then
                Return
            End If
        Next
    End Sub

    Private Sub LoadInitialDeviceFromTransaction(deviceHandle As String)
        If String.IsNullOrEmpty(deviceHandle) Then
            Throw New ArgumentException("The deviceHandle parameter cannot be empty.", "deviceHandle")
        End If
        'Delete the content of the networks collection.
        Me.Networks.Reinitialize()
        'Execute a GetNodeInfo transaction to read the initial device info.
        Dim getObjectInfoRequest As New GetNodeInfoRequest()
        getObjectInfoRequest.NodeHandle = deviceHandle
        Dim getObjectInfoTransaction As BcpTransaction = Me.CommunicationManager.CreateTransaction(getObjectInfoRequest)
        'Execute the GetNodeInfo transaction.
        getObjectInfoTransaction.Execute()
        Dim getObjectInfoResponse As GetNodeInfoSuccessResponse = DirectCast(getObjectInfoTransaction.ResponseObject, GetNodeInfoSuccessResponse)
        'Create the network and add it to the network collection.
        Me.Networks.Add(New BacnetNetwork(Me, getObjectInfoResponse.NetworkHandle))
        ' Index 0 is the network just added, because the collection was emptied above.
        Me.Networks(0).Name = getObjectInfoResponse.NetworkName
        'Create the folder hierarchy up to the device parent.
        Dim folderNames As String() = {}
        If Not String.IsNullOrEmpty(getObjectInfoResponse.ObjectPath) Then
            folderNames = getObjectInfoResponse.ObjectPath.Split("/"c)
        End If
        Dim parentObject As IDeviceFolderContainer = Me.Networks(0)
        ' The path's first segment is the network and its last is the device, so only the segments
        ' between them become folders. A path "N/A/B/D" creates folders A then B; a path with
        ' fewer than three segments, or no path, puts the device directly under the network.
        For folderCounter As Integer = 1 To folderNames.Length - 2
            Dim currentFolder As New BacnetDeviceFolder(parentObject, CStr(1))
            currentFolder.Name = folderNames(folderCounter)
            parentObject.DeviceFolders.FastAdd(currentFolder)
            parentObject = currentFolder
        Next
        'Create the initial device object.
        Me.m_InitialDevice = New BacnetDevice(DirectCast(parentObject, IDeviceContainer), deviceHandle)
        Me.m_InitialDevice.Name = getObjectInfoResponse.ObjectName
        'Add the initial device object to the device collection of its parent folder.
        DirectCast(parentObject, IDeviceContainer).Devices.FastAdd(m_InitialDevice)
    End Sub
#End Region

#Region "Common"
    Private Function GetDeviceFromHandle(parent As IDeviceContainer, handle As String) As Object
        'Verify if the parent container has a device with the specified handle.
        For Each device As BacnetDevice In parent.Devices
            ' Handles are matched case-insensitively. Devices at one level are checked before
            ' descending into its folders, and the first match is returned.
            If String.Equals(device.Handle, handle, StringComparison.InvariantCultureIgnoreCase) Then
                Return device
            End If
        Next
        If TypeOf parent Is IDeviceFolderContainer Then
            For Each folder As BacnetDeviceFolder In DirectCast(parent, IDeviceFolderContainer).DeviceFolders
                Dim device As BacnetDevice = DirectCast(Me.GetDeviceFromHandle(folder, handle), BacnetDevice)
                If device IsNot Nothing Then
                    Return device
                End If
            Next
        End If
        Return Nothing
    End Function
#End Region

#Region "DatabaseFiles"
    Public Overrides Function AddDatabaseFile(filename As String) As DatabaseFile
        'Create a new bacnet database file object.
        Dim dbFile As BacnetDatabaseFile = New BacnetDatabaseFile(Me, filename)
        Me.DatabaseFiles.Add(dbFile)
        Return dbFile
    End Function
    Public Overrides Sub RemoveDatabaseFile(filename As String)
        ' An unknown filename is ignored instead of raising an error.
        If Me.DatabaseFiles.Contains(filename) Then
            Me.DatabaseFiles(filename).Delete()
        End If
    End Sub
#End Region

#Region "GetServerEndPointName"
    Private Function GetServerEndPointName() As String
        ' Produces "<server address>\<tunnel 1 address>\<tunnel 2 address>" in list order, or just
        ' the server address when there are no tunnels.
        Dim effectiveEndPoint As String = Me.ServerEndPoint.Address.ToString()
        If Me.TunnelsEndPointInfo IsNot Nothing Then
            For Each tunnelEndPointInfo As Braretix.Network.Data.BcpProtocol.BcpTunnelEndPointInfo In Me.TunnelsEndPointInfo
                effectiveEndPoint &= "\" & tunnelEndPointInfo.Address
            Next
        End If
        Return effectiveEndPoint
    End Function
#End Region
#End Region

#Region "ISupportRoles"
    Private ReadOnly Property CanWrite As Boolean Implements ISupportRoles.CanWrite
        Get
            Return Me.CommunicationManager.User.CanWrite
        End Get
    End Property
    Private ReadOnly Property User As Roles.User Implements ISupportRoles.User
        Get
            Return Me.CommunicationManager.User
        End Get
    End Property
#End Region

#Region "Event handlers"
    Private Sub OnConnectionLost(sender As Object, e As System.EventArgs) Handles m_CommunicationManager.ConnectionLost
        ' Only a lost connection raises the closed notification here; InternalClose raises none
        ' itself.
        Me.OnConnectionStateChanged(New ConnectionStateChangedEventArgs(False, Me))
    End Sub
#End Region
End Class
