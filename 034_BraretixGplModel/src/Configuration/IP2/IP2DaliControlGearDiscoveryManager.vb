' Runs a DALI control-gear discovery on one module of an IP device as a background job and reports
' its progress and errors through events. StartDiscovery starts DiscoveryWorker as a task. The
' worker POSTs the start request, reads the returned job id, polls the job state once a second and
' refreshes the caller's control-gear collection from the device on each poll and once more at the
' end. The cancellation token source, token and task are shared fields guarded by SyncLock Me.
' StopDiscovery cancels that token, and a running poll then asks the device to cancel the job.
Imports System.Threading.Tasks
Imports System.Threading
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Rest
Imports Braretix.Network.Data.Rest.Requests
Imports Braretix.Network.Data.Rest.Services
Imports Braretix.Shared.Properties
Imports Braretix.Network.Bacnet
Imports Braretix.Shared.ObjectRead
Imports RestSharp


Namespace Configuration.IP2

  Public Class IP2DaliControlGearDiscoveryManager
    Inherits BacnetIPJobManager
#Region "Constants"
    ''' <summary>
    ''' The {0} placeholders in the job paths are filled by String.Format with the job id, so job
    ''' "abc" gives "services/jobs/jobs/abc/cancel".
    ''' </summary>
    Private Const StartDiscoveryRestPath = "services/subnet/devices/light-sunblind/discover"
    Private Const JobStateRestPath = "services/jobs/jobs/{0}"
    Private Const StopJobRestPath = "services/jobs/jobs/{0}/cancel"
#End Region

#Region "Members"
    ''' <summary>
    ''' Replaced by CreateTask and set to Nothing by DisposeTask, so these fields describe only the
    ''' task currently running, if any.
    ''' </summary>
    Private m_CancellationTokenSource As CancellationTokenSource
    Private m_CancellationToken As CancellationToken
    Private m_Task As System.Threading.Tasks.Task
    ''' <summary>
    ''' Passed to the start parameters and to each ReadFromDevice call, so every request and read
    ''' targets the same module.
    ''' </summary>
    Private m_ModuleId As Integer
#End Region

#Region "Properties"

    ''' <summary>
    ''' Overloads hides any inherited Logger, so code in this class logs under
    ''' "Model.Discovery.IP2".
    ''' </summary>
    Public Overloads ReadOnly Property Logger As NLog.Logger = NLog.LogManager.GetLogger("Model.Discovery.IP2")

#End Region

#Region "Custom Events"

    Public Event DiscoveryStateChanged(sender As Object, e As DiscoveryStateChangedEventArgs)
    Public Event ErrorDetected(sender As Object, e As DiscoveryErrorEventArgs)

#End Region

#Region "Construction"

    Public Sub New(device As IDevice, moduleId As Integer)
      MyBase.New(device)
      m_ModuleId = moduleId
    End Sub

#End Region

