Imports System.IO
Imports Braretix.Gpl.Model.Logging
Imports NLog
Imports Braretix.Gpl.Model.Compilation
Imports System.ComponentModel

Namespace Configuration
  ''' <summary>
  ''' Represents an object used to synchronize two <see cref="ResourceManager"/>.
  ''' </summary>
  Public MustInherit Class SynchronizationManager

#Region "Members"
    Private m_Platform As Platforms.Platform
    Private m_ResourceManager As ResourceManager
    Private m_Tasks As New List(Of SynchronizationTaskInfo)
    Private m_Direction As SynchronizationDirection = SynchronizationDirection.DownloadToDevice
    ''' <summary>
    ''' Defaults to False, so the first failed task stops every later task that is not marked
    ''' MustRun.
    ''' </summary>
    Private m_ContinueOnError As Boolean

    Private m_Parameters As New SynchronizationParameterCollection
    Private m_Log As Logger = LogManager.GetLogger(LoggerNameProvider.Synchronization)
    Private m_CompileResult As CompilationOutput

#End Region

#Region "Properties"
    Public ReadOnly Property Platform() As Platforms.Platform
      Get
        Return m_Platform
      End Get
    End Property
    ''' <summary>
    ''' Gets the tasks that must be achieved as part of the synchronization process.
    ''' </summary>
    Public ReadOnly Property Tasks() As List(Of SynchronizationTaskInfo)
      Get
        Return m_Tasks
      End Get
    End Property
    ''' <summary>
    ''' Gets the <see cref="ResourceManager"/> that is used to gather 
    ''' informations about the resources.
    ''' </summary>
    Public ReadOnly Property ResourceManager() As ResourceManager
      Get
        Return m_ResourceManager
      End Get
    End Property
    ''' <summary>
    ''' Specifies if the synchronization is from the device to configuration, 
    ''' or from the configuration to the device.
    ''' </summary>
    Public Property Direction() As SynchronizationDirection
      Get
        Return m_Direction
      End Get
      Set(ByVal value As SynchronizationDirection)
        m_Direction = value
      End Set
    End Property
    ''' <summary>
    ''' Specifies if the synchronization process must continue even if a task fail.
    ''' </summary>
    Public Property ContinueOnError() As Boolean
      Get
        Return m_ContinueOnError
      End Get
      Set(ByVal value As Boolean)
        m_ContinueOnError = value
      End Set
    End Property
    ''' <summary>
    ''' Gets the parameters needed to process the synchronization.
    ''' </summary>
    Public ReadOnly Property Parameters() As SynchronizationParameterCollection
      Get
        Return m_Parameters
      End Get
    End Property
    ''' <summary>
    ''' True if the synchronization manager manages the compilation.
    ''' </summary>
    ''' <remarks>
    ''' If True, the synchronization framework will let the synchronization manager manage the compilation.
    ''' If False, the project is compiled before performing the synchronization.
    ''' </remarks>
    Public Overridable ReadOnly Property ManagesProjectCompilation() As Boolean
      Get
        Return False
      End Get
    End Property
    ''' <summary>
    ''' True if the synchronization manager manages the saving of the project.
    ''' </summary>
    Public Overridable ReadOnly Property ManagesProjectSave() As Boolean
      Get
        Return False
      End Get
    End Property
    Public Overridable ReadOnly Property SupportsUploadOperations() As Boolean
      Get
        Return True
      End Get
    End Property
    ''' <summary>
    ''' The result of the compilation if the manager supports compilation management.
    ''' </summary>
    Public ReadOnly Property CompilationResult() As CompilationOutput
      Get
        Return m_CompileResult
      End Get
    End Property
#End Region

#Region "Events"
    Public Event SynchronizationStarted(ByVal sender As Object, ByVal e As EventArgs)
    Public Event SynchronizationFinished(ByVal sender As Object, ByVal e As EventArgs)
    Public Event SynchronizationTaskRunning(ByVal sender As Object, ByVal e As SynchronizationTaskRunningEventArgs)
    Public Event SynchronizationTaskRun(ByVal sender As Object, ByVal e As SynchronizationTaskRunEventArgs)
#End Region

    ''' <summary>
    ''' Allows to initialize the tasks that must be achieved as part of the synchronization.
    ''' </summary>
    Public MustOverride Sub InitializeTasks()

    Protected Sub New(ByVal platform As Platforms.Platform, ByVal resourceManager As ResourceManager)
      m_Platform = platform
      m_ResourceManager = resourceManager
    End Sub

    Protected Overridable Sub OnSynchronizationStarted(ByVal e As EventArgs)
      RaiseEvent SynchronizationStarted(Me, e)
    End Sub

    Protected Overridable Sub OnSynchronizationFinished(ByVal e As EventArgs)
      RaiseEvent SynchronizationFinished(Me, e)
    End Sub

    Protected Overridable Sub OnSynchronizationTaskRunning(ByVal e As SynchronizationTaskRunningEventArgs)
      RaiseEvent SynchronizationTaskRunning(Me, e)
    End Sub

    Protected Overridable Sub OnSynchronizationTaskRun(ByVal e As SynchronizationTaskRunEventArgs)
      RaiseEvent SynchronizationTaskRun(Me, e)
    End Sub
