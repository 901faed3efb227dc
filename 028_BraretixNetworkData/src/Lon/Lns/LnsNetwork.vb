#Region "Imported Namespaces"

Imports System.Runtime.InteropServices
Imports Braretix.Shared.Runtime
Imports Braretix.Network.Data.Lon.Lns.Plugin
Imports System.IO
Imports Braretix.Shared.Tools

#End Region

Namespace Lon.Lns

    ''' <summary>
    ''' Represents a Lonworks network.
    ''' </summary>
    Partial Public Class LnsNetwork
        Inherits LonNetwork
        Implements ILnsEntity

#Region "LonWorks"

        ''' <Summary>
        ''' Gets the name of the network.
        ''' </Summary>
        ''' <Remarks>
        ''' This property is a read-only property.  Use the Network object's properties
        '''   ProgrammaticName and Name property to change the name of the network object.
        ''' </Remarks>
        Public Overrides Property Name As String
            Get
                Try
                    Return m_LnsNetwork.Name
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End Get
            Set(value As String)
                Throw New NotSupportedException("Cannot change the network name.")
            End Set
        End Property
        Private m_LnsNetwork As Echelon.LNS.Interop.LcaNetwork
        Private m_LnsSystem As Echelon.LNS.Interop.LcaSystem

        ''' <Summary>
        ''' Gets whether the network is opened.
        ''' </Summary>
        Public Overrides ReadOnly Property IsOpen As Boolean
            Get
                Return Not m_LnsSystem Is Nothing
            End Get
        End Property

        ''' <Summary>
        ''' Gets or sets the device management mode.
        ''' </Summary>
        Public Property ManagementMode As ManagementMode
            Get
                Return m_ManagementMode
            End Get
            Set(mode As ManagementMode)
                ' The value is stored even while closed, and InternalOpen applies it on the next
                ' open unless KeepExistingConnectionProperties is set.
                m_ManagementMode = mode

                If IsOpen = True Then
                    Try
                        m_LnsSystem.MgmtMode = CShort(ManagementMode)

                    Catch ex As Exception
                        ErrorManager.LogErrorBackgroundOnly(ex)
                        Throw
                    End Try
                End If
            End Set
        End Property
        Private m_ManagementMode As ManagementMode = ManagementMode.OnNet

        ''' <Summary>
        ''' Gets whether the network interface of the network is attached to the network.
        ''' </Summary>
        Public Property NetworkAttached As Boolean
            Get
                Return m_NetworkAttached
            End Get
            Set(attached As Boolean)
                ' Attachment and interface take effect only in InternalOpen, so they are locked
                ' while open.
                If IsOpen = True Then Throw New InvalidOperationException("The network must be closed to change the attachment mode.")
                m_NetworkAttached = attached
            End Set
        End Property
        Private m_NetworkAttached As Boolean

        ''' <Summary>
        ''' Gets whether device data can be accessed or not.
        ''' </Summary>
        Public ReadOnly Property CanAccessDeviceData As Boolean
            Get
                ' Attachment and mode restrict access only in Local communication mode. Any other
                ' mode always reports True.
                If DirectCast(ObjectServer, LnsObjectServer).CommunicationMode = CommunicationMode.Local Then
                    If NetworkAttached = False OrElse ManagementMode <> Lns.ManagementMode.OnNet Then
                        Return False
                    End If
                    Return True
                End If
                Return True
            End Get
        End Property

        ''' <Summary>
        ''' Gets or sets the network interface to use to connect to the network.
        ''' </Summary>
        Public Property NetworkInterface As LnsNetworkInterface
            Get
                Return m_NetworkInterface
            End Get
            Set(value As LnsNetworkInterface)
                If IsOpen = True Then Throw New InvalidOperationException("The network must be closed to change the network interface.")

                m_NetworkInterface = value
            End Set
        End Property
        Private m_NetworkInterface As LnsNetworkInterface

        ''' <Summary>
        ''' Gets the LNS Interop system for the network.
        ''' </Summary>
        ''' <Remarks>
        ''' The system can only be accessed between the point where the Open() and Close() methods
        ''' are called.
        ''' </Remarks>
        Public ReadOnly Property LnsInteropSystem As Echelon.LNS.Interop.LcaSystem
            Get
                Return m_LnsSystem
            End Get
        End Property

        ''' <Summary>
        ''' Gets the LNS monitor set for the connection.
        ''' </Summary>
        Friend ReadOnly Property LnsInteropSessionMonitorSet As Echelon.LNS.Interop.LcaMonitorSet
            Get
                ' Created on first use. InternalClose drops it, so the next access after reopening
                ' builds a new set.
                If m_SessionMonitorSet Is Nothing Then
                    CreateSessionMonitorSet()
                End If
                Return m_SessionMonitorSet
            End Get
        End Property
        Private m_SessionMonitorSet As Echelon.LNS.Interop.LcaMonitorSet

        Friend ReadOnly Property LnsInteropVni As Echelon.LNS.Interop.LcaAppDevice
            Get
                Return Me.m_VirtualNetworkInterface
            End Get
        End Property
        Private m_VirtualNetworkInterface As Echelon.LNS.Interop.LcaAppDevice

        ''' <summary>
        ''' When True, the next open keeps the interface binding and mode already stored on the
        ''' system instead of applying NetworkAttached, NetworkInterface and ManagementMode.
        ''' </summary>
        Public Property KeepExistingConnectionProperties As Boolean
            Get
                Return m_KeepExistingConnectionProperties
            End Get
            Set(value As Boolean)
                m_KeepExistingConnectionProperties = value
            End Set
        End Property

        Private m_KeepExistingConnectionProperties As Boolean

        ''' <Summary>
        ''' Returns a collection that contains all Devices for a network.
        ''' </Summary>
        Public Overrides ReadOnly Property Devices As GenericNetworkObjectCollection(Of Device)
            Get
                Return m_Devices
            End Get
        End Property
        Private m_Devices As GenericNetworkObjectCollection(Of Device)

        ''' <Summary>
        ''' Returns a collection that contains all DeviceFolders for a network.
        ''' </Summary>
        Public Overrides ReadOnly Property DeviceFolders As GenericNetworkObjectCollection(Of DeviceFolder)
            Get
                Return m_DeviceFolders
            End Get
        End Property
        Private m_DeviceFolders As GenericNetworkObjectCollection(Of DeviceFolder)

        ''' <Summary>
        ''' Gets a collection that contains all the channels within the network.
        ''' </Summary>
        Public ReadOnly Property Channels As GenericNetworkObjectCollection(Of LnsChannel)
            Get
                Return m_Channels
            End Get
        End Property
        Private m_Channels As GenericNetworkObjectCollection(Of LnsChannel)

        Public ReadOnly Property DeviceTemplates As GenericNetworkObjectCollection(Of LnsDeviceTemplate)
            Get
                Return m_DeviceTemplates
            End Get
        End Property
        Private m_DeviceTemplates As GenericNetworkObjectCollection(Of LnsDeviceTemplate) = Nothing

        Private ReadOnly Property DeviceTemplateManager As LnsDeviceTemplateManager
            Get
                If m_DeviceTemplateManager Is Nothing Then
                    ' Created on first use and kept for the life of this network.
                    m_DeviceTemplateManager = New LnsDeviceTemplateManager(Me)
                End If
                Return m_DeviceTemplateManager
            End Get
        End Property
        Private m_DeviceTemplateManager As LnsDeviceTemplateManager


        Public ReadOnly Property Handle As Integer
            Get
                Try
                    Return Me.m_LnsNetwork.Handle
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End Get
        End Property

        Public Overrides ReadOnly Property DatabaseFiles As GenericNetworkObjectCollection(Of DatabaseFile)
            Get
                Return m_DatabaseFiles
            End Get
        End Property
        Private m_DatabaseFiles As GenericNetworkObjectCollection(Of DatabaseFile)

        ' This variable stores all eventhandlers. You could
        ' also use a pub variable instead. I use a private
        ' variable here to get the least surface area for
        ' my class.
        Private m_ManagementModeChangedHandlers As New List(Of EventHandler)

        Public Custom Event ManagementModeChanged As EventHandler
            AddHandler(ByVal value As EventHandler)
                ' This is called when someone adds a handler 
                ' to this event.
                ' The LNS mode-change notification is started only for the first handler and ended
                ' only when the last one is removed. Both calls need an open network; with
                ' m_LnsSystem Nothing they throw.
                If m_ManagementModeChangedHandlers.Count = 0 Then
                    Try
                        m_LnsSystem.BeginSystemMgmtModeChangeEvent()
                    Catch ex As COMException
                        ErrorManager.LogErrorBackgroundOnly(ex)
                        Throw
                    End Try
                End If
                m_ManagementModeChangedHandlers.Add(value)
            End AddHandler
            RemoveHandler(ByVal value As EventHandler)
                ' This is called when someone removes a handler 
                ' from this event.
                m_ManagementModeChangedHandlers.Remove(value)
                If m_ManagementModeChangedHandlers.Count = 0 Then
                    Try
                        m_LnsSystem.EndSystemMgmtModeChangeEvent()
                    Catch ex As COMException
                        ErrorManager.LogErrorBackgroundOnly(ex)
                        Throw
                    End Try
                End If
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As System.EventArgs)
                ' This is called when code raises the event.  
                For Each evthandler As EventHandler In m_ManagementModeChangedHandlers
                    ' Handlers must not add or remove ManagementModeChanged handlers while it is
                    ' raised, or the For Each over the list throws InvalidOperationException.
                    evthandler.Invoke(sender, e)
                Next
            End RaiseEvent
        End Event

