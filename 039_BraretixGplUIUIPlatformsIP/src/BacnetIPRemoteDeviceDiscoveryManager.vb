' Runs device discovery and object reading as jobs on the IP controller. The caller starts a job
' with a REST POST, then WaitForJob polls its state, and the results are read back with REST GETs
' as XML into model objects. Discovery runs one worker per StartDevicesDiscovery call. Object
' reads go through m_ReadQueue, which a single worker drains; the queue and m_ReadCancellation are
' guarded by locking m_ReadQueue. Every event goes through OnOwnerThread.
Imports System.Threading
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Rest.Requests
Imports Braretix.Network.Data.Rest.Services
Imports Braretix.Shared.Properties

''' <summary>
''' Discovers the remote BACnet/IP devices seen by the IP controller, and reads their objects, as
''' jobs of the controller's REST API (version 1, XML). The events are raised on the owner's thread when one is
''' given, else on worker threads.
''' </summary>
Public Class BacnetIPRemoteDeviceDiscoveryManager
    Inherits BacnetIPJobManager

#Region "Constants"

    Private Const StartDevicesDiscoveryRestPath As String = "protocols/bacnet/remote/devices/start-discovery?encode=xml"
    Private Const DiscoveredDevicesRestPath As String = "protocols/bacnet/remote/devices?encode=xml&$expand=*"
    ''' <summary>
    ''' {0} is filled with the device instance number by String.Format in ReadDeviceObjects.
    ''' </summary>
    Private Const StartObjectsDiscoveryRestPath As String = "protocols/bacnet/remote/devices/{0}/objects/start-discovery?encode=xml"
    Private Const DeviceObjectsRestPath As String = "protocols/bacnet/remote/devices/{0}/objects?encode=xml&$expand=*"

#End Region

