Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Gpl.Model.Compilation.IP2
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Logging
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Platforms.IP2.Rest
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Network.Data.Rest.Services.V2.IP
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports NLog

Namespace Configuration.IP2.Synchronization

''' <summary>
''' Defines the IP2 synchronization manager
''' </summary>
Public Class IP2SynchronizationManager
    Inherits SynchronizationManager

#Region "Attributes"

    ''' <summary>
    ''' The current logger
    ''' </summary>
    Private ReadOnly m_Logger As Logger = LogManager.GetLogger(LoggerNameProvider.Synchronization & ".IP2")

    ''' <summary>
    ''' The user original resource manager
    ''' </summary>
    Private m_OriginalResourceManager As ResourceManager

    ''' <summary>
    ''' The current compilation output
    ''' </summary>
    Private m_CompilationOutput As IP2Output
#End Region

#Region "Properties"

    ''' <summary>
    ''' Indicates if the manager manages project compilation or not
    ''' </summary>
    Public Overrides ReadOnly Property ManagesProjectCompilation() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Indicates if the manager manages project save or not
    ''' </summary>
    Public Overrides ReadOnly Property ManagesProjectSave() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Gets the first synchronization parameter
    ''' </summary>
    Public ReadOnly Property FirstSynchronizationParameter() As SynchronizationParameter
        Get
            ' Each key must match a name registered in the constructor.
            Return Parameters("FirstSynchronization")
        End Get
    End Property

    ''' <summary>
    ''' Gets the 'DownloadConfiguration' parameter
    ''' </summary>
    Public ReadOnly Property DownloadConfigurationParameter() As SynchronizationParameter
        Get
            Return Parameters("DownloadConfiguration")
        End Get
    End Property

    ''' <summary>
    ''' Gets the 'CompileCodeAndSendToDevice' parameter
    ''' </summary>
    Public ReadOnly Property CompileCodeAndSendToDeviceParameter() As SynchronizationParameter
        Get
            Return Parameters("CompileCodeAndSendToDevice")
        End Get
    End Property

    ''' <summary>
    ''' Gets the 'WriteGeneralValues' parameter
    ''' </summary>
    Public ReadOnly Property WriteGeneralValuesParameter() As SynchronizationParameter
        Get
            Return Parameters("WriteGeneralValues")
        End Get
    End Property

    ''' <summary>
    ''' Gets the 'WriteControllerSpecificValues' parameter
    ''' </summary>
    Public ReadOnly Property WriteControllerSpecificValuesParameter() As SynchronizationParameter
        Get
            Return Parameters("WriteControllerSpecificValues")
        End Get
    End Property

    ''' <summary>
    ''' Gets the 'WriteControllerSpecificConfiguration' parameter
    ''' </summary>
    Public ReadOnly Property WriteControllerSpecificConfigurationParameter() As SynchronizationParameter
        Get
            Return Parameters("WriteControllerSpecificConfiguration")
        End Get
    End Property

    ''' <summary>
    ''' Gets the 'SendSchedules' parameter
    ''' </summary>
    Public ReadOnly Property SendSchedulesParameter() As SynchronizationParameter
        Get
            Return Parameters("SendSchedules")
        End Get
    End Property

    ''' <summary>
    ''' Gets the 'ResetPersistency' parameter
    ''' </summary>
    Public ReadOnly Property ResetPersistencyParameter() As SynchronizationParameter
        Get
            Return Parameters("ResetPersistency")
        End Get
    End Property

    ''' <summary>
    ''' Gets the 'ReleaseEmergencyOverridesValues' parameter
    ''' </summary>
    Public ReadOnly Property ReleaseEmergencyOverridesValuesParameter() As SynchronizationParameter
        Get
            Return Parameters("ReleaseEmergencyOverridesValues")
        End Get
    End Property

    ''' <summary>
    ''' Gets the 'ReleaseOverridesValues' parameter
    ''' </summary>
    Public ReadOnly Property ReleaseOverridesValuesParameter() As SynchronizationParameter
        Get
            Return Parameters("ReleaseOverridesValues")
        End Get
    End Property

    ''' <summary>
    ''' Gets the 'ClearObjectValues' parameter
    ''' </summary>
    Public ReadOnly Property ClearObjectValuesParameter() As SynchronizationParameter
        Get
            Return Parameters("ClearObjectValues")
        End Get
    End Property

    ''' <summary>
    ''' Gets the 'RebootController' parameter
    ''' </summary>
    Public ReadOnly Property RebootControllerParameter() As SynchronizationParameter
        Get
            Return Parameters("RebootController")
        End Get
    End Property

    ''' <summary>
    ''' Gets the 'UploadConfiguration' parameter
    ''' </summary>
    Public ReadOnly Property UploadConfigurationParameter() As SynchronizationParameter
        Get
            Return Parameters("UploadConfiguration")
        End Get
    End Property

    ''' <summary>
    ''' Gets the 'UploadNonControllerSpecific' parameter
    ''' </summary>
    Public ReadOnly Property UploadNonControllerSpecificParameter() As SynchronizationParameter
        Get
            Return Parameters("UploadNonControllerSpecific")
        End Get
    End Property

    ''' <summary>
    ''' Gets the 'UploadControllerSpecific' parameter
    ''' </summary>
    Public ReadOnly Property UploadControllerSpecificParameter() As SynchronizationParameter
        Get
            Return Parameters("UploadControllerSpecific")
        End Get
    End Property

    ''' <summary>
    ''' Gets the original resource manager
    ''' </summary>
    Public ReadOnly Property OriginalResourceManager() As ResourceManager
        Get
            Return m_OriginalResourceManager
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets if the controller specific data should be applied to the project or not
    ''' </summary>
    Public Property ForceApplyControllerSpecificData() As Boolean = False

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Creates a new IP2 synchronization manager
    ''' </summary>
    ''' <param name="platform">The platform to synchronize</param>
    ''' <param name="resourceManager">The resource manager</param>
    Public Sub New(platform As Platform, resourceManager As ResourceManager)
        ' The base constructor must run first, because the parameters are added to its collection.
        MyBase.New(platform, resourceManager)

        'Add the parameters
        MyBase.AddParameter(New SynchronizationParameter("FirstSynchronization", "First synchronization", False, SynchronizationParameterOption.None))
        ' SaveInKeepSymbolNames is only given to options that change project content.
        ' InitializeTasks checks that option to decide on the early save.
        MyBase.AddParameter(New SynchronizationParameter("DownloadConfiguration", "Project's configuration", True, SynchronizationParameterOption.Persistent Or SynchronizationParameterOption.SaveInKeepSymbolNames))
        MyBase.AddParameter(New SynchronizationParameter("SendSchedules", "Force schedule's and calendar's configuration override", False, SynchronizationParameterOption.Persistent))
        MyBase.AddParameter(New SynchronizationParameter("WriteGeneralValues", "Reinitialize non-controller specific values", False, SynchronizationParameterOption.Persistent Or SynchronizationParameterOption.SaveInKeepSymbolNames))
        MyBase.AddParameter(New SynchronizationParameter("WriteControllerSpecificValues", "Reinitialize controller specific values", False, SynchronizationParameterOption.Persistent Or SynchronizationParameterOption.SaveInKeepSymbolNames))
        MyBase.AddParameter(New SynchronizationParameter("WriteControllerSpecificConfiguration", "Reinitialize controller specific configurations (Network objects)", False, SynchronizationParameterOption.Persistent Or SynchronizationParameterOption.SaveInKeepSymbolNames))
        MyBase.AddParameter(New SynchronizationParameter("ResetPersistency", "Reinitialize persistency", False, SynchronizationParameterOption.Persistent))
        MyBase.AddParameter(New SynchronizationParameter("ReleaseEmergencyOverridesValues", "Release emergency overrides (Priority 1)", False, SynchronizationParameterOption.Persistent))
        MyBase.AddParameter(New SynchronizationParameter("ReleaseOverridesValues", "Release overrides (Priority 8 + out of service)", False, SynchronizationParameterOption.Persistent))
        MyBase.AddParameter(New SynchronizationParameter("ClearObjectValues", "Clear object’s values (All priorities + out of service)", False, SynchronizationParameterOption.Persistent))
        MyBase.AddParameter(New SynchronizationParameter("CompileCodeAndSendToDevice", "Compile code and send it to device", True, SynchronizationParameterOption.Persistent Or SynchronizationParameterOption.SaveInKeepSymbolNames))
        MyBase.AddParameter(New SynchronizationParameter("RebootController", "Reboot controller", False, SynchronizationParameterOption.Persistent))
        MyBase.AddParameter(New SynchronizationParameter("UploadConfiguration", "Upload configuration values from device", True, SynchronizationParameterOption.Persistent))
        MyBase.AddParameter(New SynchronizationParameter("UploadNonControllerSpecific", "Update default value of non-controller specific values from priority 16", True, SynchronizationParameterOption.Persistent))
        MyBase.AddParameter(New SynchronizationParameter("UploadControllerSpecific", "Update default value of controller specific values from priority 16", True, SynchronizationParameterOption.Persistent))

        'Set the parameters direction
        FirstSynchronizationParameter.Direction = SynchronizationDirection.DownloadToDevice
        ' Directions split the options between writing to the device and reading from it. The
        ' early and late project saves depend on the manager's direction.
        DownloadConfigurationParameter.Direction = SynchronizationDirection.DownloadToDevice
        WriteGeneralValuesParameter.Direction = SynchronizationDirection.DownloadToDevice
        WriteControllerSpecificValuesParameter.Direction = SynchronizationDirection.DownloadToDevice
        WriteControllerSpecificConfigurationParameter.Direction = SynchronizationDirection.DownloadToDevice
        ResetPersistencyParameter.Direction = SynchronizationDirection.DownloadToDevice
        SendSchedulesParameter.Direction = SynchronizationDirection.DownloadToDevice
        ReleaseEmergencyOverridesValuesParameter.Direction = SynchronizationDirection.DownloadToDevice
        ReleaseOverridesValuesParameter.Direction = SynchronizationDirection.DownloadToDevice
        ClearObjectValuesParameter.Direction = SynchronizationDirection.DownloadToDevice
        RebootControllerParameter.Direction = SynchronizationDirection.DownloadToDevice
        CompileCodeAndSendToDeviceParameter.Direction = SynchronizationDirection.DownloadToDevice
        UploadConfigurationParameter.Direction = SynchronizationDirection.UploadFromDevice
        UploadNonControllerSpecificParameter.Direction = SynchronizationDirection.UploadFromDevice
        UploadControllerSpecificParameter.Direction = SynchronizationDirection.UploadFromDevice

        'Values uploads are not selected by default
        UploadNonControllerSpecificParameter.Value = False
        UploadControllerSpecificParameter.Value = False
    End Sub

