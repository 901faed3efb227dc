' Asks the device to rebuild its BACnet object list, either at once through Rebuild or later
' through one background task started by RebuildAsync. The background task polls
' ShouldAsyncRebuild every 100 ms until the device is online, nothing has suspended rebuilding,
' and enough time has passed since the last resume and since the configuration writer was last
' seen busy. It then clears its own slot and sends the request. Rebuild cancels any pending
' background task first. All shared fields are guarded by locking the instance, which is also the
' monitor InternalRebuild takes through its Synchronized attribute.
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports System.Threading
Imports System.Threading.Tasks
Imports System.Runtime.CompilerServices
Imports Braretix.Network.Data.Bacnet.Services

Namespace Configuration.Bacnet
    Public Class BacnetDeviceObjectListRebuilder
        ''' <summary>
        ''' Minimum time after the most recent ResumeAsyncRebuild, or after construction, before a
        ''' background rebuild may fire.
        ''' </summary>
        Private Shared _RebuildDelay As TimeSpan = TimeSpan.FromSeconds(2)

        Public Shared ReadOnly Property RebuildDelay As TimeSpan
            Get
                Return _RebuildDelay
            End Get
        End Property
        ''' <summary>
        ''' Quiet period required after the configuration writer was last seen busy before a
        ''' background rebuild may fire.
        ''' </summary>
        Private Shared _BusyCheckDelay As TimeSpan = TimeSpan.FromSeconds(1)

        Public Shared ReadOnly Property BusyCheckDelay As TimeSpan
            Get
                Return _BusyCheckDelay
            End Get
        End Property
        ''' <summary>
        ''' Nesting depth of SuspendAsyncRebuild calls; any nonzero value blocks background
        ''' rebuilds.
        ''' </summary>
        Private m_SuspendCount As Integer = 0
        Private m_LastResumeTimeStamp As DateTime = DateTime.Now
        ''' <summary>
        ''' Last time ShouldAsyncRebuild found the configuration writer busy. It starts at
        ''' construction time, so the first background rebuild also waits at least BusyCheckDelay.
        ''' </summary>
        Private m_LastBusyCheckTimeStamp = DateTime.Now

        ''' <summary>
        ''' Source and task of the pending background rebuild; ReleaseTask sets both to Nothing
        ''' together.
        ''' </summary>
        Private m_CancellationTokenSource As CancellationTokenSource
        Private m_Task As System.Threading.Tasks.Task

        Private m_Logger As NLog.Logger = NLog.LogManager.GetLogger(Logging.LoggerNameProvider.Synchronization)
        Public ReadOnly Property Platform As Platform
        Public Sub New(ByVal ownerPlatform As Platform)
            _Platform = ownerPlatform
        End Sub

        ''' <summary>
        ''' Returns the pending task if there is one, so repeated RebuildAsync calls before the wait
        ''' ends all share a single rebuild.
        ''' </summary>
        Private Function CreateTask() As System.Threading.Tasks.Task
            SyncLock Me
                ' Check if a task is already running (or is about to be cancelled)
                If m_Task IsNot Nothing Then
                    Return m_Task
                End If

                Dim ctSource = New CancellationTokenSource()
                Dim ct = ctSource.Token
                ' The token is also given to Task.Run, so a cancel before the task starts means
                ' the delegate never runs. Releasing the slot before sending lets a later
                ' RebuildAsync start a fresh wait rather than be handed this task, which is
                ' already past its last cancellation check.
                Dim rebuildTask = System.Threading.Tasks.Task.Run(
                    Sub()
                        ' Wait for traffic on the bus to reach a reasonable level
                        WaitBeforeAsyncRebuild(ct)
                        ' Now that we've waited, it is save to release this task and allow new tasks to be created
                        ' (even though we can't cancel the current one anymore)
                        ReleaseTask(False)
                        'Trigger rebuild
                        InternalRebuild(False)
                    End Sub, ct)
                ' Runs however the task ends, including cancellation or an exception. After the
                ' early ReleaseTask, the slot may already hold a newer task, so it is cleared only
                ' if it still refers to this one.
                rebuildTask.ContinueWith(Sub()
                                             SyncLock Me
                                                 ctSource.Dispose()
                                                 If m_Task Is rebuildTask Then
                                                     ReleaseTask(False)
                                                 Else
                                                     ' Task has been replaced by a new task, do not release
                                                 End If

                                             End SyncLock
                                         End Sub)

                m_CancellationTokenSource = ctSource
                m_Task = rebuildTask

                Return rebuildTask
            End SyncLock
        End Function

        Private Sub CancelTask()
            CancelTask(TimeSpan.Zero)
        End Sub

        ''' <summary>
        ''' Requests cancellation. With a positive timeout, it then waits for the task to end. It
        ''' returns True only if the task finished within the timeout. It returns False if nothing
        ''' is pending, the timeout is zero, or the wait times out or throws because the task ended
        ''' by cancellation or fault.
        ''' </summary>
        Private Function CancelTask(ByVal waitTimeout As TimeSpan) As Boolean

            SyncLock Me

                If m_CancellationTokenSource IsNot Nothing Then

                    If Not m_CancellationTokenSource.IsCancellationRequested Then
                        m_CancellationTokenSource.Cancel()
                    End If

                    If waitTimeout.TotalMilliseconds > 0 Then
                        Try
                            If m_Task.Wait(waitTimeout) Then
                                Return True
                            End If
                        Catch ex As Exception
                            ' If any exception occurs while waiting (typically, wait timeout or 
                            ' cancellation), just ignore
                        End Try
                    End If
                End If

                Return False
            End SyncLock
        End Function

        ''' <summary>
        ''' Forgets the pending task, optionally cancelling it first; the source is disposed by the
        ''' task's continuation, not here.
        ''' </summary>
        Private Sub ReleaseTask(ByVal cancelPending As Boolean)
            SyncLock Me
                If cancelPending Then
                    CancelTask()
                End If
                m_CancellationTokenSource = Nothing
                m_Task = Nothing
            End SyncLock
        End Sub

        Public Function Rebuild() As Boolean
            Return Rebuild(BacnetDeviceAsyncConfigurationHelper.DefaultConfigurationProcessingTimeout)
        End Function

        ''' <summary>
        ''' A zero timeout skips the readiness wait. Otherwise the method returns False without
        ''' sending anything if the device has not finished processing its configuration in time.
        ''' </summary>
        Public Function Rebuild(ByVal configurationProcessingTimeout As TimeSpan) As Boolean
            ' Cancel pending asynchronous rebuilds
            ReleaseTask(True)

            If configurationProcessingTimeout.TotalMilliseconds <> 0 Then
                ' Wait for the device to be ready
                If Not DirectCast(Platform, BacnetPlatform).ConfigurationWriter.WaitForConfigurationToBeProcessed(configurationProcessingTimeout) Then
                    Return False
                End If
            End If

            ' Rebuild synchronously
            InternalRebuild(True)

            Return True
        End Function

        <MethodImpl(MethodImplOptions.Synchronized)>
        Private Sub InternalRebuild(ByVal waitForCompletion As Boolean)
            m_Logger.Info("Rebuilding device object list...")

            Platform.Device.GetService(Of IBacnetService).SendPrivateData(BacnetPrivateDataType.RebuildObjectList, New Byte() {})
            If waitForCompletion AndAlso DirectCast(Platform, BacnetPlatform).ConfigurationWriter.IsConfigurationProcessedAsynchronously Then
                DirectCast(Platform, BacnetPlatform).ConfigurationWriter.WaitForConfigurationToBeProcessed()
            End If
        End Sub

        Public Function RebuildAsync() As System.Threading.Tasks.Task
            Return CreateTask()
        End Function

        Public Sub CancelAsyncRebuild()
            CancelTask()
        End Sub

        Public Function CancelAsyncRebuild(ByVal waitTimeout As TimeSpan) As Boolean
            Return CancelTask(waitTimeout)
        End Function

        Private Sub WaitBeforeAsyncRebuild(ByVal cancellationToken As CancellationToken)
            ' A cancel at any point ends the task through an exception, so InternalRebuild is
            ' never reached.
            cancellationToken.ThrowIfCancellationRequested()
            While Not ShouldAsyncRebuild()
                System.Threading.Tasks.Task.Delay(100, cancellationToken).Wait()
                cancellationToken.ThrowIfCancellationRequested()
            End While
        End Sub

        Private Function ShouldAsyncRebuild() As Boolean
            SyncLock Me
                ' Do not rebuild while (temporarily) suspended
                If m_SuspendCount Then
                    Return False
                End If

                ' Do not rebuild until enough time has passed after last release
                Dim currentTimeStamp As DateTime = DateTime.Now
                ' Example: resumed at 12.5 s, checked at 14.0 s; 1.5 s is below the 2 s
                ' RebuildDelay, so the check fails until 14.5 s.
                If currentTimeStamp.Subtract(m_LastResumeTimeStamp) < RebuildDelay Then
                    Return False
                End If

                ' Do not rebuild until line has been quiet for some time
                If DateTime.Now.Subtract(m_LastBusyCheckTimeStamp) < BusyCheckDelay Then
                    Return False
                End If

                ' Do not rebuild if network is offline
                If Not Platform.DeviceIsOnline Then
                    Return False
                End If

                ' Do not rebuild if configuration is being processed
                If DirectCast(Platform, BacnetPlatform).ConfigurationWriter.IsBusyProcessingConfiguration Then
                    ' Restarts the quiet window, so after the writer goes idle at least
                    ' BusyCheckDelay must pass before a rebuild.
                    m_LastBusyCheckTimeStamp = DateTime.Now
                    Return False
                End If

                Return True
            End SyncLock
        End Function

        Public Sub SuspendAsyncRebuild()
            SyncLock Me
                m_SuspendCount += 1
            End SyncLock
        End Sub

        Public Sub ResumeAsyncRebuild()
            SyncLock Me
                ' An unbalanced resume throws, which keeps the count from going negative.
                If m_SuspendCount < 1 Then
                    Throw New InvalidOperationException("Cannot resume an unsuspended operation")
                End If

                m_SuspendCount -= 1
                ' Each resume restarts the RebuildDelay window, even when the count is still above
                ' zero.
                m_LastResumeTimeStamp = DateTime.Now
            End SyncLock
        End Sub

    End Class
End Namespace
