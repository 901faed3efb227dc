Imports System.Net
Imports System.Xml
Imports Braretix.Network.Data.BcpProtocol
Imports Braretix.Shared.Runtime

Namespace Lon.AX

    ''' <summary>
    ''' Defines the object server to communicate with a laser through a TCP/IP connection.
    ''' </summary>
    Public NotInheritable Class AXObjectServer
        Inherits LonObjectServer
        Implements IAXEntity
        Implements Roles.ISupportRoles

        ''' <summary>
        ''' Stays 0.0 until SetServerVersion is called; nothing in this class reads the version from
        ''' the server.
        ''' </summary>
        Private m_Version As System.Version = New System.Version(0, 0)
        Public Const DefaultServerName As String = "Server"
        Private m_Name As String = DefaultServerName
        Private m_ServerEndPoint As IPEndPoint

        ''' <summary>
        ''' Declared WithEvents so OnConnectionLost follows whichever layer is assigned: assigning
        ''' the field in ChangeCommunicationLayer detaches the handler from the old layer and
        ''' attaches it to the new one.
        ''' </summary>
        Private WithEvents m_CommunicationLayer As Protocol.IAXCommunicationLayer
        Private m_InitialDevice As LonDevice
        Private m_AuthenticationCode As String
        ''' <summary>
        ''' This setting reaches a monitor only if the monitor already exists when
        ''' NetworkVariableDefaultPollInternal is set.
        ''' </summary>
        Private m_DefaultNetworkVariablePollInterval As Integer = 10000
        Private m_NetworkVariableMonitor As NetworkVariableMonitor
        Private m_AutoLoadNetworkTree As Boolean = True
        ''' <summary>
        ''' True only after a full BuildNetwork pass. Cleared by InternalClose and at the start of
        ''' every rebuild.
        ''' </summary>
        Private m_NetworkTreeRead As Boolean

        Private m_Networks As GenericNetworkObjectCollection(Of Network)
        Private m_DatabaseFiles As GenericNetworkObjectCollection(Of DatabaseFile)
        Private m_TunnelsEndPointInfo As List(Of BcpTunnelEndPointInfo)

        ''' <summary>
        ''' Gets the name.
        ''' </summary>
        ''' <value>The name.</value>
        Public Overrides Property Name As String
            Get

                Dim result As String = m_Name
                If Not Me.TunnelsEndPointInfo Is Nothing Then

                    For Each tunnelEndPointInfo In Me.TunnelsEndPointInfo

                        result += "\" + tunnelEndPointInfo.Address

                    Next

                End If

                Return result
            End Get

            Set(value As String)
                m_Name = value
            End Set
        End Property

        ''' <summary>
        ''' Gets whether The object server is open or not.
        ''' </summary>
        ''' <value><c>true</c> if The object server is open, <c>false</c> otherwise.</value>
        Public Overrides ReadOnly Property IsOpen As Boolean
            Get
                ' Asks the communication layer on every call; no connection state is cached here.
                Return m_CommunicationLayer.IsConnected()

            End Get
        End Property

        ''' <summary>
        ''' Gets the version.
        ''' </summary>
        ''' <value>The version.</value>
        Public Overrides ReadOnly Property Version As System.Version
            Get
                Return m_Version
            End Get
        End Property

        ''' <summary>
        ''' Gets the laser image file's extension.
        ''' </summary>
        ''' <value>The image file extension.</value>
        Public Overrides ReadOnly Property ImageFileExtension As String
            Get
                Return DefaultImageFileExtension
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets The server end point.
        ''' </summary>
        ''' <value>The server end point.</value>
        Public Property ServerEndPoint As IPEndPoint
            Get
                Return m_ServerEndPoint
            End Get

            Set(value As IPEndPoint)
                m_ServerEndPoint = value

                ' Setting the end point overwrites any name set earlier. Clearing it restores
                ' DefaultServerName.
                If Not m_ServerEndPoint Is Nothing Then
                    Me.Name = m_ServerEndPoint.Address.ToString
                Else
                    Me.Name = DefaultServerName
                End If

            End Set
        End Property

        ''' <summary>
        ''' Gets The initial device.
        ''' </summary>
        ''' <value>The initial device.</value>
        Public ReadOnly Property InitialDevice As LonDevice
            Get
                Return m_InitialDevice
            End Get
        End Property

        Public Property AuthenticationCode As String
            Get
                Return m_AuthenticationCode
            End Get
            Set(value As String)
                m_AuthenticationCode = value
            End Set
        End Property


        Public Overrides Property NetworkVariableDefaultPollInternal As Integer
            Get
                Return m_DefaultNetworkVariablePollInterval
            End Get

            Set(value As Integer)
                m_DefaultNetworkVariablePollInterval = value

                ' Only an existing monitor is updated. This setter does not reach a monitor that
                ' the lazy getter creates later.
                If Not m_NetworkVariableMonitor Is Nothing Then
                    m_NetworkVariableMonitor.PollInterval = value
                End If
            End Set
        End Property

        Private ReadOnly Property NetworkVariableMonitor As NetworkVariableMonitor
            Get
                ' Created on the first register or unregister call, not in the constructor.
                If m_NetworkVariableMonitor Is Nothing Then
                    m_NetworkVariableMonitor = New NetworkVariableMonitor(Me)
                End If

                Return m_NetworkVariableMonitor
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

        Public ReadOnly Property CommunicationLayer As Protocol.IAXCommunicationLayer
            Get
                Return m_CommunicationLayer
            End Get
        End Property

        Public Overrides ReadOnly Property MaximumDatabaseFileSize As Integer
            Get
                ' Queried from the layer each time rather than cached.
                Return CommunicationLayer.GetMaximumDatabaseFileSize()
            End Get
        End Property

        Public Overrides ReadOnly Property Networks As GenericNetworkObjectCollection(Of Network)
            Get
                Return m_Networks
            End Get
        End Property

        ''' <summary>
        ''' Gets the database files contained by this server.
        ''' </summary>
        ''' <value>The database files.</value>
        Public Overrides ReadOnly Property DatabaseFiles As GenericNetworkObjectCollection(Of DatabaseFile)
            Get
                Return m_DatabaseFiles
            End Get
        End Property

        Public Property TunnelsEndPointInfo As List(Of BcpTunnelEndPointInfo)
            Get
                Return m_TunnelsEndPointInfo
            End Get
            Set(value As List(Of BcpTunnelEndPointInfo))
                m_TunnelsEndPointInfo = value
            End Set
        End Property
        ''' <summary>
        ''' Initializes a new instance of the <see cref="AXObjectServer"/> class.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            ' Initialize networks collection.
            m_Networks = New GenericNetworkObjectCollection(Of Network)(Me, "Networks")
            SubObjects.Add(m_Networks)

            ' Initialize files collection.
            m_DatabaseFiles = New GenericNetworkObjectCollection(Of DatabaseFile)(Me, "Files", New AXDatabaseFilesCollectionLoader())
            AddSubObjectCollection(m_DatabaseFiles)

            ' The v3 manager is the default. The v2 message tag monitors cast this layer to
            ' CommunicationManager, so they need a layer of that type set through
            ' ChangeCommunicationLayer.
            ChangeCommunicationLayer(New Protocol.v3.LonBcpCommunicationManager())
        End Sub

        ''' <summary>
        ''' Opens the connection to the server.
        ''' </summary>
        Protected Overrides Sub InternalOpen()
            ' Uses the stored end point and authentication code. The public Open overload passes a
            ' username and password instead.
            CType(ObjectServer, AXObjectServer).CommunicationLayer.OpenConnection(m_ServerEndPoint, m_AuthenticationCode, TunnelsEndPointInfo)

        End Sub

        ''' <summary>
        ''' Opens a connection to this server.
        ''' </summary>
        ''' <param name="serverEndPoint">The end point of the server to connect to.</param>
        ''' <param name="username">The username.</param>
        ''' <param name="password">The password.</param>
        Public Overloads Sub Open(ByVal serverEndPoint As IPEndPoint, ByVal username As String, ByVal password As String)

            ' Open the connection.
            CType(ObjectServer, AXObjectServer).CommunicationLayer.OpenConnection(serverEndPoint, username, password, Me.TunnelsEndPointInfo)
            m_ServerEndPoint = serverEndPoint

            ' The tree is built before ConnectionStateChanged is raised, so handlers see loaded
            ' networks. If the build throws, the event is not raised.
            If m_AutoLoadNetworkTree Then

                ' Load the network tree.
                Me.BuildNetwork()
            End If

            Me.OnConnectionStateChanged(New ConnectionStateChangedEventArgs(True, Me))
        End Sub

        ''' <summary>
        ''' Closes the connection to the server.
        ''' </summary>
        Protected Overrides Sub InternalClose()
            ' The base close runs first, then the connection is closed. Clearing the tree flag
            ' makes the next open read the tree again; the networks collection itself is kept
            ' until the next rebuild.
            MyBase.InternalClose()

            ' Close the connection.
            m_CommunicationLayer.CloseConnection()

            ' Reset the network tree flag.
            m_NetworkTreeRead = False

            ' Reset the initial device.
            m_InitialDevice = Nothing
        End Sub

        ''' <summary>
        ''' Builds the network objects.
        ''' </summary>
        Public Overloads Sub BuildNetwork()
            BuildNetwork(False)
        End Sub


        ''' <summary>
        ''' Builds the network objects.
        ''' </summary>
        ''' <param name="forceRebuild">if set to <c>true</c>, the network object collections will be rebuild 
        ''' even if the have already been built.</param>
        Public Overloads Sub BuildNetwork(forceRebuild As Boolean)
            ' Check check to see whether the network tree has already been read or not.
            If Not forceRebuild AndAlso m_NetworkTreeRead Then

                ' No need to read the network tree if it has already been read...
                Return
            End If

            ' Failures are logged and rethrown unchanged, so callers still receive the original
            ' exception and the tree flag keeps its previous value.
            Try
                ' Load the tree.
                Dim xmlTree As String = m_CommunicationLayer.GetNetworkTree(String.Empty, NetworkTreeBuildOptions.All)
                ' forceRebuild is passed on because that overload repeats the flag check.
                BuildNetwork(xmlTree, forceRebuild)

            Catch ex As Exception
                ' Report error.
                ErrorManager.LogError(ex, "Unable to load the network tree. The error was: ")
                Throw
            End Try
        End Sub

        ''' <summary>
        ''' Builds the network object using the provided xml string.
        ''' </summary>
        ''' <param name="xmlTree">The XML tree.</param>
        ''' <param name="forceRebuild">if set to <c>true</c>, the networkobject tree will be rebuilt.</param>
        Public Overloads Sub BuildNetwork(ByVal xmlTree As String, ByVal forceRebuild As Boolean)

            ' Check check to see whether the network tree has already been read or not.
            If Not forceRebuild AndAlso m_NetworkTreeRead Then

                ' No need to read the network tree if it has already been read...
                Return
            End If

            ' Create the xml document object.
            Dim lonTree As XmlDocument = New XmlDocument()
            ' Disables DTD and external entity resolution, so the tree string cannot make the
            ' parser fetch other resources. Malformed XML makes LoadXml throw before the flag or
            ' the networks are touched, which leaves the previous tree in place.
            lonTree.XmlResolver = Nothing

            ' Load the file with the xml tree.
            lonTree.LoadXml(xmlTree)

            'Reset the network tree flag.
            m_NetworkTreeRead = False

            ' Reinitialize the networks collection.
            Networks.Reinitialize()

            ' Extract each network.
            Dim nodes As XmlNodeList = lonTree.SelectNodes("/Tree/Net")
            ' Read each network.
            For Each netNode As XmlNode In nodes
                ' If reading a network throws, the flag stays False and the partly filled
                ' collection remains, so the next BuildNetwork call rebuilds.
                ReadNetworkFromXmlNode(netNode)
            Next netNode

            ' Turn flag on.
            m_NetworkTreeRead = True
        End Sub

        ''' <summary>
        ''' Reads the network from the provided xml node.
        ''' </summary>
        ''' <param name="node">The node.</param>
        Private Sub ReadNetworkFromXmlNode(ByVal node As XmlNode)

            ' Create the network object.
            Dim axNetwork = New AXNetwork(Me, node)

            ' Add the network to the collection.
            Networks.FastAdd(axNetwork)

            ' Disable auto-loading the device folders and the devices of the 
            ' network since we want to force a tree rebuild here.
            axNetwork.DeviceFolders.CollectionLoader.Enabled = False
            ' Both loaders are disabled before the reads below, which fill these collections
            ' directly with FastAdd.
            axNetwork.Devices.CollectionLoader.Enabled = False

            ' Read device folder nodes.
            Dim deviceFolderNodes As XmlNodeList = node.SelectNodes("child::Fol")
            ' Folders are read before the network's own devices. Nesting is followed recursively,
            ' one call level per Fol level.
            For Each deviceFolderNode As XmlNode In deviceFolderNodes

                ReadDeviceFolderFromXmlNode(deviceFolderNode, axNetwork)
            Next deviceFolderNode

            ' Read devices directly on the network: N$01 would be an example.
            Dim deviceNodes As XmlNodeList = node.SelectNodes("child::Dev")
            For Each deviceNode As XmlNode In deviceNodes

                ReadDeviceFromXmlNode(deviceNode, axNetwork)

            Next deviceNode
        End Sub

        ''' <summary>
        ''' Reads the device folder from the provided XML node.
        ''' </summary>
        ''' <param name="node">The XML node.</param>
        ''' <param name="parent">The parent .</param>
        Private Sub ReadDeviceFolderFromXmlNode(ByVal node As XmlNode, ByVal parent As IDeviceFolderContainer)

            ' Create a new device folder.
            Dim deviceFolder As AXDeviceFolder = New AXDeviceFolder(parent, node)

            ' Add the folder to the collection.
            parent.DeviceFolders.FastAdd(deviceFolder)

            ' Disable auto-loading of the collections of the device folder.
            deviceFolder.DeviceFolders.CollectionLoader.Enabled = False
            deviceFolder.Devices.CollectionLoader.Enabled = False

            ' Read the sub device folder nodes.
            Dim deviceFolderNodes As XmlNodeList = node.SelectNodes("child::Fol")
            For Each deviceFolderNode As XmlNode In deviceFolderNodes

                ReadDeviceFolderFromXmlNode(deviceFolderNode, deviceFolder)
            Next deviceFolderNode

            ' Read devices directly in the folder.
            Dim deviceNodes As XmlNodeList = node.SelectNodes("child::Dev")
            For Each deviceNode As XmlNode In deviceNodes

                ReadDeviceFromXmlNode(deviceNode, deviceFolder)

            Next deviceNode
        End Sub

        ''' <summary>
        ''' Reads the device from the provided XML node.
        ''' </summary>
        ''' <param name="node">The node.</param>
        ''' <param name="parent">The parent.</param>
        Private Sub ReadDeviceFromXmlNode(ByVal node As XmlNode, ByVal parent As IDeviceContainer)
            ' Create the  device.
            Dim device As AXDevice = New AXDevice(parent, node)

            ' Add the device to the collection.
            parent.Devices.FastAdd(device)

        End Sub

        ''' <summary>
        ''' Loads The initial device.
        ''' </summary>
        ''' <param name="deviceHandle">The device handle.</param>
        ''' <returns>A <see cref="LonDevice"/>.</returns>
        Public Function LoadInitialDevice(ByVal deviceHandle As String) As LonDevice

            ' Try to load the device directly from the network tree.
            LoadInitialDeviceFromNetworkTree(deviceHandle)

            ' Nothing when no network holds a device with that handle.
            Return m_InitialDevice
        End Function

        ''' <summary>
        ''' Loads The initial device.
        ''' </summary>
        ''' <param name="deviceHandle">The device handle.</param>
        Private Sub LoadInitialDeviceFromNetworkTree(ByVal deviceHandle As String)

            m_InitialDevice = Nothing

            ' inspect each of the network.
            For Each net As LonNetwork In Networks

                ' Reassigned for each network, so a miss leaves Nothing, as do no networks. Only
                ' the tree already built is searched; nothing here loads it.
                m_InitialDevice = CType(GetDeviceFromHandle(net, deviceHandle), LonDevice)

                ' Exit if we found the device.
                If Not m_InitialDevice Is Nothing Then Exit For
            Next net
        End Sub

        ''' <summary>
        ''' Gets the device with the given handle.
        ''' </summary>
        ''' <param name="parent">The parent.</param>
        ''' <param name="handle">The handle.</param>
        ''' <returns>A <see cref="LonDevice"/>.</returns>
        Private Function GetDeviceFromHandle(ByVal parent As IDeviceContainer, ByVal handle As String) As Object

            ' Let see if the current node contains something.
            For Each dev As AXDevice In parent.Devices
                ' Handles match case-insensitively using the invariant culture. The search is
                ' depth-first, direct devices before subfolders, and the first match wins when
                ' handles repeat.
                If String.Equals(dev.Handle, handle, StringComparison.InvariantCultureIgnoreCase) Then
                    Return dev
                End If
            Next dev

            ' If the parent object is a folder container, inspect all the sub folder.
            If TypeOf parent Is IDeviceFolderContainer Then

                ' Get the device folder container.
                Dim folderContainer As IDeviceFolderContainer = CType(parent, IDeviceFolderContainer)

                ' Get the value from each sub folder.
                For Each folder As AXDeviceFolder In folderContainer.DeviceFolders
                    Dim device As AXDevice = CType(GetDeviceFromHandle(folder, handle), AXDevice)
                    If Not device Is Nothing Then Return device
                Next folder
            End If

            ' We didn't find anything...
            Return Nothing
        End Function

        ''' <summary>
        ''' Sets the server version.
        ''' </summary>
        ''' <param name="version">The version.</param>
        Public Sub SetServerVersion(version As System.Version)
            m_Version = version
        End Sub

        ''' <summary>
        ''' Returns whether the given feature is supported by this server or not.
        ''' </summary>
        ''' <param name="feature">The feature.</param>
        ''' <returns><c>true</c> if this feature is supported, <c>false</c> otherwise.</returns>
        Public Overrides Function IsFeatureSupported(feature As ServerFeature) As Boolean
            ' Delegated to the current layer, so the answer follows any ChangeCommunicationLayer
            ' call.
            Return CommunicationLayer.IsServerFeatureSupported(feature)
        End Function

        Friend Sub StartMonitoringVariable(ByVal variable As AXNetworkVariable)
            ' Creates the monitor on first use.
            NetworkVariableMonitor.RegisterVariable(variable)
        End Sub

        Friend Sub StopMonitoringVariable(ByVal variable As AXNetworkVariable)
            NetworkVariableMonitor.UnregisterVariable(variable)
        End Sub

        ''' <summary>
        ''' Adds a new file to this server.
        ''' </summary>
        ''' <param name="filename">The filename.</param>
        ''' <returns>A new <see cref="DatabaseFile"/>.</returns>
        Public Overrides Function AddDatabaseFile(filename As String) As DatabaseFile

            ' Create the new file.
            Dim newFile = New AXDatabaseFile(Me, filename)

            ' Add the given file to the collection.
            DatabaseFiles.Add(newFile)
            ' Only the local collection is updated; this method sends nothing through the
            ' communication layer.
            Return newFile
        End Function

        ''' <summary>
        ''' Removes the specified file from this server.
        ''' </summary>
        ''' <param name="filename">The filename .</param>
        Public Overrides Sub RemoveDatabaseFile(filename As String)
            ' Removal goes through the communication layer; DatabaseFiles is not changed in this
            ' method.
            CommunicationLayer.RemoveDatabaseFile(Me, filename)
        End Sub

        ''' <summary>
        ''' Changes The communication layer.
        ''' </summary>
        ''' <param name="newLayer">The new layer.</param>
        Public Sub ChangeCommunicationLayer(newLayer As Protocol.IAXCommunicationLayer)

            ' Saves the new layer.
            m_CommunicationLayer = newLayer
        End Sub

        Private ReadOnly Property ISupportRoles_CanWrite As Boolean Implements Roles.ISupportRoles.CanWrite
            Get
                ' Each access calls GetUserInfo again; nothing is cached.
                Return CommunicationLayer.GetUserInfo().CanWrite
            End Get
        End Property

        Private ReadOnly Property ISupportRoles_User As Roles.User Implements Roles.ISupportRoles.User
            Get
                Return CommunicationLayer.GetUserInfo()
            End Get
        End Property

        ''' <summary>
        ''' WHat to do when the connection is lost.
        ''' </summary>
        ''' <param name="sender">The sender.</param>
        ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
        Private Sub OnConnectionLost(sender As Object, e As System.EventArgs) Handles m_CommunicationLayer.ConnectionLost
            ' Only ever raised with False here; no reconnection is attempted.
            Me.OnConnectionStateChanged(New ConnectionStateChangedEventArgs(False, Me))
        End Sub

    End Class
End Namespace
