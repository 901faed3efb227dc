' Wraps the LNS COM object server behind a single shared Instance. The server is opened on demand
' in the chosen communication mode. Networks, network interfaces and extensions are exposed as
' collections, and the first load of any of them opens the server. Message-tag and
' network-variable monitors register in MonitoredObjects under a generated key. The COM event
' handlers marshal each monitor point update onto the synchronizer's thread, look up that key and
' deliver the value to the registered object. CommunicationMode must be chosen before opening,
' because it reaches the COM flags only in InternalOpen; helpers also classify COM errors and
' check the installation.
Imports Braretix.Shared.Runtime
Imports Echelon.LNS.Interop
Imports System.IO
Imports System.Runtime.InteropServices
Imports NLog

Namespace Lon.Lns

    <NetworkInteroperabilitySupport(False)> _
    Partial Public NotInheritable Class LnsObjectServer
        Inherits LonObjectServer
        Implements ILnsEntity

#Region " Duplication and paste COM for obfuscation problem with ProtectedModule "

        ''' <summary>
        ''' The lowest object server version that counts as Turbo. It is parsed into
        ''' m_LnsTurboVersion for IsTurbo.
        ''' </summary>
        Private Const ObjectServerVersion As String = "3.20"

        ''' <summary>
        ''' Raised by the COM server for message monitor points. The point's name is the key given
        ''' out by RegisterMonitoredObject. Errors inside the Try are logged and swallowed rather
        ''' than passed back into the COM event.
        ''' </summary>
        Private Sub m_LnsObjectServer_OnMsgMonitorPointUpdateEvent(ByVal MsgMonitorPoint As Object, ByVal UpdateType As Short, ByVal InputDp As Object, ByVal OutputDp As Object, ByVal Src As Object) Handles m_LnsObjectServer.OnMsgMonitorPointUpdateEvent
            Dim mmp As LcaMsgMonitorPoint = CType(MsgMonitorPoint, LcaMsgMonitorPoint)

            Try
                Dim dp As LcaDataPoint = CType(InputDp, LcaDataPoint)
                Dim rawValue(dp.RawValue.Length - 1) As Byte
                Array.Copy(dp.RawValue, 1, rawValue, 0, rawValue.Length)
                ProcessMonitorPointUpdate(mmp._Name, rawValue, dp.MessageCode)

            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Used to call the Process methods again on the synchronizer's thread.
        ''' </summary>
        Private Delegate Sub ProcessMonitorPointUpdateCallback(ByVal key As String, ByVal rawValue() As Byte, ByVal messageCode As Integer)
        Private Delegate Sub ProcessNetworkVariableUpdateCallback(ByVal key As String, ByVal rawValue() As Byte)

        ' The LNS object server library, in the bin folder of the LonWorks path when LNS is installed.
        Private Const LnsObjectServerFileName As String = "lcaobjsv.dll"

        ''' <summary>
        ''' Called off the synchronizer's thread, the method calls itself again through Invoke with
        ''' the same arguments and does nothing else; if the synchronizer is disposed, the update is
        ''' dropped. On the right thread, keys no longer in MonitoredObjects are ignored, and the
        ''' registered object must be an LnsMessageTagMonitor. The server-wide
        ''' OnMessageTagUpdateReceived fires before the monitor's own notification, and both receive
        ''' the same event args.
        ''' </summary>
        Private Sub ProcessMonitorPointUpdate(ByVal key As String, ByVal rawValue() As Byte, ByVal messageCode As Integer)
            If Me.Synchronizer IsNot Nothing AndAlso Me.Synchronizer.InvokeRequired Then
                Try
                    Me.Synchronizer.Invoke(New ProcessMonitorPointUpdateCallback(AddressOf ProcessMonitorPointUpdate), New Object() {key, rawValue, messageCode})
                Catch ex As ObjectDisposedException

                End Try
            ElseIf MonitoredObjects.ContainsKey(key) Then
                Dim sender As LnsMessageTagMonitor = CType(MonitoredObjects(key), LnsMessageTagMonitor)
                Dim e As MessageTagUpdateReceivedEventArgs = New MessageTagUpdateReceivedEventArgs(sender.Device, rawValue, messageCode)

                Me.OnMessageTagUpdateReceived(e)
                sender.NotifyMessageTagUpdateReceived(e)
            End If
        End Sub

        ''' <summary>
        ''' Follows the same path as the message handler, but for network variable monitor points;
        ''' the point's name is again the monitoring key.
        ''' </summary>
        Private Sub m_LnsObjectServer_OnNvMonitorPointUpdateEvent(ByVal NvMonitorPoint As Object, ByVal DataPoint As Object, ByVal SrcAddr As Object) Handles m_LnsObjectServer.OnNvMonitorPointUpdateEvent
            Dim mmp As LcaNvMonitorPoint = CType(NvMonitorPoint, LcaNvMonitorPoint)

            Try
                Dim dp As LcaDataPoint = CType(DataPoint, LcaDataPoint)
                Dim rawValue(dp.RawValue.Length - 1) As Byte
                Array.Copy(dp.RawValue, 1, rawValue, 0, rawValue.Length)
                ProcessNetworkVariableUpdate(mmp._Name, rawValue)

            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)
            End Try
        End Sub


        ''' <summary>
        ''' Uses the same thread switch as ProcessMonitorPointUpdate. The raw value is written into
        ''' the variable's root field node, and only when the holder reports a change is the value
        ''' saved and NotifyValueChanged called, so a repeated identical value raises nothing. The
        ''' registered object must be a NetworkVariable.
        ''' </summary>
        Private Sub ProcessNetworkVariableUpdate(ByVal key As String, ByVal rawValue() As Byte)
            If Me.Synchronizer IsNot Nothing AndAlso Me.Synchronizer.InvokeRequired Then
                Try
                    Me.Synchronizer.Invoke(New ProcessNetworkVariableUpdateCallback(AddressOf ProcessNetworkVariableUpdate), New Object() {key, rawValue})
                Catch ex As ObjectDisposedException

                End Try
            ElseIf MonitoredObjects.ContainsKey(key) Then
                Dim nv As NetworkVariable = CType(MonitoredObjects(key), NetworkVariable)
                nv.RootFieldNode.InternalSetRawValue(rawValue, False, False)
                If nv.RootFieldNode.RawValueHolder.HasChanged Then
                    nv.RootFieldNode.RawValueHolder.Save()
                    nv.NotifyValueChanged(EventArgs.Empty)
                End If
            End If
        End Sub