#Region "Public API"
    ''' <summary>
    ''' Sets the <see cref="ResourceManager"/> used to gather information about the resources.
    ''' </summary>
    ''' <param name="manager">The new <see cref="ResourceManager"/> to use.</param>
    Public Sub SetResourceManager(ByVal manager As ResourceManager)
      m_ResourceManager = manager
    End Sub
    ''' <summary>
    ''' Initiates the synchronization process.
    ''' </summary>
    Public Sub Run()
      ' Raises SynchronizationStarted, then runs the tasks in list order. A handler that throws
      ' stops the run, and SynchronizationFinished is then not raised.
      OnSynchronizationStarted(EventArgs.Empty)
      m_Log.Trace("Beginning synchronization on device '{0}'", Me.Platform.Device.Path)

      Dim runningArgs As SynchronizationTaskRunningEventArgs
      Dim fatalErrorOccured As Boolean
      ' A skipped task raises no events and its RunResult is left untouched, so it keeps Success
      ' False and HasBeenRun False.
      For Each syncTask As SynchronizationTaskInfo In m_Tasks
        ' fatalErrorOccured is never cleared. Once a task has failed, every later non-MustRun task
        ' is skipped, even if a MustRun task in between succeeds.
        If fatalErrorOccured AndAlso Not syncTask.MustRun Then
          m_Log.Trace("Skipped task '{0}'...", syncTask.TaskName)
        Else
          m_Log.Trace("Running task '{0}'...", syncTask.TaskName)

          runningArgs = New SynchronizationTaskRunningEventArgs(syncTask)
          Me.OnSynchronizationTaskRunning(runningArgs)
          ' Cancelling does not count as a failure. fatalErrorOccured is unchanged, Success stays
          ' False, and SynchronizationTaskRun is not raised for this task.
          If runningArgs.Cancel Then
            m_Log.Trace("Task '{0}' has been cancelled.", syncTask.TaskName)
            syncTask.RunResult.CancelledByUser = True
          Else
            ' If the running is not cancelled
            syncTask.RunResult.AppendLineToLog(String.Format("Running ""{0}""", syncTask.TaskName), True)
            ' Task exceptions are caught so the loop always reaches the next task. Whether to keep
            ' running is decided below from Success.
            Try
              syncTask.RunTask(Me)

              syncTask.RunResult.AppendLineToLog(String.Format("""{0}"" has been run successfully", syncTask.TaskName), True)
              ' Success is set only when the callback returns normally. A task with a Nothing
              ' callback also ends up here, because RunTask returns without invoking anything.
              syncTask.RunResult.Success = True

              m_Log.Trace("Task '{0}' has been run successfully.", syncTask.TaskName)
            Catch ex As Exception
              syncTask.RunResult.AppendLineToLog(String.Format("Error occured: {0}", ex.Message), True, "-->")
              syncTask.RunResult.ErrorMessage = ex.Message
              syncTask.RunResult.Exception = ex
              syncTask.RunResult.Success = False

              ' A compilation failure keeps its compiler output in Data, so SynchronizationTaskRun
              ' listeners can show it.
              If TypeOf ex Is CompilationException Then
                syncTask.RunResult.Data = DirectCast(ex, CompilationException).CompilationOutput
              End If

              m_Log.Log(LogLevel.Error, String.Format("The synchronization task '{0}' failed. The error was: {1}", syncTask.TaskName, ex.Message), ex)
            End Try

            ' Raised after both success and failure, before fatalErrorOccured is updated.
            Me.OnSynchronizationTaskRun(New SynchronizationTaskRunEventArgs(syncTask))
            ' With ContinueOnError True, a failure never stops later tasks.
            If Not syncTask.RunResult.Success AndAlso Not m_ContinueOnError Then
              fatalErrorOccured = True
            End If
          End If
        End If
      Next

      m_Log.Trace("Finished synchronization on device '{0}'", Me.Platform.Device.Path)
      OnSynchronizationFinished(EventArgs.Empty)
    End Sub
#End Region

#Region "Protected API"
    ''' <summary>
    ''' Matches the task callback shape (manager, task). The exception it throws is caught by Run
    ''' and recorded as this task's failure.
    ''' </summary>
    Protected Overridable Sub VerifyDeviceState(ByVal manager As SynchronizationManager, ByVal syncTask As SynchronizationTaskInfo)
      If Not Me.Platform.IsDeviceCurrentlyOnline() Then
        Throw New InvalidOperationException("The device must be online to perform the synchronization.")
      End If
    End Sub

    ''' <summary>
    ''' Appends to the end of Tasks, so it guards only the tasks added after this call in
    ''' InitializeTasks.
    ''' </summary>
    Protected Sub AddDeviceStateVerificationTask()
      Me.Tasks.Add(New SynchronizationTaskInfo("Verify device state", AddressOf Me.VerifyDeviceState))
    End Sub

    Protected Sub AddParameter(ByVal parameter As SynchronizationParameter)
      m_Parameters.Add(parameter)
      ' Adding the same parameter twice subscribes OnParameterChanged twice.
      AddHandler parameter.ParameterChanged, AddressOf Me.OnParameterChanged
    End Sub
#End Region

    Public Function GetParameterValue(ByVal name As String) As Object
      ' A missing parameter reads as False rather than Nothing, which suits flag parameters.
      Return GetParameterValue(name, False)
    End Function

    Public Function GetParameterValue(ByVal name As String, ByVal defaultValue As Object) As Object
      Dim parameter As SynchronizationParameter = Me.Parameters(name)
      ' Only a missing name yields defaultValue. A parameter whose Value is Nothing returns
      ' Nothing.
      If (parameter Is Nothing) Then
        Return defaultValue
      End If
      Return parameter.Value
    End Function

    ''' <summary>
    ''' True when any parameter has every requested option bit set and a value that converts to
    ''' True. For example, options 6 (binary 110) match a request of 2 (binary 010).
    ''' </summary>
    Public Function IsParameterOptionSupported(ByVal parameterOption As SynchronizationParameterOption) As Boolean
      ' We returns true if one parameter with the supplied option is not null and the value is true
      For Each parameter As SynchronizationParameter In Me.Parameters
        ' CBool(Nothing) is False, and a value that cannot be converted throws
        ' InvalidCastException. A parameterOption of zero matches every parameter.
        If CBool(parameter.Value) AndAlso (parameter.Options And parameterOption) = parameterOption Then
          Return True
        End If
      Next

      Return False
    End Function

    Public Sub SetCompilationResult(ByVal value As CompilationOutput)
      m_CompileResult = value
    End Sub

    ''' <summary>
    ''' Empty hook for derived managers, called for each parameter registered through AddParameter.
    ''' </summary>
    Protected Overridable Sub OnParameterChanged(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

  End Class


End Namespace