#End Region

#Region "Creation / Destruction"

        Public Sub New(owner As LnsObjectServer, lnsNetwork As Echelon.LNS.Interop.LcaNetwork)
            MyBase.New(owner)

            m_LnsNetwork = lnsNetwork

            m_Devices = New GenericNetworkObjectCollection(Of Device)(Me, "Devices")
            SubObjects.Add(m_Devices)

            ' The LNS object for this loader is not known until the network is open, so the
            ' Loading handlers set it.
            Dim collectionLoader As New LnsEntityCollectionLoader(Nothing, "Subsystems", GetType(LnsDeviceFolder))
            AddHandler collectionLoader.Loading, AddressOf OnDeviceFolderCollectionLoading
            m_DeviceFolders = New GenericNetworkObjectCollection(Of DeviceFolder)(Me, "DeviceFolders", collectionLoader)
            SubObjects.Add(m_DeviceFolders)

            collectionLoader = New LnsEntityCollectionLoader(Nothing, "Channels", GetType(LnsChannel))
            AddHandler collectionLoader.Loading, AddressOf OnLnsChannelsCollectionLoading
            m_Channels = New GenericNetworkObjectCollection(Of LnsChannel)(Me, "Channels", collectionLoader)
            SubObjects.Add(m_Channels)

            collectionLoader = New LnsEntityCollectionLoader(Nothing, "DeviceTemplates", GetType(LnsDeviceTemplate))
            AddHandler collectionLoader.Loading, AddressOf OnDeviceTemplatesCollectionLoading
            m_DeviceTemplates = New GenericNetworkObjectCollection(Of LnsDeviceTemplate)(Me, "DeviceTemplates", collectionLoader)
            SubObjects.Add(m_DeviceTemplates)

            'database files 
            collectionLoader = New LnsEntityCollectionLoader(m_LnsNetwork, "Extensions", GetType(LnsDatabaseFile))
            ' Database files load from the network object passed at construction, so this handler
            ' only has to open the network.
            AddHandler collectionLoader.Loading, AddressOf OnDatabaseFileCollectionLoading
            m_DatabaseFiles = New GenericNetworkObjectCollection(Of DatabaseFile)(Me, "Database Files", collectionLoader)
            SubObjects.Add(m_DatabaseFiles)
        End Sub

