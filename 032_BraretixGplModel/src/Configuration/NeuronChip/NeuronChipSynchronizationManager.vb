' Builds the ordered task list that carries a NeuronChip project's resources to the device or
' reads them back, one task per group of resource types. InitializeTasks empties the inherited
' Tasks list, puts the device state verification task first when network access is a supported
' option, then adds the resource groups in a fixed order chosen by Direction. Each task, when run,
' walks every ConfigurableResource of its types through the running manager's ResourceManager and
' either writes it to or reads it from the manager's Platform, then logs that it is done. The task
' set is fixed when InitializeTasks runs, so a change of Direction needs another call.
Imports Braretix.Gpl.Model.Platforms.NeuronChip
Imports NLog

Namespace Configuration.NeuronChip

    ''' <summary>
    ''' Synchronizes the resources of a NeuronChip project with the device: each resource group
    ''' is sent to (or read from) the device by the resources themselves.
    ''' </summary>
    Public Class NeuronChipSynchronizationManager
        Inherits SynchronizationManager

        ''' <summary>
        ''' Every finished task writes an Info line here; the logger takes the fixed name
        ''' "PlatformTraceSource" rather than the class name, so these lines follow the NLog rules
        ''' set for that name.
        ''' </summary>
        Private m_Log As Logger = LogManager.GetLogger("PlatformTraceSource")

        ''' <summary>
        ''' The base keeps the platform and resource manager; the tasks reach them later through the
        ''' manager argument they are run with, as manager.Platform and manager.ResourceManager.
        ''' </summary>
        Public Sub New(platform As NeuronChipPlatform, resourceManager As ResourceManager)
            MyBase.New(platform, resourceManager)
        End Sub

        Public Overrides Sub InitializeTasks()
            ' Clearing first lets the method be called again, for example after Direction changes,
            ' without a second set of tasks piling up behind the first.
            Me.Tasks.Clear()

            ' Added before the resource tasks, so in Tasks it comes ahead of them; without the
            ' option no verification task is added at all.
            If Me.IsParameterOptionSupported(SynchronizationParameterOption.RequiresNetworkAccess) Then
                Me.AddDeviceStateVerificationTask()
            End If

            ' A Direction other than these two cases leaves Tasks holding at most the verification
            ' task.
            Select Case Me.Direction
                Case SynchronizationDirection.DownloadToDevice
                    ' Download order: device options, hardware inputs, hardware and floating
                    ' outputs together, communication inputs, enum and numeric constants, NVIs,
                    ' NVOs, PIDs, timers and VAV.
                    AddTask(My.Resources.Model_Strings.NeuronChipSynchronizationManager_DownloadDeviceOptionsToDevice_DeviceOptions, False, GetType(NeuronChipDeviceOptions))
                    AddTask(My.Resources.Model_Strings.NeuronChipSynchronizationManager_DownloadHwInputsConfigurationToDevice_HardwareInputs, False, GetType(NeuronChipHardwareInput))
                    AddTask(My.Resources.Model_Strings.NeuronChipSynchronizationManager_DownloadHwOutputsConfigurationToDevice_HardwareOutputsAndFloating, False, GetType(NeuronChipHardwareOutput), GetType(NeuronChipFloatingOutput))
                    AddTask(My.Resources.Model_Strings.NeuronChipSynchronizationManager_DownloadComInputsConfigurationToDevice_SmartSensorAndWireless, False, GetType(NeuronChipSmartSensorModuleResource), GetType(NeuronChipWirelessModuleResource), GetType(NeuronChipWirelessInputResource))
                    AddTask(My.Resources.Model_Strings.NeuronChipSynchronizationManager_DownloadConstanttoDevice_Enum_Constant, False, GetType(NeuronChipConstantEnum))
                    AddTask(My.Resources.Model_Strings.NeuronChipSynchronizationManager_DownloadConstantToDevice_Numeric_Constant, False, GetType(NeuronChipConstantNumeric))
                    AddTask(My.Resources.Model_Strings.NeuronChipSynchronizationManager_DownloadNVIConfigurationToDevice_NVI, False, GetType(NeuronChipNetworkVariableInput))
                    AddTask(My.Resources.Model_Strings.NeuronChipSynchronizationManager_DownloadNVOConfigurationToDevice_NVO, False, GetType(NeuronChipNetworkVariableOutput))
                    AddTask(My.Resources.Model_Strings.NeuronChipSynchronizationManager_DownloadPIDsConfigurationToDevice_PID, False, GetType(NeuronChipPid))
                    AddTask(My.Resources.Model_Strings.NeuronChipSynchronizationManager_DownloadTimersConfigurationToDevice_Timer, False, GetType(NeuronChipTimerResource))
                    AddTask(My.Resources.Model_Strings.NeuronChipSynchronizationManager_DownloadVAVConfigurationToDevice_VAV, False, GetType(NeuronChipVavDamperResource), GetType(NeuronChipVavFlowSensorResource), GetType(NeuronChipVavPressureModuleResource))

                Case SynchronizationDirection.UploadFromDevice
                    ' Upload keeps the same broad order but reads hardware and floating outputs in
                    ' two tasks. It reads wireless resources before smart sensors and adds
                    ' NeuronChipSmartSensorOutputResource, which the download tasks never send.
                    AddTask(My.Resources.Model_Strings.NeuronChipSynchronizationManager_UploadDeviceOptionsFromDevice_DeviceOptions, True, GetType(NeuronChipDeviceOptions))
                    AddTask(My.Resources.Model_Strings.NeuronChipSynchronizationManager_UploadHwInputConfigurationFromDevice_hardwareInputs, True, GetType(NeuronChipHardwareInput))
                    AddTask(My.Resources.Model_Strings.NeuronChipSynchronizationManager_UploadHwOutputsConfigurationFromDevice_HardwareOutput, True, GetType(NeuronChipHardwareOutput))
                    AddTask(My.Resources.Model_Strings.NeuronChipSynchronizationManager_UploadFloatingOutputsConfigurationFromDevice_FloatingOutput, True, GetType(NeuronChipFloatingOutput))
                    AddTask(My.Resources.Model_Strings.NeuronChipSynchronizationManager_UploadComInputsConfigurationToDevice_WirelessInputs, True, GetType(NeuronChipWirelessModuleResource), GetType(NeuronChipWirelessInputResource))
                    AddTask(My.Resources.Model_Strings.NeuronChipSynchronizationManager_UploadComInputsConfigurationToDevicee_SmartSensorOutputs, True, GetType(NeuronChipSmartSensorModuleResource), GetType(NeuronChipSmartSensorOutputResource))
                    AddTask(My.Resources.Model_Strings.NeuronChipSynchronizationManager_UploadConstantFromDevice_Enum_Constant, True, GetType(NeuronChipConstantEnum))
                    AddTask(My.Resources.Model_Strings.NeuronChipSynchronizationManager_UploadConstantFromDevice_Numeric_Constant, True, GetType(NeuronChipConstantNumeric))
                    AddTask(My.Resources.Model_Strings.NeuronChipSynchronizationManager_UploadNVInputsConfigurationFromDevice_NVI, True, GetType(NeuronChipNetworkVariableInput))
                    AddTask(My.Resources.Model_Strings.NeuronChipSynchronizationManager_UploadNVOutputsConfigurationFromDevice_NVO, True, GetType(NeuronChipNetworkVariableOutput))
                    AddTask(My.Resources.Model_Strings.NeuronChipSynchronizationManager_UploadPIDsConfiguratinFromDevice_PID, True, GetType(NeuronChipPid))
                    AddTask(My.Resources.Model_Strings.NeuronChipSynchronizationManager_UploadTimersConfiguratinFromDevice_Timer, True, GetType(NeuronChipTimerResource))
                    AddTask(My.Resources.Model_Strings.NeuronChipSynchronizationManager_UploadVAVConfigurationFromDevice_VAV, True, GetType(NeuronChipVavDamperResource), GetType(NeuronChipVavFlowSensorResource), GetType(NeuronChipVavPressureModuleResource))
            End Select
        End Sub

        ''' <summary>
        ''' Adds a task that configures (or reads back) every resource of the given types.
        ''' </summary>
        Private Sub AddTask(taskName As String, fromDevice As Boolean, ParamArray resourceTypes As Type())
            ' The lambda captures taskName, fromDevice and resourceTypes from this call. It works
            ' through the manager argument rather than Me, so it uses whichever manager runs the
            ' task.
            Me.Tasks.Add(New SynchronizationTaskInfo(taskName,
                Sub(manager As SynchronizationManager, syncTask As SynchronizationTaskInfo)
                    For Each resourceType As Type In resourceTypes
                        ' Types are handled in the order given and their resources in GetResources
                        ' order; OfType drops anything that is not a ConfigurableResource. For the
                        ' VAV task, every damper is processed first, then every flow sensor, then
                        ' every pressure module.
                        For Each resource As ConfigurableResource In manager.ResourceManager.GetResources(resourceType).OfType(Of ConfigurableResource)()
                            If fromDevice Then
                                ' An exception from any resource ends the whole task: the
                                ' remaining resources are left unprocessed and the Done line is
                                ' not logged.
                                resource.ReadConfigurationFromDevice(manager.Platform)
                            Else
                                resource.ConfigureDevice(manager.Platform)
                            End If
                        Next
                    Next
                    ' Logged only after every type has been walked. The message is taskName, a
                    ' space, then the localized Done text.
                    m_Log.Info(taskName & " " & My.Resources.Model_Strings.NeuronChipSynchronizationManager_Done)
                End Sub))
        End Sub

    End Class
End Namespace
