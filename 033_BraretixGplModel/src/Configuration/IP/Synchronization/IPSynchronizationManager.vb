' Drives synchronization between a project and an IP device over BACnet, in both directions:
' downloading configuration, compiled program and values, and uploading configuration and
' priority-16 values back into the project. The constructor registers named parameters, and the
' property getters look them up by the same keys. InitializeTasks turns the parameter values into
' an ordered task list, and the base manager runs each task with itself as the manager.
' PrepareProject is always inserted first, because it may swap in a cloned project and records the
' resource manager that SaveProject later compares against. UpdateDeviceConfiguration stores
' compilation output in a field that UpdateDeviceProgram reads later in the same sequence.
Imports System.Collections.Generic
Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Gpl.Model.Compilation.IP
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Logging
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Shared.Properties
Imports System.Threading
Imports System.Linq
Imports System

Namespace Configuration.IP.Synchronization
    Public Class IPSynchronizationManager
        Inherits SynchronizationManager

        ''' <summary>
        ''' The logger name is the synchronization logger name with ".IP" appended, so IP-specific
        ''' messages can be filtered separately.
        ''' </summary>
        Private m_Logger As NLog.Logger = NLog.LogManager.GetLogger(LoggerNameProvider.Synchronization & ".IP")
        ''' <summary>
        ''' Holds the resource manager in use when PrepareProject ran, before any clone was swapped
        ''' in; SaveProject compares it with the current one to tell whether a clone was made.
        ''' </summary>
        Private m_OriginalResourceManager As ResourceManager
        ''' <summary>
        ''' Compilation output that UpdateDeviceConfiguration produces and UpdateDeviceProgram
        ''' reuses; it stays Nothing until a configuration update has run.
        ''' </summary>
        Private m_CompilationOutput As IPOutput

        ''' <summary>
        ''' Returning True marks compilation as handled by this manager's own tasks, which compile
        ''' in UpdateDeviceConfiguration and UpdateDeviceProgram.
        ''' </summary>
        Public Overrides ReadOnly Property ManagesProjectCompilation As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Returning True marks saving as handled by this manager, through the SaveProject task
        ''' that InitializeTasks schedules.
        ''' </summary>
        Public Overrides ReadOnly Property ManagesProjectSave As Boolean
            Get
                Return True
            End Get
        End Property


        ''' <summary>
        ''' Each parameter property looks up the entry the constructor registered under the same
        ''' string key, so a key must be renamed in both places at once.
        ''' </summary>
        Public ReadOnly Property DownloadConfigurationParameter As SynchronizationParameter
            Get
                Return Parameters("DownloadConfiguration")
            End Get
        End Property

        Public ReadOnly Property CompileCodeAndSendToDeviceParameter As SynchronizationParameter
            Get
                Return Parameters("CompileCodeAndSendToDevice")
            End Get
        End Property

        Public ReadOnly Property WriteGeneralValuesParameter As SynchronizationParameter
            Get
                Return Parameters("WriteGeneralValues")
            End Get
        End Property

        Public ReadOnly Property WriteControllerSpecificValuesParameter As SynchronizationParameter
            Get
                Return Parameters("WriteControllerSpecificValues")
            End Get
        End Property

        Public ReadOnly Property WriteControllerSpecificConfigurationParameter As SynchronizationParameter
            Get
                Return Parameters("WriteControllerSpecificConfiguration")
            End Get
        End Property

        Public ReadOnly Property KeepDeviceSpecificConfigurationParameter As SynchronizationParameter
            Get
                Return Parameters("KeepDeviceSpecificConfiguration")
            End Get
        End Property

        Public ReadOnly Property SendSchedulesParameter As SynchronizationParameter
            Get
                Return Parameters("SendSchedules")
            End Get
        End Property

        Public ReadOnly Property ResetPersistencyParameter As SynchronizationParameter
            Get
                Return Parameters("ResetPersistency")
            End Get
        End Property

        Public ReadOnly Property ClearObjectValuesParameter As SynchronizationParameter
            Get
                Return Parameters("ClearObjectValues")
            End Get
        End Property

        Public ReadOnly Property RebootControllerParameter As SynchronizationParameter
            Get
                Return Parameters("RebootController")
            End Get
        End Property

        Public ReadOnly Property UploadConfigurationParameter As SynchronizationParameter
            Get
                Return Parameters("UploadConfiguration")
            End Get
        End Property

        Public ReadOnly Property UploadNonControllerSpecificParameter As SynchronizationParameter
            Get
                Return Parameters("UploadNonControllerSpecific")
            End Get
        End Property

        Public ReadOnly Property UploadControllerSpecificParameter As SynchronizationParameter
            Get
                Return Parameters("UploadControllerSpecific")
            End Get
        End Property

        Public ReadOnly Property EnvysionDataTreeOverrideParameter As SynchronizationParameter
            Get
                Return Parameters("EnvysionDataTreeOverride")
            End Get
        End Property

        ''' <summary>
        ''' Returning True reports upload support, which matches the three UploadFromDevice
        ''' parameters registered in the constructor.
        ''' </summary>
        Public Overrides ReadOnly Property SupportsUploadOperations As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' This manager's project's default resource manager (before preparing project synchro task)
        ''' </summary>
        Public ReadOnly Property OriginalResourceManager As ResourceManager
            Get
                Return m_OriginalResourceManager
            End Get
        End Property
        ''' <summary>
        ''' When True, SaveProject applies controller-specific data even if PrepareProject did not
        ''' clone the project.
        ''' </summary>
        Public Property ForceApplyControllerSpecificData As Boolean = False

        ''' <summary>
        ''' Registers every parameter with a key, a label, a default value and option flags; flags
        ''' that include RequiresSavingProject mark the download options that change the project and
        ''' so need the save task.
        ''' </summary>
        Public Sub New(platform As Platform, resourceManager As ResourceManager)
            MyBase.New(platform, resourceManager)

            Me.AddParameter(New SynchronizationParameter("DownloadConfiguration", "Project's Configuration", True, SynchronizationParameterOption.Standard Or SynchronizationParameterOption.RequiresSavingProject))
            Me.AddParameter(New SynchronizationParameter("EnvysionDataTreeOverride", "Force ECLYPSE Designer data tree override", False, SynchronizationParameterOption.Standard))
            Me.AddParameter(New SynchronizationParameter("SendSchedules", "Send schedule's configuration", False, SynchronizationParameterOption.Standard))
            Me.AddParameter(New SynchronizationParameter("WriteGeneralValues", "Reinitialize non-controller specific values", False, SynchronizationParameterOption.Standard Or SynchronizationParameterOption.RequiresSavingProject))
            Me.AddParameter(New SynchronizationParameter("WriteControllerSpecificValues", "Reinitialize controller specific values", False, SynchronizationParameterOption.Standard Or SynchronizationParameterOption.RequiresSavingProject))
            Me.AddParameter(New SynchronizationParameter("WriteControllerSpecificConfiguration", "Reinitialize controller specific configurations (Network objects, EnOcean)", False, SynchronizationParameterOption.Standard Or SynchronizationParameterOption.RequiresSavingProject))
            Me.AddParameter(New SynchronizationParameter("ResetPersistency", "Reinitialize persistency", False, SynchronizationParameterOption.Standard))
            Me.AddParameter(New SynchronizationParameter("ClearObjectValues", "Clear object's values and overrides", False, SynchronizationParameterOption.Standard))
            Me.AddParameter(New SynchronizationParameter("CompileCodeAndSendToDevice", "Compile code and send it to device", True, SynchronizationParameterOption.Standard Or SynchronizationParameterOption.RequiresSavingProject))
            Me.AddParameter(New SynchronizationParameter("RebootController", "Reboot controller", False, SynchronizationParameterOption.Standard))

            Me.AddParameter(New SynchronizationParameter("UploadConfiguration", "Upload configuration values from device", True, SynchronizationParameterOption.Standard))
            Me.AddParameter(New SynchronizationParameter("UploadNonControllerSpecific", "Update default value of non-controller specific values from priority 16", True, SynchronizationParameterOption.Standard))
            Me.AddParameter(New SynchronizationParameter("UploadControllerSpecific", "Update default value of controller specific values from priority 16", True, SynchronizationParameterOption.Standard))

            ' Direction groups the parameters, so download options and upload options can be told
            ' apart per operation.
            Me.DownloadConfigurationParameter.Direction = SynchronizationDirection.DownloadToDevice
            Me.WriteGeneralValuesParameter.Direction = SynchronizationDirection.DownloadToDevice
            Me.WriteControllerSpecificValuesParameter.Direction = SynchronizationDirection.DownloadToDevice
            Me.WriteControllerSpecificConfigurationParameter.Direction = SynchronizationDirection.DownloadToDevice
            Me.ResetPersistencyParameter.Direction = SynchronizationDirection.DownloadToDevice
            Me.SendSchedulesParameter.Direction = SynchronizationDirection.DownloadToDevice
            Me.EnvysionDataTreeOverrideParameter.Direction = SynchronizationDirection.DownloadToDevice
            Me.ClearObjectValuesParameter.Direction = SynchronizationDirection.DownloadToDevice
            Me.RebootControllerParameter.Direction = SynchronizationDirection.DownloadToDevice
            Me.CompileCodeAndSendToDeviceParameter.Direction = SynchronizationDirection.DownloadToDevice

            Me.UploadConfigurationParameter.Direction = SynchronizationDirection.UploadFromDevice
            Me.UploadNonControllerSpecificParameter.Direction = SynchronizationDirection.UploadFromDevice
            Me.UploadControllerSpecificParameter.Direction = SynchronizationDirection.UploadFromDevice

            ' These two are registered with True and then reset here, so uploading priority-16
            ' values is off until the user turns it on; UploadConfiguration keeps its True
            ' default.
            Me.UploadNonControllerSpecificParameter.Value = False
            Me.UploadControllerSpecificParameter.Value = False

        End Sub

        ''' <summary>
        ''' Keeps the dependent options in step: when DownloadConfiguration is True, the
        ''' tree-override and schedule options become effective, and otherwise they are not;
        ''' UpdateDeviceConfiguration reads them through GetEffectiveValue.
        ''' </summary>
        Protected Overrides Sub OnParameterChanged(sender As Object, e As EventArgs)
            MyBase.OnParameterChanged(sender, e)

            If sender Is DownloadConfigurationParameter Then
                Me.EnvysionDataTreeOverrideParameter.Effective = (DownloadConfigurationParameter.Value = True)
                Me.SendSchedulesParameter.Effective = (DownloadConfigurationParameter.Value = True)
            End If
        End Sub

        ''' <summary>
        ''' Builds the task list in run order: stop program, configuration download, value resets,
        ''' persistency reset, clearing, the uploads, wait for processing, program download, upload
        ''' save, the platform's own tasks, restart, then reboot. Every task except the save tasks
        ''' depends only on its parameter value, not on Direction. The preparation task is inserted
        ''' at index 0 last, so it always runs first.
        ''' </summary>
        Public Overrides Sub InitializeTasks()

            ' The pre-download save runs before anything touches the device, and only when the
            ' base manager reports that an option requiring a saved project is supported.
            If Me.Direction = SynchronizationDirection.DownloadToDevice AndAlso Me.IsParameterOptionSupported(SynchronizationParameterOption.RequiresSavingProject) Then
                Me.Tasks.Add(New SynchronizationTaskInfo("Save project to database", AddressOf SaveProject))
            End If

            If CType(Me.CompileCodeAndSendToDeviceParameter.Value, Boolean) Then
                ' Stopping the program first means the configuration and program are replaced
                ' while the program is not running; RestartProgram near the end of the list undoes
                ' this.
                Me.Tasks.Add(New SynchronizationTaskInfo("Stopping device program", AddressOf StopProgram))
            End If

            If CType(Me.DownloadConfigurationParameter.Value, Boolean) Then
                Me.Tasks.Add(New SynchronizationTaskInfo("Updating device configuration", AddressOf UpdateDeviceConfiguration))
            End If

            If CType(Me.WriteGeneralValuesParameter.Value, Boolean) Then
                Me.Tasks.Add(New SynchronizationTaskInfo("Reinitializing non-controller specific values", AddressOf ReinitializeGeneralValues))
            End If

            If CType(Me.WriteControllerSpecificValuesParameter.Value, Boolean) Then
                Me.Tasks.Add(New SynchronizationTaskInfo("Reinitializing controller specific values", AddressOf ReinitializeControllerSpecificValues))
            End If

            If CType(Me.ResetPersistencyParameter.Value, Boolean) Then
                Me.Tasks.Add(New SynchronizationTaskInfo("Reinitializing persistent data", AddressOf ResetPersistency))
            End If

            If CType(Me.ClearObjectValuesParameter.Value, Boolean) Then
                Me.Tasks.Add(New SynchronizationTaskInfo("Clearing object's values and overrides", AddressOf ClearObjectValues))
            End If

            If CType(Me.UploadConfigurationParameter.Value, Boolean) Then
                Me.Tasks.Add(New SynchronizationTaskInfo("Updating configuration from current device values", AddressOf OnUploadConfiguration))
            End If

            If CType(Me.UploadNonControllerSpecificParameter.Value, Boolean) Then
                Me.Tasks.Add(New SynchronizationTaskInfo("Updating default value of non-controller specific values", AddressOf OnUploadNonControllerSpecificValues))
            End If

            If CType(Me.UploadControllerSpecificParameter.Value, Boolean) Then
                Me.Tasks.Add(New SynchronizationTaskInfo("Updating default value of controller specific values", AddressOf OnUploadControllerSpecificValues))
            End If

            If CType(Me.DownloadConfigurationParameter.Value, Boolean) Then
                ' This wait is placed after the value and upload tasks and before the program
                ' download, so the device is still processing the new configuration while those
                ' tasks run, and the new program is sent only after that processing is done or has
                ' timed out.
                Me.Tasks.Add(New SynchronizationTaskInfo("Waiting for configuration to be processed", AddressOf WaitOnConfigurationToBeProcessed))
            End If

            If CType(Me.CompileCodeAndSendToDeviceParameter.Value, Boolean) Then
                Me.Tasks.Add(New SynchronizationTaskInfo("Updating device program", AddressOf UpdateDeviceProgram))
            End If

            If Me.Direction = SynchronizationDirection.UploadFromDevice Then
                ' For uploads the save comes after all upload tasks, so values read from the
                ' device are stored in the project.
                Me.Tasks.Add(New SynchronizationTaskInfo("Save project to database", AddressOf SaveProject))
            End If

            ' The IP platform adds its own tasks here, after the download and upload work but
            ' before the restart and reboot tasks.
            DirectCast(Me.Platform, Platforms.IP.IPPlatform).InitializeSynchronizationTasks(Me)

            ' If device program has been reloaded then restart it.
            If CType(Me.CompileCodeAndSendToDeviceParameter.Value, Boolean) Then
                ' The restart task is flagged MustRun so that it is marked to run alongside the
                ' StopProgram task that the same parameter scheduled.
                Me.Tasks.Add(New SynchronizationTaskInfo("Restarting the program", AddressOf RestartProgram) With {
                    .MustRun = True
                })
            End If

            If CType(Me.RebootControllerParameter.Value, Boolean) Then
                Me.Tasks.Add(New SynchronizationTaskInfo("Reboot controller", AddressOf RebootController))
            End If

            ' Inserted at position 0 after all other tasks are added, so PrepareProject runs
            ' before SaveProject needs OriginalResourceManager.
            Me.Tasks.Insert(0, New SynchronizationTaskInfo("Preparing project", AddressOf PrepareProject))

        End Sub

        ''' <summary>
        ''' Waits for the device to finish processing a downloaded configuration by polling the
        ''' graphics service once a second.
        ''' </summary>
        Private Sub WaitOnConfigurationToBeProcessed([Manager] As SynchronizationManager, syncTask As SynchronizationTaskInfo)

            Dim gfxService As IGfxService
            gfxService = Me.Platform.Device.GetService(Of IGfxService)()

            ' Gives the device one second before the first poll.
            Thread.Sleep(1000)

            ' This holds the start time; the loop measures elapsed time against it.
            Dim maxWaitingDate As Date = Date.Now
            m_Logger.Info("Waiting for the configuration to be processsed by the device...")
            While gfxService.IsUpdatingConfiguration()
                Thread.Sleep(1000)
                ' After more than 300 seconds the method logs at Trace level and returns normally,
                ' so a slow device does not fail the synchronization; for example, a poll still
                ' reporting busy at 301 seconds ends the wait.
                If (Date.Now.Subtract(maxWaitingDate).TotalSeconds > 300) Then
                    m_Logger.Trace("Device taking too much time to load the new configuration, continue the process...")
                    Return
                End If
            End While
        End Sub

        ''' <summary>
        ''' Records the current resource manager and, when the project is bound to a different
        ''' platform object than this manager's, swaps in a clone bound to this platform so the
        ''' original project is not changed.
        ''' </summary>
        Private Sub PrepareProject([Manager] As SynchronizationManager, syncTask As SynchronizationTaskInfo)
            Me.m_OriginalResourceManager = [Manager].ResourceManager

            ' ReferenceEquals compares object identity, so an equal but separate platform instance
            ' still causes a clone.
            If Not Object.ReferenceEquals(Me.ResourceManager.Project.DevicePlatform, Me.Platform) Then
                Dim clone As Project
                clone = DirectCast([Manager].ResourceManager.Project.Clone(), Project)
                clone.SetDevicePlatform(Me.Platform)
                ' After this call the manager's ResourceManager is the clone's, which no longer
                ' matches OriginalResourceManager; SaveProject relies on that difference.
                [Manager].SetResourceManager(clone.ResourceManager)
            End If
        End Sub

#Region "Platform operations"

        ''' <summary>
        ''' Saves the project in the working resource manager. updateOnly is True when no clone was
        ''' made; the third argument passes it on to the platform's save.
        ''' </summary>
        Private Sub SaveProject([Manager] As SynchronizationManager, syncTask As SynchronizationTaskInfo)
            Dim updateOnly As Boolean = (Me.OriginalResourceManager Is Me.ResourceManager)
            ' Controller-specific data is applied only to a cloned project or when
            ' ForceApplyControllerSpecificData is set.
            If Not updateOnly OrElse Me.ForceApplyControllerSpecificData Then
                Dim applyControllerSpecificData As Boolean = True

                'if download: only apply controller specific data if no override
                If Me.Direction = SynchronizationDirection.DownloadToDevice Then
                    ' On download, controller-specific data is applied only when
                    ' controller-specific configuration is not being reinitialized. For example,
                    ' with that option checked, the flag becomes False and the project's own
                    ' configuration is kept. On upload the flag stays True.
                    applyControllerSpecificData = Not Me.WriteControllerSpecificConfigurationParameter.Value
                End If

                If applyControllerSpecificData Then
                    DirectCast([Manager].Platform, Platforms.IP.IPPlatform).ApplyControllerSpecificDataToProject([Manager].ResourceManager.Project)
                End If
            End If

            [Manager].Platform.SaveProject([Manager].ResourceManager.Project, False, updateOnly)
        End Sub

        ''' <summary>
        ''' Builds a synchronizer for the working project, marks resource types to be sent in full,
        ''' analyzes the program and configuration, pushes the result to the device and keeps the
        ''' compilation output for UpdateDeviceProgram.
        ''' </summary>
        Private Sub UpdateDeviceConfiguration([Manager] As SynchronizationManager, syncTask As SynchronizationTaskInfo)

            Dim configurationUpdater As New IPConfigurationSynchronizer(Me.Platform, [Manager].ResourceManager.Project)

            ' envysion: needs to overwrite all resources of type LogicalTreeResource (resources type configuration.Tree)
            If CType(Me.EnvysionDataTreeOverrideParameter.GetEffectiveValue(False), Boolean) Then
                ' The tree override applies only while DownloadConfiguration keeps this option
                ' effective; the False argument is passed to GetEffectiveValue as the fallback.
                configurationUpdater.ForcesOverrideResource(GetType(LogicalTreeResource))
            End If

            'Schedules: Force sending all calendar and schedule resource
            If CType(Me.SendSchedulesParameter.GetEffectiveValue(False), Boolean) Then
                ' Both schedule and calendar resources are forced together so that the device
                ' receives the full set.
                configurationUpdater.ForcesOverrideResource(GetType(BacnetIPScheduleResource))
                configurationUpdater.ForcesOverrideResource(GetType(BacnetIPCalendarResource))
            End If


            ' The exception filter swallows a CompilationException only when program download is
            ' not effective, so bad code does not block a configuration-only download; when the
            ' program is going to the device, the error propagates and fails the task.
            Try
                configurationUpdater.AnalyzeProgramCode()
            Catch ex As CompilationException When Not Me.CompileCodeAndSendToDeviceParameter.GetEffectiveValue(False)
            End Try


            configurationUpdater.AnalyzeConfiguration()
            configurationUpdater.UpdateDevice()

            ' Stored for UpdateDeviceProgram, which runs later in the same task sequence.
            Me.m_CompilationOutput = configurationUpdater.CompilationOutput
        End Sub

        ''' <summary>
        ''' Reuses the compilation output stored by UpdateDeviceConfiguration; if that task did not
        ''' run in this sequence, the field holds its earlier value, which is Nothing on first use.
        ''' </summary>
        Private Sub UpdateDeviceProgram([Manager] As SynchronizationManager, syncTask As SynchronizationTaskInfo)

            Dim configurationUpdater As New IPConfigurationSynchronizer(Me.Platform, [Manager].ResourceManager.Project, Me.m_CompilationOutput)


            If configurationUpdater.IncludeCompilationOutput Then
                configurationUpdater.AnalyzeProgramCode()
                configurationUpdater.UpdateDeviceProgram()

                [Manager].SetCompilationResult(configurationUpdater.CompilationOutput)
            End If
        End Sub

        ''' <summary>
        ''' Each program operation builds a new synchronizer, so these tasks share no state beyond
        ''' the working project.
        ''' </summary>
        Private Sub StopProgram([Manager] As SynchronizationManager, syncTask As SynchronizationTaskInfo)

            Dim configurationUpdater As New IPConfigurationSynchronizer(Me.Platform, [Manager].ResourceManager.Project)
            configurationUpdater.StopProgram()
        End Sub

        Private Sub RestartProgram([Manager] As SynchronizationManager, syncTask As SynchronizationTaskInfo)

            Dim configurationUpdater As New IPConfigurationSynchronizer(Me.Platform, [Manager].ResourceManager.Project)
            configurationUpdater.RestartProgram()
        End Sub


        Private Sub ReinitializeGeneralValues([Manager] As SynchronizationManager, syncTask As SynchronizationTaskInfo)
            ReinitializeValues([Manager], syncTask, False)
        End Sub

        Private Sub ReinitializeControllerSpecificValues([Manager] As SynchronizationManager, syncTask As SynchronizationTaskInfo)
            ReinitializeValues([Manager], syncTask, True)
        End Sub

        ''' <summary>
        ''' Resets present values on the device at priority 16 for value resources whose
        ''' ControllerSpecific flag equals controllerSpecific.
        ''' </summary>
        Private Sub ReinitializeValues([Manager] As SynchronizationManager, syncTask As SynchronizationTaskInfo, controllerSpecific As Boolean)
            Dim valuesRes As List(Of BacnetIPObjectValueResource) = Me.ResourceManager.GetResources(Of BacnetIPObjectValueResource)(True)

            ' RemoveAll keeps only the resources whose ControllerSpecific value matches the
            ' requested kind; for example, False keeps the non-controller-specific ones.
            valuesRes.RemoveAll(
                Function(resource)
                    Return resource.ControllerSpecific.Value <> controllerSpecific
                End Function)

            Dim objectPropertyValues As New List(Of Tuple(Of ObjectPropertyReference, Integer, Object))

            For Each res As BacnetIPObjectValueResource In valuesRes
                ' Each entry writes Nothing (a BACnet null) to PresentValue at priority 16, which
                ' relinquishes that priority slot on the device.
                objectPropertyValues.Add(New Tuple(Of ObjectPropertyReference, Integer, Object)(New ObjectPropertyReference(res.GetObjectIdentifier(), PropertyIdentifier.PresentValue), 16, Nothing))
            Next

            ' No write request is made when no resource matched.
            If objectPropertyValues.Count > 0 Then
                Me.Platform.Device.GetService(Of IBacnetService)().WriteObjectProperties(objectPropertyValues)

            End If
        End Sub

        ''' <summary>
        ''' Asks the device's graphics service to reset its persistent data.
        ''' </summary>
        Private Sub ResetPersistency([Manager] As SynchronizationManager, syncTask As SynchronizationTaskInfo)
            Me.Platform.Device.GetService(Of IGfxService)().ResetPersistency()
        End Sub


        ''' <summary>
        ''' Clear value/overrides
        ''' </summary>
        Private Sub ClearObjectValues([Manager] As SynchronizationManager, syncTask As SynchronizationTaskInfo)
            ' Call the service to remove values from the platform
            Me.Platform.Device.GetService(Of IGfxService)().ClearObjectValuesAndOverrides()
        End Sub
