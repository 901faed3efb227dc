Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Class Model_Strings
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo
        
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>  _
        Friend Sub New()
            MyBase.New
        End Sub
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Braretix.Gpl.Model.Model_Strings", GetType(Model_Strings).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        Public Shared ReadOnly Property AnalogAlarm_ActivationDelay_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("AnalogAlarm_ActivationDelay_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AnalogAlarm_ActivationDelay_MinDelay() As String
            Get
                Return ResourceManager.GetString("AnalogAlarm_ActivationDelay_MinDelay", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AnalogAlarm_Hysteresis_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("AnalogAlarm_Hysteresis_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AnalogStages_NumberOfStages_NumberAccepted() As String
            Get
                Return ResourceManager.GetString("AnalogStages_NumberOfStages_NumberAccepted", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Block_Width_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("Block_Width_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CodeLibraryProjectLink_FileDoesNotExist() As String
            Get
                Return ResourceManager.GetString("CodeLibraryProjectLink_FileDoesNotExist", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CodeLibraryProjectLink_Rename_FileException() As String
            Get
                Return ResourceManager.GetString("CodeLibraryProjectLink_Rename_FileException", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CodeLibrarySnippetLink_FileDoesNotExist() As String
            Get
                Return ResourceManager.GetString("CodeLibrarySnippetLink_FileDoesNotExist", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CodeLibrarySnippetLink_Rename_FileException() As String
            Get
                Return ResourceManager.GetString("CodeLibrarySnippetLink_Rename_FileException", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CodeScanTime_ScanTimeUnit_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("CodeScanTime_ScanTimeUnit_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CodeVersionValidationSendTask_CompileProject_DeviceRuntimeVersionMismatch() As String
            Get
                Return ResourceManager.GetString("CodeVersionValidationSendTask_CompileProject_DeviceRuntimeVersionMismatch", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CodeVersionValidationSendTask_Run_Validating() As String
            Get
                Return ResourceManager.GetString("CodeVersionValidationSendTask_Run_Validating", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ComInputMeasurementUnitSendTask_Run_SetUnit() As String
            Get
                Return ResourceManager.GetString("ComInputMeasurementUnitSendTask_Run_SetUnit", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CompilationTreeBuilder_BuildBrokenLink_CircularReference() As String
            Get
                Return ResourceManager.GetString("CompilationTreeBuilder_BuildBrokenLink_CircularReference", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CompilationTreeBuilder_BuildBrokenLink_TagEmpty() As String
            Get
                Return ResourceManager.GetString("CompilationTreeBuilder_BuildBrokenLink_TagEmpty", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CompilationTreeBuilder_BuildBrokenLink_TagNotConnected() As String
            Get
                Return ResourceManager.GetString("CompilationTreeBuilder_BuildBrokenLink_TagNotConnected", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CompilationTreeBuilder_BuildBrokenLink_TagNotFound() As String
            Get
                Return ResourceManager.GetString("CompilationTreeBuilder_BuildBrokenLink_TagNotFound", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CompilationTreeBuilder_VerifyOutgoingTag_SameSourceAndTarget() As String
            Get
                Return ResourceManager.GetString("CompilationTreeBuilder_VerifyOutgoingTag_SameSourceAndTarget", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CompilationTreeBuilder_VerifyOutgoingTag_TagEmpty() As String
            Get
                Return ResourceManager.GetString("CompilationTreeBuilder_VerifyOutgoingTag_TagEmpty", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CompilationTreeBuilder_VerifyOutgoingTag_TagNotConnected() As String
            Get
                Return ResourceManager.GetString("CompilationTreeBuilder_VerifyOutgoingTag_TagNotConnected", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CompositeBlock_CanGenerateAutomaticDebugPoint_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("CompositeBlock_CanGenerateAutomaticDebugPoint_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CompositeBlockTreeBuilder_New_InputNotConnected() As String
            Get
                Return ResourceManager.GetString("CompositeBlockTreeBuilder_New_InputNotConnected", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CompositeBlockTreeBuilder_New_OutputNotConnected() As String
            Get
                Return ResourceManager.GetString("CompositeBlockTreeBuilder_New_OutputNotConnected", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ConfigurationValidationBuildTask_Run_Validating() As String
            Get
                Return ResourceManager.GetString("ConfigurationValidationBuildTask_Run_Validating", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ConstantTextFormat_New_InvalidCharacter() As String
            Get
                Return ResourceManager.GetString("ConstantTextFormat_New_InvalidCharacter", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ConstantTextFormat_Text_InvalidCharacter() As String
            Get
                Return ResourceManager.GetString("ConstantTextFormat_Text_InvalidCharacter", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Conversion_Divider_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("Conversion_Divider_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Conversion_Divider_DifferentThanZero() As String
            Get
                Return ResourceManager.GetString("Conversion_Divider_DifferentThanZero", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Conversion_Multiplier_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("Conversion_Multiplier_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Conversion_Offset_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("Conversion_Offset_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Conversion_OffsetProcessing_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("Conversion_OffsetProcessing_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CountDown_CountType_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("CountDown_CountType_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CountDown_Persist_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("CountDown_Persist_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CountUp_CountType_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("CountUp_CountType_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CountUp_Persist_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("CountUp_Persist_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CustomPropertyList_OnInserting_PropertyExists() As String
            Get
                Return ResourceManager.GetString("CustomPropertyList_OnInserting_PropertyExists", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property DamperControl_Index_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("DamperControl_Index_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property DigitalAlarm_ActivationDelay_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("DigitalAlarm_ActivationDelay_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property DigitalAlarm_ActivationDelay_MinDelay() As String
            Get
                Return ResourceManager.GetString("DigitalAlarm_ActivationDelay_MinDelay", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property DigitalStages_NumberOfStages_NumberAccepted() As String
            Get
                Return ResourceManager.GetString("DigitalStages_NumberOfStages_NumberAccepted", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property DigitalStagesWithDelay_NumberOfStages_NumberAccepted() As String
            Get
                Return ResourceManager.GetString("DigitalStagesWithDelay_NumberOfStages_NumberAccepted", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property DrawingDocument_Name_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("DrawingDocument_Name_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property DrawingDocument_PageSize() As String
            Get
                Return ResourceManager.GetString("DrawingDocument_PageSize", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property DrawingDocument_Unit_Inches() As String
            Get
                Return ResourceManager.GetString("DrawingDocument_Unit_Inches", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property DrawingDocument_Unit_Millimeters() As String
            Get
                Return ResourceManager.GetString("DrawingDocument_Unit_Millimeters", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property DrawingDocument_Unit_Pixels() As String
            Get
                Return ResourceManager.GetString("DrawingDocument_Unit_Pixels", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ExportedPort_Location_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("ExportedPort_Location_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property FloatingOutputsBuildTask_ValidateFloatingOutputSettings_OutputNotConfigured() As String
            Get
                Return ResourceManager.GetString("FloatingOutputsBuildTask_ValidateFloatingOutputSettings_OutputNotConfigured", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property FlowSensor_FlowIndex_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("FlowSensor_FlowIndex_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property FlowSensor_PressureIndex_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("FlowSensor_PressureIndex_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property FlowSensorInternal_Index_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("FlowSensorInternal_Index_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property General_CategoryAttribute_Design() As String
            Get
                Return ResourceManager.GetString("General_CategoryAttribute_Design", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property General_CategoryAttribute_Information() As String
            Get
                Return ResourceManager.GetString("General_CategoryAttribute_Information", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property General_CategoryAttribute_Layout() As String
            Get
                Return ResourceManager.GetString("General_CategoryAttribute_Layout", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property General_CompiledCodeTooLarge() As String
            Get
                Return ResourceManager.GetString("General_CompiledCodeTooLarge", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property General_DeviceMustBeCommissionned() As String
            Get
                Return ResourceManager.GetString("General_DeviceMustBeCommissionned", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property General_DeviceMustBeConnected() As String
            Get
                Return ResourceManager.GetString("General_DeviceMustBeConnected", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property General_DeviceMustBeOnline() As String
            Get
                Return ResourceManager.GetString("General_DeviceMustBeOnline", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property General_DeviceMustBeSelected() As String
            Get
                Return ResourceManager.GetString("General_DeviceMustBeSelected", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property General_DeviceNeedUpgrade() As String
            Get
                Return ResourceManager.GetString("General_DeviceNeedUpgrade", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property General_DeviceNotCommissionned() As String
            Get
                Return ResourceManager.GetString("General_DeviceNotCommissionned", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property General_DeviceNotConnected() As String
            Get
                Return ResourceManager.GetString("General_DeviceNotConnected", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property General_DeviceNotSelected() As String
            Get
                Return ResourceManager.GetString("General_DeviceNotSelected", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property General_DeviceOffline() As String
            Get
                Return ResourceManager.GetString("General_DeviceOffline", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property General_NotEnoughMemory() As String
            Get
                Return ResourceManager.GetString("General_NotEnoughMemory", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property General_NumberOfStages_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("General_NumberOfStages_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property General_ValidValueRange() As String
            Get
                Return ResourceManager.GetString("General_ValidValueRange", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property HardwareIONvLinksSendTask_SetupInputs_HardwareInputs() As String
            Get
                Return ResourceManager.GetString("HardwareIONvLinksSendTask_SetupInputs_HardwareInputs", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property HardwareIONvLinksSendTask_SetupOutputs_HardwareOuputs() As String
            Get
                Return ResourceManager.GetString("HardwareIONvLinksSendTask_SetupOutputs_HardwareOuputs", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property IncomingTag_TagName_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("IncomingTag_TagName_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property InitialSetupManager_DeleteGen2Signature_Delete() As String
            Get
                Return ResourceManager.GetString("InitialSetupManager_DeleteGen2Signature_Delete", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property InitialSetupManager_SetCodeSizeToZero_Reset() As String
            Get
                Return ResourceManager.GetString("InitialSetupManager_SetCodeSizeToZero_Reset", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property InitialSetupManager_SetupDeviceForGpl_Reset() As String
            Get
                Return ResourceManager.GetString("InitialSetupManager_SetupDeviceForGpl_Reset", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property InitialSetupManager_WriteFlashPage_Write() As String
            Get
                Return ResourceManager.GetString("InitialSetupManager_WriteFlashPage_Write", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property InitialSetupManager_WriteGplSignature_Write() As String
            Get
                Return ResourceManager.GetString("InitialSetupManager_WriteGplSignature_Write", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property InternalConstantEnum_Value_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("InternalConstantEnum_Value_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property InternalConstantNumeric_Value_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("InternalConstantNumeric_Value_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property InternalTimer_Persist_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("InternalTimer_Persist_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Latch_Persist_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("Latch_Persist_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property MinOffTime_TimeBase_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("MinOffTime_TimeBase_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property MinOnOffTime_TimeBase_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("MinOnOffTime_TimeBase_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property MinOnTime_TimeBase_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("MinOnTime_TimeBase_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property MultiStagesWithModulation_NumberOfStages_NumberAccepted() As String
            Get
                Return ResourceManager.GetString("MultiStagesWithModulation_NumberOfStages_NumberAccepted", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipBindingsManager_SynchronizeFanInAverageBinding_InvalideNvIndex() As String
            Get
                Return ResourceManager.GetString("NeuronChipBindingsManager_SynchronizeFanInAverageBinding_InvalideNvIndex", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipCodeCompiler_CompileBlockFromType_ErrorCompiling() As String
            Get
                Return ResourceManager.GetString("NeuronChipCodeCompiler_CompileBlockFromType_ErrorCompiling", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipCodeCompiler_CompileBlockFromType_NoMethodDefined() As String
            Get
                Return ResourceManager.GetString("NeuronChipCodeCompiler_CompileBlockFromType_NoMethodDefined", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipCodeCompiler_GenerateHardwareInput_OverrideOutput() As String
            Get
                Return ResourceManager.GetString("NeuronChipCodeCompiler_GenerateHardwareInput_OverrideOutput", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipCodeCompiler_GenerateLimit_LimitNotConnected() As String
            Get
                Return ResourceManager.GetString("NeuronChipCodeCompiler_GenerateLimit_LimitNotConnected", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipCodeCompiler_GenerateMultiplexer_NoInputConnected() As String
            Get
                Return ResourceManager.GetString("NeuronChipCodeCompiler_GenerateMultiplexer_NoInputConnected", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipCodeCompiler_VerifyBlockConnections_BlockNotConnected() As String
            Get
                Return ResourceManager.GetString("NeuronChipCodeCompiler_VerifyBlockConnections_BlockNotConnected", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipCodeCompiler_VerifyBlockConnections_InputNotConnected() As String
            Get
                Return ResourceManager.GetString("NeuronChipCodeCompiler_VerifyBlockConnections_InputNotConnected", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipCodeCompiler_VerifyBlockConnections_OutputNotConnected() As String
            Get
                Return ResourceManager.GetString("NeuronChipCodeCompiler_VerifyBlockConnections_OutputNotConnected", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipComInputConfigurator_WriteComInputsConfiguration_Failed() As String
            Get
                Return ResourceManager.GetString("NeuronChipComInputConfigurator_WriteComInputsConfiguration_Failed", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipComInputConfigurator_WriteComInputsConfiguration_SendConfig() As String
            Get
                Return ResourceManager.GetString("NeuronChipComInputConfigurator_WriteComInputsConfiguration_SendConfig", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipComInputConfigurator_WriteComInputsConfiguration_Succeeded() As String
            Get
                Return ResourceManager.GetString("NeuronChipComInputConfigurator_WriteComInputsConfiguration_Succeeded", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipDeviceOptions_ConfigureDevice_SendFailed() As String
            Get
                Return ResourceManager.GetString("NeuronChipDeviceOptions_ConfigureDevice_SendFailed", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipDeviceOptions_ConfigureDevice_SendingConfig() As String
            Get
                Return ResourceManager.GetString("NeuronChipDeviceOptions_ConfigureDevice_SendingConfig", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipDeviceOptions_ConfigureDevice_SendSucceeded() As String
            Get
                Return ResourceManager.GetString("NeuronChipDeviceOptions_ConfigureDevice_SendSucceeded", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipDeviceOptions_ReadConfigurationFromDevice_Reading() As String
            Get
                Return ResourceManager.GetString("NeuronChipDeviceOptions_ReadConfigurationFromDevice_Reading", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipDeviceOptions_ReadConfigurationFromDevice_ReadingFailed() As String
            Get
                Return ResourceManager.GetString("NeuronChipDeviceOptions_ReadConfigurationFromDevice_ReadingFailed", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipDeviceOptions_ReadConfigurationFromDevice_ReadingSucceeded() As String
            Get
                Return ResourceManager.GetString("NeuronChipDeviceOptions_ReadConfigurationFromDevice_ReadingSucceeded", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipFloatingOutput_ConfigureDevice_SendFailed() As String
            Get
                Return ResourceManager.GetString("NeuronChipFloatingOutput_ConfigureDevice_SendFailed", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipFloatingOutput_ConfigureDevice_SendingConfig() As String
            Get
                Return ResourceManager.GetString("NeuronChipFloatingOutput_ConfigureDevice_SendingConfig", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipFloatingOutput_ConfigureDevice_SendSucceeded() As String
            Get
                Return ResourceManager.GetString("NeuronChipFloatingOutput_ConfigureDevice_SendSucceeded", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipFloatingOutput_ReadConfigurationFromDevice_ReadFailed() As String
            Get
                Return ResourceManager.GetString("NeuronChipFloatingOutput_ReadConfigurationFromDevice_ReadFailed", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipFloatingOutput_ReadConfigurationFromDevice_Reading() As String
            Get
                Return ResourceManager.GetString("NeuronChipFloatingOutput_ReadConfigurationFromDevice_Reading", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipFloatingOutput_ReadConfigurationFromDevice_ReadSucceeded() As String
            Get
                Return ResourceManager.GetString("NeuronChipFloatingOutput_ReadConfigurationFromDevice_ReadSucceeded", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipFloatingOutput_ValidateConfiguration_InvalidCloseOutput() As String
            Get
                Return ResourceManager.GetString("NeuronChipFloatingOutput_ValidateConfiguration_InvalidCloseOutput", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipFloatingOutput_ValidateConfiguration_InvalidOpenOutput() As String
            Get
                Return ResourceManager.GetString("NeuronChipFloatingOutput_ValidateConfiguration_InvalidOpenOutput", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipHardwareInput_ConfigureDevice_SendFailed() As String
            Get
                Return ResourceManager.GetString("NeuronChipHardwareInput_ConfigureDevice_SendFailed", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipHardwareInput_ConfigureDevice_SendingInput() As String
            Get
                Return ResourceManager.GetString("NeuronChipHardwareInput_ConfigureDevice_SendingInput", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipHardwareInput_ConfigureDevice_SendSucceeded() As String
            Get
                Return ResourceManager.GetString("NeuronChipHardwareInput_ConfigureDevice_SendSucceeded", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipHardwareInput_GenerateLinearTranstable_InvalidRange() As String
            Get
                Return ResourceManager.GetString("NeuronChipHardwareInput_GenerateLinearTranstable_InvalidRange", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipHardwareInput_ReadConfigurationFromDevice_ReadFailed() As String
            Get
                Return ResourceManager.GetString("NeuronChipHardwareInput_ReadConfigurationFromDevice_ReadFailed", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipHardwareInput_ReadConfigurationFromDevice_ReadingInput() As String
            Get
                Return ResourceManager.GetString("NeuronChipHardwareInput_ReadConfigurationFromDevice_ReadingInput", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipHardwareInput_ReadConfigurationFromDevice_ReadSucceeded() As String
            Get
                Return ResourceManager.GetString("NeuronChipHardwareInput_ReadConfigurationFromDevice_ReadSucceeded", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipHardwareInput_ValidateTranstable_InvalidValuesOrder() As String
            Get
                Return ResourceManager.GetString("NeuronChipHardwareInput_ValidateTranstable_InvalidValuesOrder", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipHardwareInput_ValidateTranstable_ValueNotApplied() As String
            Get
                Return ResourceManager.GetString("NeuronChipHardwareInput_ValidateTranstable_ValueNotApplied", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipHardwareOutput_ConfigureDevice_Reset() As String
            Get
                Return ResourceManager.GetString("NeuronChipHardwareOutput_ConfigureDevice_Reset", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipHardwareOutput_ConfigureDevice_SendFailed() As String
            Get
                Return ResourceManager.GetString("NeuronChipHardwareOutput_ConfigureDevice_SendFailed", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipHardwareOutput_ConfigureDevice_SendingConfig() As String
            Get
                Return ResourceManager.GetString("NeuronChipHardwareOutput_ConfigureDevice_SendingConfig", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipHardwareOutput_ConfigureDevice_SendSucceeded() As String
            Get
                Return ResourceManager.GetString("NeuronChipHardwareOutput_ConfigureDevice_SendSucceeded", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipHardwareOutput_ReadConfigurationFromDevice_ReadFailed() As String
            Get
                Return ResourceManager.GetString("NeuronChipHardwareOutput_ReadConfigurationFromDevice_ReadFailed", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipHardwareOutput_ReadConfigurationFromDevice_ReadingConfig() As String
            Get
                Return ResourceManager.GetString("NeuronChipHardwareOutput_ReadConfigurationFromDevice_ReadingConfig", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipHardwareOutput_ReadConfigurationFromDevice_ReadSucceeded() As String
            Get
                Return ResourceManager.GetString("NeuronChipHardwareOutput_ReadConfigurationFromDevice_ReadSucceeded", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipHardwareOutput_ValidateConfiguration_SignalNotSupported() As String
            Get
                Return ResourceManager.GetString("NeuronChipHardwareOutput_ValidateConfiguration_SignalNotSupported", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipHardwareOutputPwm_ConfigureDevice_SendFailed() As String
            Get
                Return ResourceManager.GetString("NeuronChipHardwareOutputPwm_ConfigureDevice_SendFailed", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipHardwareOutputPwm_ConfigureDevice_SendSucceeded() As String
            Get
                Return ResourceManager.GetString("NeuronChipHardwareOutputPwm_ConfigureDevice_SendSucceeded", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipHardwareOutputPwm_ConfigureDevice_WritingPWM() As String
            Get
                Return ResourceManager.GetString("NeuronChipHardwareOutputPwm_ConfigureDevice_WritingPWM", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipHardwareOutputPwm_ReadConfigurationFromDevice_ReadFailed() As String
            Get
                Return ResourceManager.GetString("NeuronChipHardwareOutputPwm_ReadConfigurationFromDevice_ReadFailed", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipHardwareOutputPwm_ReadConfigurationFromDevice_Reading() As String
            Get
                Return ResourceManager.GetString("NeuronChipHardwareOutputPwm_ReadConfigurationFromDevice_Reading", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipHardwareOutputPwm_ReadConfigurationFromDevice_ReadSucceeded() As String
            Get
                Return ResourceManager.GetString("NeuronChipHardwareOutputPwm_ReadConfigurationFromDevice_ReadSucceeded", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipNetworkVariableInput_ConfigureDevice_ChangingType() As String
            Get
                Return ResourceManager.GetString("NeuronChipNetworkVariableInput_ConfigureDevice_ChangingType", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipNetworkVariableInput_ConfigureDevice_SendFailed() As String
            Get
                Return ResourceManager.GetString("NeuronChipNetworkVariableInput_ConfigureDevice_SendFailed", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipNetworkVariableInput_ConfigureDevice_SendingConfig() As String
            Get
                Return ResourceManager.GetString("NeuronChipNetworkVariableInput_ConfigureDevice_SendingConfig", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipNetworkVariableInput_ConfigureDevice_SendSucceeded() As String
            Get
                Return ResourceManager.GetString("NeuronChipNetworkVariableInput_ConfigureDevice_SendSucceeded", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipNetworkVariableInput_ReadConfigurationFromDevice_ReadFailed() As String
            Get
                Return ResourceManager.GetString("NeuronChipNetworkVariableInput_ReadConfigurationFromDevice_ReadFailed", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipNetworkVariableInput_ReadConfigurationFromDevice_Reading() As String
            Get
                Return ResourceManager.GetString("NeuronChipNetworkVariableInput_ReadConfigurationFromDevice_Reading", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipNetworkVariableInput_ReadConfigurationFromDevice_ReadSucceeded() As String
            Get
                Return ResourceManager.GetString("NeuronChipNetworkVariableInput_ReadConfigurationFromDevice_ReadSucceeded", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipNetworkVariableOutput_ConfigureDevice_ChangingType() As String
            Get
                Return ResourceManager.GetString("NeuronChipNetworkVariableOutput_ConfigureDevice_ChangingType", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipNetworkVariableOutput_ConfigureDevice_SendFailed() As String
            Get
                Return ResourceManager.GetString("NeuronChipNetworkVariableOutput_ConfigureDevice_SendFailed", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipNetworkVariableOutput_ConfigureDevice_SendingConfig() As String
            Get
                Return ResourceManager.GetString("NeuronChipNetworkVariableOutput_ConfigureDevice_SendingConfig", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipNetworkVariableOutput_ConfigureDevice_SendSucceeded() As String
            Get
                Return ResourceManager.GetString("NeuronChipNetworkVariableOutput_ConfigureDevice_SendSucceeded", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipNetworkVariableOutput_ReadConfigurationFromDevice_ReadFailed() As String
            Get
                Return ResourceManager.GetString("NeuronChipNetworkVariableOutput_ReadConfigurationFromDevice_ReadFailed", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipNetworkVariableOutput_ReadConfigurationFromDevice_Reading() As String
            Get
                Return ResourceManager.GetString("NeuronChipNetworkVariableOutput_ReadConfigurationFromDevice_Reading", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipNetworkVariableOutput_ReadConfigurationFromDevice_ReadSucceeded() As String
            Get
                Return ResourceManager.GetString("NeuronChipNetworkVariableOutput_ReadConfigurationFromDevice_ReadSucceeded", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipOutputSender_InternalSendOutputToDevice_CodeNotStarted() As String
            Get
                Return ResourceManager.GetString("NeuronChipOutputSender_InternalSendOutputToDevice_CodeNotStarted", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipOutputSender_InternalSendOutputToDevice_DeviceNotSuported() As String
            Get
                Return ResourceManager.GetString("NeuronChipOutputSender_InternalSendOutputToDevice_DeviceNotSuported", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipOutputSender_InternalSendOutputToDevice_SendCompiledCode() As String
            Get
                Return ResourceManager.GetString("NeuronChipOutputSender_InternalSendOutputToDevice_SendCompiledCode", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipPid_ConfigureDevice_SendFailed() As String
            Get
                Return ResourceManager.GetString("NeuronChipPid_ConfigureDevice_SendFailed", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipPid_ConfigureDevice_SendingConfig() As String
            Get
                Return ResourceManager.GetString("NeuronChipPid_ConfigureDevice_SendingConfig", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipPid_ConfigureDevice_SendSucceeded() As String
            Get
                Return ResourceManager.GetString("NeuronChipPid_ConfigureDevice_SendSucceeded", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipPid_ReadConfigurationFromDevice_ReadFailed() As String
            Get
                Return ResourceManager.GetString("NeuronChipPid_ReadConfigurationFromDevice_ReadFailed", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipPid_ReadConfigurationFromDevice_Reading() As String
            Get
                Return ResourceManager.GetString("NeuronChipPid_ReadConfigurationFromDevice_Reading", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipPid_ReadConfigurationFromDevice_ReadingPID() As String
            Get
                Return ResourceManager.GetString("NeuronChipPid_ReadConfigurationFromDevice_ReadingPID", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipPid_ReadConfigurationFromDevice_ReadSucceeded() As String
            Get
                Return ResourceManager.GetString("NeuronChipPid_ReadConfigurationFromDevice_ReadSucceeded", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipPlatform_CreateResource_InvalidIndex() As String
            Get
                Return ResourceManager.GetString("NeuronChipPlatform_CreateResource_InvalidIndex", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipPlatform_ExportProjectToDevice_Compressing() As String
            Get
                Return ResourceManager.GetString("NeuronChipPlatform_ExportProjectToDevice_Compressing", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipPlatform_ExportProjectToDevice_Failed() As String
            Get
                Return ResourceManager.GetString("NeuronChipPlatform_ExportProjectToDevice_Failed", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipPlatform_ExportProjectToDevice_FileTooLarge() As String
            Get
                Return ResourceManager.GetString("NeuronChipPlatform_ExportProjectToDevice_FileTooLarge", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipPlatform_ExportProjectToDevice_Succeeded() As String
            Get
                Return ResourceManager.GetString("NeuronChipPlatform_ExportProjectToDevice_Succeeded", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipPlatform_ExportProjectToDevice_WritingInfo() As String
            Get
                Return ResourceManager.GetString("NeuronChipPlatform_ExportProjectToDevice_WritingInfo", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipPlatform_GetConstantField_Enum_Invalid_index() As String
            Get
                Return ResourceManager.GetString("NeuronChipPlatform_GetConstantField_Enum_Invalid_index", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipPlatform_GetConstantField_InvalidIndex() As String
            Get
                Return ResourceManager.GetString("NeuronChipPlatform_GetConstantField_InvalidIndex", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipPlatform_GetConstantField_Numeric_Invalid_index() As String
            Get
                Return ResourceManager.GetString("NeuronChipPlatform_GetConstantField_Numeric_Invalid_index", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipPlatform_GetConstantField_UnableToFindCp() As String
            Get
                Return ResourceManager.GetString("NeuronChipPlatform_GetConstantField_UnableToFindCp", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipPlatform_GetConstantField_UnableToFindCpTitle() As String
            Get
                Return ResourceManager.GetString("NeuronChipPlatform_GetConstantField_UnableToFindCpTitle", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipPlatform_GetFormatUnitConversionInfo_ConverionsDivider() As String
            Get
                Return ResourceManager.GetString("NeuronChipPlatform_GetFormatUnitConversionInfo_ConverionsDivider", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipPlatform_GetFormatUnitConversionInfo_ConverionsMultiplier() As String
            Get
                Return ResourceManager.GetString("NeuronChipPlatform_GetFormatUnitConversionInfo_ConverionsMultiplier", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipPlatform_GetFormatUnitConversionInfo_GratherThan() As String
            Get
                Return ResourceManager.GetString("NeuronChipPlatform_GetFormatUnitConversionInfo_GratherThan", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipPlatform_GetProjectExtensionValue_ExtensionNotFound() As String
            Get
                Return ResourceManager.GetString("NeuronChipPlatform_GetProjectExtensionValue_ExtensionNotFound", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipPlatform_GetResourceRange_InvalidIndex() As String
            Get
                Return ResourceManager.GetString("NeuronChipPlatform_GetResourceRange_InvalidIndex", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipPlatform_GetResourceRange_InvalidLength() As String
            Get
                Return ResourceManager.GetString("NeuronChipPlatform_GetResourceRange_InvalidLength", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipPlatform_GetResourceRange_NotSupported() As String
            Get
                Return ResourceManager.GetString("NeuronChipPlatform_GetResourceRange_NotSupported", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipPlatform_ImportFromDevice_Decompressing() As String
            Get
                Return ResourceManager.GetString("NeuronChipPlatform_ImportFromDevice_Decompressing", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipPlatform_ImportFromDevice_Failed() As String
            Get
                Return ResourceManager.GetString("NeuronChipPlatform_ImportFromDevice_Failed", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipPlatform_ImportFromDevice_ReadingInfo() As String
            Get
                Return ResourceManager.GetString("NeuronChipPlatform_ImportFromDevice_ReadingInfo", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipPlatform_ImportFromDevice_Succeeded() As String
            Get
                Return ResourceManager.GetString("NeuronChipPlatform_ImportFromDevice_Succeeded", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipPlatform_ModifyResourceMode_CannotModify() As String
            Get
                Return ResourceManager.GetString("NeuronChipPlatform_ModifyResourceMode_CannotModify", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipPlatform_ModifyResourceMode_OutOfBound() As String
            Get
                Return ResourceManager.GetString("NeuronChipPlatform_ModifyResourceMode_OutOfBound", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipPlatform_ModifyResourceMode_OutOfRange() As String
            Get
                Return ResourceManager.GetString("NeuronChipPlatform_ModifyResourceMode_OutOfRange", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipPlatform_SetupDeviceForGpl_DeviceReady() As String
            Get
                Return ResourceManager.GetString("NeuronChipPlatform_SetupDeviceForGpl_DeviceReady", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipPlatform_SetupDeviceForGpl_VerifyDevice() As String
            Get
                Return ResourceManager.GetString("NeuronChipPlatform_SetupDeviceForGpl_VerifyDevice", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipProjectInformation_ReadFromDevice_ReadFailed() As String
            Get
                Return ResourceManager.GetString("NeuronChipProjectInformation_ReadFromDevice_ReadFailed", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipProjectInformation_ReadFromDevice_ReadInfo() As String
            Get
                Return ResourceManager.GetString("NeuronChipProjectInformation_ReadFromDevice_ReadInfo", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipProjectInformation_ReadFromDevice_ReadSucceeded() As String
            Get
                Return ResourceManager.GetString("NeuronChipProjectInformation_ReadFromDevice_ReadSucceeded", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipProjectInformation_WriteToDevice_WriteFailed() As String
            Get
                Return ResourceManager.GetString("NeuronChipProjectInformation_WriteToDevice_WriteFailed", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipProjectInformation_WriteToDevice_WriteInfo() As String
            Get
                Return ResourceManager.GetString("NeuronChipProjectInformation_WriteToDevice_WriteInfo", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipProjectInformation_WriteToDevice_WriteSucceeded() As String
            Get
                Return ResourceManager.GetString("NeuronChipProjectInformation_WriteToDevice_WriteSucceeded", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipSerializer_Deserialize_ArrayCP() As String
            Get
                Return ResourceManager.GetString("NeuronChipSerializer_Deserialize_ArrayCP", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipSerializer_Deserialize_ArrayValues() As String
            Get
                Return ResourceManager.GetString("NeuronChipSerializer_Deserialize_ArrayValues", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipSerializer_Deserialize_CannotDeserializeCP() As String
            Get
                Return ResourceManager.GetString("NeuronChipSerializer_Deserialize_CannotDeserializeCP", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipSerializer_Deserialize_CannotDeserializeValue() As String
            Get
                Return ResourceManager.GetString("NeuronChipSerializer_Deserialize_CannotDeserializeValue", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipSerializer_Serialize_CannotSerializeArrayCP() As String
            Get
                Return ResourceManager.GetString("NeuronChipSerializer_Serialize_CannotSerializeArrayCP", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipSerializer_Serialize_CannotSerializeCP() As String
            Get
                Return ResourceManager.GetString("NeuronChipSerializer_Serialize_CannotSerializeCP", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipSmartSensorModuleResource_ValidateConfiguration_InvalidDisplay() As String
            Get
                Return ResourceManager.GetString("NeuronChipSmartSensorModuleResource_ValidateConfiguration_InvalidDisplay", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipStack_RequestValueFromOutput_CompilerError() As String
            Get
                Return ResourceManager.GetString("NeuronChipStack_RequestValueFromOutput_CompilerError", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipSynchronizationManage_DownloadNivFanInAverageBinding() As String
            Get
                Return ResourceManager.GetString("NeuronChipSynchronizationManage_DownloadNivFanInAverageBinding", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipSynchronizationManager_Done() As String
            Get
                Return ResourceManager.GetString("NeuronChipSynchronizationManager_Done", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipSynchronizationManager_DownloadComInputsConfigurationToDevice_SmartSensorAndWireless() As String
            Get
                Return ResourceManager.GetString("NeuronChipSynchronizationManager_DownloadComInputsConfigurationToDevice_SmartSensorAndWireless", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipSynchronizationManager_DownloadConstanttoDevice_Enum_Constant() As String
            Get
                Return ResourceManager.GetString("NeuronChipSynchronizationManager_DownloadConstanttoDevice_Enum_Constant", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipSynchronizationManager_DownloadConstantToDevice_Numeric_Constant() As String
            Get
                Return ResourceManager.GetString("NeuronChipSynchronizationManager_DownloadConstantToDevice_Numeric_Constant", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipSynchronizationManager_DownloadDeviceOptionsToDevice_DeviceOptions() As String
            Get
                Return ResourceManager.GetString("NeuronChipSynchronizationManager_DownloadDeviceOptionsToDevice_DeviceOptions", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipSynchronizationManager_DownloadHwInputsConfigurationToDevice_HardwareInputs() As String
            Get
                Return ResourceManager.GetString("NeuronChipSynchronizationManager_DownloadHwInputsConfigurationToDevice_HardwareInputs", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipSynchronizationManager_DownloadHwOutputsConfigurationToDevice_HardwareOutputsAndFloating() As String
            Get
                Return ResourceManager.GetString("NeuronChipSynchronizationManager_DownloadHwOutputsConfigurationToDevice_HardwareOutputsAndFloating", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipSynchronizationManager_DownloadModesAndValuesToDevice_All_Resources() As String
            Get
                Return ResourceManager.GetString("NeuronChipSynchronizationManager_DownloadModesAndValuesToDevice_All_Resources", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipSynchronizationManager_DownloadNVIConfigurationToDevice_NVI() As String
            Get
                Return ResourceManager.GetString("NeuronChipSynchronizationManager_DownloadNVIConfigurationToDevice_NVI", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipSynchronizationManager_DownloadNVOConfigurationToDevice_NVO() As String
            Get
                Return ResourceManager.GetString("NeuronChipSynchronizationManager_DownloadNVOConfigurationToDevice_NVO", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipSynchronizationManager_DownloadPIDsConfigurationToDevice_PID() As String
            Get
                Return ResourceManager.GetString("NeuronChipSynchronizationManager_DownloadPIDsConfigurationToDevice_PID", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipSynchronizationManager_DownloadTimersConfigurationToDevice_Timer() As String
            Get
                Return ResourceManager.GetString("NeuronChipSynchronizationManager_DownloadTimersConfigurationToDevice_Timer", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipSynchronizationManager_DownloadVAVConfigurationToDevice_VAV() As String
            Get
                Return ResourceManager.GetString("NeuronChipSynchronizationManager_DownloadVAVConfigurationToDevice_VAV", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipSynchronizationManager_UploadComInputsConfigurationToDevice_WirelessInputs() As String
            Get
                Return ResourceManager.GetString("NeuronChipSynchronizationManager_UploadComInputsConfigurationToDevice_WirelessInputs", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipSynchronizationManager_UploadComInputsConfigurationToDevicee_SmartSensorOutputs() As String
            Get
                Return ResourceManager.GetString("NeuronChipSynchronizationManager_UploadComInputsConfigurationToDevicee_SmartSensorOutputs", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipSynchronizationManager_UploadConstantFromDevice_Enum_Constant() As String
            Get
                Return ResourceManager.GetString("NeuronChipSynchronizationManager_UploadConstantFromDevice_Enum_Constant", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipSynchronizationManager_UploadConstantFromDevice_Numeric_Constant() As String
            Get
                Return ResourceManager.GetString("NeuronChipSynchronizationManager_UploadConstantFromDevice_Numeric_Constant", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipSynchronizationManager_UploadDeviceOptionsFromDevice_DeviceOptions() As String
            Get
                Return ResourceManager.GetString("NeuronChipSynchronizationManager_UploadDeviceOptionsFromDevice_DeviceOptions", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipSynchronizationManager_UploadFloatingOutputsConfigurationFromDevice_FloatingOutput() As String
            Get
                Return ResourceManager.GetString("NeuronChipSynchronizationManager_UploadFloatingOutputsConfigurationFromDevice_FloatingOutput", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipSynchronizationManager_UploadHwInputConfigurationFromDevice_hardwareInputs() As String
            Get
                Return ResourceManager.GetString("NeuronChipSynchronizationManager_UploadHwInputConfigurationFromDevice_hardwareInputs", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipSynchronizationManager_UploadHwOutputsConfigurationFromDevice_HardwareOutput() As String
            Get
                Return ResourceManager.GetString("NeuronChipSynchronizationManager_UploadHwOutputsConfigurationFromDevice_HardwareOutput", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipSynchronizationManager_UploadNVInputsConfigurationFromDevice_NVI() As String
            Get
                Return ResourceManager.GetString("NeuronChipSynchronizationManager_UploadNVInputsConfigurationFromDevice_NVI", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipSynchronizationManager_UploadNVOutputsConfigurationFromDevice_NVO() As String
            Get
                Return ResourceManager.GetString("NeuronChipSynchronizationManager_UploadNVOutputsConfigurationFromDevice_NVO", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipSynchronizationManager_UploadPIDsConfiguratinFromDevice_PID() As String
            Get
                Return ResourceManager.GetString("NeuronChipSynchronizationManager_UploadPIDsConfiguratinFromDevice_PID", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipSynchronizationManager_UploadResourceModeAndValueFromDevice_EnumVariable() As String
            Get
                Return ResourceManager.GetString("NeuronChipSynchronizationManager_UploadResourceModeAndValueFromDevice_EnumVariable", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipSynchronizationManager_UploadResourceModeAndValueFromDevice_HardwareInputs() As String
            Get
                Return ResourceManager.GetString("NeuronChipSynchronizationManager_UploadResourceModeAndValueFromDevice_HardwareInputs", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipSynchronizationManager_UploadResourceModeAndValueFromDevice_HardwareOutput() As String
            Get
                Return ResourceManager.GetString("NeuronChipSynchronizationManager_UploadResourceModeAndValueFromDevice_HardwareOutput", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipSynchronizationManager_UploadResourceModeAndValueFromDevice_NumericVariable() As String
            Get
                Return ResourceManager.GetString("NeuronChipSynchronizationManager_UploadResourceModeAndValueFromDevice_NumericVariable", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipSynchronizationManager_UploadResourceModeAndValueFromDevice_SmartSensorOuputs() As String
            Get
                Return ResourceManager.GetString("NeuronChipSynchronizationManager_UploadResourceModeAndValueFromDevice_SmartSensorOuputs", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipSynchronizationManager_UploadResourceModeAndValueFromDevice_WirelessInputs() As String
            Get
                Return ResourceManager.GetString("NeuronChipSynchronizationManager_UploadResourceModeAndValueFromDevice_WirelessInputs", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipSynchronizationManager_UploadTimersConfiguratinFromDevice_Timer() As String
            Get
                Return ResourceManager.GetString("NeuronChipSynchronizationManager_UploadTimersConfiguratinFromDevice_Timer", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipSynchronizationManager_UploadVAVConfigurationFromDevice_VAV() As String
            Get
                Return ResourceManager.GetString("NeuronChipSynchronizationManager_UploadVAVConfigurationFromDevice_VAV", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipTimerResource_ConfigureDevice_SendFailed() As String
            Get
                Return ResourceManager.GetString("NeuronChipTimerResource_ConfigureDevice_SendFailed", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipTimerResource_ConfigureDevice_SendingConfig() As String
            Get
                Return ResourceManager.GetString("NeuronChipTimerResource_ConfigureDevice_SendingConfig", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipTimerResource_ConfigureDevice_SendSucceeded() As String
            Get
                Return ResourceManager.GetString("NeuronChipTimerResource_ConfigureDevice_SendSucceeded", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipTimerResource_ReadConfigurationFromDevice_ReadFailed() As String
            Get
                Return ResourceManager.GetString("NeuronChipTimerResource_ReadConfigurationFromDevice_ReadFailed", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipTimerResource_ReadConfigurationFromDevice_Reading() As String
            Get
                Return ResourceManager.GetString("NeuronChipTimerResource_ReadConfigurationFromDevice_Reading", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipTimerResource_ReadConfigurationFromDevice_ReadSucceeded() As String
            Get
                Return ResourceManager.GetString("NeuronChipTimerResource_ReadConfigurationFromDevice_ReadSucceeded", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipVavBalancingManager_New_InvalidFormat() As String
            Get
                Return ResourceManager.GetString("NeuronChipVavBalancingManager_New_InvalidFormat", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipVavDamperResource_ConfigureDevice_SendFailed() As String
            Get
                Return ResourceManager.GetString("NeuronChipVavDamperResource_ConfigureDevice_SendFailed", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipVavDamperResource_ConfigureDevice_SendingConfig() As String
            Get
                Return ResourceManager.GetString("NeuronChipVavDamperResource_ConfigureDevice_SendingConfig", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipVavDamperResource_ConfigureDevice_SendSucceeded() As String
            Get
                Return ResourceManager.GetString("NeuronChipVavDamperResource_ConfigureDevice_SendSucceeded", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipVavDamperResource_ReadConfigurationFromDevice_ReadFailed() As String
            Get
                Return ResourceManager.GetString("NeuronChipVavDamperResource_ReadConfigurationFromDevice_ReadFailed", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipVavDamperResource_ReadConfigurationFromDevice_Reading() As String
            Get
                Return ResourceManager.GetString("NeuronChipVavDamperResource_ReadConfigurationFromDevice_Reading", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipVavDamperResource_ReadConfigurationFromDevice_ReadSucceeded() As String
            Get
                Return ResourceManager.GetString("NeuronChipVavDamperResource_ReadConfigurationFromDevice_ReadSucceeded", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipVavFlowSensorResource_ConfigureDevice_SendFailed() As String
            Get
                Return ResourceManager.GetString("NeuronChipVavFlowSensorResource_ConfigureDevice_SendFailed", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipVavFlowSensorResource_ConfigureDevice_SendingConfig() As String
            Get
                Return ResourceManager.GetString("NeuronChipVavFlowSensorResource_ConfigureDevice_SendingConfig", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipVavFlowSensorResource_ConfigureDevice_SendSucceeded() As String
            Get
                Return ResourceManager.GetString("NeuronChipVavFlowSensorResource_ConfigureDevice_SendSucceeded", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipVavFlowSensorResource_ReadConfigurationFromDevice_ReadFailed() As String
            Get
                Return ResourceManager.GetString("NeuronChipVavFlowSensorResource_ReadConfigurationFromDevice_ReadFailed", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipVavFlowSensorResource_ReadConfigurationFromDevice_ReadingConfig() As String
            Get
                Return ResourceManager.GetString("NeuronChipVavFlowSensorResource_ReadConfigurationFromDevice_ReadingConfig", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipVavFlowSensorResource_ReadConfigurationFromDevice_ReadSucceeded() As String
            Get
                Return ResourceManager.GetString("NeuronChipVavFlowSensorResource_ReadConfigurationFromDevice_ReadSucceeded", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipVavFlowSensorResource_SendFlowUnit_SendFailed() As String
            Get
                Return ResourceManager.GetString("NeuronChipVavFlowSensorResource_SendFlowUnit_SendFailed", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipVavFlowSensorResource_SendFlowUnit_SendingConfig() As String
            Get
                Return ResourceManager.GetString("NeuronChipVavFlowSensorResource_SendFlowUnit_SendingConfig", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipVavPressureModuleResource_ConfigureDevice_SendFailed() As String
            Get
                Return ResourceManager.GetString("NeuronChipVavPressureModuleResource_ConfigureDevice_SendFailed", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipVavPressureModuleResource_ConfigureDevice_SendingConfig() As String
            Get
                Return ResourceManager.GetString("NeuronChipVavPressureModuleResource_ConfigureDevice_SendingConfig", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipVavPressureModuleResource_ConfigureDevice_SendSucceeded() As String
            Get
                Return ResourceManager.GetString("NeuronChipVavPressureModuleResource_ConfigureDevice_SendSucceeded", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipVavPressureModuleResource_ReadConfigurationFromDevice_ReadFailed() As String
            Get
                Return ResourceManager.GetString("NeuronChipVavPressureModuleResource_ReadConfigurationFromDevice_ReadFailed", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipVavPressureModuleResource_ReadConfigurationFromDevice_Reading() As String
            Get
                Return ResourceManager.GetString("NeuronChipVavPressureModuleResource_ReadConfigurationFromDevice_Reading", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipVavPressureModuleResource_ReadConfigurationFromDevice_ReadSucceeded() As String
            Get
                Return ResourceManager.GetString("NeuronChipVavPressureModuleResource_ReadConfigurationFromDevice_ReadSucceeded", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipVavPressureModuleResource_SendPressureUnit_SendFailed() As String
            Get
                Return ResourceManager.GetString("NeuronChipVavPressureModuleResource_SendPressureUnit_SendFailed", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipVavPressureModuleResource_SendPressureUnit_SendingConfig() As String
            Get
                Return ResourceManager.GetString("NeuronChipVavPressureModuleResource_SendPressureUnit_SendingConfig", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipVavPressureModuleResource_SyncronizeZeroCalibrationDone_ReadFailed() As String
            Get
                Return ResourceManager.GetString("NeuronChipVavPressureModuleResource_SyncronizeZeroCalibrationDone_ReadFailed", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipVavPressureModuleResource_SyncronizeZeroCalibrationDone_ReadingCalibration() As String
            Get
                Return ResourceManager.GetString("NeuronChipVavPressureModuleResource_SyncronizeZeroCalibrationDone_ReadingCalibration", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipWirelessInputManager_StartLearnMode_DeviceNotSupported() As String
            Get
                Return ResourceManager.GetString("NeuronChipWirelessInputManager_StartLearnMode_DeviceNotSupported", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipWirelessModuleResource_ValidateModuleId_InvalidId() As String
            Get
                Return ResourceManager.GetString("NeuronChipWirelessModuleResource_ValidateModuleId_InvalidId", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipWirelessModuleResource_ValidateModuleId_LengthExceeded() As String
            Get
                Return ResourceManager.GetString("NeuronChipWirelessModuleResource_ValidateModuleId_LengthExceeded", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipWirelessModuleResource_ValidateModuleId_ReservedId() As String
            Get
                Return ResourceManager.GetString("NeuronChipWirelessModuleResource_ValidateModuleId_ReservedId", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NeuronChipWirelessModuleResource_ValidateModuleId_WrongFormat() As String
            Get
                Return ResourceManager.GetString("NeuronChipWirelessModuleResource_ValidateModuleId_WrongFormat", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property OutgoingTag_TagName_AlreadyDefined() As String
            Get
                Return ResourceManager.GetString("OutgoingTag_TagName_AlreadyDefined", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property OutgoingTag_TagName_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("OutgoingTag_TagName_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property OutputSender_RunPostSendTasks_Running() As String
            Get
                Return ResourceManager.GetString("OutputSender_RunPostSendTasks_Running", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property OutputSender_RunPreSendTasks_Running() As String
            Get
                Return ResourceManager.GetString("OutputSender_RunPreSendTasks_Running", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property OutputSender_SendCompilationOutputToDevice_CodeSent() As String
            Get
                Return ResourceManager.GetString("OutputSender_SendCompilationOutputToDevice_CodeSent", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property OutputSender_SendCompilationOutputToDevice_ErrorSendingCode() As String
            Get
                Return ResourceManager.GetString("OutputSender_SendCompilationOutputToDevice_ErrorSendingCode", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Platform_VerifyRequirementsForShape_ShapeNotSupported() As String
            Get
                Return ResourceManager.GetString("Platform_VerifyRequirementsForShape_ShapeNotSupported", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Platform_VerifyRequirementsForShape_VersionNotSupported() As String
            Get
                Return ResourceManager.GetString("Platform_VerifyRequirementsForShape_VersionNotSupported", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Port_MustBeConnected_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("Port_MustBeConnected_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Port_Name_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("Port_Name_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property PressureSensor_Index_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("PressureSensor_Index_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Project_Author_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("Project_Author_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Project_ControllerType_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("Project_ControllerType_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Project_CreationDate_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("Project_CreationDate_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Project_Description_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("Project_Description_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Project_Identifier_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("Project_Identifier_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Project_LastModificationDate_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("Project_LastModificationDate_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Project_MeasurementSystem_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("Project_MeasurementSystem_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Project_Name_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("Project_Name_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Project_Resolution_Finished() As String
            Get
                Return ResourceManager.GetString("Project_Resolution_Finished", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Project_Resolution_MissingReference_Downloaded() As String
            Get
                Return ResourceManager.GetString("Project_Resolution_MissingReference_Downloaded", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Project_Resolution_MissingReference_NotFound() As String
            Get
                Return ResourceManager.GetString("Project_Resolution_MissingReference_NotFound", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Project_Resolution_MissingReferenceFound() As String
            Get
                Return ResourceManager.GetString("Project_Resolution_MissingReferenceFound", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Project_Resolution_Started() As String
            Get
                Return ResourceManager.GetString("Project_Resolution_Started", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Project_Saving_Extension_Reference() As String
            Get
                Return ResourceManager.GetString("Project_Saving_Extension_Reference", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Project_Version_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("Project_Version_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ProjectCodeCompiler_CompileProject_BuildFailed() As String
            Get
                Return ResourceManager.GetString("ProjectCodeCompiler_CompileProject_BuildFailed", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ProjectCodeCompiler_CompileProject_BuildSucceeded() As String
            Get
                Return ResourceManager.GetString("ProjectCodeCompiler_CompileProject_BuildSucceeded", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ProjectCodeCompiler_ComputeMaximumElements_CompilerError() As String
            Get
                Return ResourceManager.GetString("ProjectCodeCompiler_ComputeMaximumElements_CompilerError", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ProjectCodeCompiler_InternalCompileProject_BuildStarted() As String
            Get
                Return ResourceManager.GetString("ProjectCodeCompiler_InternalCompileProject_BuildStarted", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ProjectCodeCompiler_RunPreBuildTasks_RunPostTasks() As String
            Get
                Return ResourceManager.GetString("ProjectCodeCompiler_RunPreBuildTasks_RunPostTasks", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ProjectCodeCompiler_RunPreBuildTasks_RunPreTasks() As String
            Get
                Return ResourceManager.GetString("ProjectCodeCompiler_RunPreBuildTasks_RunPreTasks", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ProjectCodeCompiler_VerifyStackSize_ErrorMessage() As String
            Get
                Return ResourceManager.GetString("ProjectCodeCompiler_VerifyStackSize_ErrorMessage", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Ramp_TimeBase_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("Ramp_TimeBase_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ResourceManager_ChangeResourceIndex_IndexAlreadyUsed() As String
            Get
                Return ResourceManager.GetString("ResourceManager_ChangeResourceIndex_IndexAlreadyUsed", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ResourceManager_CreateInactiveResource_InactiveResources() As String
            Get
                Return ResourceManager.GetString("ResourceManager_CreateInactiveResource_InactiveResources", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ResourceUsageCollection_CreateNextResourceUsageInfo_CannotShared() As String
            Get
                Return ResourceManager.GetString("ResourceUsageCollection_CreateNextResourceUsageInfo_CannotShared", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ResourceUsageCollection_GetFirstResourceIndex_NoMoreResource() As String
            Get
                Return ResourceManager.GetString("ResourceUsageCollection_GetFirstResourceIndex_NoMoreResource", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Shape_Bounds_HeightError() As String
            Get
                Return ResourceManager.GetString("Shape_Bounds_HeightError", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Shape_Bounds_WidthError() As String
            Get
                Return ResourceManager.GetString("Shape_Bounds_WidthError", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Shape_Description_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("Shape_Description_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Shape_Location_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("Shape_Location_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Shape_Name_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("Shape_Name_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Shape_Name_EmptyName() As String
            Get
                Return ResourceManager.GetString("Shape_Name_EmptyName", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Shape_Size_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("Shape_Size_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ShapeRequirementsBuildTask_Run_Validating() As String
            Get
                Return ResourceManager.GetString("ShapeRequirementsBuildTask_Run_Validating", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ShapeRequirementsBuildTask_VerifyBlockRequirements_InvalidPropertyIndex() As String
            Get
                Return ResourceManager.GetString("ShapeRequirementsBuildTask_VerifyBlockRequirements_InvalidPropertyIndex", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ShapeRequirementsBuildTask_VerifyBlockRequirements_MaxInstancesSupported() As String
            Get
                Return ResourceManager.GetString("ShapeRequirementsBuildTask_VerifyBlockRequirements_MaxInstancesSupported", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property SmartSensorOutput_Index_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("SmartSensorOutput_Index_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property SmartStages_NumberOfStages_NumberOfStages_NumberAccepted() As String
            Get
                Return ResourceManager.GetString("SmartStages_NumberOfStages_NumberOfStages_NumberAccepted", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property StartDelay_TimeBase_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("StartDelay_TimeBase_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property StartStopDelay_TimeBase_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("StartStopDelay_TimeBase_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property StopDelay_TimeBase_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("StopDelay_TimeBase_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Summation_TimeBase_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("Summation_TimeBase_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Summation_TimeInterval_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("Summation_TimeInterval_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Summation_TimeInterval_GreaterThanZero() As String
            Get
                Return ResourceManager.GetString("Summation_TimeInterval_GreaterThanZero", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property SynchronizationManager_OnSynchronizationStarted_DeviceNotRecognized() As String
            Get
                Return ResourceManager.GetString("SynchronizationManager_OnSynchronizationStarted_DeviceNotRecognized", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property TextShape_Alignment_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("TextShape_Alignment_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property TextShape_BackColor_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("TextShape_BackColor_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property TextShape_BackColorStyle_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("TextShape_BackColorStyle_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property TextShape_BorderColor_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("TextShape_BorderColor_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property TextShape_BorderDashStyle_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("TextShape_BorderDashStyle_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property TextShape_BorderVisible_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("TextShape_BorderVisible_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property TextShape_BorderWidth_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("TextShape_BorderWidth_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property TextShape_CornerStyle_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("TextShape_CornerStyle_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property TextShape_Font_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("TextShape_Font_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property TextShape_ForeColor_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("TextShape_ForeColor_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property TextShape_GradientColor_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("TextShape_GradientColor_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property TextShape_Text_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("TextShape_Text_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property TextShape_TextType_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("TextShape_TextType_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Timer_Persist_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("Timer_Persist_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Toggle_Persist_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("Toggle_Persist_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property UnitConversionSendTask_Run_ConversionRules() As String
            Get
                Return ResourceManager.GetString("UnitConversionSendTask_Run_ConversionRules", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Variable_Persist_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("Variable_Persist_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property WirelessInput_Index_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("WirelessInput_Index_DescriptionAttribute", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property WirelessModulesBuildTask_ValidateWirelessSettings_InvalidModuleId() As String
            Get
                Return ResourceManager.GetString("WirelessModulesBuildTask_ValidateWirelessSettings_InvalidModuleId", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property WirelessModulesBuildTask_ValidateWirelessSettings_NoModuleAssigned() As String
            Get
                Return ResourceManager.GetString("WirelessModulesBuildTask_ValidateWirelessSettings_NoModuleAssigned", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property WirelessModulesBuildTask_ValidateWirelessSettings_SmartAndWireless() As String
            Get
                Return ResourceManager.GetString("WirelessModulesBuildTask_ValidateWirelessSettings_SmartAndWireless", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