#End Region

#Region "Methods"


        ''' <Summary>
        ''' Opens the network resource.
        ''' </Summary>
        Protected Overrides Sub InternalOpen()
            Try
                m_LnsNetwork.Open()
                ' From this assignment on, IsOpen reports True, even if a later step in this
                ' method throws.
                m_LnsSystem = m_LnsNetwork.Systems(1)

                If m_KeepExistingConnectionProperties = False Then

                    ' First, ensure we programatically attach the right network interface to the system
                    SetNetworkInterfaceProperties()
                End If
                ' Second, open the system
                OpenSystem()
                ' The VNI is read only after the system is open. InternalClose clears it again.
                m_VirtualNetworkInterface = DirectCast(Me.m_LnsNetwork.MyVNI, Echelon.LNS.Interop.LcaAppDevice)

                If m_KeepExistingConnectionProperties = False Then
                    ' Pushes the stored mode. This may be OffNet, which
                    ' SetNetworkInterfaceProperties forces when no interface is bound.
                    m_LnsSystem.MgmtMode = CShort(Me.ManagementMode)
                Else
                    ReadExistingConnectionProperties()
                End If
            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try
        End Sub

        Private Sub SetNetworkInterfaceProperties()
            ' A detached network always drops any chosen interface.
            If Me.NetworkAttached = False Then
                m_NetworkInterface = Nothing
            ElseIf (Me.m_NetworkInterface Is Nothing) AndAlso (DirectCast(Me.ObjectServer, LnsObjectServer).NetworkInterfaces.Count > 0) Then
                ' When attached with no interface chosen, the first interface of the object server
                ' is used. If the server has none, the interface stays Nothing and the mode
                ' becomes OffNet below while NetworkAttached stays True.
                m_NetworkInterface = DirectCast(Me.ObjectServer, LnsObjectServer).NetworkInterfaces(0)
            End If

            ' The method of binding the interface to the network differs depending at least upon the LNS service type, LNS version 3 vs. LNS version 5 and the existence
            ' of an active session. We therefore enclose the operation in a Try-Catch to deal with those cases where binding the network interface fails.
            Try
                If m_NetworkInterface Is Nothing Then
                    DirectCast(m_LnsSystem.NetworkServiceDevice, Echelon.LNS.Interop.LcaNetworkServiceDevice).NetworkInterface = Nothing
                    m_ManagementMode = Lns.ManagementMode.OffNet
                Else
                    'In Local (access is made via lns server), we can bind the system to any network interface.

                    If DirectCast(Me.ObjectServer, LnsObjectServer).CommunicationMode = CommunicationMode.Local Then
                        DirectCast(m_LnsSystem.NetworkServiceDevice, Echelon.LNS.Interop.LcaNetworkServiceDevice).NetworkInterface = Me.NetworkInterface.LnsInteropResourceServerItem
                    End If
                End If
            Catch ex As COMException
                ' An interface conflict is only logged as a warning, and the open goes on with
                ' whatever binding the system has.
                If (DirectCast(Me.ObjectServer, LnsObjectServer).IsInterfaceConflict(ex)) Then
                    ErrorManager.LogMessageBackgroundOnly(ex.Message, ex.Source, MessageSeverity.Important)

                Else
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End If
            End Try
        End Sub

        Private Sub ReadExistingConnectionProperties()

            Dim networkServiceDevice = DirectCast(m_LnsSystem.NetworkServiceDevice, Echelon.LNS.Interop.LcaNetworkServiceDevice)
            Dim lnsInterface As Echelon.LNS.Interop.LcaNetworkInterface = Nothing

            If Not networkServiceDevice Is Nothing Then
                Try
                    ' A COMException while reading the interface is treated the same as having no
                    ' interface, so the network is reported as detached.
                    lnsInterface = DirectCast(networkServiceDevice.NetworkInterface, Echelon.LNS.Interop.LcaNetworkInterface)
                Catch comEx As COMException
                    ' Keep the interface as Nothing
                End Try
            End If

            If lnsInterface Is Nothing Then
                m_NetworkAttached = False
            Else
                ' The LNS interface is matched to the object server's entry by name.
                m_NetworkInterface = DirectCast(ObjectServer, LnsObjectServer).NetworkInterfaces(lnsInterface.Name)
                m_NetworkAttached = True
            End If


            ' The mode stored on the system replaces whatever was set before the open.
            m_ManagementMode = CType(m_LnsSystem.MgmtMode, ManagementMode)

        End Sub

        Private Sub OpenSystem()
            Try
                m_LnsSystem.Open()
            Catch ex As COMException
                ' Warning-level COM errors are logged and the open continues as if it succeeded.
                If (DirectCast(Me.ObjectServer, LnsObjectServer).IsWarningMessage(ex) = True) Then
                    ErrorManager.LogMessageBackgroundOnly(ex.Message, ex.Source, MessageSeverity.Important)

                Else
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End If
            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try
        End Sub

        ''' <Summary>
        ''' Close the network resource.
        ''' </Summary>
        Protected Overrides Sub InternalClose()
            ' Close errors are logged but not rethrown, so the cleanup after this block always
            ' runs.
            Try
                ' This is to ensure that we unregister all the objects.
                m_SessionMonitorSet = Nothing

                Try
                    m_LnsSystem.Close()
                Finally
                    m_LnsNetwork.Close()
                End Try
            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)
            End Try

            ' The objects will need to be refetched when the connection is re-established
            DeviceFolders.Reinitialize()
            DeviceTemplates.Reinitialize()
            Channels.Reinitialize()
            ' Clearing the system is what makes IsOpen return False.
            m_LnsSystem = Nothing
            m_VirtualNetworkInterface = Nothing
        End Sub

        Private Sub OnDeviceFolderCollectionLoading(sender As Object, e As EventArgs)
            ' Opening first guarantees m_LnsSystem exists before the loader reads from it.
            Open()
            DirectCast(m_DeviceFolders.CollectionLoader, LnsEntityCollectionLoader).LnsObject = m_LnsSystem
        End Sub
        Private Sub OnDeviceTemplatesCollectionLoading(sender As Object, e As EventArgs)
            Open()
            DirectCast(m_DeviceTemplates.CollectionLoader, LnsEntityCollectionLoader).LnsObject = m_LnsSystem.TemplateLibrary
        End Sub

        Private Sub OnLnsChannelsCollectionLoading(sender As Object, e As EventArgs)
            Open()
            DirectCast(m_Channels.CollectionLoader, LnsEntityCollectionLoader).LnsObject = m_LnsNetwork
        End Sub


        Private Sub OnDatabaseFileCollectionLoading(sender As Object, e As EventArgs)
            Open()
        End Sub


        Friend Overrides Function IsChildValidInCollection(Of T As INetworkObject)(ByVal collection As GenericNetworkObjectCollection(Of T), ByVal child As INetworkObject) As Boolean
            ' Folders named ALL or Discovered, in any letter case, are never accepted into
            ' DeviceFolders.
            If collection Is m_DeviceFolders AndAlso _
                (String.Equals(child.Name, "ALL", StringComparison.InvariantCultureIgnoreCase) _
                Or String.Equals(child.Name, "Discovered", StringComparison.InvariantCultureIgnoreCase)) Then
                Return False
            End If

            Return True
        End Function

        ' Folder of the LonWorks path where LNS imports and exports files.
        Private Const DefaultImportDirectory As String = "Import"

        ' Work-around as LNS does not have any feature to get the Lns import/export working directory.
        Public Shared Function GetLNSImportDirectory() As String
            Dim lonPath As String = LonWorksUtils.GetLonWorksPath()
            ' The lonworks path is something like C:\Program Files\Echelon\LonWorks
            lonPath = IO.Path.Combine(lonPath, DefaultImportDirectory)
            If (String.IsNullOrEmpty(lonPath)) Then

                lonPath = DefaultImportDirectory
            End If
            Return lonPath

        End Function


        ''' <summary>
        ''' Write data from a buffer to the device
        ''' </summary>
        ''' <param name="transfer">Transfer object with the data </param>
        ''' <param name="devices">The devices to transfer to</param>
        ''' <remarks></remarks>
        Public Overrides Sub WriteFtpDataToDevices(ByVal transfer As FileTransfer, ByVal ParamArray devices() As LonDevice)

            'Do different FT to get the whole file when too big

            'Calculate how many File transfer we need
            Dim ftTotal As Integer = CInt(Math.Ceiling(transfer.DataLength / 65520)) 'Number of time we need to transfer 

            Try
                For i As Integer = 0 To ftTotal - 1

                    Dim Lns As Echelon.LNS.Interop.LcaFileTransfer = DirectCast(Me.m_LnsSystem.FileTransfer, Echelon.LNS.Interop.LcaFileTransfer)

                    ' Every device in the list is added as a target on every pass.
                    For Each Device As LonDevice In devices
                        Lns.AddTarget(DirectCast(Device, LnsDevice).LnsInteropDevice)
                    Next

                    ' CShort throws OverflowException for values outside -32768 to 32767, so
                    ' timeouts above 32767 ms fail here before anything is sent.
                    Lns.FileIndex = CShort(transfer.FileIndex) '                .... (optional) module of interest. 
                    Lns.HostTimeOut = CShort(transfer.HostTimeOut) 'Msec       ' .... (optional) total timeout, including device retries
                    Lns.ReadBufferLength = transfer.ReadBufferLength '         .... only needed if reading
                    Lns.RetryCount = CShort(transfer.RetryCount)     '.... number of retries 
                    Lns.RxTimeOut = CShort(transfer.RxTimeOut) 'Msec           ' .... the timeout for receiving packets
                    ' The device offset moves with the chunk. With StartPosition 100, pass 1
                    ' writes at 65620.
                    Lns.StartPosition = transfer.StartPosition + 65520 * i 'File start position
                    Lns.TxTimeOut = CShort(transfer.TxTimeOut) 'Msec           ' .... the timeout for transmitting packets

                    'Array with a lower bound of 1
                    Dim DynamicArray As Array = Array.CreateInstance(GetType(Byte), New Integer() {transfer.DataLength}, New Integer() {1})
                    Dim dataSubset() As Byte = ArrayTools.GetRange(transfer.Data, i * 65520, Math.Min(65520, transfer.DataLength - 65520 * i))
                    Array.Copy(dataSubset, DynamicArray, dataSubset.Length)
                    Lns.WriteFile(dataSubset)


                Next i

            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try

        End Sub

        ''' <summary>
        ''' Read data from a device to a buffer
        ''' </summary>
        ''' <paramref name="transfer">Transfer configuration. </paramref>
        ''' <paramref name="device"> The device on the network used for FT. </paramref>
        ''' <remarks></remarks>
        Public Overrides Sub ReadFtpDataFromDevice(ByVal transfer As FileTransfer, ByVal device As LonDevice)

            'Do different FT to get the whole file when too big

            'Calculate how many File transfer we need
            Dim ftTotal As Integer = CInt(Math.Ceiling(transfer.ReadBufferLength / 65520)) 'Number of time we need to transfer 
            ' ReadBufferLength 0 gives an empty buffer and no passes, so transfer.Data ends up
            ' empty.
            Dim capturedData(0 To transfer.ReadBufferLength - 1) As Byte 'The buffer where to put the capture

            Try
                For i As Integer = 0 To ftTotal - 1

                    Dim Lns As Echelon.LNS.Interop.LcaFileTransfer = DirectCast(Me.m_LnsSystem.FileTransfer, Echelon.LNS.Interop.LcaFileTransfer)

                    Lns.AddTarget(DirectCast(device, LnsDevice).LnsInteropDevice)

                    Lns.FileIndex = CShort(transfer.FileIndex) '                .... (optional) module of interest. 
                    Lns.HostTimeOut = CShort(transfer.HostTimeOut) 'Msec       ' .... (optional) total timeout, including device retries
                    ' The last pass asks only for the remainder. Example: ReadBufferLength 70000
                    ' gives 2 passes of 65520 and 4480 bytes.
                    Lns.ReadBufferLength = Math.Min(65520, transfer.ReadBufferLength - 65520 * i) 'Read buffer size is 65520 bytes)         .... only needed if reading
                    Lns.RetryCount = CShort(transfer.RetryCount)     '.... number of retries 
                    Lns.RxTimeOut = CShort(transfer.RxTimeOut) 'Msec           ' .... the timeout for receiving packets
                    Lns.StartPosition = transfer.StartPosition + 65520 * i 'File start position
                    Lns.TxTimeOut = CShort(transfer.TxTimeOut) 'Msec           ' .... the timeout for transmitting packets

                    Dim DynamicArray As Array = DirectCast(Lns.ReadFile(), Array)
                    ' Source index 1 is the first element of the returned array. Bytes a device
                    ' does not return stay zero in capturedData. A returned block longer than the
                    ' space left makes Array.Copy throw.
                    Array.Copy(DynamicArray, 1, capturedData, 65520 * i, DynamicArray.Length) 'The returned array starts at index 1

                Next

                ' transfer.Data is replaced only after every pass succeeds, so a failed read
                ' leaves it unchanged.
                transfer.Data = capturedData

            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try
        End Sub

