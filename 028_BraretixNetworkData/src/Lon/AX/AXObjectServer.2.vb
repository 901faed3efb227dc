' Connects to an A-X server through a replaceable communication layer and mirrors the server's
' network tree as local network, folder and device objects. Opening calls the layer, optionally
' builds the tree from the XML the layer returns, and then raises a connection-state event.
' m_NetworkTreeRead decides whether BuildNetwork asks the server again, and closing clears it.
' Device lookups search only the tree already built, and each network-variable, file, feature and
' user-rights request is forwarded to the current layer.
Imports System.Net
Imports System.Xml
Imports Braretix.Network.Data.Lon.AX.Protocol
Imports Braretix.Network.Data.Roles
Imports Braretix.Shared.Runtime

Namespace Lon.AX
    ''' <summary>
    ''' Represents a server communicating with A-X devices.
    ''' </summary>
    Public NotInheritable Class AXObjectServer
        Inherits LonObjectServer
        Implements IAXEntity
        Implements ISupportRoles


#Region "Members"
        ''' <summary>
        ''' Holds the bare server name; the Name getter adds the tunnel addresses to it each time it
        ''' is read.
        ''' </summary>
        Private m_Name As String = DefaultServerName
        Private m_Version As New System.Version(0, 0)
        Private m_ServerEndPoint As IPEndPoint

        ''' <summary>
        ''' Set only after a tree has been read in full; while it is True, BuildNetwork does nothing
        ''' unless forced.
        ''' </summary>
        Private m_NetworkTreeRead As Boolean
        Private m_InitialDevice As LonDevice
        Private m_AuthenticationCode As String

        ''' <summary>
        ''' Default poll interval in milliseconds, passed on to the variable monitor whenever it is
        ''' changed.
        ''' </summary>
        Private m_DefaultNetworkVariablePollInterval As Integer = 10000
        Private m_NetworkVariableMonitor As NetworkVariableMonitor


        Private m_AutoLoadNetworkTree As Boolean = True

        ''' <summary>
        ''' Declared WithEvents, so assigning a new layer moves the ConnectionLost handler to that
        ''' layer.
        ''' </summary>
        Private WithEvents m_CommunicationLayer As Protocol.IAXCommunicationLayer

        Private m_Networks As GenericNetworkObjectCollection(Of INetwork)
        Private m_DatabaseFiles As GenericNetworkObjectCollection(Of DatabaseFile)
        Private m_TunnelsEndPointInfo As List(Of BcpProtocol.BcpTunnelEndPointInfo)

        Public Const DefaultServerName As String = "Server"


#End Region

#Region "Properties"
        ''' <summary>
        ''' Appends each tunnel address with a backslash, so a name "Server" with tunnels "t1" and
        ''' "t2" reads as "Server\t1\t2"; with no tunnel list it returns the bare name.
        ''' </summary>
        Public Overrides Property Name As String
            Get
                Dim result = m_Name

                If TunnelsEndPointInfo IsNot Nothing Then
                    For Each tunnelEndPointInfo In TunnelsEndPointInfo
                        result &= "\" & tunnelEndPointInfo.Address
                    Next
                End If

                Return result
            End Get
            Set(value As String)
                m_Name = value
            End Set
        End Property

        Public Overrides ReadOnly Property IsOpen As Boolean
            Get
                Return m_CommunicationLayer.IsConnected
            End Get
        End Property

        Public Overrides ReadOnly Property Version As Version
            Get
                Return m_Version
            End Get
        End Property

        Public Overrides ReadOnly Property ImageFileExtension As String
            Get
                Return DefaultImageFileExtension
            End Get
        End Property

        Public Property ServerEndPoint As IPEndPoint
            Get
                Return m_ServerEndPoint
            End Get
            Set(value As IPEndPoint)
                ' Setting an endpoint also renames the server to its IP address text, and clearing
                ' it restores DefaultServerName, both through the Name setter.
                m_ServerEndPoint = value

                If m_ServerEndPoint IsNot Nothing Then
                    Name = m_ServerEndPoint.Address.ToString
                Else
                    Name = DefaultServerName
                End If
            End Set
        End Property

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
                ' If the monitor already exists it takes the new interval at once; otherwise only
                ' the stored value changes.
                m_DefaultNetworkVariablePollInterval = value

                If m_NetworkVariableMonitor IsNot Nothing Then
                    m_NetworkVariableMonitor.PollInterval = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Creates the monitor the first time a variable is registered or unregistered, so a server
        ''' that never monitors variables never creates one.
        ''' </summary>
        Private ReadOnly Property NetworkVariableMonitor As NetworkVariableMonitor
            Get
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
                ' The layer is asked again on each read, so the value follows whichever layer is
                ' current.
                Return CommunicationLayer.GetMaximumDatabaseFileSize
            End Get
        End Property

        Public Overrides ReadOnly Property Networks As GenericNetworkObjectCollection(Of INetwork)
            Get
                Return m_Networks
            End Get
        End Property

        Public Overrides ReadOnly Property DatabaseFiles As GenericNetworkObjectCollection(Of DatabaseFile)
            Get
                Return m_DatabaseFiles
            End Get
        End Property

        Public Property TunnelsEndPointInfo As List(Of BcpProtocol.BcpTunnelEndPointInfo)
            Get
                Return m_TunnelsEndPointInfo
            End Get
            Set(value As List(Of BcpProtocol.BcpTunnelEndPointInfo))
                m_TunnelsEndPointInfo = value
            End Set
        End Property
#End Region

#Region "Constructors"
        ''' <summary>
        ''' Creates a new instance of <see cref="AXObjectServer"/>.
        ''' </summary>
        Public Sub New()
            ' Networks has no collection loader, so it holds only what BuildNetwork adds to it.
            m_Networks = New GenericNetworkObjectCollection(Of INetwork)(Me, "Networks")
            SubObjects.Add(m_Networks)

            m_DatabaseFiles = New GenericNetworkObjectCollection(Of DatabaseFile)(Me, "Files", New AXDatabaseFilesCollectionLoader)
            AddSubObjectCollection(m_DatabaseFiles)

            ' The default layer is the v3 manager; ChangeCommunicationLayer can replace it before
            ' opening.
            ChangeCommunicationLayer(New Protocol.v3.LonBcpCommunicationManager)
        End Sub