#End Region

#Region "SynchronizationManager"

    ''' <summary>
    ''' Raised when a parameter has been changed
    ''' </summary>
    ''' <param name="sender">The object which sent the event</param>
    ''' <param name="e">The event data</param>
    Protected Overrides Sub OnParameterChanged(sender As Object, e As EventArgs)
        'Base changed
        MyBase.OnParameterChanged(sender, e)

        'Special 'First synchronization' handling
        If sender Is FirstSynchronizationParameter Then
            ' Forcing a first synchronization sets every write option to True and marks it
            ' non-effective. Clearing it restores effectiveness but leaves the values at True.
            If FirstSynchronizationParameter.Value = True Then
                'If first synchronization is forced, then force all settings
                DownloadConfigurationParameter.Value = True
                DownloadConfigurationParameter.Effective = False
                SendSchedulesParameter.Value = True
                SendSchedulesParameter.Effective = False
                WriteGeneralValuesParameter.Value = True
                WriteGeneralValuesParameter.Effective = False
                WriteControllerSpecificValuesParameter.Value = True
                WriteControllerSpecificValuesParameter.Effective = False
                WriteControllerSpecificConfigurationParameter.Value = True
                WriteControllerSpecificConfigurationParameter.Effective = False
                ResetPersistencyParameter.Value = True
                ResetPersistencyParameter.Effective = False
                ReleaseEmergencyOverridesValuesParameter.Value = True
                ReleaseEmergencyOverridesValuesParameter.Effective = False
                ReleaseOverridesValuesParameter.Value = True
                ReleaseOverridesValuesParameter.Effective = False
                ClearObjectValuesParameter.Value = True
                ClearObjectValuesParameter.Effective = False
                CompileCodeAndSendToDeviceParameter.Value = True
                CompileCodeAndSendToDeviceParameter.Effective = False
            Else
                'Set sotware behavior
                DownloadConfigurationParameter.Effective = True
                SendSchedulesParameter.Effective = True
                WriteGeneralValuesParameter.Effective = True
                WriteControllerSpecificValuesParameter.Effective = True
                WriteControllerSpecificConfigurationParameter.Effective = True
                ResetPersistencyParameter.Effective = True
                ReleaseEmergencyOverridesValuesParameter.Effective = True
                ReleaseOverridesValuesParameter.Effective = True
                ClearObjectValuesParameter.Effective = True
                CompileCodeAndSendToDeviceParameter.Effective = True
            End If
        End If

        'Special 'DownloadConfiguration' handling
        If sender Is DownloadConfigurationParameter Then
            ' SendSchedules only matters when the configuration is downloaded, so its
            ' effectiveness follows DownloadConfiguration.
            SendSchedulesParameter.Effective = (DownloadConfigurationParameter.Value = True)
        End If

    End Sub

    ''' <summary>
    ''' Initializes the list of tasks
    ''' </summary>
    Public Overrides Sub InitializeTasks()

        'Do we save in the 'Keep symbols names' mode?
        If Me.Direction = SynchronizationDirection.DownloadToDevice AndAlso Me.IsParameterOptionSupported(SynchronizationParameterOption.SaveInKeepSymbolNames) Then
            ' Runs after PrepareProject, because that task is inserted at index 0 once all other
            ' tasks are queued. OriginalResourceManager is therefore set before SaveProject
            ' compares it.
            Tasks.Add(New SynchronizationTaskInfo("Save project to database", AddressOf Me.SaveProject))
        End If

        'Do we compile and restart the code?
        If CType(CompileCodeAndSendToDeviceParameter.Value, Boolean) Then
            ' The program is stopped before configuration, value resets and program update are
            ' written. RestartProgram at the end brings it back.
            Tasks.Add(New SynchronizationTaskInfo("Stopping device program", AddressOf StopProgram))
        End If

        'Do we update configuration?
        If CType(DownloadConfigurationParameter.Value, Boolean) Then
            ' Configuration is written before values are reset, overrides released and the program
            ' updated. The later tasks address objects that this step configures.
            Tasks.Add(New SynchronizationTaskInfo("Updating device configuration", AddressOf UpdateDeviceConfiguration))
        End If

        'Do we reinitialize data?
        If CType(WriteGeneralValuesParameter.Value, Boolean) Then
            Tasks.Add(New SynchronizationTaskInfo("Reinitializing non-controller specific values", AddressOf ReinitializeGeneralValues))
        End If

        If CType(WriteControllerSpecificValuesParameter.Value, Boolean) Then
            Tasks.Add(New SynchronizationTaskInfo("Reinitializing controller specific values", AddressOf ReinitializeControllerSpecificValues))
        End If

        ' Persistency and object clearing go through the REST service, while value and override
        ' resets use BACnet writes.
        If CType(ResetPersistencyParameter.Value, Boolean) Then
            Tasks.Add(New SynchronizationTaskInfo("Reinitializing persistent data", AddressOf ResetPersistency))
        End If

        If CType(ReleaseEmergencyOverridesValuesParameter.Value, Boolean) Then
            Tasks.Add(New SynchronizationTaskInfo("Releasing emergency overrides", AddressOf ReleaseEmergencyOverridesValues))
        End If

        If CType(ReleaseOverridesValuesParameter.Value, Boolean) Then
            Tasks.Add(New SynchronizationTaskInfo("Releasing overrides and out of service", AddressOf ReleaseOverridesValues))
        End If

        ' Clearing covers all priorities and out-of-service on the device side. The two release
        ' tasks above only touch priority 1, or priority 8 plus out-of-service.
        If CType(ClearObjectValuesParameter.Value, Boolean) Then
            Tasks.Add(New SynchronizationTaskInfo("Clearing object's values and overrides", AddressOf ClearObjectValues))
        End If

        'Do we upload the configuration?
        If CType(UploadConfigurationParameter.Value, Boolean) Then
            Tasks.Add(New SynchronizationTaskInfo("Updating configuration from current device values", AddressOf OnUploadConfiguration))
        End If

        ' Upload tasks run before the DeviceToProject save so the updated defaults are included in
        ' it.
        If CType(UploadNonControllerSpecificParameter.Value, Boolean) Then
            Tasks.Add(New SynchronizationTaskInfo("Updating default value of non-controller specific values", AddressOf OnUploadNonControllerSpecificValues))
        End If

        If CType(UploadControllerSpecificParameter.Value, Boolean) Then
            Tasks.Add(New SynchronizationTaskInfo("Updating default value of controller specific values", AddressOf OnUploadControllerSpecificValues))
        End If

        'Do we compile and restart the code?
        If CType(CompileCodeAndSendToDeviceParameter.Value, Boolean) Then
            ' Must stay after "Updating device configuration", because UpdateDeviceProgram reads
            ' the compilation output that the configuration task stores.
            Tasks.Add(New SynchronizationTaskInfo("Updating device program", AddressOf UpdateDeviceProgram))

        End If

        'Do we save in normal mode
        If Me.Direction = SynchronizationDirection.UploadFromDevice Then
            'Do we update the user's project?
            Tasks.Add(New SynchronizationTaskInfo("Save project to database", AddressOf Me.SaveProject))
        End If

        'Adds the platform specific tasks
        Dim currentPlatform As IP2Platform = Platform
        ' Platform specific tasks are appended after the save and before the program restart and
        ' reboot, so those two always come last.
        currentPlatform.InitializeSynchronizationTasks(Me)

        'Restart program
        If CType(CompileCodeAndSendToDeviceParameter.Value, Boolean) Then
            ' The only task here marked MustRun. It pairs with "Stopping device program", which is
            ' queued ahead of the configuration and value tasks whenever compile-and-send is
            ' selected.
            Tasks.Add(New SynchronizationTaskInfo("Restarting the program", AddressOf RestartProgram) With {.MustRun = True})
        End If

        'Do we reboot the controller?
        If CType(RebootControllerParameter.Value, Boolean) Then
            ' Queued after the restart so the controller reboots only once every other task has
            ' been queued ahead of it.
            Tasks.Add(New SynchronizationTaskInfo("Reboot controller", AddressOf RebootController))
        End If

        'Add the first sync task
        Tasks.Insert(0, New SynchronizationTaskInfo("Preparing project", AddressOf Me.PrepareProject))

    End Sub