#End Region

#Region "Upload"

        ''' <summary>
        ''' Reads configuration back from the device for each resource the analyzer reports as
        ''' different, with tree, schedule and calendar types forced into the analysis.
        ''' </summary>
        Private Sub OnUploadConfiguration([Manager] As SynchronizationManager, syncTask As SynchronizationTaskInfo)

            Dim configAnalyzer As IPConfigurationAnalyzer
            configAnalyzer = New IPConfigurationAnalyzer(Me.Platform, Me.ResourceManager.Project)
            ' Compilation output is excluded because only configuration is being read back.
            configAnalyzer.IncludeCompilationOutput = False
            configAnalyzer.ForceOverrideResourceTypes.Add(GetType(LogicalTreeResource))
            configAnalyzer.ForceOverrideResourceTypes.Add(GetType(BacnetIPScheduleResource))
            configAnalyzer.ForceOverrideResourceTypes.Add(GetType(BacnetIPCalendarResource))

            syncTask.RunResult.AppendLineToLog("Analyzing configuration...")
            configAnalyzer.AnalyzeConfiguration()

            ' Pluralizes the count: 1 gives "1 file", 3 gives "3 files".
            syncTask.RunResult.AppendLineToLog(String.Format("Analysis completed, {0} file{1} to update.", configAnalyzer.ConfigurationEntriesToUpdate.Count, If(configAnalyzer.ConfigurationEntriesToUpdate.Count = 1, "", "s")))

            Dim resourcesUpdated As New List(Of AdvancedConfigurableResource)

            For Each fileEntry As IDeviceFileEntry In configAnalyzer.ConfigurationEntriesToUpdate
                ' Several file entries can belong to one resource, so each resource is read only
                ' once; entries with no resource are skipped.
                If fileEntry.Resource Is Nothing OrElse resourcesUpdated.Contains(fileEntry.Resource) Then
                    Continue For
                End If

                resourcesUpdated.Add(fileEntry.Resource)
                ' A failure on one resource is logged and fails the task, so the project is not
                ' saved with partial configuration.
                Try
                    fileEntry.Resource.ReadConfigurationFromDevice(Me.Platform)
                Catch ex As Exception
                    m_Logger.Error(String.Format("Error while updating resource {0}: ", DirectCast(fileEntry.Resource, ResourceUsageInfo).Name), ex)
                    syncTask.RunResult.AppendLineToLog(String.Format("ERROR: Error while updating resource '{0}': {1}", DirectCast(fileEntry.Resource, ResourceUsageInfo).Name, ex.Message), True)
                    ' Throw rethrows the original exception after logging, and the loop stops at
                    ' the first failing resource.
                    Throw
                End Try
            Next
        End Sub

        Private Sub OnUploadNonControllerSpecificValues([Manager] As SynchronizationManager, syncTask As SynchronizationTaskInfo)
            UploadValues([Manager], syncTask, False)
        End Sub

        Private Sub OnUploadControllerSpecificValues([Manager] As SynchronizationManager, syncTask As SynchronizationTaskInfo)
            UploadValues([Manager], syncTask, True)
        End Sub

        ''' <summary>
        ''' Reads the priority arrays of value resources with the matching ControllerSpecific flag
        ''' and Persist16 set, then updates project defaults from the priority-16 values.
        ''' </summary>
        Private Sub UploadValues([Manager] As SynchronizationManager, syncTask As SynchronizationTaskInfo, controllerSpecific As Boolean)
            Dim valuesRes As IEnumerable(Of BacnetIPObjectValueResource) = Me.ResourceManager.GetResources(Of BacnetIPObjectValueResource)(True).Where(Function(res) res.ControllerSpecific.Value = controllerSpecific AndAlso res.Persist16.Value)
            Dim objectReferences As New List(Of ObjectPropertyReference)
            Dim stringMatching As New Dictionary(Of Integer, BacnetIPObjectValueResource)

            Dim readValues As Dictionary(Of ObjectPropertyReference, Object)

            For Each resource As BacnetIPObjectValueResource In valuesRes
                objectReferences.Add(New ObjectPropertyReference(resource.GetObjectIdentifier(), PropertyIdentifier.PriorityArray))
                ' The dictionary is keyed by the object identifier as an integer, so responses can
                ' be matched back to resources; Add throws if two resources share an identifier.
                stringMatching.Add(CInt(resource.GetObjectIdentifier().ToUInt32()), resource)
            Next

            ' A single read request fetches every selected object's priority array, keyed by
            ' property reference.
            readValues = Me.Platform.Device.GetService(Of IBacnetService)().ReadObjectProperties(objectReferences)

            UpdateProjectAndDeviceWithValues(syncTask, stringMatching, readValues)
        End Sub

        ''' <summary>
        ''' For each read result, updates the resource's DefaultValue from priority 16 when it
        ''' differs, then writes all changed defaults back to the device.
        ''' </summary>
        Private Sub UpdateProjectAndDeviceWithValues(syncTask As SynchronizationTaskInfo, resources As Dictionary(Of Integer, BacnetIPObjectValueResource), objectValues As Dictionary(Of ObjectPropertyReference, Object))

            Dim resourcesToWriteBack As New List(Of BacnetIPObjectResource)()

            Dim res As BacnetIPObjectValueResource


            For Each kvp As KeyValuePair(Of ObjectPropertyReference, Object) In objectValues
                res = Nothing
                ' Results whose object identifier matches no selected resource are skipped.
                If resources.TryGetValue(CInt(kvp.Key.ObjectIdentifier.ToUInt32()), res) Then
                    ' An error result is logged for that object only, and the loop continues with
                    ' the others.
                    If TypeOf kvp.Value Is [Error] Then
                        syncTask.RunResult.AppendLineToLog(String.Format("ERROR: Error while reading priority array 16 of object '{0}': {1}", res.Name, DirectCast(kvp.Value, [Error]).ErrorCode.Value.ToString()), True)
                    ElseIf TypeOf kvp.Value Is PriorityArray Then
                        ' Update default value
                        Dim newValue As Object = DirectCast(kvp.Value, PriorityArray).Priorities(15).GetEffectiveValueProperty().Value
                        Dim previousValue As Object = res.Properties("DefaultValue").Value

                        If TypeOf previousValue Is Boolean Then
                            ' A Boolean default is converted to 1 or 0 so that it compares
                            ' numerically with the value read from the device.
                            previousValue = Convert.ToInt32(previousValue)
                        End If

                        ' A Nothing value at priority 16, meaning an empty slot, leaves the
                        ' default unchanged; otherwise the late-bound comparison decides whether
                        ' the project is updated.
                        If newValue IsNot Nothing AndAlso newValue <> previousValue Then
                            res.Properties("DefaultValue").Value = newValue
                            res.Properties("DefaultValue").Save()
                            ' Only changed resources are queued, so the device is written only for
                            ' defaults that moved.
                            resourcesToWriteBack.Add(res)

                            syncTask.RunResult.AppendLineToLog(String.Format("Updating default value of object '{0}' to value {1}.", res.Name, newValue), True)
                        End If
                    End If
                End If
            Next

            ' Called even when nothing changed, with an empty list in that case.
            WriteDefaultValuesToDevice(resourcesToWriteBack)
        End Sub

        ''' <summary>
        ''' Send the default values of the specified resources to the device
        ''' Values are sent to device's app
        ''' </summary>
        Private Sub WriteDefaultValuesToDevice(resourcesToWriteBack As List(Of BacnetIPObjectResource))
            Dim objectsValuesToSend As New List(Of Tuple(Of ObjectPropertyReference, Integer, Object))()
            Dim res As BacnetIPObjectValueResource

            For Each BacnetIPResource As BacnetIPObjectResource In resourcesToWriteBack
                ' The cast holds because UpdateProjectAndDeviceWithValues only queues
                ' BacnetIPObjectValueResource instances.
                res = DirectCast(BacnetIPResource, BacnetIPObjectValueResource)
                ' Defaults are written to the RelinquishDefault property, which the device uses
                ' when no priority slot is set.
                Dim defaultValueRef As New ObjectPropertyReference(res.GetObjectIdentifier(), PropertyIdentifier.RelinquishDefault)

                ' Select Case True takes the first matching type; resources of any other type send
                ' nothing.
                Select Case True
                    Case TypeOf res Is BacnetIPAnalogValueResource
                        ' Each tuple carries -1 in the priority position, and the analog value is
                        ' sent as a Single.
                        objectsValuesToSend.Add(New Tuple(Of ObjectPropertyReference, Integer, Object)(defaultValueRef, -1, DirectCast(DirectCast(res, BacnetIPAnalogValueResource).DefaultValue, GenericProperty(Of Single)).Value))
                    Case TypeOf res Is BacnetIPBinaryValueResource
                        ' The Boolean default maps to ACTIVE for True and INACTIVE for False.
                        objectsValuesToSend.Add(New Tuple(Of ObjectPropertyReference, Integer, Object)(defaultValueRef, -1, If(DirectCast(res, BacnetIPBinaryValueResource).DefaultValue.Value, BinaryPV.ACTIVE, BinaryPV.INACTIVE)))
                    Case TypeOf res Is BacnetIPMultiStateValueResource
                        ' The multistate default is converted to UInteger before sending.
                        objectsValuesToSend.Add(New Tuple(Of ObjectPropertyReference, Integer, Object)(defaultValueRef, -1, CType(DirectCast(res, BacnetIPMultiStateValueResource).DefaultValue.Value, UInteger)))
                End Select
            Next

            ' All queued defaults go to the device in one write request.
            Me.Platform.Device.GetService(Of IBacnetService)().WriteObjectProperties(objectsValuesToSend)
        End Sub

#End Region

        Private Sub RebootController([Manager] As SynchronizationManager, syncTask As SynchronizationTaskInfo)
            ' Requests a BACnet cold-start reinitialization, passing String.Empty as the second
            ' argument; it is the last task InitializeTasks adds.
            Me.Platform.Device.GetService(Of IBacnetService)().Reinitialize(ReinitializationState.coldstart, String.Empty)
        End Sub

    End Class
End Namespace