#Region "Members"

    Private ReadOnly m_Logger As NLog.Logger = NLog.LogManager.GetLogger("Model.Discovery.BacnetIP")
    ''' <summary>
    ''' Serialized when a discovery worker builds its request, so later edits do not reach a
    ''' discovery already sent.
    ''' </summary>
    Private ReadOnly m_DeviceDiscoveryParameters As New BacnetIPRemoteDeviceDiscoveryRequestParameters()
    ''' <summary>
    ''' Only the latest source is kept here; each earlier worker keeps the token it was started
    ''' with.
    ''' </summary>
    Private m_DiscoveryCancellation As CancellationTokenSource
    ''' <summary>
    ''' Nothing means no read worker is running. It is set in ReadDevicesObjects and cleared by the
    ''' worker, both under the m_ReadQueue lock, so at most one read worker runs at a time.
    ''' </summary>
    Private m_ReadCancellation As CancellationTokenSource
    ''' <summary>
    ''' Devices whose objects wait to be read, in request order; the read worker takes them one by one.
    ''' </summary>
    Private ReadOnly m_ReadQueue As New List(Of KeyValuePair(Of BacnetIPRemoteDeviceInfo, Boolean))
    ''' <summary>
    ''' Nothing when built with the first constructor, in which case OnOwnerThread raises events
    ''' directly on the calling thread.
    ''' </summary>
    Private ReadOnly m_Owner As System.ComponentModel.ISynchronizeInvoke

#End Region

#Region "Events"

    Public Event DiscoveryProcessDeviceDiscovered(sender As Object, e As DeviceDiscoveredEventArgs)
    Public Event DiscoveryProcessProgressChanged(sender As Object, e As DiscoveryProgressStateChangedEventArgs)
    Public Event DiscoveryProcessFinished(sender As Object, e As EventArgs)
    Public Event ErrorDetected(sender As Object, e As DiscoveryErrorEventArgs)
    ''' <summary>
    ''' Raised while the m_ReadQueue lock is held; without an owner the handlers run inside that
    ''' lock.
    ''' </summary>
    Public Event DeviceObjectsReadQueued(sender As Object, e As DeviceDiscoveredEventArgs)
    Public Event DeviceObjectsReadFinished(sender As Object, e As DeviceDiscoveredEventArgs)
    Public Event DevicesObjectsBatchReadFinished(sender As Object, e As EventArgs)

#End Region

#Region "Construction"

    Public Sub New(device As IDevice)
        MyBase.New(device)
    End Sub

    ''' <summary>
    ''' The owner (the form showing the devices) gets the events on its thread.
    ''' </summary>
    Public Sub New(device As IDevice, owner As System.ComponentModel.ISynchronizeInvoke)
        MyBase.New(device)
        m_Owner = owner
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' The parameters sent with the next device discovery.
    ''' </summary>
    Public ReadOnly Property DeviceDiscoveryParameters As BacnetIPRemoteDeviceDiscoveryRequestParameters
        Get
            Return m_DeviceDiscoveryParameters
        End Get
    End Property

#End Region

#Region "Devices discovery"

    ''' <summary>
    ''' Starts a discovery job on the controller; the devices are announced while it runs, and
    ''' DiscoveryProcessFinished is raised at the end, whatever the outcome.
    ''' </summary>
    Public Sub StartDevicesDiscovery()
        ' The previous worker is cancelled first, and it still raises its own
        ' DiscoveryProcessFinished from its Finally block.
        StopDevicesDiscovery()
        Dim cancellation As New CancellationTokenSource()
        m_DiscoveryCancellation = cancellation
        ' The token is also given to StartNew, so if it is cancelled before the task starts, the
        ' worker never runs and no finished event is raised.
        Tasks.Task.Factory.StartNew(Sub() DevicesDiscoveryWorker(cancellation.Token), cancellation.Token)
    End Sub

    Public Sub StopDevicesDiscovery()
        ' Does nothing before the first StartDevicesDiscovery.
        m_DiscoveryCancellation?.Cancel()
    End Sub

    ''' <summary>
    ''' Announces the devices the controller already knows, without a new discovery.
    ''' </summary>
    Public Sub ReadDiscoveredDevices()
        ReadDiscoveredDevices(Nothing)
    End Sub

    ''' <summary>
    ''' Announces the known devices whose instance number is listed (all of them for Nothing), and
    ''' returns how many were announced.
    ''' </summary>
    Public Function ReadDiscoveredDevices(instanceNumbers As List(Of Integer)) As Integer
        Dim count As Integer = 0
        Try
            For Each deviceInfo As BacnetIPRemoteDeviceInfo In ReadDevicesFromController()
                ' With instanceNumbers {5, 12}, only devices 5 and 12 are announced and 2 is
                ' returned; an empty list announces none and returns 0.
                If instanceNumbers Is Nothing OrElse instanceNumbers.Contains(deviceInfo.InstanceNumber.Value) Then
                    count += 1
                    OnOwnerThread(Sub() RaiseEvent DiscoveryProcessDeviceDiscovered(Me, New DeviceDiscoveredEventArgs With {.DeviceInfo = deviceInfo}))
                End If
            Next
        Catch ex As Exception
            ' On failure the result counts only the devices announced before the error.
            m_Logger.Debug("Error reading the discovered BACnet devices.", ex)
            OnOwnerThread(Sub() RaiseEvent ErrorDetected(Me, New DiscoveryErrorEventArgs With {.Message = $"Error reading the discovered BACnet devices: {ex.Message}"}))
        End Try
        Return count
    End Function

    Private Sub DevicesDiscoveryWorker(token As CancellationToken)
        Try
            OnOwnerThread(Sub() RaiseEvent DiscoveryProcessProgressChanged(Me, New DiscoveryProgressStateChangedEventArgs With {.State = "Discovering devices...", .Percentage = 0}))
            Dim request As New GenericXmlBodyPostRequest() With {
                .ApiVersions = New UInt32() {1},
                .ResourcePath = StartDevicesDiscoveryRestPath,
                .BodyXml = ObjectXmlHelper.WriteToXml(m_DeviceDiscoveryParameters)
            }
            ' Cancellation is checked only here before sending; once the POST is out, only
            ' WaitForJob notices it.
            token.ThrowIfCancellationRequested()
            Dim response = Device.GetService(Of IRestCommunicationService)().SendRequest(request)
            Dim startResponse As New BacnetIPRemoteDeviceDiscoveryResponse()
            ' The JobId read here is the controller job that WaitForJob polls and, on cancel,
            ' stops.
            ObjectXmlHelper.ReadFromXml(startResponse, response.Content)

            ' AnnounceDevices runs after each poll, so devices found so far are announced again on
            ' every second; listeners must accept the same device several times.
            WaitForJob(startResponse.JobId.Value, token, "Discovering devices...", Sub() AnnounceDevices())
            ' One last read after the job ends catches devices found during the final polling
            ' interval.
            AnnounceDevices()
        Catch ex As OperationCanceledException
            ' A cancellation is only logged, and no ErrorDetected is raised for it.
            m_Logger.Trace("Devices discovery canceled.")
        Catch ex As Exception
            m_Logger.Debug("Error discovering the BACnet devices.", ex)
            OnOwnerThread(Sub() RaiseEvent ErrorDetected(Me, New DiscoveryErrorEventArgs With {.Message = $"Error discovering the BACnet devices: {ex.Message}"}))
        Finally
            ' Raised after success, error or cancellation alike.
            OnOwnerThread(Sub() RaiseEvent DiscoveryProcessFinished(Me, EventArgs.Empty))
        End Try
    End Sub

    Private Sub AnnounceDevices()
        For Each deviceInfo As BacnetIPRemoteDeviceInfo In ReadDevicesFromController()
            OnOwnerThread(Sub() RaiseEvent DiscoveryProcessDeviceDiscovered(Me, New DeviceDiscoveredEventArgs With {.DeviceInfo = deviceInfo}))
        Next
    End Sub

    Private Function ReadDevicesFromController() As IEnumerable(Of BacnetIPRemoteDeviceInfo)
        Dim response = Device.GetService(Of IRestCommunicationService)().SendGetRequest(Of List(Of String))(DiscoveredDevicesRestPath, 1UI)
        Dim group As New BacnetIPRemoteDeviceGroupInfo("RemoteDevices")
        ' The devices come as plain Device elements: their types are resolved by the model's element names.
        ObjectXmlHelper.ReadFromXml(group, response.Content, New XmlTypeNameResolver(GetType(BacnetIPRemoteDeviceInfo).Assembly))
        ' ToList materializes the devices, so a request or parse failure surfaces before any
        ' device is announced.
        Return group.RemoteDevices.Value.ToList()
    End Function