#End Region

        ' Members
        ''' <summary>
        ''' Lns object server.
        ''' </summary>
        ''' <remarks></remarks>
        Private WithEvents m_LnsObjectServer As LcaObjectServer
        ''' <summary>
        ''' Held locally; the Name setter does not touch the COM server.
        ''' </summary>
        Private m_Name As String = "LNS"
        ''' <summary>
        ''' Read by InternalOpen to choose the COM flags. Local is the default.
        ''' </summary>
        Private m_CommunicationMode As CommunicationMode = Lns.CommunicationMode.Local
        Private m_Networks As GenericNetworkObjectCollection(Of Network)
        Private m_NetworkInterfaces As GenericNetworkObjectCollection(Of LnsNetworkInterface)
        Private m_Extensions As GenericNetworkObjectCollection(Of DatabaseFile)

        ''' <summary>
        ''' Version 3.20 or higher counts as Turbo. For example, a server reporting "3.24" gives
        ''' 3.24, which is at least 3.20, so IsTurbo is True. "3.3" parses with minor 3, which is
        ''' below 20, so it is not Turbo.
        ''' </summary>
        Private m_LnsTurboVersion As New Version(ObjectServerVersion) ' LNS object server version, or higher, is Turbo enabled.
        Private m_Version As Version

        ''' <summary>
        ''' Shared by message tag monitors and network variables and keyed by the GUID string from
        ''' RegisterMonitoredObject. The COM event handlers look updates up here.
        ''' </summary>
        Private m_MonitoredObjects As New Dictionary(Of String, ILnsMonitorable)
        Private m_DefaultNetworkVariablePollInterval As Integer = 10000
        Private m_Log As Logger = LogManager.GetLogger("Network.Lon.Lns")

        Private m_RemoteInterface As LnsNetworkInterface

        ''' <summary>
        ''' Backs the shared instance. InternalDispose clears it, so the next Instance access builds
        ''' a fresh server.
        ''' </summary>
        Private Shared m_Instance As LnsObjectServer


        ' Properties
        Public Overrides Property Name() As String
            Get
                Return m_Name
            End Get
            Set(ByVal value As String)
                m_Name = value
            End Set
        End Property

        Public Shared ReadOnly Property Instance() As LnsObjectServer
            Get
                ' Creates the server on first access. The constructor is private, so this is the
                ' only way to get one.
                If m_Instance Is Nothing Then
                    m_Instance = New LnsObjectServer()
                End If
                Return m_Instance
            End Get
        End Property

        Public Overrides ReadOnly Property IsOpen() As Boolean
            Get
                ' A released COM object throws InvalidComObjectException, which is reported as
                ' closed rather than as an error. Other failures are logged and rethrown.
                Try
                    Return m_LnsObjectServer.IsOpen
                Catch ex As InvalidComObjectException
                    Return False
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End Get
        End Property

        Public Overrides ReadOnly Property Version() As Version
            Get
                ' Read from COM once and cached. A failure leaves the cache empty, so the next
                ' read tries again.
                If m_Version Is Nothing Then
                    Try
                        m_Version = New Version(m_LnsObjectServer.Version)
                    Catch ex As Exception
                        ErrorManager.LogErrorBackgroundOnly(ex)
                        Throw
                    End Try
                End If

                Return m_Version
            End Get
        End Property

        Public Overrides ReadOnly Property ImageFileExtension() As String
            Get
                Return DefaultImageFileExtension
            End Get
        End Property

        Public Property CommunicationMode() As CommunicationMode
            Get
                Return m_CommunicationMode
            End Get
            Set(ByVal value As CommunicationMode)
                ' A mode change is refused only while the server is open; assigning the current
                ' value is always allowed. A new mode takes effect at the next open.
                If value <> m_CommunicationMode AndAlso Me.IsOpen Then
                    Throw New InvalidOperationException("The communication mode cannot be changed when the object server is opened.")
                End If
                m_CommunicationMode = value
            End Set
        End Property

        ''' <summary>
        ''' Determines whether the remote LNS Object Server is Turbo enabled
        ''' </summary>
        ''' <value><c>True</c> if this instance is turbo; otherwise, <c>false</c>.</value>
        Public ReadOnly Property IsTurbo() As Boolean
            Get
                Return (Me.Version >= m_LnsTurboVersion)
            End Get
        End Property

        Friend ReadOnly Property MonitoredObjects() As Dictionary(Of String, ILnsMonitorable)
            Get
                Return m_MonitoredObjects
            End Get
        End Property

        Public ReadOnly Property NetworkInterfaces() As GenericNetworkObjectCollection(Of LnsNetworkInterface)
            Get
                Return m_NetworkInterfaces
            End Get
        End Property

        Public Overrides Property NetworkVariableDefaultPollInternal() As Integer
            Get
                Return m_DefaultNetworkVariablePollInterval
            End Get
            Set(ByVal value As Integer)
                m_DefaultNetworkVariablePollInterval = value
            End Set
        End Property

        Public Property RemoteInterface() As LnsNetworkInterface
            Get
                Return m_RemoteInterface
            End Get
            Set(ByVal value As LnsNetworkInterface)
                m_RemoteInterface = value
                ' Sent to the COM server straight away only in RemoteFull mode with a non-null
                ' interface. InternalOpen applies it again after opening, so it can also be set
                ' before Open.
                If Me.CommunicationMode = Lns.CommunicationMode.RemoteFull AndAlso m_RemoteInterface IsNot Nothing Then
                    m_LnsObjectServer.ActiveRemoteNI = m_RemoteInterface.LnsInteropResourceServerItem
                End If
            End Set
        End Property
        ''' <summary>
        ''' Data files cannot be bigger than 200k.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property MaximumDatabaseFileSize() As Integer
            Get
                ' 200kb
                Return 195000
            End Get
        End Property

        Public Overrides ReadOnly Property Networks() As GenericNetworkObjectCollection(Of Network)
            Get
                Return m_Networks
            End Get
        End Property

        Public Overrides ReadOnly Property DatabaseFiles() As GenericNetworkObjectCollection(Of DatabaseFile)
            Get
                Return m_Extensions
            End Get
        End Property

        Friend ReadOnly Property LnsInteropObjectServer() As LcaObjectServer
            Get
                Return m_LnsObjectServer
            End Get
        End Property

        ' Constructor
        ''' <summary>
        ''' Instanciate a new Lns object server.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub New()
            ' A failure creating the COM object is traced and rethrown, so the Instance access
            ' fails and m_Instance stays Nothing.
            Try
                ' Create an instance of the Lns object server
                m_LnsObjectServer = New LcaObjectServer()
            Catch ex As Exception
                m_Log.Trace("Error occured while creating an instance of LNS Object Server. ", ex)
                Throw
            End Try

            ' Instanciate collections

            ' Create the networks collection
            Dim loader As LnsEntityCollectionLoader = New LnsEntityCollectionLoader(m_LnsObjectServer, "Networks", GetType(LnsNetwork))
            ' Each loader's Loading event calls Open, so the first load of any of the three
            ' collections opens the server if needed.
            AddHandler loader.Loading, AddressOf Me.OnSubCollectionLoading
            m_Networks = New GenericNetworkObjectCollection(Of Network)(Me, "Networks", loader)
            SubObjects.Add(m_Networks)

            ' Create the network interfaces collection
            loader = New LnsEntityCollectionLoader(m_LnsObjectServer, "NetworkInterfaces", GetType(LnsNetworkInterface))
            AddHandler loader.Loading, AddressOf Me.OnSubCollectionLoading
            m_NetworkInterfaces = New GenericNetworkObjectCollection(Of LnsNetworkInterface)(Me, "Network Interfaces", loader)
            SubObjects.Add(m_NetworkInterfaces)

            ' Create the extension collection
            loader = New LnsEntityCollectionLoader(m_LnsObjectServer, "Extensions", GetType(LnsDatabaseFile))
            AddHandler loader.Loading, AddressOf Me.OnSubCollectionLoading
            m_Extensions = New GenericNetworkObjectCollection(Of DatabaseFile)(Me, "Extensions", loader)
            SubObjects.Add(m_Extensions)

        End Sub


        ' Methods
        Protected Overrides Sub InternalDispose()
            ' Clears the collections and the shared instance after the base disposal, so the next
            ' Instance call creates a new object server.
            MyBase.InternalDispose()

            ' Empty collections.
            m_Networks.Reinitialize()
            m_NetworkInterfaces.Reinitialize()
            m_Extensions.Reinitialize()

            m_Instance = Nothing
        End Sub

        Protected Overrides Sub InternalOpen()
            Try
                ' Starts from the server's current flags and changes only DirectCallback, UseNSI
                ' and UseTCP, leaving every other bit as it was. The flags and single-user mode
                ' are set before Open is called.
                Dim flags As ObjectServerFlags = m_LnsObjectServer.Flags

                ' Always enable callbacks.    
                flags = flags Or ObjectServerFlags.DirectCallback

                ' Local clears both NSI and TCP. RemoteFull sets NSI and clears TCP.
                ' RemoteLightWeight sets TCP and clears NSI. RemoteFlag is False only for Local.
                Select Case Me.CommunicationMode
                    Case CommunicationMode.Local
                        ' Disable remote flags, enable local
                        flags = flags And (Not ObjectServerFlags.UseNSI) And (Not ObjectServerFlags.UseTCP)

                        ' Set remoteFlag to false
                        m_LnsObjectServer.RemoteFlag = False
                    Case CommunicationMode.RemoteFull
                        ' Enable NSI, Disable TCP
                        flags = (flags Or ObjectServerFlags.UseNSI) And (Not ObjectServerFlags.UseTCP)

                        ' Set remoteFlag to true
                        m_LnsObjectServer.RemoteFlag = True
                    Case CommunicationMode.RemoteLightWeight
                        ' Enable TCP, Disable NSI
                        flags = (flags Or ObjectServerFlags.UseTCP) And (Not ObjectServerFlags.UseNSI)
                        ' Set remoteFlag to true
                        m_LnsObjectServer.RemoteFlag = True
                End Select

                ' Apply flags
                m_LnsObjectServer.Flags = flags

                ' Disable single user mode
                m_LnsObjectServer.SingleUserMode = False

                ' Open object server
                m_LnsObjectServer.Open()

                ' Set the active remote network interface in case of remote full
                If Me.CommunicationMode = CommunicationMode.RemoteFull AndAlso m_RemoteInterface IsNot Nothing Then
                    ' Repeats the RemoteInterface setter's assignment, so an interface chosen
                    ' before opening is applied to the now open server.
                    m_LnsObjectServer.ActiveRemoteNI = m_RemoteInterface.LnsInteropResourceServerItem
                End If
            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try
        End Sub

        Protected Overrides Sub InternalClose()
            ' The base close runs first. A failing COM close is logged but not rethrown, so the
            ' collections are reinitialized afterwards in either case.
            MyBase.InternalClose()

            Try
                m_LnsObjectServer.Close()
            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)
            End Try

            ' Empty collections.
            NetworkInterfaces.Reinitialize()
            Networks.Reinitialize()
            DatabaseFiles.Reinitialize()
        End Sub

        ''' <summary>
        ''' Handles the Loading event of each collection loader built in the constructor.
        ''' </summary>
        Private Sub OnSubCollectionLoading(ByVal sender As Object, ByVal e As EventArgs)
            ' Open object server if needed.
            Open()
        End Sub

        ''' <summary>
        ''' An object with an empty key counts as not registered. Otherwise its key must be present
        ''' in MonitoredObjects.
        ''' </summary>
        Friend Function IsMonitorObjectRegistered(ByVal monitoredObject As ILnsMonitorable) As Boolean
            If String.IsNullOrEmpty(monitoredObject.MonitoringKey) Then
                Return False
            Else
                Return m_MonitoredObjects.ContainsKey(monitoredObject.MonitoringKey)
            End If
        End Function

        ''' <summary>
        ''' For an object that is already registered, its existing key is returned. An object whose
        ''' key is empty, or no longer in the dictionary, gets a new GUID key, which is stored both
        ''' in MonitoredObjects and on the object.
        ''' </summary>
        Friend Function RegisterMonitoredObject(ByVal monitoredObject As ILnsMonitorable) As String
            If Not String.IsNullOrEmpty(monitoredObject.MonitoringKey) AndAlso m_MonitoredObjects.ContainsKey(monitoredObject.MonitoringKey) Then
                Return (monitoredObject.MonitoringKey)
            Else
                ' Generate a new monitoring key.
                Dim monitoringKey As String = Guid.NewGuid.ToString()

                ' Register the object.
                m_MonitoredObjects.Add(monitoringKey, monitoredObject)
                monitoredObject.MonitoringKey = monitoringKey

                ' Return monitoring key.
                Return monitoringKey
            End If
        End Function

        ''' <summary>
        ''' Returns True only when the object was registered, after removing the entry and clearing
        ''' the key to an empty string. StopMonitoring uses this result to decide whether a monitor
        ''' point needs disabling.
        ''' </summary>
        Friend Function UnregisterMonitoredObject(ByVal monitoredObject As ILnsMonitorable) As Boolean
            If Not String.IsNullOrEmpty(monitoredObject.MonitoringKey) AndAlso m_MonitoredObjects.ContainsKey(monitoredObject.MonitoringKey) Then
                ' Unregister the object.
                m_MonitoredObjects.Remove(monitoredObject.MonitoringKey)
                monitoredObject.MonitoringKey = String.Empty
                Return True
            End If
            Return False
        End Function

        Public Overrides Function IsFeatureSupported(ByVal feature As ServerFeature) As Boolean
            ' Seven features return True. MultipleThreadOperations and any feature not listed
            ' return False.
            Select Case feature
                Case ServerFeature.NetworkVariableChangeName
                    Return True

                Case ServerFeature.ConfigurationPropertyChangeFormat
                    Return True

                Case ServerFeature.NetworkVariableChangeFormat
                    Return True

                Case ServerFeature.NetworkVariableChangeType
                    Return True

                Case ServerFeature.NetworkVariableChangeNonStandardType
                    Return True

                Case ServerFeature.NetworkVariableChangeTypeOffline
                    Return True

                Case ServerFeature.Transactions
                    Return True

                Case ServerFeature.MultipleThreadOperations
                    Return False

                Case Else
                    Return False
            End Select
        End Function

        Public Function IsWarningMessage(ByVal ex As COMException) As Boolean
            ' The COM error code is taken as an offset from &H80040000, and offsets 5030 through
            ' 5034 count as warnings. For example, an ErrorCode of &H80040000 + 5031 gives offset
            ' 5031 and returns True.
            Select Case ex.ErrorCode - &H80040000
                Case 5030 To 5034
                    Return True
                Case Else
            End Select
            Return False
        End Function


        Public Function IsInterfaceConflict(ByVal ex As COMException) As Boolean
            ' Uses the same offset scheme; only offsets 1149 and 1150 return True.
            Select Case ex.ErrorCode - &H80040000
                Case 1149, 1150
                    Return True
                Case Else
            End Select
            Return False
        End Function

        Public Function IsUserCanceling(ByVal ex As Exception) As Boolean
            ' TypeOf also matches subclasses of OperationCanceledException.
            If TypeOf (ex) Is OperationCanceledException Then
                Return True
            Else
                Return False
            End If
        End Function

        Public Shared Function IsLnsInstalled() As Boolean
            Dim tempPath As String
            ' Looks for the object server library in the bin folder under the LonWorks path. An
            ' empty or missing path means LNS is not installed.
            tempPath = LonWorksUtils.GetLonWorksPath()
            tempPath = LonWorksUtils.GetLonWorksPath()

            If String.IsNullOrEmpty(tempPath) Then
                Return False
            End If
            tempPath = IO.Path.Combine(tempPath, "bin")
            tempPath = IO.Path.Combine(tempPath, LnsObjectServerFileName)
            Return File.Exists(tempPath)
        End Function


        Private Sub m_LnsObjectServer_OnSystemMgmtModeChangeEvent(ByVal NetworkHandle As Integer, ByVal SystemHandle As Integer, ByVal newMgmtMode As Short) Handles m_LnsObjectServer.OnSystemMgmtModeChangeEvent
            ' Forwards the new mode to each network in Networks whose Handle equals NetworkHandle,
            ' casting the short value directly to ManagementMode. SystemHandle is not used.
            For Each currentNetwork As LnsNetwork In Networks
                If currentNetwork.Handle = NetworkHandle Then
                    currentNetwork.NotifyManagementModeChanged(CType(newMgmtMode, ManagementMode))
                End If
            Next
        End Sub

        Public Overrides Function AddDatabaseFile(ByVal filename As String) As DatabaseFile
            ' The extension is created in the COM server before it is wrapped and added to
            ' DatabaseFiles, so a COM failure leaves the collection unchanged.
            Dim lnsExtension As Echelon.LNS.Interop.LcaExtension = m_LnsObjectServer.Extensions.Add(filename)
            Dim extension As LnsDatabaseFile = New LnsDatabaseFile(Me, lnsExtension)
            DatabaseFiles.Add(extension)

            Return extension
        End Function

        Public Overrides Sub RemoveDatabaseFile(ByVal filename As String)
            Dim extension As DatabaseFile
            ' The local entry is removed before the COM extension, the reverse of AddDatabaseFile,
            ' so if the COM removal throws, the file is already gone from DatabaseFiles.
            extension = DatabaseFiles.Item(filename)
            DatabaseFiles.Remove(extension)

            m_LnsObjectServer.Extensions.Remove(filename)
        End Sub

        Public Overrides Function GetInvalidFilenameChars() As Char()
            Dim invalidChars() As Char = MyBase.GetInvalidFilenameChars
            ' ReDim Preserve with the old Length as the new upper bound grows the array by one.
            ' For example, three base characters become four, with '.' stored at index 3.
            ReDim Preserve invalidChars(invalidChars.Length)
            invalidChars(invalidChars.Length - 1) = "."c
            Return invalidChars
        End Function

        Public Overrides Function GetDeviceByUniqueIdentifier(ByVal uid As String) As IDevice
            ' Checks each network in turn and returns the first non-null match, or Nothing when no
            ' network has the device.
            For Each currentNetwork As LnsNetwork In Networks
                Dim foundDevice As IDevice
                foundDevice = currentNetwork.GetDeviceByUniqueIdentifier(uid)
                If foundDevice IsNot Nothing Then
                    Return foundDevice
                End If
            Next

            Return Nothing
        End Function

    End Class
End Namespace