#End Region

#Region "Protected methods"
        Protected Overrides Sub InternalOpen()
            DirectCast(ObjectServer, AXObjectServer).CommunicationLayer.OpenConnection(m_ServerEndPoint, m_AuthenticationCode, TunnelsEndPointInfo)
        End Sub

#End Region

#Region "Public methods"

        ''' <summary>
        ''' Opens with user name and password instead of the stored authentication code, then loads
        ''' the tree when AutoLoadNetworkTree is set; if loading throws, the error passes out and
        ''' the connected event is not raised.
        ''' </summary>
        Public Overloads Sub Open(serverEndPoint As IPEndPoint, username As String, password As String)
            DirectCast(ObjectServer, AXObjectServer).CommunicationLayer.OpenConnection(serverEndPoint, username, password, TunnelsEndPointInfo)

            If m_AutoLoadNetworkTree Then
                BuildNetwork()
            End If

            OnConnectionStateChanged(New ConnectionStateChangedEventArgs(True, Me))
        End Sub

        Protected Overrides Sub InternalClose()
            MyBase.InternalClose()

            ' Clearing the read flag makes the next BuildNetwork call fetch the tree again after a
            ' reconnect.
            m_CommunicationLayer.CloseConnection()
            m_NetworkTreeRead = False
            m_InitialDevice = Nothing
        End Sub

        Public Sub BuildNetwork()
            BuildNetwork(False)
        End Sub

        Public Sub BuildNetwork(forceRebuild As Boolean)
            If forceRebuild OrElse (m_NetworkTreeRead = False) Then
                Try
                    ' An empty path with NetworkTreeBuildOptions.All asks the layer for the whole
                    ' tree; any failure is logged and then rethrown to the caller.
                    Dim networkTree As String = m_CommunicationLayer.GetNetworkTree(String.Empty, NetworkTreeBuildOptions.All)
                    BuildNetwork(networkTree, forceRebuild)
                Catch ex As Exception
                    ErrorManager.LogError(ex, "Unable to load the network tree. The error was: ")
                    Throw
                End Try
            End If
        End Sub

        Public Sub BuildNetwork(xmlTree As String, forceRebuild As Boolean)
            If forceRebuild OrElse (m_NetworkTreeRead = False) Then
                Dim xmlDocument As New XmlDocument()
                ' The XML is parsed before anything is cleared, so malformed text throws and
                ' leaves the current networks and flag unchanged.
                xmlDocument.LoadXml(xmlTree)
                ' The flag is cleared before the old tree is removed, so a failure partway through
                ' leaves the tree marked unread and the next call rebuilds it.
                m_NetworkTreeRead = False

                ' Remove previous networks.
                Networks.Reinitialize()

                ' Loop through Networks
                For Each node As XmlNode In xmlDocument.SelectNodes("/Tree/Net")
                    ReadNetworkFromXmlNode(node)
                Next

                ' Only a full pass over every /Tree/Net element marks the tree as read.
                m_NetworkTreeRead = True
            End If
        End Sub

        ''' <summary>
        ''' Adds the network first, then its folders (each read recursively), then its direct
        ''' devices, so children always attach to an object already in the tree.
        ''' </summary>
        Private Sub ReadNetworkFromXmlNode(node As XmlNode)
            Dim network = New AXNetwork(Me, node)
            Networks.FastAdd(network)

            ' Prevents loading to be made multiple time.
            network.DeviceFolders.CollectionLoader.Enabled = False
            network.Devices.CollectionLoader.Enabled = False

            ' Loop through All Folders, and call ReadDeviceFolderFromXmlNode
            For Each deviceFolderNode As XmlNode In node.SelectNodes("child::Fol")
                ReadDeviceFolderFromXmlNode(deviceFolderNode, network)
            Next

            ' Loop through All Devices, and call ReadDeviceFromXmlNode
            For Each deviceNode As XmlNode In node.SelectNodes("child::Dev")
                ReadDeviceFromXmlNode(deviceNode, network)
            Next
        End Sub

        ''' <summary>
        ''' Each Fol element becomes a folder under its parent, and its own Fol and Dev children are
        ''' read by recursion, so folders can nest to any depth.
        ''' </summary>
        Private Sub ReadDeviceFolderFromXmlNode(node As XmlNode, parent As IDeviceFolderContainer)
            Dim folder = New AXDeviceFolder(parent, node)
            parent.DeviceFolders.FastAdd(folder)

            ' Prevents loading to be made multiple time.
            folder.DeviceFolders.CollectionLoader.Enabled = False
            folder.Devices.CollectionLoader.Enabled = False

            ' Loop through All Folders, and call ReadDeviceFolderFromXmlNode
            For Each deviceFolderNode As XmlNode In node.SelectNodes("child::Fol")
                ReadDeviceFolderFromXmlNode(deviceFolderNode, folder)
            Next

            ' Loop through All Devices, and call ReadDeviceFromXmlNode
            For Each deviceNode As XmlNode In node.SelectNodes("child::Dev")
                ReadDeviceFromXmlNode(deviceNode, folder)
            Next
        End Sub

        Private Sub ReadDeviceFromXmlNode(node As XmlNode, parent As IDeviceContainer)
            Dim device = New AXDevice(parent, node)
            parent.Devices.FastAdd(device)
        End Sub

        ''' <summary>
        ''' Searches only the tree already built, so BuildNetwork must run first; if no device has
        ''' the handle, Nothing is returned and stored.
        ''' </summary>
        Public Function LoadInitialDevice(deviceHandle As String) As LonDevice
            LoadInitialDeviceFromNetworkTree(deviceHandle)

            Return m_InitialDevice
        End Function

        Private Sub LoadInitialDeviceFromNetworkTree(deviceHandle As String)
            Dim network As LonNetwork

            m_InitialDevice = Nothing

            For Each network In Networks
                ' Networks are searched in collection order and the first match wins, so a handle
                ' repeated in two networks resolves to the first one.
                m_InitialDevice = DirectCast(GetDeviceFromHandle(network, deviceHandle), LonDevice)

                If m_InitialDevice IsNot Nothing Then
                    Exit For
                End If
            Next
        End Sub


        ''' <summary>
        ''' Depth-first search that checks a container's own devices before going into its folders;
        ''' handles are compared case-insensitively, so "ab12" matches "AB12".
        ''' </summary>
        Private Function GetDeviceFromHandle(parent As IDeviceContainer, handle As String) As Object
            ' lookup devices in this parent
            For Each device As AXDevice In parent.Devices
                If String.Equals(device.Handle, handle, StringComparison.InvariantCultureIgnoreCase) Then
                    Return device
                End If
            Next

            ' Only containers that also hold folders are searched deeper; a plain device container
            ' ends the search at its own devices.
            Dim treeToLookForDevice = TryCast(parent, IDeviceFolderContainer)
            If treeToLookForDevice IsNot Nothing Then
                Dim folder As AXDeviceFolder
                For Each folder In treeToLookForDevice.DeviceFolders
                    Dim device = DirectCast(GetDeviceFromHandle(folder, handle), AXDevice)

                    If device IsNot Nothing Then
                        Return device
                    End If
                Next
            End If

            Return Nothing
        End Function

        Public Sub SetServerVersion(version As System.Version) Implements IAXEntity.SetServerVersion
            ' Version starts as 0.0 until this is called.
            m_Version = version
        End Sub

        Public Overrides Function IsFeatureSupported(feature As ServerFeature) As Boolean
            Return CommunicationLayer.IsServerFeatureSupported(feature)
        End Function

        Friend Sub StartMonitoringVariable(variable As AXNetworkVariable)
            NetworkVariableMonitor.RegisterVariable(variable)
        End Sub

        Friend Sub StopMonitoringVariable(variable As AXNetworkVariable)
            NetworkVariableMonitor.UnregisterVariable(variable)
        End Sub

        Public Overrides Function AddDatabaseFile(filename As String) As DatabaseFile
            ' Only creates the local object and adds it to DatabaseFiles; no call to the
            ' communication layer is made here.
            Dim file As New AXDatabaseFile(Me, filename)

            DatabaseFiles.Add(file)

            Return file
        End Function

        Public Overrides Sub RemoveDatabaseFile(filename As String)
            ' Only the layer is asked to remove the file; the DatabaseFiles collection is not
            ' changed here.
            CommunicationLayer.RemoveDatabaseFile(Me, filename)
        End Sub

        Public Sub ChangeCommunicationLayer(newLayer As Protocol.IAXCommunicationLayer)
            m_CommunicationLayer = newLayer
        End Sub
#End Region

#Region "ISupportRole implementation"
        ''' <summary>
        ''' Both role members ask the layer for the user info on each read, so they reflect the
        ''' current connection.
        ''' </summary>
        Private ReadOnly Property CanWrite As Boolean Implements ISupportRoles.CanWrite
            Get
                Return CommunicationLayer.GetUserInfo().CanWrite
            End Get
        End Property

        Private ReadOnly Property User As User Implements ISupportRoles.User
            Get
                Return CommunicationLayer.GetUserInfo()
            End Get
        End Property
#End Region

        Public Overrides Function GetDeviceByUniqueIdentifier(uid As String) As IDevice
            ' Each network runs its own search, and the first device found is returned.
            For Each network As AXNetwork In Networks
                Dim searchedDevice = network.GetDeviceByUniqueIdentifier(uid)
                If searchedDevice IsNot Nothing Then Return searchedDevice
            Next

            Return Nothing
        End Function

        ''' <summary>
        ''' Raises the disconnected event without running InternalClose, so the tree and its read
        ''' flag are kept.
        ''' </summary>
        Private Sub OnConnectionLost(sender As Object, e As EventArgs) Handles m_CommunicationLayer.ConnectionLost
            OnConnectionStateChanged(New ConnectionStateChangedEventArgs(False, Me))
        End Sub

    End Class
End Namespace