#Region "Monitoring"

        Private Sub CreateSessionMonitorSet()
            m_SessionMonitorSet = DirectCast(m_LnsNetwork.CreateTemporaryMonitorSet(), Echelon.LNS.Interop.LcaMonitorSet)

            ' Make the option sets to set better defaults for the monitor set.
            Dim optionSet As Echelon.LNS.Interop.LcaNvMonitorOptions = DirectCast(m_SessionMonitorSet.NvOptions, Echelon.LNS.Interop.LcaNvMonitorOptions)
            ' ReportByException and SuppressPollingIfBound are set to 1, and the poll interval is
            ' taken from the object server.
            optionSet.ReportByException = 1 ' This option means that UpdateEvent will be reported only when the value changes
            optionSet.SuppressPollingIfBound = 1
            optionSet.PollInterval = DirectCast(ObjectServer, LnsObjectServer).NetworkVariableDefaultPollInternal
            m_SessionMonitorSet.NvOptions = optionSet

            Dim msgOptionSet As Echelon.LNS.Interop.LcaMsgMonitorOptions = DirectCast(m_SessionMonitorSet.MsgOptions, Echelon.LNS.Interop.LcaMsgMonitorOptions)
            ' Enabled only after both option sets have been assigned back to the set.
            msgOptionSet.FilterBySource = True
            m_SessionMonitorSet.MsgOptions = msgOptionSet

            ' Set the monitoring point on it.
            m_SessionMonitorSet.Enable(True)
        End Sub

        Friend Sub StartMonitoringVariable(variable As LnsNetworkVariable, lnsVariable As Echelon.LNS.Interop.LcaNetworkVariable)
            If m_SessionMonitorSet Is Nothing Then
                CreateSessionMonitorSet()
            End If

            ' First, create a key for the variable.
            Dim objectName As String = DirectCast(ObjectServer, LnsObjectServer).RegisterMonitoredObject(variable)

            Try
                Dim mp As Echelon.LNS.Interop.LcaNvMonitorPoint = DirectCast(DirectCast(m_SessionMonitorSet.NvMonitorPoints, Echelon.LNS.Interop.LcaNvMonitorPoints).Add(objectName, lnsVariable, Nothing), Echelon.LNS.Interop.LcaNvMonitorPoint)
                mp.Tag = objectName
                mp.Enable(True)
            Catch ex As Exception
                ' Could be that it already exists.
            End Try
        End Sub

        Friend Sub StopMonitoringVariable(variable As LnsNetworkVariable)
            ' Nothing is removed unless the object server reports it unregistered the variable.
            If Not DirectCast(ObjectServer, LnsObjectServer).UnregisterMonitoredObject(variable) Then
                Return
            End If
            ' With no monitor set, for example after a close, the failure is caught here and
            ' ignored.
            Try
                DirectCast(m_SessionMonitorSet.NvMonitorPoints, Echelon.LNS.Interop.LcaNvMonitorPoints).Remove(variable.MonitoringKey)
            Catch ex As Exception
                ' Do nothing

            End Try
        End Sub