#Region "Task Management"

    ''' <summary>
    ''' Creates a fresh cancellation source on each call and overwrites the fields without touching
    ''' a previous task. Callers should stop the old discovery before starting a new one.
    ''' </summary>
    Private Sub CreateTask(worker As Action)
      SyncLock Me
        ' Create new cancellation support.
        m_CancellationTokenSource = New CancellationTokenSource
        m_CancellationToken = m_CancellationTokenSource.Token

        ' Register a new task (operation)
        m_Task = System.Threading.Tasks.Task.Factory.StartNew(worker, m_CancellationToken)

        ' Register an action that will be called in all cases when task completes/terminates.
        m_Task.ContinueWith(Sub(t As System.Threading.Tasks.Task)
                              DisposeTask()
                            End Sub)
      End SyncLock
    End Sub

    Private Sub CancelTask()
      CancelTask(TimeSpan.Zero)
    End Sub

    ''' <summary>
    ''' Returns True only if the task ended within the timeout. With TimeSpan.Zero it only signals
    ''' cancellation and returns False. The lock is held while waiting, so the DisposeTask
    ''' continuation runs only after this returns.
    ''' </summary>
    Private Function CancelTask(waitTimeout As TimeSpan) As Boolean
      SyncLock Me
        If m_CancellationTokenSource IsNot Nothing Then
          ' Cancel the operation.
          If Not m_CancellationTokenSource.IsCancellationRequested Then
            m_CancellationTokenSource.Cancel()
          End If

          ' Wait for the operation to end.
          If waitTimeout.Milliseconds > 0 Then
            Try
              If m_Task.Wait(waitTimeout) Then
                Return True
              End If
            Catch ex As Exception

            End Try
          End If
        End If

        Return False
      End SyncLock
    End Function

    ''' <summary>
    ''' Takes the same lock as CreateTask and CancelTask, so the fields are cleared atomically with
    ''' respect to them.
    ''' </summary>
    Private Sub DisposeTask()
      SyncLock Me
        If m_CancellationTokenSource IsNot Nothing Then
          m_CancellationTokenSource.Dispose()
          m_CancellationTokenSource = Nothing
        End If

        m_CancellationToken = Nothing

        m_Task = Nothing
      End SyncLock
    End Sub

#End Region

#Region "Discovery"

    Public Function CreateControlGearDiscoveryParameters() As IP2DaliControlGearDiscoveryRequestParameters
      Return New IP2DaliControlGearDiscoveryRequestParameters(m_ModuleId)
    End Function

    ''' <summary>
    ''' Returns at once. Results arrive in controlGearsInfo, which is filled on the worker thread,
    ''' and through the two events.
    ''' </summary>
    Public Sub StartDiscovery(startParameters As IP2DaliControlGearDiscoveryRequestParameters, controlGearsInfo As IP2DaliControlGearInfoCollection)
      CreateTask(Sub() DiscoveryWorker(startParameters, controlGearsInfo))
    End Sub

    ''' <summary>
    ''' The body is the parameters object serialized by its JSON writer, sent to the version 2 API.
    ''' </summary>
    Private Function CreateStartDiscoveryRequest(startParameters As IP2DaliControlGearDiscoveryRequestParameters) As Object
      Dim request As New GenericJsonBodyPostRequest
      request.ApiVersions = New UInt32() {2}
      request.ResourcePath = StartDiscoveryRestPath
      request.BodyJson = ObjectJsonHelper.WriteToJson(startParameters)
      Return request
    End Function

    ''' <summary>
    ''' Fills a new response from the JSON body. The "job" field becomes JobId.
    ''' </summary>
    Private Function GetStartDiscoveryResponse(response As RestSharp.IRestResponse) As IP2DaliControlGearDiscoveryResponse
      Dim discoveryResponse As New IP2DaliControlGearDiscoveryResponse

      ObjectJsonHelper.ReadFromJson(discoveryResponse, response.Content)

      Return discoveryResponse
    End Function

    ''' <summary>
    ''' Used on failed requests to pick up the device's own error message from the response body.
    ''' </summary>
    Private Function GetJobErrorResponse(response As RestSharp.IRestResponse) As IP2JobErrorResponse
      Dim discoveryResponse As New IP2JobErrorResponse

      ObjectJsonHelper.ReadFromJson(discoveryResponse, response.Content)

      Return discoveryResponse
    End Function

    Private Function IsDiscoveryReady() As Boolean
      Return True
    End Function

    ''' <summary>
    ''' Flow: wait until ready, report 0 %, start the job, poll it to completion, then read the
    ''' final control-gear list. Cancellation tokens thrown before the polling stage reach the
    ''' generic Exception handler below.
    ''' </summary>
    Private Sub DiscoveryWorker(startParameters As IP2DaliControlGearDiscoveryRequestParameters, controlGearsInfo As IP2DaliControlGearInfoCollection)
      Dim discoveryResponse As New IP2DaliControlGearDiscoveryResponse

      Try
        ' Wait for IP discovery (all modules) to be ready.
        WaitForDiscoveryToBeReady(m_CancellationToken)

        ' Update discovery status.
        OnDiscoveryStateChanged(New DiscoveryStateChangedEventArgs With {.Percentage = 0, .State = DiscoveryState.InProgress})

        Dim discoveryRequest = CreateStartDiscoveryRequest(startParameters)
        m_CancellationToken.ThrowIfCancellationRequested()

        ' A non-success reply surfaces as RestRequestException, handled in the first Catch.
        Dim startResponse = Device.GetService(Of IRestCommunicationService)().SendRequest(discoveryRequest)
        discoveryResponse = GetStartDiscoveryResponse(startResponse)
        m_CancellationToken.ThrowIfCancellationRequested()

        ' WaitForDiscoveryToFinish handles its own cancellation and does not rethrow, so the final
        ' read below still runs after a stop during polling.
        WaitForDiscoveryToFinish(discoveryResponse.JobId.Value, controlGearsInfo)

        controlGearsInfo.ReadFromDevice(Device, m_ModuleId)

      Catch ex As RestRequestException
        ' A 404 means the module or the discovery service is missing, so a fixed message is
        ' reported instead of parsing the body.
        If ex.Response.StatusCode = Net.HttpStatusCode.NotFound Then
          Dim message = "Error discovering control gears: module not found or discovery not supported."

          Logger.Debug(message, ex)

          ' Update discovery status with error.
          OnErrorDetected(New DiscoveryErrorEventArgs With {.Message = message})
        Else
          Dim requestDescription = ex.Response.StatusDescription
          Dim deviceError = GetJobErrorResponse(ex.Response)
          ' Prefers the device's message. When it is empty, falls back to the HTTP status
          ' description, e.g. "Error discovering control gears: Bad Request.".
          Dim errorDescription = If(String.IsNullOrEmpty(deviceError.ErrorMessage.Value),
                                  $"Error discovering control gears: {requestDescription}.",
                                  deviceError.ErrorMessage.Value)

          Logger.Debug(errorDescription, ex)

          ' Update discovery status with error.
          OnErrorDetected(New DiscoveryErrorEventArgs With {.Message = errorDescription})
        End If

      Catch ex As Exception
        ' A NullReferenceException gets only the generic text. Any other exception has its message
        ' appended after a colon.
        Dim message = $"Unknown error discovering control gears{If(TypeOf ex Is NullReferenceException, String.Empty, ": " & ex.Message)}"

        Logger.Debug(message, ex)

        ' Update discovery status with error.
        OnErrorDetected(New DiscoveryErrorEventArgs With {.Message = message})

      Finally
        ' We're done here (whatever the status).
        OnDiscoveryStateChanged(New DiscoveryStateChangedEventArgs With {.Percentage = 100, .State = DiscoveryState.Idle})

      End Try
    End Sub

    ''' <summary>
    ''' Polls once a second until ready. Task.Delay with the token ends the wait early by throwing
    ''' when cancelled.
    ''' </summary>
    Private Sub WaitForDiscoveryToBeReady(cancellationToken As CancellationToken)
      Logger.Trace("WaitForDiscoveryToBeReady (start).")

      Try
        ' First check is synchronous (to avoid useless async stuff)
        Dim ready = IsDiscoveryReady()
        cancellationToken.ThrowIfCancellationRequested()

        While Not ready
          Logger.Trace("WaitForDiscoveryToBeReady (waiting).")

          ' Update discovery status.
          OnDiscoveryStateChanged(New DiscoveryStateChangedEventArgs With {.Percentage = 0, .State = DiscoveryState.InProgress})

          ' Pause for a while.
          System.Threading.Tasks.Task.Delay(1000, cancellationToken).GetAwaiter().GetResult()

          ' Check module(s) state.
          ready = IsDiscoveryReady()
          cancellationToken.ThrowIfCancellationRequested()
        End While
      Finally
        Logger.Trace("WaitForDiscoveryToBeReady (done).")
      End Try
    End Sub

    ''' <summary>
    ''' Reports the job's own Progress as the percentage on every poll, so listeners see e.g. 0, 35,
    ''' 80 before the final 100 % Idle from the worker.
    ''' </summary>
    Private Sub WaitForDiscoveryToFinish(jobId As String, controlGearsInfo As IP2DaliControlGearInfoCollection)
      Logger.Trace("WaitForDiscoveryToFinish (start).")

      Try
        Dim jobState = DirectCast(GetJobState(jobId), IP2JobState)
        m_CancellationToken.ThrowIfCancellationRequested()

        While jobState.Running.Value
          Logger.Trace("WaitForDiscoveryToFinish (waiting).")

          ' Update discovery status.
          OnDiscoveryStateChanged(New DiscoveryStateChangedEventArgs With {.Percentage = jobState.Progress.Value, .State = DiscoveryState.InProgress})

          ' Pause for a while.
          System.Threading.Tasks.Task.Delay(1000, m_CancellationToken).GetAwaiter().GetResult()

          ' Check state.
          jobState = DirectCast(GetJobState(jobId), IP2JobState)
          ' The state is fetched before the gear list is read, so each pass shows the gears found
          ' up to that state.
          m_CancellationToken.ThrowIfCancellationRequested()

          ' Get control gears information.
          controlGearsInfo.ReadFromDevice(Device, m_ModuleId)
          m_CancellationToken.ThrowIfCancellationRequested()
        End While

        ' Check result.
        If jobState.Status.Value = IP2JobStatus.Failed Then
          ' Raised only when the job ends with status Failed. GetJobState also produces that
          ' status when its request throws.
          Dim message = "Error discovering control gears: bad module configuration or communication failure."

          Logger.Debug(message)

          ' Update discovery status with error.
          OnErrorDetected(New DiscoveryErrorEventArgs With {.Message = message})

        End If

      Catch ex As OperationCanceledException
        ' Covers both ThrowIfCancellationRequested and a cancelled Task.Delay. The device job is
        ' asked to stop so it does not keep running after the local wait ends.
        Logger.Trace($"WaitForDevicesDiscoveryToFinish (canceled).")

        ' Before terminating cancel the job (if possible).
        TryStopJob(jobId)

      Finally
        Logger.Trace($"WaitForDevicesDiscoveryToFinish (done).")

      End Try
    End Sub

    Public Sub StopDiscovery()
      Logger.Trace("StopDiscovery (start)")

      CancelTask()

      Logger.Trace("StopDiscovery (done)")
    End Sub

    ''' <summary>
    ''' Sends a bodyless POST to the job's cancel path on API version 2.
    ''' </summary>
    Protected Overrides Sub StopJob(jobId As String)
      Dim request As New GenericPostRequest
      request.ApiVersions = New UInt32() {2}
      request.ResourcePath = String.Format(StopJobRestPath, jobId)

      Device.GetService(Of IRestCommunicationService).SendRequest(request)
    End Sub

    ''' <summary>
    ''' Never throws. Any request or parse failure returns a state with Progress 100 and Status
    ''' Failed, so the polling loop's result check reports an error.
    ''' </summary>
    Protected Overrides Function GetJobState(jobId As String) As BacnetIPJobState
      Dim jobState As New IP2JobState

      Try
        Dim response = Device.GetService(Of IRestCommunicationService).SendGetRequest(Of List(Of String))(String.Format(JobStateRestPath, jobId), 2)
        ObjectJsonHelper.ReadFromJson(jobState, response.Content)

        Logger.Debug($"GetJobState ID={jobId}: {jobState}")
      Catch ex As Exception
        jobState.Progress.Value = 100
        jobState.Status.Value = IP2JobStatus.Failed

        Logger.Debug($"GetJobState ID={jobId} Exception.", ex)
      End Try

      Return jobState
    End Function

#End Region

#Region "Custom Events Helpers"

    Private Sub OnDiscoveryStateChanged(e As DiscoveryStateChangedEventArgs)
      RaiseEvent DiscoveryStateChanged(Me, e)
    End Sub

    Private Sub OnErrorDetected(e As DiscoveryErrorEventArgs)
      RaiseEvent ErrorDetected(Me, e)
    End Sub

#End Region

  End Class

End Namespace
