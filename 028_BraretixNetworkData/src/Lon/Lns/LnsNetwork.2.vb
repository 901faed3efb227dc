' Wraps an LNS network database and its first system as a LonNetwork, so opening connects the
' network, the system, the network interface and the management mode, and closing tears them down.
' m_LnsSystem is the shared open marker: it is set only between InternalOpen and InternalClose,
' and most LNS calls here depend on it. Device folders, channels, templates and database files
' load on demand; each loader's Loading handler first opens the network and then points the loader
' at the LNS object that holds its items. The class also moves file data in 65520-byte chunks,
' keeps one temporary monitor set for variable monitoring, passes transactions through to the
' system and hands template work to a lazily built manager.
Imports System.IO
Imports System.Xml
Imports System.Runtime.InteropServices
Imports Braretix.Shared
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Runtime
Imports Echelon.LNS.Interop
Imports Braretix.Network.Data.Lon.Lns.Plugin
Imports System.Collections.ObjectModel

Namespace Lon.Lns

Public Class LnsNetwork
    Inherits LonNetwork
    Implements ILnsEntity

    ''' <summary>
    ''' LNS network object given to the constructor; it is opened and closed with this object and is
    ''' the source of the system, the VNI, channels and extensions.
    ''' </summary>
    Private m_LnsNetwork As LcaNetwork
    ''' <summary>
    ''' Set in InternalOpen from the network's first system and cleared at the end of InternalClose,
    ''' so IsOpen is True exactly while this holds a value.
    ''' </summary>
    Private m_LnsSystem As LcaSystem
    Private m_VirtualNetworkInterface As LcaAppDevice
    ''' <summary>
    ''' Created on first use and only dropped on close, so every monitored variable of one session
    ''' shares this set.
    ''' </summary>
    Private m_SessionMonitorSet As LcaMonitorSet
    Private m_Devices As GenericNetworkObjectCollection(Of Device)
    Private m_DeviceFolders As GenericNetworkObjectCollection(Of DeviceFolder)
    Private m_Channels As GenericNetworkObjectCollection(Of LnsChannel)
    ''' <summary>
    ''' Loaded lazily from the system's template library.
    ''' </summary>
    Private m_DeviceTemplates As GenericNetworkObjectCollection(Of LnsDeviceTemplate) = Nothing
    Private m_DeviceTemplateManager As LnsDeviceTemplateManager
    ''' <summary>
    ''' Desired mode, defaulting to OnNet; it is pushed to the system on open unless the existing
    ''' connection properties are kept, in which case it is overwritten with the system's mode.
    ''' </summary>
    Private m_ManagementMode As ManagementMode = ManagementMode.OnNet
    Private m_ManagementModeChangedHandlers As New List(Of EventHandler)
    Private m_NetworkAttached As Boolean
    Private m_DatabaseFiles As GenericNetworkObjectCollection(Of DatabaseFile)
    Private m_NetworkInterface As LnsNetworkInterface
    ''' <summary>
    ''' When True, InternalOpen leaves the system's interface and mode alone and reads them back
    ''' into NetworkInterface, NetworkAttached and ManagementMode.
    ''' </summary>
    Private m_KeepExistingConnectionProperties As Boolean

    Public Overrides Property Name() As String
        Get
            ' Any failure reading the LNS name is logged in the background and rethrown unchanged.
            Try
                Return m_LnsNetwork.Name
            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try
        End Get
        Set(ByVal value As String)
            ' We do not support renaming a network.
            Throw New NotSupportedException("Cannot change the network name.")
        End Set
    End Property

    Public Overrides ReadOnly Property IsOpen() As Boolean
        Get
            ' Open is defined by the presence of the LNS system, not by the network object, which
            ' exists from construction on.
            Return (Not m_LnsSystem Is Nothing)
        End Get
    End Property

    Public Property ManagementMode() As ManagementMode
        Get
            Return m_ManagementMode
        End Get
        Set(ByVal value As ManagementMode)
            ' The value is stored even while closed; InternalOpen applies it later unless existing
            ' connection properties are kept.
            m_ManagementMode = value
            ' When open, the change goes straight to the system; a failure is logged and rethrown,
            ' with the new value already stored in the field.
            If Me.IsOpen Then
                Try
                    Me.m_LnsSystem.MgmtMode = CShort(Me.ManagementMode)
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End If
        End Set
    End Property


    Public Property NetworkAttached() As Boolean
        Get
            Return m_NetworkAttached
        End Get
        Set(ByVal value As Boolean)
            ' Attachment is only read by SetNetworkInterfaceProperties while opening, so changing
            ' it on an open network would have no effect.
            If Me.IsOpen Then
                Throw New InvalidOperationException("The network must be closed to change the attachment mode.")
            End If
            m_NetworkAttached = value
        End Set
    End Property

    Public ReadOnly Property CanAccessDeviceData() As Boolean
        Get
            ' In service communication mode device data is reachable only when attached and OnNet;
            ' for example, attached but OffNet gives False. In other modes it is always True.
            Return If((CType(ObjectServer, LnsObjectServer).CommunicationMode = ApiCommunicationMode.API_MODE_SERVICE),
                (Me.NetworkAttached AndAlso Me.ManagementMode = ManagementMode.OnNet),
                True)
        End Get
    End Property

    Public Property NetworkInterface() As LnsNetworkInterface
        Get
            Return m_NetworkInterface
        End Get
        Set(ByVal value As LnsNetworkInterface)
            ' The interface is only applied during InternalOpen, so it can only change while
            ' closed.
            If Me.IsOpen Then
                Throw New InvalidOperationException("The network must be closed to change the network interface.")
            End If
            m_NetworkInterface = value
        End Set
    End Property

    Public ReadOnly Property LnsInteropSystem() As LcaSystem
        Get
            Return m_LnsSystem
        End Get
    End Property

    Friend ReadOnly Property LnsInteropSessionMonitorSet() As LcaMonitorSet
        Get
            ' Reading this property creates the monitor set on first access, which needs an open
            ' network.
            If m_SessionMonitorSet Is Nothing Then
                Me.CreateSessionMonitorSet()
            End If
            Return m_SessionMonitorSet
        End Get
    End Property

    Friend ReadOnly Property LnsInteropVni() As LcaAppDevice
        Get
            Return m_VirtualNetworkInterface
        End Get
    End Property

    Public Property KeepExistingConnectionProperties() As Boolean
        Get
            Return m_KeepExistingConnectionProperties
        End Get
        Set(ByVal value As Boolean)
            m_KeepExistingConnectionProperties = value
        End Set
    End Property

    Public Overrides ReadOnly Property Devices() As GenericNetworkObjectCollection(Of Device)
        Get
            Return m_Devices
        End Get
    End Property

    Public Overrides ReadOnly Property DeviceFolders() As GenericNetworkObjectCollection(Of DeviceFolder)
        Get
            Return m_DeviceFolders
        End Get
    End Property

    Public ReadOnly Property Channels() As GenericNetworkObjectCollection(Of LnsChannel)
        Get
            Return m_Channels
        End Get
    End Property

    Public ReadOnly Property DeviceTemplates() As GenericNetworkObjectCollection(Of LnsDeviceTemplate)
        Get
            Return m_DeviceTemplates
        End Get
    End Property

    Private ReadOnly Property DeviceTemplateManager() As LnsDeviceTemplateManager
        Get
            ' Built on first use so the manager exists only when template operations are called.
            If m_DeviceTemplateManager Is Nothing Then
                m_DeviceTemplateManager = New LnsDeviceTemplateManager(Me)
            End If
            Return m_DeviceTemplateManager
        End Get
    End Property

    Public ReadOnly Property Handle() As Integer
        Get
            Try
                ' Requires an open LNS network; failures are logged and rethrown.
                Return Me.m_LnsNetwork.Handle
            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property DatabaseFiles() As GenericNetworkObjectCollection(Of DatabaseFile)
        Get
            Return m_DatabaseFiles
        End Get
    End Property

    Public Custom Event ManagementModeChanged As EventHandler
        AddHandler(ByVal value As EventHandler)
            ' Only the first subscriber starts the LNS mode-change notifications, so the system
            ' must be open when that handler is added.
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
            m_ManagementModeChangedHandlers.Remove(value)
            ' When the last subscriber leaves, the LNS notifications are stopped again.
            If (m_ManagementModeChangedHandlers.Count = 0) Then
                Try
                    m_LnsSystem.EndSystemMgmtModeChangeEvent()
                Catch ex As COMException
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End If
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)
            ' Handlers run in subscription order on the calling thread.
            For Each handler As EventHandler In m_ManagementModeChangedHandlers
                handler(sender, e)
            Next
        End RaiseEvent
    End Event


    ''' <summary>
    ''' Only builds the collections; nothing is opened here, because the loaders open the network
    ''' when a collection is first read.
    ''' </summary>
    Public Sub New(ByVal owner As LnsObjectServer, ByVal lnsNetwork As LcaNetwork)
        MyBase.New(owner)
        m_LnsNetwork = lnsNetwork
        ' Devices has no loader, so it is filled from elsewhere rather than loaded from LNS.
        m_Devices = New GenericNetworkObjectCollection(Of Device)(Me, "Devices")
        Me.SubObjects.Add(m_Devices)

        ' The loader starts with no LNS object because the system that holds the subsystems exists
        ' only after opening; OnDeviceFolderCollectionLoading sets it.
        Dim colLoader As LnsEntityCollectionLoader = New LnsEntityCollectionLoader(Nothing,
            "Subsystems", GetType(LnsDeviceFolder))
        AddHandler colLoader.Loading, AddressOf Me.OnDeviceFolderCollectionLoading
        m_DeviceFolders = New GenericNetworkObjectCollection(Of DeviceFolder)(Me, "DeviceFolders", colLoader)
        Me.SubObjects.Add(m_DeviceFolders)

        colLoader = New LnsEntityCollectionLoader(Nothing, "Channels", GetType(LnsChannel))
        AddHandler colLoader.Loading, AddressOf Me.OnLnsChannelsCollectionLoading
        m_Channels = New GenericNetworkObjectCollection(Of LnsChannel)(Me, "Channels", colLoader)
        Me.SubObjects.Add(m_Channels)

        colLoader = New LnsEntityCollectionLoader(Nothing, "DeviceTemplates", GetType(LnsDeviceTemplate))
        AddHandler colLoader.Loading, AddressOf Me.OnDeviceTemplatesCollectionLoading
        m_DeviceTemplates = New GenericNetworkObjectCollection(Of LnsDeviceTemplate)(Me, "DeviceTemplates", colLoader)
        Me.SubObjects.Add(m_DeviceTemplates)

        ' Extensions live on the network object itself, so this loader gets its LNS object now and
        ' its Loading handler only has to open.
        colLoader = New LnsEntityCollectionLoader(m_LnsNetwork, "Extensions", GetType(LnsDatabaseFile))
        AddHandler colLoader.Loading, AddressOf Me.OnDatabaseFileCollectionLoading
        m_DatabaseFiles = New GenericNetworkObjectCollection(Of DatabaseFile)(Me, "Database Files", colLoader)
        Me.SubObjects.Add(m_DatabaseFiles)
    End Sub

    Protected Overrides Sub InternalOpen()
        Try
            ' The network must be open before its Systems collection can be used; index 1 takes
            ' the first system.
            m_LnsNetwork.Open()
            m_LnsSystem = CType(m_LnsNetwork.Systems(1), LcaSystem)

            ' The interface is set on the system before it is opened.
            If Not Me.m_KeepExistingConnectionProperties Then
                Me.SetNetworkInterfaceProperties()
            End If

            Me.OpenSystem()

            ' The VNI is read only after the system is open.
            m_VirtualNetworkInterface = CType(m_LnsNetwork.MyVNI, LcaAppDevice)

            If Not Me.m_KeepExistingConnectionProperties Then
                ' The stored mode is pushed after opening; SetNetworkInterfaceProperties may
                ' already have changed it to OffNet.
                m_LnsSystem.MgmtMode = CShort(Me.ManagementMode)
            Else
                ' Reading back happens after LcaNetwork.Open, as ReadExistingConnectionProperties
                ' requires outside service mode.
                Me.ReadExistingConnectionProperties()
            End If
        Catch ex As Exception
            ErrorManager.LogErrorBackgroundOnly(ex)
            Throw
        End Try
    End Sub

    Private Sub SetNetworkInterfaceProperties()
        ' Set or change the network interface to be used by the System.

        If (Me.NetworkAttached = False) Then
            ' A detached network drops any chosen interface, which leads below to OffNet.
            m_NetworkInterface = Nothing
        ElseIf m_NetworkInterface Is Nothing AndAlso (CType(Me.ObjectServer, LnsObjectServer).NetworkInterfaces.Count > 0) Then
            'Try to use the first available network interface.
            m_NetworkInterface = (CType(Me.ObjectServer, LnsObjectServer).NetworkInterfaces(0))
        End If
        Try
            ' Without an interface (detached, or attached but none available) the system's
            ' interface is cleared and the mode is forced to OffNet in the field only;
            ' InternalOpen then writes it to the system.
            If (Me.NetworkInterface Is Nothing) Then
                CType(m_LnsSystem.NetworkServiceDevice, LcaNetworkServiceDevice).NetworkInterface = Nothing
                m_ManagementMode = ManagementMode.OffNet
            ElseIf CType(Me.ObjectServer, LnsObjectServer).CommunicationMode = ApiCommunicationMode.API_MODE_SERVICE Then
                ' Only in service communication mode is the chosen interface assigned to the
                ' network service device.
                CType(m_LnsSystem.NetworkServiceDevice, LcaNetworkServiceDevice).NetworkInterface = Me.NetworkInterface.LnsInteropNetworkInterface
            End If
        Catch ex As COMException
            ' An interface already in use is logged as a warning and opening continues; other COM
            ' errors are rethrown.
            If CType(Me.ObjectServer, LnsObjectServer).IsInterfaceConflict(ex) Then 'trying to use same interface
                ErrorManager.LogMessageBackgroundOnly(ex.Message, ex.Source, MessageSeverity.Warning)
            Else
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Note that if the API is supposed to get the connection properties (i.e. when not
    ''' in service communication mode), make sure to call this method after
    ''' LcaNetwork.Open().
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ReadExistingConnectionProperties()
        ' Reads the interface and mode the system already has instead of imposing this object's
        ' values.
        Dim service As LcaNetworkServiceDevice = CType(m_LnsSystem.NetworkServiceDevice, LcaNetworkServiceDevice)
        Dim networkInterface As LcaNetworkInterface = Nothing
        If Not service Is Nothing Then
            Try
                ' A COM error here is taken as no interface, which leaves the network marked
                ' detached.
                networkInterface = CType(service.NetworkInterface, LcaNetworkInterface)
            Catch ex As COMException
                ' Ignore the error. It means that no NetworkInterface can be found.
            End Try
        End If
        If Not networkInterface Is Nothing Then
            ' The LNS interface is matched to the object server's collection by name.
            m_NetworkInterface = CType(Me.ObjectServer, LnsObjectServer).NetworkInterfaces(networkInterface.Name)
            m_NetworkAttached = True
        Else
            m_NetworkAttached = False
        End If
        ' The system's short mode value is cast back to the enum.
        m_ManagementMode = CType(m_LnsSystem.MgmtMode, ManagementMode)
    End Sub

    Private Sub OpenSystem()
        Try
            m_LnsSystem.Open()
        Catch ex As COMException
            ' The object server decides whether the COM error is only a warning; warnings are
            ' logged and the open goes on.
            If CType(Me.ObjectServer, LnsObjectServer).IsWarningMessage(ex) Then
                ErrorManager.LogMessageBackgroundOnly(ex.Message, ex.Source, MessageSeverity.Warning)
            Else
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End If
        Catch ex As Exception
            ErrorManager.LogErrorBackgroundOnly(ex)
            Throw
        End Try
    End Sub

    Protected Overrides Sub InternalClose()
        Try
            ' The temporary monitor set is dropped so the next session builds a new one.
            m_SessionMonitorSet = Nothing
            Try
                m_LnsSystem.Close()
            Finally
                ' The network closes even when closing the system fails.
                m_LnsNetwork.Close()
            End Try

        Catch ex As Exception
            ' Close errors are logged but not rethrown, so the reset below always runs.
            ErrorManager.LogErrorBackgroundOnly(ex)
        End Try

        ' Folders, templates and channels are reinitialized so their next read goes through the
        ' loaders again; Devices and DatabaseFiles are left as they are.
        Me.DeviceFolders.Reinitialize()
        Me.DeviceTemplates.Reinitialize()
        Me.Channels.Reinitialize()

        ' Clearing the system makes IsOpen False.
        m_LnsSystem = Nothing
        m_VirtualNetworkInterface = Nothing

    End Sub

    Private Sub OnDeviceFolderCollectionLoading(ByVal sender As Object, ByVal e As EventArgs)
        ' Opens the network if needed, then points the loader at the system, because device
        ' folders are read from the system's subsystems.
        Me.Open()
        DirectCast(m_DeviceFolders.CollectionLoader, LnsEntityCollectionLoader).LnsObject = Me.m_LnsSystem
    End Sub

    Private Sub OnDeviceTemplatesCollectionLoading(ByVal sender As Object, ByVal e As EventArgs)
        Me.Open()
        ' Templates come from the system's template library.
        DirectCast(m_DeviceTemplates.CollectionLoader, LnsEntityCollectionLoader).LnsObject = m_LnsSystem.TemplateLibrary
    End Sub


    Private Sub OnLnsChannelsCollectionLoading(ByVal sender As Object, ByVal e As EventArgs)
        Me.Open()
        ' Channels are read from the network object.
        DirectCast(m_Channels.CollectionLoader, LnsEntityCollectionLoader).LnsObject = Me.m_LnsNetwork
    End Sub

    Private Sub OnDatabaseFileCollectionLoading(ByVal sender As Object, ByVal e As EventArgs)
        ' The loader already has the network object, so opening is the only preparation needed.
        Me.Open()
    End Sub


    Friend Overrides Function IsChildValidInCollection(Of T As {Class, INetworkObject})(ByVal collection As GenericNetworkObjectCollection(Of T), ByVal child As Braretix.Shared.INetworkObject) As Boolean
        ' Only in the device folder collection are children named "ALL" or "Discovered", in any
        ' case, rejected; for example "all" is refused there, while a channel named "ALL" is
        ' accepted.
        Return If((collection Is Me.m_DeviceFolders) AndAlso (String.Equals(child.Name, "ALL", StringComparison.InvariantCultureIgnoreCase) _
                Or String.Equals(child.Name, "Discovered", StringComparison.InvariantCultureIgnoreCase)), False, True)
    End Function


    Public Shared Function GetLNSImportDirectory() As String
        Dim path As String = LonWorksUtils.GetLonWorksPath

        ' The default import directory is placed under the LonWorks path.
        path = System.IO.Path.Combine(path, LnsNetwork.DefaultImportDirectory)
        ' When the combined path is empty, the default directory is used on its own.
        If String.IsNullOrEmpty(path) Then
            path = LnsNetwork.DefaultImportDirectory
        End If
        Return path
    End Function


    ''' <summary>
    ''' Splits the data into 65520-byte chunks; for example 150000 bytes give Ceiling(2.29) = 3
    ''' chunks at offsets 0, 65520 and 131040, the last of 18960 bytes. A length of 0 writes
    ''' nothing.
    ''' </summary>
    Public Overrides Sub WriteFtpDataToDevices(ByVal transfer As FileTransfer, ByVal ParamArray devices() As LonDevice)
        ' Chunk buffer allows to write a maximum of 65520 bytes per call.
        Dim numberOfPacket As Integer = CType(Math.Ceiling(transfer.DataLength / 65520.0), Integer)
        Try
            For i As Integer = 0 To numberOfPacket - 1
                ' Each chunk takes the system's FileTransfer object and sets its targets and
                ' parameters again before writing.
                Dim lnsTransfer As LcaFileTransfer = CType(Me.m_LnsSystem.FileTransfer, LcaFileTransfer)
                For Each targetDevice As LonDevice In devices
                    lnsTransfer.AddTarget(CType(targetDevice, LnsDevice).LnsInteropDevice)
                Next
                lnsTransfer.FileIndex = CType(transfer.FileIndex, Short)
                lnsTransfer.HostTimeOut = CType(transfer.HostTimeOut, Short)
                lnsTransfer.ReadBufferLength = transfer.ReadBufferLength
                lnsTransfer.RetryCount = CType(transfer.RetryCount, Short)
                lnsTransfer.RxTimeOut = CType(transfer.RxTimeOut, Short)
                ' The chunk's position in the device file is the caller's start position plus the
                ' chunk offset.
                lnsTransfer.StartPosition = transfer.StartPosition + 65520 * i
                lnsTransfer.TxTimeOut = CType(transfer.TxTimeOut, Short)
                Dim tempData As Array = Array.CreateInstance(GetType(Byte), New Integer() {transfer.DataLength}, New Integer() {1})
                ' Math.Min cuts the last chunk to the bytes left after the earlier chunks.
                Dim rangeData As Byte() = ArrayTools.GetRange(transfer.Data, 65520 * i, Math.Min(65520, transfer.DataLength - 65520 * i))
                Array.Copy(rangeData, tempData, rangeData.Length)
                lnsTransfer.WriteFile(rangeData)
            Next
        Catch ex As Exception
            ErrorManager.LogErrorBackgroundOnly(ex)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Reads in 65520-byte chunks into one buffer of ReadBufferLength bytes; for example 70000
    ''' gives 2 reads of 65520 and 4480 bytes. A length of 0 does no reads and leaves an empty array
    ''' in transfer.Data.
    ''' </summary>
    Public Overrides Sub ReadFtpDataFromDevice(ByVal transfer As FileTransfer, ByVal device As LonDevice)
        ' Chunk buffer allows to read a maximum of 65520 bytes per call.
        Dim numberOfPacket As Integer = CType(Math.Ceiling(transfer.ReadBufferLength / 65520.0), Integer)
        ' The upper bound is length minus one, so the buffer holds exactly ReadBufferLength bytes.
        Dim readData(transfer.ReadBufferLength - 1) As Byte
        Try
            For i As Integer = 0 To numberOfPacket - 1
                ' This preparation is required for every read transfer because the selected device could vary from one transfer to another.
                Dim lnsTransfer As LcaFileTransfer = CType(Me.m_LnsSystem.FileTransfer, LcaFileTransfer)
                lnsTransfer.AddTarget(CType(device, LnsDevice).LnsInteropDevice)
                lnsTransfer.FileIndex = CType(transfer.FileIndex, Short)
                lnsTransfer.HostTimeOut = CType(transfer.HostTimeOut, Short)
                ' Each read asks only for this chunk's bytes, so the last read does not run past
                ' the buffer.
                lnsTransfer.ReadBufferLength = Math.Min(65520, transfer.ReadBufferLength - 65520 * i)
                lnsTransfer.RetryCount = CType(transfer.RetryCount, Short)
                lnsTransfer.RxTimeOut = CType(transfer.RxTimeOut, Short)
                lnsTransfer.StartPosition = transfer.StartPosition + 65520 * i
                lnsTransfer.TxTimeOut = CType(transfer.TxTimeOut, Short)
                Dim receivedData As Array = CType(lnsTransfer.ReadFile, Array)
                ' Copying from source index 1 treats the returned array as one-based; each chunk
                ' lands at its offset in readData.
                Array.Copy(receivedData, 1, readData, 65520 * i, receivedData.Length)
            Next
            ' transfer.Data is set only after every chunk is read; on failure it is left unchanged
            ' and the error is rethrown.
            transfer.Data = readData
        Catch ex As Exception
            ErrorManager.LogErrorBackgroundOnly(ex)
            Throw
        End Try
    End Sub

    Private Sub CreateSessionMonitorSet()
        ' The set is temporary, so LNS removes it when the network closes, which is why
        ' InternalClose just drops the reference.
        m_SessionMonitorSet = CType(m_LnsNetwork.CreateTemporaryMonitorSet(), LcaMonitorSet)
        'CreateTemporaryMonitorSet() - any monitor set created in the Open state is considered temporary. No network files are created as a result of the creation of the monitor set.
        ' Monitor sets are automatically destroyed after the network is closed.

        Dim options As LcaNvMonitorOptions = CType(m_SessionMonitorSet.NvOptions, LcaNvMonitorOptions)
        ' Variables report on change, polling is skipped for bound variables, and the poll
        ' interval comes from the object server's default.
        options.ReportByException = CType(LcaReportMode.LCA_RPT_ENABLE, Short)
        options.SuppressPollingIfBound = CType(LcaNvPollMode.LCA_POLL_BOUND, Short)
        options.PollInterval = CType(Me.ObjectServer, LnsObjectServer).NetworkVariableDefaultPollInternal
        ' The changed options are assigned back to the set.
        m_SessionMonitorSet.NvOptions = options

        Dim msgOptions As LcaMsgMonitorOptions = CType(m_SessionMonitorSet.MsgOptions, LcaMsgMonitorOptions)
        msgOptions.FilterBySource = True
        m_SessionMonitorSet.MsgOptions = msgOptions

        ' The whole set is enabled once; each monitor point is also enabled when it is added.
        m_SessionMonitorSet.Enable(True)
    End Sub

    Friend Sub StartMonitoringVariable(ByVal variable As LnsNetworkVariable, ByVal lnsVariable As LcaNetworkVariable)
        If (m_SessionMonitorSet Is Nothing) Then
            Me.CreateSessionMonitorSet()
        End If

        ' The object server registers the variable and returns the key that names its monitor
        ' point.
        Dim key As String = CType(Me.ObjectServer, LnsObjectServer).RegisterMonitoredObject(variable)

        Try
            ' The key is both the point's name and its Tag; if Add fails, the variable is taken as
            ' already monitored and the error is ignored.
            Dim monitorPoint As LcaNvMonitorPoint = CType((CType(m_SessionMonitorSet.NvMonitorPoints, LcaNvMonitorPoints).Add(key, lnsVariable, Nothing)), LcaNvMonitorPoint)
            monitorPoint.Tag = key
            monitorPoint.Enable(True)
        Catch ex As Exception
            ' Nothing to do. Already monitoring.
        End Try
    End Sub

    Friend Sub StopMonitoringVariable(ByVal variable As LnsNetworkVariable)

        ' The point is only removed when the object server reports that the variable was
        ' registered and is now unregistered.
        If CType(Me.ObjectServer, LnsObjectServer).UnregisterMonitoredObject(variable) Then
            Try
                ' Removal is by the variable's monitoring key; any failure is taken as not
                ' monitored and ignored.
                CType(m_SessionMonitorSet.NvMonitorPoints, LcaNvMonitorPoints).Remove(variable.MonitoringKey)
            Catch ex As Exception
                ' Nothing to do. Already not monitoring.
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Method used to specify that the start of a custom transaction. 
    ''' </summary>
    ''' <remarks>When the API is getting created, a custom transaction, is
    ''' been started automatically. This custom transaction will be terminated 
    ''' when a commit or cancel transaction is been issued. To take advantage of the 
    ''' LNS transaction in term of performance, it is important to delay a commit
    ''' transaction until the end of the overall process (i.e. Loading a big exchange file
    ''' containing a lot of objects)
    ''' </remarks>
    Public Overrides Sub StartTransaction()
        ' On a closed network this does nothing and raises no error.
        If Me.IsOpen Then
            Try
                Me.m_LnsSystem.StartTransaction()
            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Method used to specify that the current custom transaction should be cancelled
    ''' and that a new transaction should be started implicitly.
    ''' </summary>
    ''' <remarks>
    ''' When a cancel transaction is been issued, a new custom transaction will be 
    ''' automatically started
    ''' </remarks>
    Public Overrides Sub CancelTransaction()
        If Me.IsOpen Then
            Try
                ' Ignored while closed; otherwise errors are logged and rethrown.
                Me.m_LnsSystem.CancelTransaction()
            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Method used to specify that the current custom transaction should
    ''' be committed and that a new transaction should be started implicitly.
    ''' </summary>
    ''' <remarks>
    ''' When a commit transaction is been issued, a new custom transaction will be 
    ''' automatically started
    ''' </remarks>
    Public Overrides Sub CommitTransaction()
        If Me.IsOpen Then
            Try
                ' Warning-level COM errors are logged and the commit counts as done; other errors
                ' are rethrown.
                Me.m_LnsSystem.CommitTransaction()
            Catch ex As COMException
                If CType(Me.ObjectServer, LnsObjectServer).IsWarningMessage(ex) Then
                    ErrorManager.LogMessageBackgroundOnly(ex.Message, ex.Source, MessageSeverity.Warning)
                Else
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End If
            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try
        End If
    End Sub


    Public Function AddDeviceTemplate(ByVal info As LnsObjectCreationInfo) As LnsDeviceTemplate
        ' Every template overload hands the work to the lazily built manager.
        Return Me.DeviceTemplateManager.AddDeviceTemplate(info)
    End Function

    Public Function AddDeviceTemplate(ByVal xifFilePath As String,
        ByVal templateName As String) As LnsDeviceTemplate
        Return Me.DeviceTemplateManager.AddDeviceTemplate(xifFilePath, templateName)
    End Function

    Public Function AddDeviceTemplate(ByVal programId As ProgramIdInfoPlus,
            ByVal plugin As PluginInfo) As LnsDeviceTemplate
        Return Me.DeviceTemplateManager.AddDeviceTemplate(programId, plugin)
    End Function

    Public Function AddDeviceTemplate(ByVal xmlDocument As String, ByVal xifFile As String, ByVal templateName As String) As LnsDeviceTemplate
        Return Me.DeviceTemplateManager.AddDeviceTemplate(xmlDocument, xifFile, templateName)
    End Function

    Public Function GetDeviceTemplate(ByVal programId As ProgramIdInfo,
            ByVal update As Boolean,
            ByVal create As Boolean,
            ByVal owner As Plugin.PluginInfo) As LnsDeviceTemplate
        Return Me.DeviceTemplateManager.GetDeviceTemplate(programId, update, create, owner)
    End Function

    Public Function GetDeviceTemplate(ByVal programId As ProgramIdInfo,
            ByVal owner As Plugin.PluginInfo) As LnsDeviceTemplate
        ' Looks up without updating or creating the template.
        Return Me.DeviceTemplateManager.GetDeviceTemplate(programId, False, False, owner)
    End Function

    Public Function GetDeviceTemplate(ByVal programId As String) As LnsDeviceTemplate
        Return Me.DeviceTemplateManager.GetDeviceTemplate(programId)
    End Function

    Public Sub RemoveDeviceTemplate(ByVal templateName As String)
        ' The template is removed through the manager first, then the first local entry with the
        ' same name (case-sensitive) is removed.
        Me.DeviceTemplateManager.RemoveDeviceTemplate(templateName)
        For Each t As LnsDeviceTemplate In Me.m_DeviceTemplates
            If (t.Name.Equals(templateName)) Then
                Me.m_DeviceTemplates.Remove(t)
                ' Returning at once ends the loop right after the collection is changed, so
                ' iteration never goes on over a modified collection.
                Return
            End If
        Next
    End Sub

    Friend Sub NotifyManagementModeChanged(ByVal newMode As ManagementMode)
        ' The field is set directly rather than through the property, so the new mode is not
        ' written back to the system before subscribers are told.
        m_ManagementMode = newMode
        OnManagementModeChanged(EventArgs.Empty)
    End Sub

    Protected Overridable Sub OnManagementModeChanged(ByVal e As EventArgs)
        RaiseEvent ManagementModeChanged(Me, e)
    End Sub

    Public Overrides Sub ModifyNetworkVariableBindings(ByVal actions As System.Collections.Generic.ICollection(Of NetworkVariableBindingAction))
    End Sub

    Public Overrides Function AddDatabaseFile(ByVal filename As String) As DatabaseFile
        ' The LNS extension is created first, and its wrapper is then added to the local
        ' collection.
        Dim extension As LcaExtension = CType(CType(m_LnsNetwork.Extensions, LcaExtensions).Add(filename), LcaExtension)
        Dim networkFile As New LnsDatabaseFile(Me, extension)
        Me.DatabaseFiles.Add(networkFile)
        Return networkFile
    End Function

    Public Overrides Sub RemoveDatabaseFile(ByVal filename As String)
        ' The local entry is looked up by filename and removed before the LNS extension is
        ' deleted.
        Dim networkFile As DatabaseFile = Me.DatabaseFiles(filename)
        Me.DatabaseFiles.Remove(networkFile)
        CType(m_LnsNetwork.Extensions, LcaExtensions).Remove(filename)
    End Sub


    Public Overrides Function GetDeviceByUniqueIdentifier(ByVal uid As String) As IDevice
        ' Try to find a device in the network.

        ' First, check if the uid is the network handle.
        If uid.Equals(Me.Handle.ToString, StringComparison.InvariantCultureIgnoreCase) Then
            ' An identifier equal to the network handle's text, case-insensitive, returns the
            ' network itself; reading the handle needs an open network.
            Return Me
        End If


        ' Look for the device in the different device folders.
        For Each folder As LnsDeviceFolder In Me.DeviceFolders
            ' Device folders are searched before top-level devices, and the first match wins.
            Dim device As IDevice = folder.GetDeviceByUniqueIdentifier(uid)
            If Not device Is Nothing Then
                Return device
            End If
        Next

        ' Look for the device in the network devices.
        For Each device As LnsDevice In Me.Devices
            Dim d As IDevice = device.GetDeviceByUniqueIdentifier(uid)
            If Not d Is Nothing Then
                Return d
            End If
        Next

        ' No match in the folders or the devices gives Nothing.
        Return Nothing

    End Function

End Class

End Namespace