#End Region

        Public Overrides Sub StartTransaction()
            ' Transaction calls do nothing while the network is closed.
            If IsOpen = True Then
                Try
                    m_LnsSystem.StartTransaction()
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End If
        End Sub

        Public Overrides Sub CancelTransaction()
            If IsOpen = True Then
                Try
                    m_LnsSystem.CancelTransaction()
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End If
        End Sub

        Public Overrides Sub CommitTransaction()
            If IsOpen = True Then
                Try
                    m_LnsSystem.CommitTransaction()
                Catch comEx As COMException
                    ' A warning-level COM error counts as a successful commit.
                    If (DirectCast(Me.ObjectServer, LnsObjectServer).IsWarningMessage(comEx) = True) Then
                        ErrorManager.LogMessageBackgroundOnly(comEx.Message, comEx.Source, MessageSeverity.Important)

                    Else
                        ErrorManager.LogErrorBackgroundOnly(comEx)
                        Throw
                    End If
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End If
        End Sub


        Public Function AddDeviceTemplate(info As LnsObjectCreationInfo) As LnsDeviceTemplate
            Return Me.DeviceTemplateManager.AddDeviceTemplate(info)
        End Function

        Public Function AddDeviceTemplate(xifFilePath As String, templateName As String) As LnsDeviceTemplate
            Return DeviceTemplateManager.AddDeviceTemplate(xifFilePath, templateName)
        End Function

        Public Function AddDeviceTemplate(programId As ProgramIdInfoPlus, plugin As PluginInfo) As LnsDeviceTemplate
            Return DeviceTemplateManager.AddDeviceTemplate(programId, plugin)
        End Function

        Public Function AddDeviceTemplate(xmlDocument As String, xifFile As String, templateName As String) As LnsDeviceTemplate
            Return DeviceTemplateManager.AddDeviceTemplate(xmlDocument, xifFile, templateName)
        End Function


        Public Function GetDeviceTemplate(programId As ProgramIdInfo, update As Boolean, create As Boolean, owner As PluginInfo) As LnsDeviceTemplate
            ' LNS Interop closed the hole that allows access to the DeviceTemplates outside of a connection.
            ' It is currently not possible programatically to get a reference to the DeviceTemplates outside of a connection by means of the Interop layer.
            Return DeviceTemplateManager.GetDeviceTemplate(DirectCast(programId, ProgramIdInfoPlus), update, create, owner)
        End Function

        Public Function GetDeviceTemplate(programId As ProgramIdInfo, owner As PluginInfo) As LnsDeviceTemplate
            Return DeviceTemplateManager.GetDeviceTemplate(DirectCast(programId, ProgramIdInfoPlus), False, False, owner)
        End Function

        Public Function GetDeviceTemplate(programId As String) As LnsDeviceTemplate
            Return DeviceTemplateManager.GetDeviceTemplate(programId)
        End Function

        Public Sub RemoveDeviceTemplate(templateName As String)
            DeviceTemplateManager.RemoveDeviceTemplate(templateName)

            Dim template As LnsDeviceTemplate
            ' The name match is case-sensitive and only the first match is removed.
            For Each template In m_DeviceTemplates
                If template.Name.Equals(templateName) Then
                    m_DeviceTemplates.Remove(template)
                    ' Exit For leaves the loop right after the removal, so the enumerator is not
                    ' advanced over the changed collection.
                    Exit For
                End If
            Next template

        End Sub

        Friend Sub NotifyManagementModeChanged(newMode As ManagementMode)
            ' Set on the field rather than through the property, so the new mode is not written
            ' back to the system.
            m_ManagementMode = newMode
            OnManagementModeChanged(EventArgs.Empty)
        End Sub

        ''' <Summary>
        ''' Raises the ManagementModeChanged event.
        ''' </Summary>
        Protected Overridable Sub OnManagementModeChanged(e As EventArgs)
            RaiseEvent ManagementModeChanged(Me, e)
        End Sub


        Public Overrides Sub ModifyNetworkVariableBindings(ByVal actions As System.Collections.Generic.ICollection(Of NetworkVariableBindingAction))

        End Sub

        Public Overrides Function AddDatabaseFile(filename As String) As DatabaseFile

            Dim lnsExtensionsObject As Echelon.LNS.Interop.LcaExtensions = DirectCast(m_LnsNetwork.Extensions, Echelon.LNS.Interop.LcaExtensions)
            ' The LNS extension is created before the wrapper, so a failure here leaves
            ' DatabaseFiles unchanged.
            Dim lnsExtension As Echelon.LNS.Interop.LcaExtension = DirectCast(lnsExtensionsObject.Add(filename), Echelon.LNS.Interop.LcaExtension)

            Dim df As New LnsDatabaseFile(Me, lnsExtension)
            Me.DatabaseFiles.Add(df)

            Return df

        End Function
        Public Overrides Sub RemoveDatabaseFile(filename As String)
            Dim dbf As DatabaseFile = Me.DatabaseFiles(filename)
            Me.DatabaseFiles.Remove(dbf)

            Dim lnsExtensionsObject As Echelon.LNS.Interop.LcaExtensions
            lnsExtensionsObject = DirectCast(Me.m_LnsNetwork.Extensions, Echelon.LNS.Interop.LcaExtensions)
            lnsExtensionsObject.Remove(filename)


        End Sub

#End Region

    End Class

    ''' <Summary>
    ''' Represents a LonWorks network interface object.
    ''' </Summary>
    Public Class LnsNetworkInterface
        Inherits RootEntity
        Implements ILnsEntity

        Private m_LnsNetworkInterface As Echelon.LNS.Interop.LcaNetworkInterface

        Public Overrides ReadOnly Property QueryPath As String
            Get
                If Owner Is Nothing Then Return String.Empty
                ' SAMPLE QUERY PATH: /NetworkInterfaces:ProgrammaticName="IP-852 Channel_1"
                Return String.Concat(Owner.QueryPath, "/NetworkInterfaces:ProgrammaticName=""", ProgrammaticName, """").TrimStart("/"c)
            End Get
        End Property
        Public Overrides Property Name As String
            Get
                Try
                    Return m_LnsNetworkInterface.Name
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End Get
            Set(value As String)
                Throw New NotSupportedException("Cannot change the network interface name.")
            End Set
        End Property

        Friend ReadOnly Property LnsInteropResourceServerItem As Echelon.LNS.Interop.LcaNetworkInterface
            Get
                Return m_LnsNetworkInterface
            End Get
        End Property

        Public Sub New(owner As LnsObjectServer, lnsNetworkInterface As Echelon.LNS.Interop.LcaNetworkInterface)
            MyBase.New(owner)

            m_LnsNetworkInterface = lnsNetworkInterface

        End Sub

    End Class

End Namespace