#End Region

#Region "Device objects"

    ''' <summary>
    ''' Queues the devices whose objects are to be read. Without forceUpdate, a device whose objects
    ''' are already known is not read again.
    ''' </summary>
    Public Sub ReadDevicesObjects(devices As List(Of BacnetIPRemoteDeviceInfo), forceUpdate As Boolean)
        Dim startWorker As Boolean
        SyncLock m_ReadQueue
            For Each deviceInfo As BacnetIPRemoteDeviceInfo In devices
                m_ReadQueue.Add(New KeyValuePair(Of BacnetIPRemoteDeviceInfo, Boolean)(deviceInfo, forceUpdate))
                OnOwnerThread(Sub() RaiseEvent DeviceObjectsReadQueued(Me, New DeviceDiscoveredEventArgs With {.DeviceInfo = deviceInfo}))
            Next
            ' If a worker is already running it takes the new entries, so no second worker starts;
            ' the same device may be queued more than once.
            startWorker = m_ReadCancellation Is Nothing
            If startWorker Then
                m_ReadCancellation = New CancellationTokenSource()
            End If
        End SyncLock
        If startWorker Then
            ' The source is copied into a local so the lambda keeps it even after the worker
            ' clears the field.
            Dim cancellation As CancellationTokenSource = m_ReadCancellation
            Tasks.Task.Factory.StartNew(Sub() DevicesObjectsWorker(cancellation.Token))
        End If
    End Sub

    Public Sub CancelReadingDeviceObjects(deviceInfo As BacnetIPRemoteDeviceInfo)
        SyncLock m_ReadQueue
            ' Matches by reference and removes only waiting entries; a device whose read is in
            ' progress is not affected.
            m_ReadQueue.RemoveAll(Function(entry) entry.Key Is deviceInfo)
        End SyncLock
    End Sub

    Public Sub CancelReadingDevicesObjects()
        SyncLock m_ReadQueue
            m_ReadQueue.Clear()
            ' The worker sees this at its next lock check, or during the delay inside WaitForJob.
            m_ReadCancellation?.Cancel()
        End SyncLock
    End Sub

    Private Sub DevicesObjectsWorker(token As CancellationToken)
        Try
            Do
                Dim entry As KeyValuePair(Of BacnetIPRemoteDeviceInfo, Boolean)
                SyncLock m_ReadQueue
                    ' The exit test and the reset of m_ReadCancellation happen under the same lock
                    ' as the check in ReadDevicesObjects. A concurrent call therefore either has
                    ' its entries taken by this worker or starts a new one.
                    If m_ReadQueue.Count = 0 OrElse token.IsCancellationRequested Then
                        m_ReadCancellation = Nothing
                        Exit Do
                    End If
                    entry = m_ReadQueue(0)
                    m_ReadQueue.RemoveAt(0)
                End SyncLock

                Try
                    ' Without forceUpdate, a device that already has, say, 40 objects is skipped,
                    ' while one with 0 objects is read.
                    If entry.Value OrElse entry.Key.BacnetObjects.Value.Count = 0 Then
                        ReadDeviceObjects(entry.Key, entry.Value, token)
                    End If
                Catch ex As OperationCanceledException
                    m_Logger.Trace("Reading device objects canceled.")
                Catch ex As Exception
                    m_Logger.Debug($"Error reading the objects of device {entry.Key.InstanceNumber.Value}.", ex)
                    OnOwnerThread(Sub() RaiseEvent ErrorDetected(Me, New DiscoveryErrorEventArgs With {.Message = $"Error reading the objects of device '{entry.Key.Name.Value}': {ex.Message}"}))
                End Try
                ' Raised for every dequeued entry, including one that was skipped, failed or
                ' cancelled.
                OnOwnerThread(Sub() RaiseEvent DeviceObjectsReadFinished(Me, New DeviceDiscoveredEventArgs With {.DeviceInfo = entry.Key}))
            Loop
        Finally
            ' Raised once per worker run, when the queue is empty or the read is cancelled.
            OnOwnerThread(Sub() RaiseEvent DevicesObjectsBatchReadFinished(Me, EventArgs.Empty))
        End Try
    End Sub

    Private Sub ReadDeviceObjects(deviceInfo As BacnetIPRemoteDeviceInfo, forceUpdate As Boolean, token As CancellationToken)
        Dim parameters As New BacnetIPRemoteDeviceObjectsDiscoveryRequestParameters()
        ' ForceUpdate travels to the controller in the job request body.
        parameters.ForceUpdate.Value = forceUpdate
        Dim request As New GenericXmlBodyPostRequest() With {
            .ApiVersions = New UInt32() {1},
            .ResourcePath = String.Format(StartObjectsDiscoveryRestPath, deviceInfo.InstanceNumber.Value),
            .BodyXml = ObjectXmlHelper.WriteToXml(parameters)
        }
        Dim response = Device.GetService(Of IRestCommunicationService)().SendRequest(request)
        Dim startResponse As New BacnetIPRemoteDeviceDiscoveryResponse()
        ObjectXmlHelper.ReadFromXml(startResponse, response.Content)
        ' No onProgress is passed, so the objects are read only once, after the job ends.
        WaitForJob(startResponse.JobId.Value, token, $"Reading the objects of '{deviceInfo.Name.Value}'...", Nothing)

        Dim objectsResponse = Device.GetService(Of IRestCommunicationService)().SendGetRequest(Of List(Of String))(String.Format(DeviceObjectsRestPath, deviceInfo.InstanceNumber.Value), 1UI)
        ' The objects are read into the caller's own deviceInfo instance, which updates
        ' BacnetObjects for the next count check.
        ObjectXmlHelper.ReadFromXml(deviceInfo, objectsResponse.Content)
    End Sub

