' Runs M-Bus device discovery and per-device point discovery as background jobs on a device
' through its REST service, reporting progress through DiscoveryStateChanged. A Start method hands
' a worker to CreateTask, which stores a cancellation source, its token and the task in fields
' shared by every method and guarded by SyncLock Me. The worker posts a start request, reads a job
' id from the XML reply, polls that job each second while it runs, re-reading results on every
' pass, and then reads once more. The Stop methods only cancel the shared token; the polling loop
' catches that and hands the job id to TryStopJob. A continuation clears the shared state when the
' task ends.
Imports System.Threading
Imports System.Threading.Tasks
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Network.Data.MBus
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Rest
Imports Braretix.Network.Data.Rest.Requests
Imports Braretix.Network.Data.Rest.Services
Imports Braretix.Shared.Properties
Imports NLog

Namespace Model.Configuration.IP.MBus

   ''' <summary>
   ''' Workers send InProgress with the job's progress while polling, and Idle with 100 when they
   ''' finish.
   ''' </summary>
   Public Class MBusDiscoveryStateChangedEventArgs
      Inherits EventArgs

      Public Property State As MBusDiscoverState
      Public Property Percentage As Integer
   End Class

   Public Class MBusDiscoveryManager
      Inherits BacnetIPJobManager

      ' Cached REST Paths
      Private ReadOnly Property StartDevicesDiscoveryRestPath As String = "protocols/m-bus/devices/start-discovery?encode=xml"
      ''' <summary>
      ''' {0} is filled with the device's UniqueId in CreateStartPointsDiscoveryRequest.
      ''' </summary>
      Private ReadOnly Property StartPointsDiscoveryRestPath As String = "protocols/m-bus/devices/{0}/points/start-discovery"
      Private ReadOnly Property StopJobRestPath As String = "jobs/{0}/cancel"
      Private ReadOnly Property JobStateRestPath As String = "jobs/{0}?encode=xml"

      '' Discovery
      Private m_CancellationTokenSource As CancellationTokenSource
      ''' <summary>
      ''' The token is copied out of the source so workers can check it without taking the lock;
      ''' DisposeTask resets it to the default token.
      ''' </summary>
      Private m_CancellationToken As CancellationToken
      Private m_Task As Tasks.Task

      ''' <summary>
      ''' m_Log receives worker failures at debug level, while Logger traces the polling and stop
      ''' steps.
      ''' </summary>
      Private m_Log As Logger = LogManager.GetLogger(Gpl.Logging.MBus.LoggerNameProvider.Discovery)
      Protected Property Logger As Logger = LogManager.GetLogger("MBusDiscoveryManager")

      Public Overridable ReadOnly Property MBusDeviceInfoType As Type
         Get
            Return GetType(MBusDeviceInfo)
         End Get
      End Property

      Public Overridable ReadOnly Property MBusPointInfoType As Type
         Get
            Return GetType(MBusPointInfo)
         End Get
      End Property

#Region "Public Methods"

      Public Sub New(device As IDevice)
         MyBase.New(device)
      End Sub

      ''' <summary>
      ''' The task starts with the token, so a cancel that comes before it begins skips the worker;
      ''' ContinueWith with no options runs on success, fault or cancel alike, so DisposeTask always
      ''' clears the shared fields.
      ''' </summary>
      Private Sub CreateTask(worker As Action)
         SyncLock Me
            m_CancellationTokenSource = New CancellationTokenSource()
            m_CancellationToken = m_CancellationTokenSource.Token
            m_Task = Tasks.Task.Factory.StartNew(Sub() worker(), m_CancellationToken)
            m_Task.ContinueWith(Sub(a)
                                   DisposeTask()
                                End Sub)
         End SyncLock
      End Sub

      Private Sub CancelTask()
         ' A zero timeout means cancel without waiting.
         CancelTask(TimeSpan.Zero)
      End Sub

      ''' <summary>
      ''' Returns True only when a positive timeout is given and the task finishes within it; an
      ''' exception from Wait, such as a task that ended cancelled, is ignored and gives False.
      ''' </summary>
      Private Function CancelTask(waitTimeout As TimeSpan) As Boolean
         SyncLock Me
            If (m_CancellationTokenSource IsNot Nothing) Then

               If (Not m_CancellationTokenSource.IsCancellationRequested) Then
                  m_CancellationTokenSource.Cancel()
               End If

               If (waitTimeout.TotalMilliseconds > 0) Then
                  Try
                     If (m_Task.Wait(waitTimeout)) Then
                        Return True
                     End If
                  Catch ex As Exception
                     ' Ignore
                  End Try
               End If
            End If

            Return False
         End SyncLock
      End Function

      Private Sub DisposeTask()
         SyncLock Me
            If (m_CancellationTokenSource IsNot Nothing) Then
               ' The source is disposed before its reference is dropped so that its resources are
               ' released.
               m_CancellationTokenSource.Dispose()
               m_CancellationTokenSource = Nothing
            End If
            m_CancellationToken = Nothing

            m_Task = Nothing
         End SyncLock
      End Sub

      '' Start Discovery
      Public Overridable Function CreateDevicesDiscoveryParameters() As MBusDeviceDiscoveryRequestParameters
         Return New MBusDeviceDiscoveryRequestParameters()
      End Function

      Public Sub StartDevicesDiscovery(startParameters As MBusDeviceDiscoveryRequestParameters, devicesInfo As MBusDeviceInfoCollection)
         CreateTask(Sub() DevicesDiscoveryWorker(startParameters, devicesInfo))
      End Sub

      Protected Overridable Function CreateStartDevicesDiscoveryRequest(startParameters As MBusDeviceDiscoveryRequestParameters) As Object
         ' The body is the XML of startParameters, written through that class's own XML writer,
         ' posted as API version 1.
         Return New GenericXmlBodyPostRequest() With {
            .ApiVersions = New UInt32() {1},
            .ResourcePath = StartDevicesDiscoveryRestPath,
            .BodyXml = ObjectXmlHelper.WriteToXml(startParameters)
         }
      End Function

      ''' <summary>
      ''' Fills a fresh response object from the XML reply; the workers read only its JobId.
      ''' </summary>
      Protected Overridable Function GetStartDiscoveryResponse(response As RestSharp.IRestResponse) As MBusDeviceDiscoveryResponse
         Dim discoveryResponse = New MBusDeviceDiscoveryResponse()

         ObjectXmlHelper.ReadFromXml(discoveryResponse, response.Content)

         Return discoveryResponse
      End Function

      Private Sub DevicesDiscoveryWorker(startParameters As MBusDeviceDiscoveryRequestParameters, devicesInfo As MBusDeviceInfoCollection)
         Dim discoveryResponse = New MBusDeviceDiscoveryResponse()

         Try
            ' M-Bus is slow (3 minutes). Does not let other commands interleave
            WaitForDevicesDiscoveryToBeReady(m_CancellationToken)

            ' Reported only after the readiness hook returns; the default hook returns at once.
            OnDiscoveryStateChanged(New MBusDiscoveryStateChangedEventArgs() With {.State = MBusDiscoverState.InProgress, .Percentage = 0})

            ' Start Discovery
            Dim request = CreateStartDevicesDiscoveryRequest(startParameters)
            ' Checked before sending, so a cancel here keeps a job from being started on the
            ' device.
            m_CancellationToken.ThrowIfCancellationRequested()
            Dim response = Device.GetService(Of IRestCommunicationService)().SendRequest(request)

            discoveryResponse = GetStartDiscoveryResponse(response)
            m_CancellationToken.ThrowIfCancellationRequested()

            ' A cancel during polling is absorbed inside this call, so the ReadFromDevice below
            ' still runs and collects what was found so far.
            WaitForDevicesDiscoveryToFinish(discoveryResponse.JobId.Value, devicesInfo)

            devicesInfo.ReadFromDevice(Device)
         Catch ex As Exception
            m_Log.Debug("Unknown exception reading M-Bus devices", ex)
         Finally
            ' Raised in Finally so Idle at 100 follows success, failure and cancellation.
            OnDiscoveryStateChanged(New MBusDiscoveryStateChangedEventArgs() With {.State = MBusDiscoverState.Idle, .Percentage = 100})
         End Try
      End Sub

      Protected Overridable Sub WaitForDevicesDiscoveryToBeReady(cancellationToken As CancellationToken)
      End Sub

      Private Sub WaitForDevicesDiscoveryToFinish(jobId As String, devicesInfo As MBusDeviceInfoCollection)
         Logger.Trace($"WaitForDevicesDiscoveryToFinish (start).")

         Try
            ' Poll
            Dim jobState = GetJobState(jobId)
            m_CancellationToken.ThrowIfCancellationRequested()

            ' Poll
            While jobState.Running.Value
               Logger.Trace($"WaitForDevicesDiscoveryToFinish (waiting).")

               OnDiscoveryStateChanged(New MBusDiscoveryStateChangedEventArgs() With {.State = MBusDiscoverState.InProgress, .Percentage = jobState.Progress.Value})

               ' Waiting on the token lets a cancel end the one-second pause at once with a
               ' TaskCanceledException, which the OperationCanceledException handler catches.
               Tasks.Task.Delay(1000, m_CancellationToken).GetAwaiter().GetResult()

               jobState = GetJobState(jobId)
               m_CancellationToken.ThrowIfCancellationRequested()

               devicesInfo.ReadFromDevice(Device)
               m_CancellationToken.ThrowIfCancellationRequested()
            End While

         Catch ex As OperationCanceledException
            Logger.Trace($"WaitForDevicesDiscoveryToFinish (canceled).")
            ' The exception is not rethrown, so the worker carries on after the job id is passed
            ' to TryStopJob.
            TryStopJob(jobId)
         Finally
            Logger.Trace($"WaitForDevicesDiscoveryToFinish (done).")
         End Try
      End Sub

      '' Stop Discovery
      Public Sub StopDevicesDiscovery()
         Logger.Trace("StopDevicesDiscovery (start)")

         ' Cancels whatever task is in the shared fields without waiting; the worker notices at
         ' its next token check.
         SyncLock Me
            If (m_CancellationTokenSource IsNot Nothing) Then
               Logger.Trace("StopDevicesDiscovery (canceling token)")
               m_CancellationTokenSource.Cancel()
            End If
         End SyncLock

         Logger.Trace("StopDevicesDiscovery (done)")
      End Sub

      ''' <summary>
      ''' The default counts every device as discovered.
      ''' </summary>
      Public Overridable Function IsDeviceDiscovered(deviceInfo As MBusDeviceInfo) As Boolean
         Return True
      End Function

      '' Dynamic points discovery
      '' Start Discovery
      Public Overridable Function CreateDevicePointsDiscoveryParameters() As MBusDevicePointsDiscoveryRequestParameters
         Return New MBusDevicePointsDiscoveryRequestParameters()
      End Function

      Public Sub StartPointsDiscovery(startParameters As MBusDevicePointsDiscoveryRequestParameters, deviceInfo As MBusDeviceInfo)
         CreateTask(Sub() PointsDiscoveryWorker(startParameters, deviceInfo))
      End Sub

      Protected Overridable Function CreateStartPointsDiscoveryRequest(startParameters As MBusDevicePointsDiscoveryRequestParameters, deviceInfo As MBusDeviceInfo) As Object
         Return New GenericXmlBodyPostRequest() With {
            .ApiVersions = New UInt32() {1},
            .ResourcePath = String.Format(StartPointsDiscoveryRestPath, deviceInfo.UniqueId),
            .BodyXml = ObjectXmlHelper.WriteToXml(startParameters)
         }
      End Function

      ''' <summary>
      ''' Follows the same steps as DevicesDiscoveryWorker, but for one device's points, and parses
      ''' the start reply with the same GetStartDiscoveryResponse.
      ''' </summary>
      Private Sub PointsDiscoveryWorker(startParameters As MBusDevicePointsDiscoveryRequestParameters, deviceInfo As MBusDeviceInfo)
         Dim discoveryResponse = New MBusDeviceDiscoveryResponse()

         Try
            ' M-Bus is slow (3 minutes). Does not let other commands interleave
            WaitForPointsDiscoveryToBeReady(deviceInfo, m_CancellationToken)

            OnDiscoveryStateChanged(New MBusDiscoveryStateChangedEventArgs() With {.State = MBusDiscoverState.InProgress, .Percentage = 0})

            ' Start Discovery
            Dim request = CreateStartPointsDiscoveryRequest(startParameters, deviceInfo)
            m_CancellationToken.ThrowIfCancellationRequested()
            Dim response = Device.GetService(Of IRestCommunicationService)().SendRequest(request)
            discoveryResponse = GetStartDiscoveryResponse(response)
            m_CancellationToken.ThrowIfCancellationRequested()

            ' As with devices, a cancel during polling returns normally, so the final
            ' ReadFromDevice still runs.
            WaitForPointsDiscoveryToFinish(discoveryResponse.JobId.Value, deviceInfo)

            deviceInfo.ReadFromDevice(Device)
         Catch ex As Exception
            ' Failures are logged with the device's text form and swallowed.
            m_Log.Debug($"Unknown exception reading M-Bus device '{deviceInfo.ToString}' points.", ex)
         Finally
            OnDiscoveryStateChanged(New MBusDiscoveryStateChangedEventArgs() With {.State = MBusDiscoverState.Idle, .Percentage = 100})
         End Try
      End Sub

      Protected Overridable Sub WaitForPointsDiscoveryToBeReady(deviceInfo As MBusDeviceInfo, cancellationToken As CancellationToken)
      End Sub

      ''' <summary>
      ''' Same polling as WaitForDevicesDiscoveryToFinish, but it re-reads only this device's data
      ''' on each pass.
      ''' </summary>
      Private Sub WaitForPointsDiscoveryToFinish(jobId As String, deviceInfo As MBusDeviceInfo)
         Logger.Trace($"WaitForPointsDiscoveryToFinish (start).")

         Try
            ' Poll
            Dim jobState = GetJobState(jobId)
            m_CancellationToken.ThrowIfCancellationRequested()

            ' Poll
            While jobState.Running.Value
               Logger.Trace($"WaitForPointsDiscoveryToFinish (waiting).")

               OnDiscoveryStateChanged(New MBusDiscoveryStateChangedEventArgs() With {.State = MBusDiscoverState.InProgress, .Percentage = jobState.Progress.Value})

               ' A cancel ends the pause early and reaches the handler below.
               Tasks.Task.Delay(1000, m_CancellationToken).GetAwaiter().GetResult()

               jobState = GetJobState(jobId)
               m_CancellationToken.ThrowIfCancellationRequested()

               deviceInfo.ReadFromDevice(Device)
               m_CancellationToken.ThrowIfCancellationRequested()
            End While

         Catch ex As OperationCanceledException
            Logger.Trace($"WaitForPointsDiscoveryToFinish (canceled).")
            TryStopJob(jobId)
         Finally
            Logger.Trace($"WaitForPointsDiscoveryToFinish (done).")
         End Try
      End Sub

      '' Stop Discovery
      Public Sub StopPointsDiscovery()
         Logger.Trace("StopPointsDiscovery (start)")

         ' Cancels the same shared token as StopDevicesDiscovery, so either Stop method ends
         ' whichever discovery is running.
         SyncLock Me
            If (m_CancellationTokenSource IsNot Nothing) Then
               Logger.Trace("StopPointsDiscovery (canceling token)")
               m_CancellationTokenSource.Cancel()
            End If
         End SyncLock

         Logger.Trace("StopPointsDiscovery (done)")
      End Sub

      ''' <summary>
      ''' The default counts every point as discovered.
      ''' </summary>
      Public Overridable Function IsPointDiscovered(pointInfo As MBusPointInfo) As Boolean
         Return True
      End Function

#End Region

#Region "DiscoveryComplete Event"

      Public Event DiscoveryStateChanged(sender As Object, e As MBusDiscoveryStateChangedEventArgs)

      ''' <summary>
      ''' Raised on the worker's thread-pool thread, so handlers run off the caller's thread.
      ''' </summary>
      Protected Overridable Sub OnDiscoveryStateChanged(e As MBusDiscoveryStateChangedEventArgs)
         RaiseEvent DiscoveryStateChanged(Me, e)
      End Sub

#End Region

   End Class

End Namespace