#Region "Tasks"

    ''' <summary>
    ''' Prepares the project (specific for virtual device)
    ''' </summary>
    ''' <param name="manager">The synchronization manager</param>
    ''' <param name="syncTask">The current synchronization task</param>
    Private Sub PrepareProject(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo)
        'Save the original resource manager
        m_OriginalResourceManager = manager.ResourceManager

        'If the resource manager does not have the same platform
        If ResourceManager.Project.DevicePlatform IsNot Platform Then
            'Clone the project
            Dim newProject As Project = manager.ResourceManager.Project.Clone()

            'Set the new platform
            newProject.SetDevicePlatform(Platform)

            'Change the resource manager
            manager.SetResourceManager(newProject.ResourceManager)
        End If
    End Sub

    ''' <summary>
    ''' Saves the project
    ''' </summary>
    ''' <param name="manager">The synchronization manager</param>
    ''' <param name="syncTask">The current synchronization task</param>
    Private Sub SaveProject(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo)
        ' True only when PrepareProject kept the caller's resource manager. When the project was
        ' cloned for a different platform, the manager differs, and the save runs with
        ' keepSymbolNames False.
        Dim keepSymbolNames As Boolean = (OriginalResourceManager Is ResourceManager)
        ' Controller specific data is applied to the project only for a cloned project or when
        ' forced. In ProjectToDevice direction it is skipped if
        ' WriteControllerSpecificConfiguration is set, so the project's own network-object
        ' configuration is what gets saved.
        If (Not keepSymbolNames) OrElse ForceApplyControllerSpecificData Then
            'Initialize write controller specific data
            Dim writeControllerSpecificData As Boolean = True
            If Me.Direction = SynchronizationDirection.DownloadToDevice Then
                writeControllerSpecificData = Not CType(WriteControllerSpecificConfigurationParameter.Value, Boolean)
            End If
            If writeControllerSpecificData Then
                DirectCast(manager.Platform, IP2Platform).ApplyControllerSpecificDataToProject(manager.ResourceManager.Project)
            End If
        End If
        'Save the project to database
        manager.Platform.SaveProject(manager.ResourceManager.Project, False, keepSymbolNames)
    End Sub

    ''' <summary>
    ''' Updates the device's configuration
    ''' </summary>
    ''' <param name="manager">The synchronization manager</param>
    ''' <param name="syncTask">The current synchronization task</param>
    Private Sub UpdateDeviceConfiguration(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo)
        ' A new writer is created for each task. Only the compilation output is carried to the
        ' program update, through m_CompilationOutput.
        Dim writer = New IP2ConfigurationWriter(Platform, manager.ResourceManager.Project)

        'For schedules and calendars, we do not care of any priority/priority changes so force configuration overwrite
        If CType(SendSchedulesParameter.GetEffectiveValue(FirstSynchronizationParameter.Value), Boolean) Then
            writer.ForceResourceTypesOverwrite(GetType(IP2BacnetScheduleResource))
            writer.ForceResourceTypesOverwrite(GetType(IP2BacnetCalendarResource))
        End If

        ' A CompilationException is swallowed only when compile-and-send is not in effect,
        ' evaluated against the first-synchronization value. In that case the configuration is
        ' still analyzed and written without program code. When compilation is requested, the
        ' exception propagates and the configuration is not written.
        Try
            'Analyze code
            writer.AnalyzeProgramCode()
        Catch ex As CompilationException When Not CType(CompileCodeAndSendToDeviceParameter.GetEffectiveValue(FirstSynchronizationParameter.Value), Boolean)
        End Try

        'Analyze configuration
        writer.AnalyzeConfiguration()

        'Write configuration
        writer.UpdateConfiguration()

        'Save the compilation results to allow device program update
        m_CompilationOutput = writer.CompilationOutput
    End Sub

    Private Sub UpdateDeviceProgram(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo)
        'Create a device configuration writer
        Dim writer = New IP2ConfigurationWriter(Platform, manager.ResourceManager.Project, m_CompilationOutput)

        'Writes the program code only if any is available
        If writer.IncludeCompilationOutput Then
            'Analyze code
            writer.AnalyzeProgramCode()

            'Update program
            writer.UpdateProgramCode()

            'Save the compilation output
            manager.SetCompilationResult(CType(writer.CompilationOutput, Compilation.CompilationOutput))
        End If
    End Sub


    Private Sub StopProgram(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo)
        'Create a device configuration writer
        Dim writer = New IP2ConfigurationWriter(Platform, manager.ResourceManager.Project)

        'Stop program
        writer.StopProgram()
    End Sub

    Private Sub RestartProgram(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo)
        'Create a device configuration writer
        Dim writer = New IP2ConfigurationWriter(Platform, manager.ResourceManager.Project)

        'Restarts program
        writer.RestartProgram()
    End Sub

    ''' <summary>
    ''' Reinitializes non-controller specific values
    ''' </summary>
    ''' <param name="manager">The synchronization manager</param>
    ''' <param name="syncTask">The current syncrhonization task</param>
    Private Sub ReinitializeGeneralValues(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo)
        ReinitializeValues(manager, syncTask, False)
    End Sub

    ''' <summary>
    ''' Reinitializes controller specific values
    ''' </summary>
    ''' <param name="manager">The synchronization manager</param>
    ''' <param name="syncTask">The current syncrhonization task</param>
    Private Sub ReinitializeControllerSpecificValues(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo)
        ReinitializeValues(manager, syncTask, True)
    End Sub

    ''' <summary>
    ''' Boolean overload: it releases priority 16 of object value resources, selected by their
    ''' controller-specific flag.
    ''' </summary>
    Private Sub ReinitializeValues(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo, controllerSpecific As Boolean)
        Dim bacnetResources As List(Of BacnetIPObjectValueResource) = Me.ResourceManager.GetResources(Of BacnetIPObjectValueResource)(True)
        ' Keeps only resources whose ControllerSpecific flag equals the requested one. General and
        ' controller specific values are reset by separate tasks.
        bacnetResources.RemoveAll(Function(resource) Not (resource.ControllerSpecific.Value = controllerSpecific))

        'Reset priority 16
        Dim propertyValues As List(Of Tuple(Of ObjectPropertyReference, Integer, Object)) = New List(Of Tuple(Of ObjectPropertyReference, Integer, Object))
        For Each bacnetResource In bacnetResources
            ' Each tuple holds a property reference, a priority and a value. Here only priority 16
            ' of the present value is released.
            propertyValues.Add(New Tuple(Of ObjectPropertyReference, Integer, Object)(New ObjectPropertyReference(bacnetResource.GetObjectIdentifier(), PropertyIdentifier.PresentValue), 16, Nothing))
        Next

        'Do we have some values to write?
        If propertyValues.Count > 0 Then
            'Write the values to the device
            Platform.Device.GetService(Of IBacnetService).WriteObjectProperties(propertyValues)
        End If
    End Sub

    Private Sub ReinitializeValues(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo, resources As List(Of IBacnetObjectInfoProvider), priority As CommandPriority)
        ReinitializeValues(manager, syncTask, resources, priority, False)
    End Sub

    Private Sub ReinitializeValues(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo, resources As List(Of IBacnetObjectInfoProvider), priority As CommandPriority, resetOutOfService As Boolean)
        ' A single priority is wrapped in a one-element list so every overload ends in the
        ' list-based version.
        ReinitializeValues(manager, syncTask, resources, New List(Of CommandPriority)({priority}), resetOutOfService)
    End Sub

    Private Sub ReinitializeValues(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo, resources As List(Of IBacnetObjectInfoProvider), priorities As List(Of CommandPriority))
        ReinitializeValues(manager, syncTask, resources, priorities, False)
    End Sub
    ''' <summary>
    ''' All writes go to the device in a single call. For example, releasing overrides on 3 local
    ''' commandable objects that have out-of-service gives 3 out-of-service tuples plus 3
    ''' present-value tuples, 6 writes in total.
    ''' </summary>
    Private Sub ReinitializeValues(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo, resources As List(Of IBacnetObjectInfoProvider), priorities As List(Of CommandPriority), resetOutOfService As Boolean)
        'Reset Priority(s) and Out-Of-Service
        Dim propertyValues As New List(Of Tuple(Of ObjectPropertyReference, Integer, Object))
        For Each resource As IBacnetObjectInfoProvider In resources
            ' Remote resources are skipped entirely, so neither out-of-service nor priority writes
            ' are sent for them.
            If Not resource.IsRemote Then
                ' Out-of-service is reset only when requested and only for objects exposing that
                ' property.
                If resetOutOfService AndAlso resource.HasPropertyIdentifier(PropertyIdentifier.OutOfService) Then
                    propertyValues.Add(New Tuple(Of ObjectPropertyReference, Integer, Object)(New ObjectPropertyReference(resource.GetObjectIdentifier(), PropertyIdentifier.OutOfService), 0, False))
                End If
                ' Priority slots are cleared only on commandable objects. A non-commandable object
                ' still gets its out-of-service reset if requested.
                If resource.HasPriorityTable(BacnetObjectPriorityTableCheckMethod.CheckObjectType) Then
                    For Each priority In priorities
                        ' A Nothing value at a priority acts like a BACnet NULL write and releases
                        ' that command slot.
                        propertyValues.Add(New Tuple(Of ObjectPropertyReference, Integer, Object)(New ObjectPropertyReference(resource.GetObjectIdentifier(), PropertyIdentifier.PresentValue), priority, Nothing))
                    Next
                End If
            End If
        Next

        'Do we have some values to write?
        If propertyValues.Count > 0 Then
            'Write the values to the device
            Platform.Device.GetService(Of IBacnetService).WriteObjectProperties(propertyValues)
        End If

    End Sub

    ''' <summary>
    ''' Resets the device's persistency
    ''' </summary>
    ''' <param name="manager">The synchronization manager</param>
    ''' <param name="syncTask">The current syncrhonization task</param>
    Private Sub ResetPersistency(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo)
        'Reset persistency
        Platform.Device.GetService(Of RestGfxService).ResetPersistency()
    End Sub

    ''' <summary>
    ''' Releases the emergency overrides
    ''' </summary>
    ''' <param name="manager">The synchronization manager</param>
    ''' <param name="syncTask">The current syncrhonization task</param>
    Private Sub ReleaseEmergencyOverridesValues(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo)
        'Reset Priority(s)
        ReinitializeValues(manager, syncTask, ResourceManager.GetResources(Of IBacnetObjectInfoProvider)(True), CommandPriority.ManualLifeSafety)
    End Sub

    ''' <summary>
    ''' Releases the overrides
    ''' </summary>
    ''' <param name="manager">The synchronization manager</param>
    ''' <param name="syncTask">The current syncrhonization task</param>
    Private Sub ReleaseOverridesValues(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo)
        'Reset Priority 8 and Out-Of-Service
        ReinitializeValues(manager, syncTask, ResourceManager.GetResources(Of IBacnetObjectInfoProvider)(True), CommandPriority.ManualOperator, True)
    End Sub

    ''' <summary>
    ''' Clears the object's values and overrides
    ''' </summary>
    ''' <param name="manager">The synchronization manager</param>
    ''' <param name="syncTask">The current syncrhonization task</param>
    Private Sub ClearObjectValues(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo)
        'Clear object's values and overrides
        Platform.Device.GetService(Of RestGfxService).ClearObjectValuesAndOverrides()
    End Sub

    ''' <summary>
    ''' Reads the device's configuration from device
    ''' </summary>
    ''' <param name="manager">The synchronization manager</param>
    ''' <param name="syncTask">The current syncrhonization task</param>
    Private Sub OnUploadConfiguration(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo)
        Dim reader = New IP2ConfigurationReader(Platform, manager.ResourceManager.Project)

        syncTask.RunResult.AppendLineToLog("Analyzing configuration...")

        'Analyze configuration
        reader.AnalyzeConfiguration()
        ' Pluralizes on the count, for example 0 gives "configurations", 1 gives "configuration"
        ' and 2 gives "configurations".
        syncTask.RunResult.AppendLineToLog($"Analysis completed, {reader.Analyzer.ConfigurationReadRequests.Count} configuration{If(reader.Analyzer.ConfigurationReadRequests.Count = 1, "", "s")} to read.")

        ' IP2ConfigurationException does not fail the task. Only its
        ' ResourceConfigurationException inner exceptions are logged, and other exception types
        ' still propagate.
        Try
            'Read configuration (analyzer may return no request as platform automatically reads all configuration at device creation)
            reader.ReadConfiguration()
        Catch ex As IP2ConfigurationException
            For Each innerException As ResourceConfigurationException In ex.InnerExceptions.OfType(Of ResourceConfigurationException)()
                m_Logger.Error(innerException.Message, innerException)
            Next
        End Try
    End Sub

    ''' <summary>
    ''' Reads the device's default values to update the project
    ''' </summary>
    ''' <param name="manager">The synchronization manager</param>
    ''' <param name="syncTask">The current syncrhonization task</param>
    Private Sub OnUploadNonControllerSpecificValues(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo)
        UploadValues(manager, syncTask, False)
    End Sub

    ''' <summary>
    ''' Reads the device's default values to update the project
    ''' </summary>
    ''' <param name="manager">The synchronization manager</param>
    ''' <param name="syncTask">The current syncrhonization task</param>
    Private Sub OnUploadControllerSpecificValues(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo)
        UploadValues(manager, syncTask, True)
    End Sub

    Private Sub UploadValues(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo, controllerSpecific As Boolean)
        'Find the resources persisting their priority 16 value
        Dim resources As IEnumerable(Of BacnetIPObjectValueResource) = ResourceManager.GetResources(Of BacnetIPObjectValueResource)(True).Where(Function(res) res.ControllerSpecific.Value = controllerSpecific AndAlso res.Persist16.Value)

        'Query each resource priority array 16
        Dim refs As New List(Of ObjectPropertyReference)
        Dim resourcesByInstanceNumber As New Dictionary(Of Integer, BacnetIPObjectValueResource)
        For Each res As BacnetIPObjectValueResource In resources
            refs.Add(New ObjectPropertyReference(res.GetObjectIdentifier(), PropertyIdentifier.PriorityArray))
            ' Keyed on the converted object identifier. Dictionary.Add throws on a duplicate
            ' identifier, and CInt throws OverflowException for a value above Int32.MaxValue.
            resourcesByInstanceNumber.Add(CInt(res.GetObjectIdentifier().ToUInt32()), res)
        Next

        'Do we have something to query
        If refs.Count <> 0 Then
            Dim results As Dictionary(Of ObjectPropertyReference, Object) = Platform.Device.GetService(Of IBacnetService)().ReadObjectProperties(refs)

            'And finally update the project + the device relinquish default values
            UpdateProjectAndDeviceWithValues(syncTask, resourcesByInstanceNumber, results)
        End If
    End Sub

    ''' <summary>
    ''' Updates the project and the device with the given values
    ''' </summary>
    ''' <param name="syncTask">The synchronization task</param>
    ''' <param name="resources">The resources to update indexed by their instance number</param>
    ''' <param name="objectValues">The object values to apply to the project and device</param>
    Private Sub UpdateProjectAndDeviceWithValues(syncTask As SynchronizationTaskInfo,
                                                 resources As Dictionary(Of Integer, BacnetIPObjectValueResource),
                                                 objectValues As Dictionary(Of ObjectPropertyReference, Object))

        'Process each value
        Dim resourcesToWriteBack As New List(Of BacnetIPObjectResource)
        For Each value As KeyValuePair(Of ObjectPropertyReference, Object) In objectValues
            Dim resource As BacnetIPObjectValueResource = Nothing
            ' Results whose identifier was not queried are ignored. So is a value that is neither
            ' an Error nor a PriorityArray.
            If resources.TryGetValue(CInt(value.Key.ObjectIdentifier.ToUInt32()), resource) Then

                If (TypeOf value.Value Is [Error]) Then
                    syncTask.RunResult.AppendLineToLog($"ERROR: Error while reading priority array 16 of object '{resource.Name}': { CType(value.Value, [Error]).ErrorCode.Value.ToString() }", True)

                ElseIf TypeOf value.Value Is PriorityArray Then
                    ' Priorities is zero-based, so index 15 is priority 16.
                    Dim v16 As Object = CType(value.Value, PriorityArray).Priorities(15).GetEffectiveValueProperty().Value
                    Dim vDefault As Object = resource.Properties("DefaultValue").Value
                    ' A Boolean default is turned into an Int32 before the late-bound comparison
                    ' with the device value. For example, a default of True becomes 1; if priority
                    ' 16 holds 0, the default is updated to 0.
                    If (TypeOf vDefault Is Boolean) Then
                        vDefault = Convert.ToInt32(vDefault)
                    End If
                    ' An empty priority 16 slot (Nothing) leaves the project default unchanged,
                    ' and so does a value equal to the default. Only changed values are saved and
                    ' queued for write-back.
                    If Not IsNothing(v16) AndAlso v16 <> vDefault Then
                        resource.Properties("DefaultValue").Value = v16
                        resource.Properties("DefaultValue").Save()
                        resourcesToWriteBack.Add(resource)
                        syncTask.RunResult.AppendLineToLog($"Updating default value of object '{resource.Name}' to value {v16}.", True)
                    End If
                End If
            End If
        Next

        ' Runs once after all results are processed. An empty list writes nothing because of the
        ' count check below.
        WriteDefaultValuesToDevice(resourcesToWriteBack)
    End Sub

    Private Sub WriteDefaultValuesToDevice(resourcesToWriteBack As List(Of BacnetIPObjectResource))
        ' BUT those values with PA16 not null must be written as their relinquish default value (again
        ' because TAC Core write to PA8 and NOT to PA16).
        Dim relinquishValuesToWrite As New List(Of Tuple(Of ObjectPropertyReference, Integer, Object))
        For Each resource As BacnetIPObjectValueResource In resourcesToWriteBack
            Dim refRelinquishDefault = New ObjectPropertyReference(resource.GetObjectIdentifier(), PropertyIdentifier.RelinquishDefault)
            ' Anything other than analog, binary or multi-state value resources matches no Case
            ' and gets no relinquish default write.
            Select Case True
                Case TypeOf resource Is BacnetIPAnalogValueResource
                    ' Relinquish defaults are written with -1 as the priority element of the
                    ' tuple, whereas value resets use 1 to 16 and out-of-service uses 0.
                    relinquishValuesToWrite.Add(New Tuple(Of ObjectPropertyReference, Integer, Object)(refRelinquishDefault, -1, CType(resource, BacnetIPAnalogValueResource).DefaultValue.Value))
                Case TypeOf resource Is BacnetIPBinaryValueResource
                    ' A binary default is written as BinaryPV.ACTIVE for True and INACTIVE for
                    ' False, not as the stored Boolean.
                    relinquishValuesToWrite.Add(New Tuple(Of ObjectPropertyReference, Integer, Object)(refRelinquishDefault, -1, If(CType(resource, BacnetIPBinaryValueResource).DefaultValue.Value, BinaryPV.ACTIVE, BinaryPV.INACTIVE)))
                Case TypeOf resource Is BacnetIPMultiStateValueResource
                    ' A multi-state default is converted to UInt32 before it is written.
                    relinquishValuesToWrite.Add(New Tuple(Of ObjectPropertyReference, Integer, Object)(refRelinquishDefault, -1, CUInt(CType(resource, BacnetIPMultiStateValueResource).DefaultValue.Value)))
            End Select
        Next
        If relinquishValuesToWrite.Count <> 0 Then
            Platform.Device.GetService(Of IBacnetService)().WriteObjectProperties(relinquishValuesToWrite)
        End If
    End Sub

    ''' <summary>
    ''' Reboots the controller
    ''' </summary>
    ''' <param name="manager">The synchronization manager</param>
    ''' <param name="syncTask">The current syncrhonization task</param>
    Private Sub RebootController(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo)
        ' The reboot is sent through the REST device information service, not BACnet.
        Platform.Device.GetService(Of RestDeviceInformationService).RebootDevice()
    End Sub

#End Region

#End Region

End Class
End Namespace