#End Region

#Region "Jobs"

    Private Sub OnOwnerThread(raise As Action)
        If m_Owner IsNot Nothing AndAlso m_Owner.InvokeRequired Then
            ' BeginInvoke does not wait, so the handler may run after the worker has moved on;
            ' captured values must not change afterwards.
            m_Owner.BeginInvoke(raise, Nothing)
        Else
            raise()
        End If
    End Sub

    ''' <summary>
    ''' Polls the job once a second, reporting its progress, until it ends; a cancellation stops
    ''' the job on the controller and is passed on.
    ''' </summary>
    Private Sub WaitForJob(jobId As String, token As CancellationToken, description As String, onProgress As Action)
        Try
            ' If the job has already ended at this first read, no progress event is raised and
            ' onProgress is never called.
            Dim jobState = GetJobState(jobId)
            While jobState.Running.Value
                OnOwnerThread(Sub() RaiseEvent DiscoveryProcessProgressChanged(Me, New DiscoveryProgressStateChangedEventArgs With {.State = description, .Percentage = jobState.Progress.Value}))
                ' A cancelled token makes Delay throw OperationCanceledException, which the catch
                ' below turns into a job stop.
                Tasks.Task.Delay(1000, token).GetAwaiter().GetResult()
                jobState = GetJobState(jobId)
                ' Called after the new state is fetched, so it runs once more on the poll that
                ' finds the job stopped.
                onProgress?.Invoke()
            End While
        Catch ex As OperationCanceledException
            ' The job is stopped on the controller, and the rethrow lets the caller log the
            ' cancellation instead of reading results.
            TryStopJob(jobId)
            Throw
        End Try
    End Sub

#End Region

End Class
