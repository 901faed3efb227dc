Imports DN = Braretix.Network.Data
Imports Lon = Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Gpl.Model.Platforms.NeuronChip
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.NeuronChip
Imports Braretix.Gpl.Model.Platforms

Namespace Platforms.NeuronChip

    ''' <summary>
    ''' The implementation of the <see cref="Platform"/> for a Neuron Chip device.
    ''' </summary>
    <SupportsDevice("IsDeviceSupported")> Public Class NeuronChipPlatform
        Inherits Common.CommonPlatform

#Region "Constants"

        ''' <summary>
        ''' Defines the exact number of available internals timers.
        ''' By opposition to <c>NeuronChipTimerResource</c> which can be used to define Off Delay or On Delay that are based on multiple internal timers.
        ''' </summary>
        Public Const NumberOfInternalTimers = 30

        ''' <summary>
        ''' Defines a constant for the total number of IntegerEnumeration resources.
        ''' </summary>
        Public Const NumberOfEnumConstants = 31

        ''' <summary>
        ''' Defines a constant for the total number of Integer resources.
        ''' </summary>
        Public Const NumberOfNumericConstants = 28

        ''' <summary>
        ''' Defines a constant for the total number of IntegerEnumeration variables.
        ''' </summary>
        Public Const NumberOfEnumVariables = 27

        ''' <summary>
        ''' Defines a constant for the total number of Integer variables.
        ''' </summary>
        Public Const NumberOfNumericVariables = 35

        ''' <summary>
        ''' Defines a constant for the number of persistent values.
        ''' </summary>
        Public Const NumberOfPersistentValues = 10

        ''' <summary>
        ''' Defines a constant for the number of Pids.
        ''' </summary>
        Public Const NumberOfPids = 16

        ''' <summary>
        ''' TimersOnOff, CodeTimersOnOff, Timers2On1Off and Timers2On3Off.
        ''' </summary>
        Public Const NumberOfTimers = 15

        ''' <summary>
        ''' Defines a constant for the number of wireless modules.
        ''' </summary>
        Public Const NumberOfWirelessModules = 14

        ''' <summary>
        ''' Defines a constant for the minimum <see cref="Double"/> value supported by a Numeric Constant / Variable.
        ''' </summary>
        Public Const MinimumNumericValue As Double = -83886.08

        ''' <summary>
        ''' Defines a constant for the maximum <see cref="Double"/> value supported by a Numeric Constant / Variable.
        ''' </summary>
        Public Const MaximumNumericValue As Double = 83886.07

        ''' <summary>
        ''' Represents the first index of the NetworkVariablesInput related to the FanIn feature.
        ''' </summary>
        Public Const FanInFirstNviIndex As Integer = 14

        ''' <summary>
        ''' Represents the first index of the NetworkVariableInput related to the Hi/Low selection.
        ''' </summary>
        Public Const HiLowSelFirstNviIndex As Integer = 12

        ''' <summary>
        ''' Represents the first bloc of the code backup to read/write to.
        ''' </summary>
        Public Const CodeBackup1StartPosition = 1024

        ''' <summary>
        ''' Represents the size of the first bloc.
        ''' </summary>
        Public Const CodeBackup1Size = 64480

        ''' <summary>
        ''' Represents the size of the second bloc.
        ''' </summary>
        Public Const CodeBackup2Size = 32736

        ''' <summary>
        ''' Represents the start position of the Second bloc.
        ''' </summary>
        Public Const CodeBackup2StartPosition = 0

        ''' <summary>
        ''' Represents the total size of the backup of the code.
        ''' </summary>
        Public Const TotalCodeBackupSize = 97216

#End Region

#Region "Fields"

        ''' <summary>
        ''' Holds the object holding information about the platform.
        ''' </summary>
        Private Shared m_PlatformInformation As New NeuronChipPlatformInformation

        ''' <summary>
        ''' Used to cache the number of inputs of the device.
        ''' </summary>
        Private m_NumberOfInputs As Integer = -1

        ''' <summary>
        ''' Used to cache the number of outputs of the device.
        ''' </summary>
        Private m_NumberOfOutputs As Integer = -1

        ''' <summary>
        ''' Used to cache the number of available Floating Outputs of the device.
        ''' </summary>
        Private m_NumberOfFloatingOutputs As Integer = -1

        ''' <summary>
        ''' Used to cache the number of nvi's of the device.
        ''' </summary>
        Private m_NumberOfNvi As Integer = -1

        ''' <summary>
        ''' Used to cache the number of nvo's of the device.
        ''' </summary>
        Private m_NumberOfNvo As Integer = -1

        ''' <summary>
        ''' Used to cache the number of schedules of the device.
        ''' </summary>
        Private m_NumberOfSchedules As Integer = -1

        ''' <summary>
        ''' List of requirements that can be determined with the collected data. Caches later values.
        ''' </summary>
        Private m_StaticSupportedRequirements As New List(Of String)

        ''' <summary>
        ''' Cache of the isWirelessSupported method.
        ''' </summary>
        Private m_IsWirelessSupported As Integer = -1

        ''' <summary>
        ''' Date of the last state refresh on the device.
        ''' </summary>
        Private m_DateOfLastStateRefresh As Date

#End Region

#Region "Properties"

        ''' <summary>
        ''' Provides information about the current platform.
        ''' </summary>
        Public Shared ReadOnly Property PlatformInformation As NeuronChipPlatformInformation
            Get
                ' One shared information object serves every platform instance.
                Return m_PlatformInformation
            End Get
        End Property

        ''' <summary>
        ''' Extends the representation of the device associated to this platform.
        ''' </summary>
        Public Shadows ReadOnly Property Device As Lon.LonDevice
            Get
                Return CType(MyBase.Device, Lon.LonDevice)
            End Get
        End Property

        ''' <summary>
        ''' Retrieves whether or not the device is online.
        ''' </summary>
        ''' <value>
        ''' <c>true</c> if the device is online, <c>false</c> if the device is disable or if it is offline
        ''' </value>
        ''' <remarks>Supercede the method of the CommonPlatform in order to use a custom framework for the background operations.</remarks>
        Public Overrides ReadOnly Property DeviceIsOnline As Boolean
            Get

                ' Working offline short-circuits before any device communication.
                If Me.WorkOffline Then
                    Return False
                End If

                ' Device polling is throttled to once per DeviceStateRefreshThrottleInterval
                ' milliseconds; between refreshes the cached State is returned.
                If Date.Now.Subtract(Me.m_DateOfLastStateRefresh).TotalMilliseconds > DeviceStateRefreshThrottleInterval Then
                    Try

                        ' See if we can peform the check in background to not affect the performance of the UI
                        If Me.SupportsBackgroundOperations Then
                            ' Background refresh returns before the state is updated, so this call
                            ' may still return the previous state.
                            CType(Me.Device, Lon.LonDevice).RefreshStateInBackground()
                        Else
                            CType(Me.Device, Lon.LonDevice).RefreshState()
                        End If

                    Catch e As Exception
                    End Try

                    ' Cache the values.
                    Me.m_DateOfLastStateRefresh = Date.Now
                End If

                ' Only Online counts as online; Disabled and every other state return False.
                Return CType(Me.Device, Lon.LonDevice).State <> Lon.DeviceState.Disabled AndAlso CType(Me.Device, Lon.LonDevice).State = Lon.DeviceState.Online
            End Get
        End Property

        ''' <summary>
        ''' Determines if the hardware is a VAV.
        ''' </summary>
        Public ReadOnly Property IsVav As Boolean
            Get
                ' A VAV-S also counts as a VAV, so it gets every VAV resource and both the "vav"
                ' and "vavs" requirements.
                If CType(Device, Lon.LonDevice).ProgramId = m_PlatformInformation.EcpVAVPid OrElse Me.IsVavS Then
                    Return True
                End If
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Determines if the hardware is a VAV-S.
        ''' </summary>
        Public ReadOnly Property IsVavS As Boolean
            Get
                If CType(Device, Lon.LonDevice).ProgramId = m_PlatformInformation.EcpVAVSPid Then
                    Return True
                End If
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Gets project information.
        ''' </summary>
        ''' <value>
        ''' Object holding all the builds information.
        ''' </value>
        Public Shadows ReadOnly Property ProjectInformation As ProjectInformation
            Get
                Return m_ProjectInformation
            End Get
        End Property
        ''' <summary>
        ''' Field initializers run right after MyBase.New, so this exists before the constructor
        ''' body formats the device variables.
        ''' </summary>
        Private m_ProjectInformation As New NeuronChipProjectInformation(Me)

        ''' <summary>
        ''' Gets the Hardware type of the device.
        ''' </summary>
        ''' <value>
        ''' The <see cref="HardwareType"/> of the device
        ''' </value>
        Public ReadOnly Property DeviceHardwareType As HardwareType
            Get
                ' The hardware type is byte 0 of the HwType field in NodeObject configuration
                ' property type 107.
                Return CType(CType(Me.Device.GetEntityFromQuery("LonMarkObjects:ProgrammaticName=NodeObject/ConfigurationProperties:TypeIndex=107"), Lon.IConfigurationProperty).RootFieldNode.Nodes("HwType").RawValue(0), HardwareType)
            End Get
        End Property

        ''' <summary>
        ''' Retrieves if the device can compile in background tasks.
        ''' </summary>
        ''' <value>
        ''' true if the device support multiple request on a connection, false otherwise
        ''' </value>
        Public Overrides ReadOnly Property SupportsBackgroundOperations As Boolean
            Get
                ' Without an object server there is no LON service to ask, so background work is
                ' reported as unsupported.
                If Me.Device.ObjectServer Is Nothing Then
                    Return False
                End If

                ' The Lon Service will give us an indication on whether or not multiple requests are supported.
                Return Me.Device.GetService(Of Lon.ILonService)().IsFeatureSupported(Lon.ServerFeature.MultipleResponseMode)
            End Get
        End Property

        ''' <summary>
        ''' Retrieves how numeric values should be converted by default (in case of conversion where endianness is supported).
        ''' </summary>
        ''' <value>The BigEndian as default is used by the Neuron Chip.</value>
        Public Overrides ReadOnly Property DefaultEndianness As Braretix.Shared.Tools.Endianness
            Get
                Return Braretix.Shared.Tools.Endianness.BigEndian
            End Get
        End Property

#End Region

#Region "Constructor & Destructor"

        ''' <summary>
        ''' Creates a new instance of the <see cref="NeuronChipPlatform"/> with the specified device and synchronization object
        ''' </summary>
        ''' <param name="device">The related device</param>
        ''' <param name="synchronizingObject">The synchronization object</param>
        Public Sub New(ByVal device As Lon.LonDevice, ByVal synchronizingObject As System.ComponentModel.ISynchronizeInvoke)
            MyBase.New(device, synchronizingObject)

            ' Hook up to DeviceState changes
            AddHandler device.DeviceStateChanged, AddressOf OnDeviceStateChanged

            ' Initialize the supported requirements.
            m_StaticSupportedRequirements.Add("lon")
            m_StaticSupportedRequirements.Add("wireless")

            ' VAV checks read the device program ID, so the device must be reachable through
            ' MyBase.Device by this point.
            If Me.IsVav Then
                m_StaticSupportedRequirements.Add("vav")
            End If
            If Me.IsVavS Then
                m_StaticSupportedRequirements.Add("vavs")
            End If
            If IsDebugVersion Then
                m_StaticSupportedRequirements.Add("debug")
            End If

            'Change Constant variables and Variable variables that aren't configured as the others. A problem will rise if we are not doing this at this point.
            FormatDeviceVariables()

        End Sub

        ''' <summary>
        ''' The SupportsDevice attribute refers to this method by name. Devices that are not LON
        ''' devices, or whose program ID is not in the platform's PID list, are rejected.
        ''' </summary>
        Friend Shared Function IsDeviceSupported(ByVal device As DN.IDevice) As Boolean
            Dim lonDevice As DN.Lon.LonDevice = TryCast(device, DN.Lon.LonDevice)

            If lonDevice Is Nothing Then
                Return False
            End If

            For Each pid In m_PlatformInformation.GetPidList()
                If lonDevice.ProgramId = pid Then
                    Return True
                End If
            Next
            Return False
        End Function

#End Region

#Region "Overriden Methods"

        ''' <summary>
        ''' Creates a new, specialized debugger for a Neuron Chip device.
        ''' </summary>
        ''' <returns>A new instance of the <see cref="Braretix.Gpl.Model.Debug.NeuronChip.NeuronChipDebugger"/> class.</returns>
        Public Overrides Function CreateDebugger() As Debug.GplDebugger
            Return New Debug.NeuronChip.NeuronChipDebugger(Me, SynchronizingObject)
        End Function

        ''' <summary>
        ''' Creates a new compiler for a Neuron Chip device.
        ''' </summary>
        ''' <returns>
        ''' A new instance of the <see cref="Compilation.NeuronChip.NeuronChipProjectCodeCompiler"/> class with its pre-build tasks.
        ''' </returns>
        Public Overrides Function CreateCompiler() As Compilation.IProjectCompiler
            Dim compiler As New Compilation.NeuronChip.NeuronChipProjectCodeCompiler(Me)

            ' Add all the pre - build tasks.
            Me.AddCompilerTasks(compiler)

            Return compiler
        End Function

        ''' <summary>
        ''' Adds pre-build tasks for this compiler.
        ''' </summary>
        ''' <param name="compiler">The compiler to add the tasks to.</param>
        Private Sub AddCompilerTasks(ByVal compiler As Compilation.NeuronChip.NeuronChipProjectCodeCompiler)

            'We need to validate the project before creating the output to send.
            compiler.PreBuildTasks.Add(New Compilation.Tasks.ShapeRequirementsBuildTask(Me)) ' MIN 1 SHAPE 
            ' Pre-build tasks are added in this order, with shape requirements first and
            ' configuration validation last.
            compiler.PreBuildTasks.Add(New Compilation.Tasks.PersistenceCheckBuildTask(Me))
            compiler.PreBuildTasks.Add(New Compilation.NeuronChip.Tasks.FloatingOutputsBuildTask(Me))
            compiler.PreBuildTasks.Add(New Compilation.NeuronChip.Tasks.WirelessModulesBuildTask(Me))
            compiler.PreBuildTasks.Add(New Compilation.NeuronChip.Tasks.UnitConversionBuildTask(Me))
            compiler.PreBuildTasks.Add(New Compilation.Tasks.ConfigurationValidationBuildTask(Me))
        End Sub

        ''' <summary>
        ''' Creates a new <see cref="Braretix.Gpl.Model.Compilation.NeuronChip.NeuronChipOutputSender"/> instance.
        ''' </summary>
        ''' <returns>Returns a new instance of the <see cref="Braretix.Gpl.Model.Compilation.NeuronChip.NeuronChipOutputSender"/> class.</returns>
        Public Overrides Function CreateOutputSender() As Compilation.OutputSender
            Dim sender As New Compilation.NeuronChip.NeuronChipOutputSender

            AddOutputSenderTasks(sender)

            Return sender
        End Function

        ''' <summary>
        ''' Adds Output sender tasks for this device.
        ''' </summary>
        ''' <param name="sender">The sender to add the tasks to.</param>
        Private Sub AddOutputSenderTasks(ByVal sender As Braretix.Gpl.Model.Compilation.NeuronChip.NeuronChipOutputSender)
            ' Added Prevalidator that forces the compilation of the project if it does not compiled for the same tool version.        
            sender.PreSendTasks.Add(New Compilation.NeuronChip.Tasks.CodeVersionValidationSendTask(Me))
            ' Hardware I/O links and COM input measurement units are sent only after the output
            ' itself.
            sender.PostSendTasks.Add(New Compilation.NeuronChip.Tasks.HardwareIONvLinksSendTask(Me))
            sender.PostSendTasks.Add(New Compilation.NeuronChip.Tasks.ComInputMeasurementUnitSendTask(Me))
        End Sub

        ''' <summary>
        ''' Creates a new <see cref="NeuronChipWirelessInputManager"/> instance.
        ''' </summary>
        ''' <returns>Returns a new <see cref="NeuronChipWirelessInputManager"/>.</returns>
        Public Function CreateWirelessManager() As Braretix.Gpl.Model.Configuration.NeuronChip.NeuronChipWirelessInputManager
            Return New Configuration.NeuronChip.NeuronChipWirelessInputManager(Me)
        End Function

        ''' <summary>
        ''' Retrieves if a given requirement is supported by the backoffice by this device.
        ''' </summary>
        ''' <param name="requirementName">Name of the requirement.</param>
        ''' <returns>true if the requirement is supported by the device, false otherwise</returns>
        ''' <remarks>This method should not check for the available hardware in the device.</remarks>
        Public Overrides Function SupportsRequirement(ByVal requirementName As String) As Boolean

            ' An empty or missing requirement is treated as always satisfied.
            If String.IsNullOrEmpty(requirementName) Then
                Return True
            End If

            ' Validate the static requirements.
            If m_StaticSupportedRequirements.Contains(requirementName.ToLower()) Then
                Return True
            End If

            ' Validate the dynamic requirements.
            Select Case requirementName.ToLower()

                Case "smartsensor"

                    Return Me.IsSmartSensorSupported()

                Case "rtc"

                    ' RTC support depends on the device exposing an RTC LonMark object, so it is
                    ' checked on each call rather than cached.
                    Return CType(Me.Device, Lon.LonDevice).LonMarkObjects.Contains("RTC")

                Case Else

                    Return False
            End Select

        End Function

        ''' <summary>
        ''' Determines if the SmartSensor Configuration is supported.
        ''' </summary>
        ''' <returns></returns>
        Private Function IsSmartSensorSupported() As Boolean
            ' Every Neuron Chip board has at least one SmartSensor.
            Return True
        End Function

        ''' <summary>
        ''' Validates if the Wireless Module is supported by the device.
        ''' </summary>
        ''' <returns>True if this devices supports wireless modules, false otherwise.</returns>
        Public Function IsWirelessSupported() As Boolean
            Return True
        End Function

        ''' <summary>
        ''' Retrieves a toolbox containing all the resources that can be used in this device.
        ''' </summary>
        ''' <returns>Returns a Toolbox which contain all the resources that are supported by this platform.</returns>
        Public Overrides Function GetDefaultToolbox() As Braretix.Gpl.Model.Toolboxes.Toolbox
            'Extract the XML that corresponds to the default toolbox for this platform/device combination
            Using configStream As IO.Stream = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream(GetType(Project).Namespace & ".NeuronChipDefaultToolbox.xml")
                'Load the toolbox
                Dim toolBox As Braretix.Gpl.Model.Toolboxes.Toolbox = New Braretix.Gpl.Model.Toolboxes.Toolbox(configStream)
                'Check the extensions to see if it can upgrade/merge/change the toolbox
                MergeToolboxWithExtensions(toolBox)
                'Return the toolbox
                Return toolBox
            End Using
        End Function

        ''' <summary>
        ''' Creates the default instance of the resource.
        ''' </summary>
        ''' <param name="resourceType">Type of resource.</param>
        ''' <param name="index">Index where the resource should be created.</param>
        ''' <returns>A new <see cref="ResourceUsageInfo"/> based on the type and the index specified as argument.</returns>
        Public Overrides Function CreateResource(ByVal resourceType As Type, ByVal index As Integer) As ResourceUsageInfo
            Dim maxindex As Integer = Me.GetMaximumNumberOfResource(resourceType)

            '(0 index based)
            If index >= maxindex Then
                Throw New ArgumentException(String.Format(My.Resources.Model_Strings.NeuronChipPlatform_CreateResource_InvalidIndex, index, resourceType))
            End If

            Select Case resourceType

                Case GetType(NeuronChipNetworkVariableInput)
                    ' The format has to be set before using the class and not when bindings is called.
                    Dim nviResource As New NeuronChipNetworkVariableInput(index)
                    ' The NV type comes from nviFP_/nvoFP_ at index + 1 and must be set before
                    ' Format, which is built from its FullFormatName.
                    nviResource.NvType = Me.GetNetworkVariable(index, False).Type
                    nviResource.Format = New TypeFormatInfo(nviResource.NvType.FullFormatName)
                    Return nviResource

                Case GetType(NeuronChipNetworkVariableOutput)
                    ' The format has to be set before using the class and not when bindings is called.
                    Dim nvoResource As New NeuronChipNetworkVariableOutput(index)
                    nvoResource.NvType = Me.GetNetworkVariable(index, True).Type
                    nvoResource.Format = New TypeFormatInfo(nvoResource.NvType.FullFormatName)
                    Return nvoResource

                Case GetType(NeuronChipVavPressureModuleResource)
                    Dim pressureModuleResource As New NeuronChipVavPressureModuleResource(index)
                    ' The VAV pressure and flow resources take their type from fixed network
                    ' variables on the device rather than from the index.
                    Dim pressureNv As Lon.INetworkVariable = CType(Me.Device.GetEntityFromQuery("LonMarkObjects/NetworkVariables:ProgrammaticName=nvoDiffPressure"), Lon.INetworkVariable)
                    pressureModuleResource.NvType = pressureNv.Type 'Setting this SETS the format so the values are converted on the fly.
                    Return pressureModuleResource
                Case GetType(NeuronChipVavFlowSensorResource)
                    Dim flowModuleResource As New NeuronChipVavFlowSensorResource(index)
                    Dim flowNv As Lon.INetworkVariable = CType(Me.Device.GetEntityFromQuery("LonMarkObjects/NetworkVariables:ProgrammaticName=nvoAirFlow"), Lon.INetworkVariable)
                    flowModuleResource.NvType = flowNv.Type 'Setting this SETS the format so the values are converted on the fly.
                    Return flowModuleResource
                Case Else
                    Return MyBase.CreateResource(resourceType, index)
            End Select
        End Function

        ''' <summary>
        ''' Gets the maximum number of the specified <paramref name="resourceType"/> supported by the device platform.
        ''' </summary>
        ''' <param name="resourceType">Resource type (subclass of <see cref="ResourceUsageInfo"/>)</param>
        ''' <returns>Returns the maximum number of resources of the specified type supported by the device platform.</returns>
        Public Overrides Function GetMaximumNumberOfResource(ByVal resourceType As Type) As Integer

            ' Types without a case fall through and return 0.
            Select Case resourceType

                Case GetType(NeuronChipHardwareInput)
                    Return Me.GetNumberOfInputs()

                Case GetType(NeuronChipHardwareOutput)
                    Return Me.GetNumberOfOutputs()

                Case GetType(InternalTimerResource)
                    Return NumberOfInternalTimers

                Case GetType(NeuronChipPid)
                    Return NumberOfPids

                Case GetType(NeuronChipSchedule)
                    Return Me.GetNumberOfSchedules()

                Case GetType(NeuronChipTimerResource)
                    Return NumberOfTimers

                Case GetType(NeuronChipVariableEnum)
                    Return NumberOfEnumVariables

                Case GetType(NeuronChipConstantEnum)
                    Return NumberOfEnumConstants

                Case GetType(NeuronChipConstantNumeric)
                    Return NumberOfNumericConstants

                Case GetType(NeuronChipVariableNumeric)
                    Return NumberOfNumericVariables

                Case GetType(PersistentValueResource)
                    Return NumberOfPersistentValues

                Case GetType(NeuronChipWirelessInputResource), GetType(NeuronChipWirelessModuleResource)
                    Return NumberOfWirelessModules

                Case GetType(NeuronChipVavPressureModuleResource)
                    ' VAV boxes carry exactly one pressure module, flow sensor and damper.
                    Return 1 'One single Pressure Module Per VAV Box.
                Case GetType(NeuronChipVavFlowSensorResource)
                    Return 1 'One single Flow sensor Per VAV Box.
                Case GetType(NeuronChipVavDamperResource)
                    Return 1 'One single Damper Per VAV Box.

                Case GetType(NeuronChipNetworkVariableInput)
                    Return GetNumberOfNvi()
                Case GetType(NeuronChipNetworkVariableOutput)
                    Return GetNumberOfNvo()
                Case GetType(NeuronChipComInputConfigurator)
                    Return NumberOfWirelessModules

                Case GetType(NeuronChipSmartSensorModuleResource)
                    ' Only one module available.
                    Return 1

                Case GetType(NeuronChipFloatingOutput)
                    Return GetNumberOfFloatingOutputs()

                Case GetType(NeuronChipSmartSensorOutputResource)
                    Return 4


                Case GetType(CodeScanTimeResource)
                    ' Only one module available.
                    Return 1

                Case GetType(NeuronChipHardwareOutputPwm)
                    Return 1

                Case GetType(NeuronChipDeviceOptions)
                    Return 1

            End Select

        End Function

        ''' <summary>
        ''' Gets the list of available indexes for the specified <paramref name="resourceType"/> regarding the other resources in the <paramref name="project"/>.
        ''' </summary>
        ''' <param name="project">The project.</param>
        ''' <param name="resourceType">The resource type.</param>
        ''' <returns>
        ''' Returns a <see cref="List(Of Integer)"/> containing the list of available indexes for the specified <paramref name="resourceType"/> regarding the other resources in the <paramref name="project"/>.
        ''' </returns>
        Public Overrides Function GetAvailableResourceIndexes(ByVal project As Project, ByVal resourceType As Type) As List(Of Integer)
            Dim availableIndexes As New List(Of Integer)

            Select Case resourceType

                Case GetType(NeuronChipHardwareInput)
                    For i As Integer = 0 To Me.GetNumberOfInputs() - 1
                        availableIndexes.Add(i)
                    Next

                Case GetType(NeuronChipHardwareOutput)
                    Dim hwOutput As NeuronChipHardwareOutput
                    For i As Integer = 0 To Me.GetNumberOfOutputs() - 1
                        hwOutput = CType(project.ResourceManager.GetResourceInfo(GetType(NeuronChipHardwareOutput), i), NeuronChipHardwareOutput)
                        ' Outputs whose signal type is TriStatePreferred are withheld. An index
                        ' with no resource in the project is offered.
                        If hwOutput Is Nothing OrElse CType(hwOutput.SignalType, DN.Lon.ConfigurationProperty).Value <> OutputSignalType.TriStatePreferred Then
                            ' Add the available index in the list
                            availableIndexes.Add(i)
                        End If

                    Next

                Case GetType(NeuronChipVariableEnum)
                    For i As Integer = 0 To NumberOfEnumVariables - 1
                        availableIndexes.Add(i)
                    Next

                Case GetType(NeuronChipVariableNumeric)
                    For i As Integer = 0 To NumberOfNumericVariables - 1
                        availableIndexes.Add(i)
                    Next

                Case GetType(NeuronChipConstantEnum)
                    ' 0 to 30 yields 31 indexes, one per enum constant (NumberOfEnumConstants).
                    For i As Integer = 0 To NumberOfInternalTimers
                        availableIndexes.Add(i)
                    Next

                Case GetType(NeuronChipConstantNumeric)
                    ' 0 to 27 yields 28 indexes, one per numeric constant
                    ' (NumberOfNumericConstants).
                    For i As Integer = 0 To NumberOfEnumVariables
                        availableIndexes.Add(i)
                    Next

                Case GetType(InternalTimerResource)
                    For i As Integer = 0 To 29
                        availableIndexes.Add(i)
                    Next

                Case GetType(NeuronChipNetworkVariableInput)
                    For i As Integer = 0 To Me.GetNumberOfNvi() - 1
                        availableIndexes.Add(i)
                    Next

                Case GetType(NeuronChipNetworkVariableOutput)
                    For i As Integer = 0 To Me.GetNumberOfNvo() - 1
                        availableIndexes.Add(i)
                    Next

                Case GetType(PersistentValueResource)
                    For i As Integer = 0 To NumberOfPersistentValues - 1
                        availableIndexes.Add(i)
                    Next

                Case GetType(NeuronChipPid)
                    ' 0 to 15 yields 16 indexes, one per PID (NumberOfPids).
                    For i As Integer = 0 To NumberOfTimers
                        availableIndexes.Add(i)
                    Next

                Case GetType(NeuronChipSchedule)
                    For i As Integer = 0 To Me.GetNumberOfSchedules() - 1
                        availableIndexes.Add(i)
                    Next

                Case GetType(NeuronChipSmartSensorModuleResource)
                    availableIndexes.Add(0) 'Only one module.

                Case GetType(NeuronChipTimerResource)
                    For i As Integer = 0 To 14
                        availableIndexes.Add(i)
                    Next

                Case GetType(NeuronChipWirelessModuleResource)
                    For i As Integer = 0 To 13
                        availableIndexes.Add(i)
                    Next

                Case GetType(NeuronChipFloatingOutput)
                    For i As Integer = 0 To Me.GetNumberOfFloatingOutputs() - 1
                        availableIndexes.Add(i)
                    Next

                Case GetType(NeuronChipDeviceOptions)
                    availableIndexes.Add(0) 'Only one module.

            End Select

            ' Types without a case return an empty list.
            Return availableIndexes
        End Function

        ''' <summary>
        ''' Retrieves the resource mode for this platform. (Internal, Dynamic, Etc...)
        ''' </summary>
        ''' <param name="resourceType">Type of resource (subclass of <see cref="ResourceUsageInfo" />)</param>
        ''' <returns>Returns the <see cref="ResourceMode"/> corresponding to the specified <paramref name="resourceType"/>.</returns>
        Public Overrides Function GetResourceMode(ByVal resourceType As Type) As ResourceMode

            ' Types without a case fall through and return the zero value of ResourceMode.
            Select Case resourceType

                Case GetType(NeuronChipHardwareInput)
                    Return ResourceMode.SharingAllowed Or ResourceMode.MultipleResources Or ResourceMode.MultipleIndexes Or ResourceMode.InactiveAllowed

                Case GetType(NeuronChipHardwareOutput)
                    Return ResourceMode.SharingAllowed Or ResourceMode.MultipleResources Or ResourceMode.MultipleIndexes Or ResourceMode.InactiveAllowed

                Case GetType(NeuronChipHardwareOutputPwm)
                    'Multiple Use of the same Resource is not allowed
                    '==> Should be independent for more flexibility but it is hardwire in the device.
                    Return ResourceMode.InactiveAllowed

                Case GetType(InternalTimerResource)
                    Return ResourceMode.SharingAllowed Or ResourceMode.MultipleResources Or ResourceMode.MultipleIndexes Or ResourceMode.Internal

                Case GetType(NeuronChipPid)
                    Return ResourceMode.SharingAllowed Or ResourceMode.MultipleResources Or ResourceMode.MultipleIndexes Or ResourceMode.InactiveAllowed

                Case GetType(NeuronChipSchedule)
                    Return ResourceMode.SharingAllowed Or ResourceMode.MultipleResources Or ResourceMode.MultipleIndexes Or ResourceMode.InactiveAllowed

                Case GetType(NeuronChipTimerResource)
                    Return ResourceMode.SharingAllowed Or ResourceMode.MultipleResources Or ResourceMode.MultipleIndexes Or ResourceMode.InactiveAllowed

                Case GetType(NeuronChipVariableEnum)
                    Return ResourceMode.SharingAllowed Or ResourceMode.MultipleResources Or ResourceMode.MultipleIndexes Or ResourceMode.InactiveAllowed

                Case GetType(NeuronChipConstantEnum)
                    Return ResourceMode.SharingAllowed Or ResourceMode.MultipleResources Or ResourceMode.MultipleIndexes Or ResourceMode.InactiveAllowed

                Case GetType(NeuronChipConstantNumeric)
                    Return ResourceMode.SharingAllowed Or ResourceMode.MultipleResources Or ResourceMode.MultipleIndexes Or ResourceMode.InactiveAllowed

                Case GetType(NeuronChipVariableNumeric)
                    Return ResourceMode.SharingAllowed Or ResourceMode.MultipleResources Or ResourceMode.MultipleIndexes Or ResourceMode.InactiveAllowed

                Case GetType(PersistentValueResource)
                    Return ResourceMode.Internal Or ResourceMode.MultipleResources Or ResourceMode.MultipleIndexes

                Case GetType(NeuronChipWirelessModuleResource)
                    Return ResourceMode.SharingAllowed Or ResourceMode.MultipleResources Or ResourceMode.MultipleIndexes Or ResourceMode.InactiveAllowed Or ResourceMode.Dynamic Or ResourceMode.AlwaysActive

                Case GetType(NeuronChipWirelessInputResource)
                    Return ResourceMode.SharingAllowed Or ResourceMode.MultipleResources Or ResourceMode.MultipleIndexes Or ResourceMode.InactiveAllowed Or ResourceMode.Dynamic

                Case GetType(NeuronChipVavFlowSensorResource)
                    Return ResourceMode.SharingAllowed Or ResourceMode.SingleResource Or ResourceMode.SingleIndex Or ResourceMode.InactiveAllowed
                Case GetType(NeuronChipVavPressureModuleResource)
                    Return ResourceMode.SharingAllowed Or ResourceMode.SingleResource Or ResourceMode.SingleIndex Or ResourceMode.InactiveAllowed
                Case GetType(NeuronChipVavDamperResource)
                    Return ResourceMode.SharingAllowed Or ResourceMode.SingleResource Or ResourceMode.SingleIndex Or ResourceMode.InactiveAllowed

                Case GetType(NeuronChipNetworkVariableInput)
                    Return ResourceMode.SharingAllowed Or ResourceMode.MultipleResources Or ResourceMode.MultipleIndexes Or ResourceMode.InactiveAllowed
                Case GetType(NeuronChipNetworkVariableOutput)
                    Return ResourceMode.SharingAllowed Or ResourceMode.MultipleResources Or ResourceMode.MultipleIndexes Or ResourceMode.InactiveAllowed
                Case GetType(NeuronChipComInputConfigurator)
                    Return ResourceMode.SingleResource Or ResourceMode.MultipleIndexes
                Case GetType(NeuronChipSmartSensorOutputResource)
                    Return ResourceMode.Dynamic Or ResourceMode.MultipleResources Or ResourceMode.MultipleIndexes Or ResourceMode.InactiveAllowed

                Case GetType(NeuronChipSmartSensorModuleResource)
                    Return ResourceMode.SingleResource Or ResourceMode.SingleIndex Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed

                Case GetType(NeuronChipFloatingOutput)
                    Return ResourceMode.Dynamic Or ResourceMode.MultipleResources Or ResourceMode.MultipleIndexes Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed Or ResourceMode.AlwaysActive
                Case GetType(CodeScanTimeResource)
                    Return ResourceMode.SingleIndexAndResource
                Case GetType(NeuronChipDeviceOptions)
                    Return ResourceMode.SingleIndex Or ResourceMode.SingleResource Or ResourceMode.InactiveAllowed

            End Select

        End Function

        ''' <summary>
        ''' Determines if a <see cref="NeuronChipNetworkVariableInput"/> with the specified <paramref name="index"/> can do Fan-In.
        ''' </summary>
        ''' <param name="resourceType"> Is the Type of the resource. </param>
        ''' <param name="index">Represents the index of the Nvi to determine if it can do Fan In.</param>
        ''' <returns></returns>
        Public Function CanResourceDoFanIn(ByVal resourceType As Type, ByVal index As Integer) As Boolean
            ' Only network variable inputs qualify. Fan-in starts at index 14 (nviFP_15) and
            ' hi/low selection at index 12 (nviFP_13).
            If resourceType Is GetType(NeuronChipNetworkVariableInput) AndAlso index >= NeuronChipPlatform.FanInFirstNviIndex Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Determines if the element can do hi low selection.
        ''' </summary>
        ''' <param name="resourceType">Represents the type of resource to validate.</param>
        ''' <param name="index">Represents the index of the resource.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function CanResourceDoHiLowSel(ByVal resourceType As Type, ByVal index As Integer) As Boolean
            If resourceType Is GetType(NeuronChipNetworkVariableInput) AndAlso index >= NeuronChipPlatform.HiLowSelFirstNviIndex Then
                Return True
            End If
            Return False
        End Function

#End Region

#Region "Platform Specific Methods"

        ''' <summary>
        ''' Gets the range of available values for the specified <paramref name="resourceType"/>.
        ''' </summary>
        ''' <param name="resourceType">The resource type.</param>
        ''' <returns>Returns the <see cref="Range"/> of available values for the specified <paramref name="resourceType"/>.</returns>
        Public Function GetResourceRange(ByVal resourceType As Type) As Range
            Return Me.GetResourceRange(resourceType, -1)
        End Function

        ''' <summary>
        ''' Gets the Range corresponding to the constraint of the value it can represents.
        ''' </summary>
        ''' <param name="resourceType">The type of resource for which we need to determine the range.</param>
        ''' <param name="index">Represent the index of the value if the resource need to check its format in order to determine its range</param>
        ''' <returns>A new instance of a <see cref="Range"/> representing the range for the <paramref name="resourceType"/> specified.</returns>
        ''' <exception cref="ArgumentException"><paramref name="index"/> is negative or is greater or equal than the maximum number of resource supported.</exception>
        Public Function GetResourceRange(ByVal resourceType As Type, ByVal index As Integer) As Range
            Dim neuronChipRange As NeuronChipRange = Nothing

            Select Case resourceType

                Case GetType(NeuronChipVariableEnum)
                    neuronChipRange = New NeuronChipRange(-128, 127, 1, 0)

                Case GetType(NeuronChipFloatingOutput)

                    ' Floating outputs have no value range and return Nothing, so callers must
                    ' handle Nothing.
                    Return Nothing

                Case GetType(NeuronChipConstantEnum)
                    neuronChipRange = New NeuronChipRange(-128, 127, 1, 0)

                Case GetType(NeuronChipConstantNumeric), GetType(NeuronChipHardwareInput), GetType(NeuronChipVariableNumeric)
                    ' -8388608..8388607 is the signed 24-bit range; scaled by 10^-2 it gives the
                    ' ±83886.08 bounds of MinimumNumericValue and MaximumNumericValue.
                    neuronChipRange = New NeuronChipRange(-8388608, 8388607, 1, -2)

                Case GetType(NeuronChipHardwareOutput)
                    ' Hardware outputs range over 0..10000 raw, which at two decimals is
                    ' 0.00..100.00.
                    neuronChipRange = New NeuronChipRange(0, 10000, 1, -2)

                Case GetType(NeuronChipWirelessInputResource), GetType(NeuronChipSmartSensorOutputResource)
                    neuronChipRange = New NeuronChipRange(-32768, 32767, 1, -2)

                Case GetType(NeuronChipNetworkVariableInput), GetType(NeuronChipNetworkVariableOutput)

                    ' The one-argument overload passes -1, so network variable types always throw
                    ' through this branch and need an explicit index.
                    If index >= 0 And index < GetMaximumNumberOfResource(resourceType) Then

                        Dim nv As Lon.INetworkVariable = Me.GetNetworkVariable(index, (resourceType Is GetType(NeuronChipNetworkVariableOutput)))

                        ' Get The Scale Factor from the Dynamic Format instead.
                        Dim scaleA As Integer = CType(nv.RootFieldNode, Drf.ScalarTreeNode).Scale.ScaleA
                        Dim scaleB As Integer = CType(nv.RootFieldNode, Drf.ScalarTreeNode).Scale.ScaleB
                        Dim scaleC As Integer = CType(nv.RootFieldNode, Drf.ScalarTreeNode).Scale.ScaleC

                        ' Take the raw range of 1 or 2 bytes (signed or unsigned) on which we apply the Scale.
                        If nv.Length = 1 Then
                            If CType(nv.RootFieldNode, Drf.ScalarTreeNode).Signed Then
                                neuronChipRange = New NeuronChipRange(-128, 127, scaleA, scaleB, scaleC)
                            Else
                                'Unsigned.
                                neuronChipRange = New NeuronChipRange(0L, 255, scaleA, scaleB, scaleC)
                            End If
                        ElseIf nv.Length = 2 Then
                            If CType(nv.RootFieldNode, Drf.ScalarTreeNode).Signed Then
                                neuronChipRange = New NeuronChipRange(Short.MinValue, Short.MaxValue, scaleA, scaleB, scaleC)
                            Else
                                'Unsigned.
                                neuronChipRange = New NeuronChipRange(0L, 65535, scaleA, scaleB, scaleC)
                            End If
                        Else
                            ' Only 1- and 2-byte scalar network variables have a range; any other
                            ' length throws.
                            Throw New ArgumentException(My.Resources.Model_Strings.NeuronChipPlatform_GetResourceRange_InvalidLength)
                        End If

                    Else
                        'The index is invalid.
                        Throw New ArgumentException(My.Resources.Model_Strings.NeuronChipPlatform_GetResourceRange_InvalidIndex, resourceType.ToString)
                    End If
                Case Else
                    'The resource type is not supported by this function.
                    Throw New ArgumentException(My.Resources.Model_Strings.NeuronChipPlatform_GetResourceRange_NotSupported)
            End Select

            Return neuronChipRange
        End Function

        ''' <summary>
        ''' Sends a Nvi to the HWIO Block to put the Variable with the given index to the ModeAuto or ModeManual.
        ''' </summary>
        ''' <param name="resourceType">Type of Resource to modify.</param>
        ''' <param name="index">Index of the resource to modify.</param>
        ''' <param name="value">Value of the resource to modify.</param>
        ''' <param name="modeIsManual">Represent the status of the value to set. True=Manual , False = Auto</param>
        Public Sub ModifyResourceMode(ByVal resourceType As Type, ByVal index As Integer, ByVal value As Double, ByVal modeIsManual As Boolean)
            ' Nothing is sent, and no exception is raised, when the device is offline.
            If Me.DeviceIsOnline Then
                Dim nviModify As Lon.INetworkVariable = CType(Me.Device.GetEntityFromQuery("LonMarkObjects/NetworkVariables:ProgrammaticName=nviModify"), Lon.INetworkVariable)
                ' The modify variable is reformatted before validation, so a rejected call still
                ' leaves it in UNVT_modify_val.
                nviModify.ChangeFormat(New TypeFormatInfo("UNVT_modify_val", FileScope.First, CType(Me.Device, Lon.LonDevice).ProgramId), True)
                'CommonValidated.
                'The 'index' starts at 0 in the UI thus we need to Increase it by one to send it.
                If index < 0 Or index >= GetMaximumNumberOfResource(resourceType) Then
                    Throw New ArgumentException(My.Resources.Model_Strings.NeuronChipPlatform_ModifyResourceMode_OutOfBound, "index")
                End If

                ' The range check uses the one-argument overload, which throws for network
                ' variable types and returns Nothing for floating outputs.
                Dim range As NeuronChipRange = GetResourceRange(resourceType)
                If value < range.MinValue Or value > range.MaxValue Then
                    Throw New ArgumentException(My.Resources.Model_Strings.NeuronChipPlatform_ModifyResourceMode_OutOfRange, "value")
                End If

                Select Case resourceType

                    Case GetType(NeuronChipHardwareInput)

                        nviModify.RootFieldNode.Nodes(0).Value = "HW_INPUT"
                    Case GetType(NeuronChipWirelessInputResource)

                        nviModify.RootFieldNode.Nodes(0).Value = "WR_INPUT"

                    Case GetType(NeuronChipSmartSensorOutputResource)

                        nviModify.RootFieldNode.Nodes(0).Value = "SM_INPUT"

                    Case GetType(NeuronChipHardwareOutput)

                        nviModify.RootFieldNode.Nodes(0).Value = "HW_OUTPUT"

                    Case GetType(NeuronChipVariableNumeric)

                        nviModify.RootFieldNode.Nodes(0).Value = "NUM_VARIABLE"

                    Case GetType(NeuronChipVariableEnum)

                        nviModify.RootFieldNode.Nodes(0).Value = "ENUM_VARIABLE"

                    Case Else
                        'The Modification is not valid.
                        Throw New ArgumentException(My.Resources.Model_Strings.NeuronChipPlatform_ModifyResourceMode_CannotModify, "ressourceType")

                End Select

                ' Field 0 selects the target kind, field 1 its one-based number (index 0 is sent
                ' as 1), field 2 the mode and field 3 the value. Save sends the update to the
                ' device.
                nviModify.RootFieldNode.Nodes(1).Value = index + 1  'Convert the Index to a NciNumber Index.
                nviModify.RootFieldNode.Nodes(2).Value = IIf(modeIsManual, "MANUAL", "AUTOMATIC") 'Put the value MANUAL or AUTOMATIC.
                nviModify.RootFieldNode.Nodes(3).Value = value 'Put the value we want to modify.

                nviModify.Save()
            End If

        End Sub

        ''' <summary>
        ''' Find the best possible Conversion Factor.
        ''' </summary>
        ''' <param name="typeFormatInfo"> Is the typeFormatInfo we want to get the UnitConversionInfo of.</param>
        ''' <returns></returns>
        Public Shadows Function GetFormatUnitConversionInfo(ByVal typeFormatInfo As TypeFormatInfo) As UnitConversionInfo

            ''Initialize the Factor and Multiplier (or limiter) used to stay within the range.
            Dim nciMultiplier As Double = 1
            Dim nciDivider As Double = 1
            Dim nciOffset As Double = 0

            Dim lonNumerator, lonDenominator As Double

            ''Loop Variable.
            Dim difference As Double = Double.PositiveInfinity
            Dim lastDifference As Double = Double.PositiveInfinity

            Dim lonOffset As Double = 0
            Dim lonMultiplier As Double = 0

            lonOffset = CType(typeFormatInfo.ConversionInfo, Lon.Drf.FormatConversionInfo).Offset

            lonMultiplier = CType(typeFormatInfo.ConversionInfo, Lon.Drf.FormatConversionInfo).Multiplier

            ' Searches for a fraction nciMultiplier / nciDivider that approaches the LonMark
            ' multiplier, raising the numerator when the ratio is too small and the denominator
            ' when it is too large. The search stops once the best difference reaches 1e-10 or the
            ' numerator passes max(100, multiplier × 100). For a multiplier of 0.1 the denominator
            ' climbs from 1 to 10, the difference reaches 0 and the loop exits with 1/10.
            While nciMultiplier <= IIf(lonMultiplier * 100 < 100, 100, lonMultiplier * 100) And lastDifference > 0.0000000001

                ' This block increment or decrement a divider and multiplier to get closer with the best value.
                If (nciMultiplier / nciDivider) < lonMultiplier Then
                    nciMultiplier += 1
                ElseIf (nciMultiplier / nciDivider) > lonMultiplier Then
                    nciDivider += 1
                End If

                difference = Math.Abs(((nciMultiplier / nciDivider) - lonMultiplier))

                If difference < lastDifference Then
                    lastDifference = difference
                    lonNumerator = nciMultiplier
                    lonDenominator = nciDivider
                End If

            End While

            ' If the multiplier rounded to two decimals is at least as close as the best fraction,
            ' that rounded value is used directly over 1, so 0.1 becomes 0.1/1. Otherwise both
            ' terms are divided by 100, which keeps the ratio but shrinks the magnitudes: an exact
            ' 1/3 is found as 1/3, 0.33 is not as close, and the result is 0.01/0.03.
            If Math.Abs(((Math.Round(lonMultiplier, 2)) - (lonNumerator / lonDenominator))) <= lastDifference Then
                lonNumerator = Math.Round(lonMultiplier, 2)
                lonDenominator = 1
            Else
                lonNumerator /= 100
                lonDenominator /= 100
            End If

            ' Numerator and denominator are each limited to MaximumNumericValue (83886.07), the
            ' largest value a numeric constant can hold, so a conversion factor outside that range
            ' throws instead of overflowing on the device.
            If lonNumerator > MaximumNumericValue Then
                Throw New ArgumentOutOfRangeException(My.Resources.Model_Strings.NeuronChipPlatform_GetFormatUnitConversionInfo_ConverionsMultiplier, String.Format(My.Resources.Model_Strings.NeuronChipPlatform_GetFormatUnitConversionInfo_GratherThan, NeuronChipPlatform.MaximumNumericValue))
            End If
            If lonDenominator > MaximumNumericValue Then
                Throw New ArgumentOutOfRangeException(My.Resources.Model_Strings.NeuronChipPlatform_GetFormatUnitConversionInfo_ConverionsDivider, String.Format(My.Resources.Model_Strings.NeuronChipPlatform_GetFormatUnitConversionInfo_GratherThan, NeuronChipPlatform.MaximumNumericValue))
            End If

            Return New UnitConversionInfo(lonNumerator, lonDenominator, lonOffset)

        End Function

        ''' <summary>
        ''' Determines if Persistent Value Resources handling is supported by the current gateway.
        ''' </summary>
        ''' <returns></returns>
        Public Function IsPersistentValueSupported() As Boolean

            ' Persistent values are disabled for these six program IDs and enabled for every other
            ' supported device.
            Select Case CType(Me.Device, Lon.LonDevice).ProgramId
                Case m_PlatformInformation.EcpVAVPid
                    Return False
                Case m_PlatformInformation.EcpVAVSPid
                    Return False
                Case m_PlatformInformation.EcpPTUPid
                    Return False
                Case m_PlatformInformation.EcpPTUAPid
                    Return False
                Case m_PlatformInformation.Ecp103Pid
                    Return False
                Case m_PlatformInformation.Ecp203Pid
                    Return False
                Case Else
                    Return True
            End Select

        End Function

        ''' <summary>
        ''' Determines if a ResourceType is supported by this Platform.
        ''' </summary>
        ''' <param name="resourceType">Resource Type.</param>
        ''' <returns>true if resource type is supported, false otherwise.</returns>
        Public Overrides Function IsResourceSupported(ByVal resourceType As Type) As Boolean
            Select Case resourceType
                Case GetType(PersistentValueResource)
                    Return Me.IsPersistentValueSupported()

                Case GetType(NeuronChipVavPressureModuleResource)
                    Return Me.IsVav
                Case GetType(NeuronChipVavFlowSensorResource)
                    Return Me.IsVav
                Case GetType(NeuronChipVavDamperResource)
                    Return Me.IsVav
                Case Else
                    Return MyBase.IsResourceSupported(resourceType)
            End Select
        End Function

        ''' <summary>
        ''' Retrieves all the resource types supported by this platform.
        ''' </summary>
        ''' <returns>A list of all the types of the resources supported by this platform</returns>
        Public Overrides Function GetAllResourceTypes() As List(Of Type)
            Return New List(Of Type) From {GetType(NeuronChipConstantEnum), GetType(NeuronChipConstantNumeric), GetType(NeuronChipDeviceOptions), GetType(NeuronChipFloatingOutput), GetType(NeuronChipHardwareInput), GetType(NeuronChipHardwareOutput), GetType(NeuronChipHardwareOutputPwm), GetType(NeuronChipNetworkVariableInput), GetType(NeuronChipNetworkVariableOutput), GetType(NeuronChipPid), GetType(NeuronChipSmartSensorModuleResource),
                                           GetType(NeuronChipSmartSensorOutputResource), GetType(NeuronChipTimerResource), GetType(NeuronChipVariableEnum), GetType(NeuronChipVariableNumeric), GetType(NeuronChipVavDamperResource), GetType(NeuronChipVavFlowSensorResource), GetType(NeuronChipVavPressureModuleResource), GetType(NeuronChipWirelessInputResource), GetType(NeuronChipWirelessModuleResource), GetType(InternalTimerResource), GetType(PersistentValueResource)}
        End Function

        ''' <summary>
        ''' Gets the <see cref="Lon.INetworkVariable">output/input network variable</see> with the specified index.
        ''' </summary>
        ''' <param name="index">The index.</param>
        ''' <param name="isOutput">if set to <c>true</c> the index is for an output  network variable; otherwise, it's an index for an input network variable.</param>
        ''' <returns>Returns the <see cref="Lon.INetworkVariable">output/input network variable</see> with the specified index.</returns>
        Public Function GetNetworkVariable(ByVal index As Integer, Optional ByVal isOutput As Boolean = False) As Lon.INetworkVariable
            If isOutput Then
                ' Index is zero-based and padded to two digits: index 0 gives nvoFP_01, index 9
                ' gives nvoFP_10.
                Return CType(Me.Device.GetEntityFromQuery("LonMarkObjects/NetworkVariables:ProgrammaticName=nvoFP_" & String.Format("{0:00}", index + 1)), Lon.INetworkVariable)
            Else
                Return CType(Me.Device.GetEntityFromQuery("LonMarkObjects/NetworkVariables:ProgrammaticName=nviFP_" & String.Format("{0:00}", index + 1)), Lon.INetworkVariable)
            End If
        End Function

        ''' <summary>
        ''' Gets the matching Constant Nci format For the given constant index.
        ''' </summary>
        ''' <param name="constantIndex">The index representing the constant.</param>
        ''' <param name="isNumeric">The type of the constant to retrieve.</param>
        ''' <param name="formatToApply">The format to apply to the variable.</param>
        ''' <returns>Returns the nci matching format and sends it as a pointer .</returns>
        Private Function GetNciForConstant(ByVal constantIndex As Integer, ByVal isNumeric As Boolean, ByRef formatToApply As String) As Lon.INetworkVariable
            Dim startingNum As Integer
            Dim endingNum As Integer
            Dim Nci As String

            If isNumeric Then
                ' Numeric constants sit seven per network variable: index 9 gives (9 \ 7) * 7 + 1
                ' = 8 and ending 14, so nciCn8_14 with format UNVT_constant_num_8to14.
                startingNum = (constantIndex \ 7) * 7 + 1
                endingNum = (startingNum) + 6

                Nci = "nciCn" & String.Format("{0}_{1}", startingNum, endingNum)
            Else
                ' Enum constants share a single variable: any index 0..30 gives startingNum 1 and
                ' endingNum 31, so nciCe1_31.
                startingNum = (constantIndex \ NeuronChip.NeuronChipPlatform.NumberOfEnumConstants) * NeuronChip.NeuronChipPlatform.NumberOfEnumConstants + 1
                endingNum = (startingNum) + NeuronChip.NeuronChipPlatform.NumberOfInternalTimers
                Nci = "nciCe" & String.Format("{0}_{1}", startingNum, endingNum)
            End If

            Dim nci1to7 As Lon.INetworkVariable = CType(Me.Device.GetEntityFromQuery("NetworkVariables:ProgrammaticName=" & Nci), Lon.INetworkVariable)

            ' formatToApply is left untouched when the variable is not found, so callers must
            ' check for Nothing before using it.
            If nci1to7 Is Nothing Then
                Return Nothing
            End If

            If isNumeric Then
                formatToApply = $"UNVT_constant_num_{startingNum}to{endingNum}"
            Else
                formatToApply = $"UNVT_constant_enum_{startingNum}to{endingNum}"
            End If

            Return nci1to7
        End Function

        ''' <summary>
        ''' Gets the constant field.
        ''' </summary>
        ''' <param name="index">The index of the constant to look for.</param>
        ''' <param name="isNumeric">The type of the constant to look for.</param>
        ''' <returns>Returns the constant field.</returns>
        Public Function GetConstantField(ByVal index As Integer, ByVal isNumeric As Boolean) As Drf.TreeNodeBase
            Dim typeIndex As Integer
            Dim startingNum As Integer
            Dim endingNum As Integer

            If isNumeric Then
                startingNum = (index \ 7) * 7 + 1
                endingNum = (startingNum) + 6

                ' NumberOfEnumVariables (27) is the upper bound here, so accepted numeric indexes
                ' are 0..27, which is 28 constants in four blocks of seven.
                If index < 0 Or index > NeuronChip.NeuronChipPlatform.NumberOfEnumVariables Then
                    ' The index is out of range.
                    Braretix.Shared.Runtime.ErrorManager.LogMessage(String.Format(My.Resources.Model_Strings.NeuronChipPlatform_GetConstantField_Numeric_Invalid_index, index + 1), My.Resources.Model_Strings.NeuronChipPlatform_GetConstantField_InvalidIndex, Braretix.Shared.Runtime.MessageSeverity.Error)
                    Return Nothing
                End If
                ' Retrieve the Type index for the specified constant.
                If index >= 0 And index <= 6 Then

                    typeIndex = PlatformInformation.ConstantNum1to7TypeIndex

                ElseIf index >= 7 And index <= 13 Then

                    typeIndex = PlatformInformation.ConstantNum8to14TypeIndex

                ElseIf index >= 14 And index <= 20 Then

                    typeIndex = PlatformInformation.ConstantNum15to21TypeIndex

                ElseIf index >= 21 And index <= 27 Then

                    typeIndex = PlatformInformation.ConstantNum22to28TypeIndex

                End If

            Else
                ' NumberOfInternalTimers (30) is the upper bound, so accepted enum indexes are
                ' 0..30, which is 31 constants.
                If index < 0 Or index > NeuronChip.NeuronChipPlatform.NumberOfInternalTimers Then
                    ' The index is out of range.
                    Braretix.Shared.Runtime.ErrorManager.LogMessage(String.Format(My.Resources.Model_Strings.NeuronChipPlatform_GetConstantField_Enum_Invalid_index, index + 1), My.Resources.Model_Strings.NeuronChipPlatform_GetConstantField_InvalidIndex, Braretix.Shared.Runtime.MessageSeverity.Error)
                    Return Nothing
                End If

                typeIndex = PlatformInformation.ConstantEnum1to31TypeIndex

                ' Switch the "index" value with the NCI value.
                ' All the Enumeration Constant are in one NCI because it is a Neuron Chip Rules.

                startingNum = (index \ NeuronChip.NeuronChipPlatform.NumberOfEnumConstants) * NeuronChip.NeuronChipPlatform.NumberOfEnumConstants + 1
                ' For every accepted enum index, startingNum is 1 and endingNum is 1 + 30 = 31, so
                ' all enum constants resolve to UCPT_constant_enum_1to31.
                endingNum = (startingNum) + NeuronChip.NeuronChipPlatform.NumberOfInternalTimers

            End If

            ' The configuration property is looked up on the FreeProg object by type index. If it
            ' does not exist, Nothing is returned rather than throwing.
            Dim parent As Lon.IConfigurationProperty = CType(GetFreeProgObject().GetObjectFromQuery(String.Format("ConfigurationProperties:TypeIndex={0}", typeIndex), False), Lon.IConfigurationProperty)

            ' If the configuration property is undefined, return null.
            If parent Is Nothing Then
                Return Nothing
            End If

            Dim formatName As String

            If isNumeric Then
                formatName = String.Format("UCPT_constant_num_{0}to{1}", startingNum, endingNum)
            Else
                formatName = String.Format("UCPT_constant_enum_{0}to{1}", startingNum, endingNum)
            End If

            ' The "NeuronChipConstantNum1to7" now has the cinematic chain "UCPT_constant_num_1to7" format.
            ' Apply the new format (New Cinematic Chain) to the ConfigurationProperty, so that now we can access its nodes
            ' and the range.

            Dim newFormat As Lon.TypeFormatInfo = New TypeFormatInfo(formatName, FileScope.First, CType(Me.Device, Lon.LonDevice).ProgramId)

            ' As the parent variable configuration Property is like an array (everything too). The first node (0) corresponds to
            ' the InternalTime1 constant. We have to set the index relative to the end of the constant to 0, in order to get the 
            ' right value.
            parent.ChangeFormat(newFormat)
            ' Rebases the index into the configuration property's node array. Numeric index 9 lies
            ' in block 8..14 and becomes 9 + 1 - 8 = 2; enum indexes are unchanged because their
            ' block always starts at 1.
            index = index + 1 - startingNum
            If Not parent.RootFieldNode.Nodes Is Nothing AndAlso index < parent.RootFieldNode.Nodes.Count Then
                Return parent.RootFieldNode.Nodes(index)
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Gets the variable field.
        ''' </summary>
        ''' <param name="index">Represents the index of the variable to retrieves.</param>
        ''' <param name="isNumeric">Indicates the type of variable to look for.</param>
        ''' <param name="getMode">Specifies if the field to retrieve is the manual/auto mode or the value</param>
        ''' <returns>Returns the variable field.</returns>
        Public Function GetVariableField(ByVal index As Integer, ByVal isNumeric As Boolean, ByVal getMode As Boolean) As Drf.TreeNodeBase
            Dim nciName As String
            Dim startingNum As Integer
            Dim endingNum As Integer
            Dim formatName As String

            ' NeuronChipVariableNum1to7
            ' UCPT_variable_num_1to7
            ' VariableNum1to7/ManualValue1
            ' VariableNum1to7/AutoValue1
            ' VariableNum1to7/Index1
            ' VariableNum1to7/Unit1
            ' VariableNum1to7/Mode1
            If isNumeric Then
                ' Numeric variables are grouped seven per network variable: index 9 gives (9 \ 7)
                ' * 7 + 1 = 8, so nvoVn8_14.
                startingNum = (index \ 7) * 7 + 1
                endingNum = (startingNum) + 6
                nciName = "nvoVn" & String.Format("{0}_{1}", startingNum, endingNum)
                ' & binds looser than +, so index 2 gives "ModeVariableNum3". The name uses the
                ' global one-based number, not the position within the block.
                formatName = "ModeVariableNum" & index + 1
            Else
                ' Enumeration variables form a single block of 27, so indexes 0..26 all map to
                ' nvoVe1_27 and UNVT_variable_enum_1to27.
                startingNum = (index \ NeuronChip.NeuronChipPlatform.NumberOfEnumVariables) * NeuronChip.NeuronChipPlatform.NumberOfEnumVariables + 1
                endingNum = (startingNum) + (NeuronChip.NeuronChipPlatform.NumberOfEnumVariables - 1)
                nciName = "nvoVe" & String.Format("{0}_{1}", startingNum, endingNum)
                formatName = "ModeVariableEnum" & index + 1
            End If
            Dim variableNv As Lon.INetworkVariable = CType(CType(Me.Device, Lon.LonDevice).LonMarkObjects("FreeProg").GetObjectFromQuery("NetworkVariables:ProgrammaticName=" & nciName, False), Lon.INetworkVariable)

            If variableNv Is Nothing Then
                Return Nothing
            End If

            Dim formatNameBis As String

            ' Retrieve the format corresponding to the Variable Number, depending on its index.
            If isNumeric Then
                formatNameBis = String.Format("UNVT_variable_num_{0}to{1}", startingNum, endingNum)
            Else
                formatNameBis = String.Format("UNVT_variable_enum_{0}to{1}", startingNum, endingNum)
            End If

            ' The "NeuronChipVariableNum1to7" now has the cinematic chain "UNVT_variable_num_1to7" format.
            ' Returns the corresponding node
            Dim newFormat As Lon.TypeFormatInfo = New TypeFormatInfo(formatNameBis, FileScope.First, CType(Me.Device, Lon.LonDevice).ProgramId)

            ' get the value, in order to get the right index, as I did a bloc of variables, with an offset to start the index to 1 itstead of 0.
            variableNv.ChangeFormat(newFormat)
            ' Rebasing into the block: numeric index 9 is in block 8..14, so 9 + 1 - 8 = 2. The
            ' bound check below applies to this rebased index even when the mode node is fetched
            ' by name.
            index = index + 1 - startingNum

            If Not variableNv.RootFieldNode.Nodes Is Nothing AndAlso index < variableNv.RootFieldNode.Nodes.Count Then
                If getMode Then
                    Return variableNv.RootFieldNode.Nodes(formatName)
                Else
                    Return variableNv.RootFieldNode.Nodes(index)
                End If
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Gets the Hardware IO field.
        ''' </summary>
        ''' <param name="index">Represents the index of the Hardware IO to retrieve.</param>
        ''' <param name="isInput">Indicates the type of HardwareIO to look for.</param>
        ''' <param name="getMode">Specifies if the field to retrieve is the manual/auto mode or the value.</param>
        ''' <returns>Returns the variable field.</returns>
        Public Function GetHardwareIOField(ByVal index As Integer, ByVal isInput As Boolean, ByVal getMode As Boolean) As Drf.TreeNodeBase
            Dim configurationPropertyNciName As String
            Dim startingNum As Integer
            Dim endingNum As Integer
            Dim nciName As String
            Dim formatName As String
            Dim HardwareIONv As Lon.INetworkVariable
            Dim formatNameBis As TypeFormatInfo

            'Search by default the Hardware Output Signal type.
            If isInput Then
                startingNum = (index \ 7) * 7 + 1
                endingNum = (startingNum) + 6

                nciName = "UNVT_hardware_input_" & String.Format("{0}to{1}", startingNum, endingNum)

                ''Do the necessary to take (16 + 17) for the Nci When we need.
                Dim maxHwInput As Integer = GetMaximumNumberOfResource(GetType(NeuronChipHardwareInput))

                ' The end of the block is capped at the real input count only after the format
                ' name has been built. With 10 inputs, index 7 queries nvoHwI8_10 but applies
                ' UNVT_hardware_input_8to14.
                If endingNum > maxHwInput Then
                    endingNum = maxHwInput 'Maximum HwInput is HwI16 we reduce it.
                End If

                ' Index 14 or 15 gives startingNum 15 (NumberOfTimers). Inputs 15 and 16 (the
                ' endingNum from NumberOfPids) live in the shared variable nvoHwI1516_SmI15 rather
                ' than in a block of seven, so the name, format and end of range are all replaced.
                If startingNum = NeuronChip.NeuronChipPlatform.NumberOfTimers Then
                    endingNum = NeuronChip.NeuronChipPlatform.NumberOfPids 'Maximum HwInput is HwI16 we reduce it.
                    configurationPropertyNciName = "=nvoHwI1516_SmI15"
                    nciName = "UNVT_hardware_input_15to16"
                Else
                    ' The leading "=" is part of the query text, and outputs use "LIKE" in the
                    ' same position. Query syntax is "ProgrammaticName " followed by an operator
                    ' and value.
                    configurationPropertyNciName = "=nvoHwI" & String.Format("{0}_{1}", startingNum, endingNum)
                End If
                formatName = "ModeHwInput" & index + 1
            Else
                startingNum = 1
                endingNum = 12
                configurationPropertyNciName = "LIKE nvoHwO1_*"
                nciName = "UNVT_hardware_output_1to12"
                formatName = "ModeHwOutput" & index + 1
            End If

            'Look for the variable!
            HardwareIONv = CType(CType(Me.Device, Lon.LonDevice).LonMarkObjects("FreeProg").GetObjectFromQuery("NetworkVariables:ProgrammaticName " & configurationPropertyNciName, False), Lon.INetworkVariable)

            If HardwareIONv Is Nothing Then
                Return Nothing
            End If

            formatNameBis = New TypeFormatInfo(nciName, FileScope.First, CType(Me.Device, Lon.LonDevice).ProgramId)

            'Change Format and get the value, in order to get the right index, as I did a bloc of variables, with an offset to start the index to 1 itstead of 0.
            HardwareIONv.ChangeFormat(formatNameBis)
            ' Index is rebased to the position inside the block: index 9 on inputs gives
            ' startingNum 8, so 9 + 1 - 8 = 2. formatName was built earlier from the original
            ' index, so mode lookups use the global one-based number.
            index = index + 1 - startingNum

            If Not HardwareIONv.RootFieldNode.Nodes Is Nothing AndAlso index < HardwareIONv.RootFieldNode.Nodes.Count Then

                If getMode Then
                    Return HardwareIONv.RootFieldNode.Nodes(formatName)
                Else
                    Return HardwareIONv.RootFieldNode.Nodes(index)
                End If

            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Retrieves the ComInput field for the Neuron Chip.
        ''' </summary>
        ''' <param name="index">Represents the index of the ComInput field.</param>
        ''' <param name="isWireless">Represents the justification for a Wireless ComInput.</param>
        ''' <param name="getMode">Determines if it is a Mode or a Value.</param>
        ''' <returns>An instance of the <see cref="Drf.TreeNodeBase"/></returns>
        ''' <remarks></remarks>
        Public Function GetComInputField(ByVal index As Integer, ByVal isWireless As Boolean, ByVal getMode As Boolean) As Drf.TreeNodeBase
            Dim nciName As String
            Dim formatName As String
            Dim configurationPropertyNciName As String
            Dim ComInputNv As Lon.INetworkVariable
            Dim formatToApply As TypeFormatInfo

            ' Determine if it is a Wireless Input, a Smart Input or a HwInput on pid 15-16.
            If isWireless Then
                nciName = "UNVT_wireless_input_1to14"
                configurationPropertyNciName = "=nvoWrI1_14"
                formatName = "ModeWrInput" & index + 1
            Else
                ' NumberOfPids (16) is compared here against the input count. This choice must
                ' stay the same as the one made further down, because the node offsets depend on
                ' which variable was loaded.
                If Me.GetNumberOfInputs() < NeuronChipPlatform.NumberOfPids Then
                    nciName = "UNVT_smart_input_1to5"
                    configurationPropertyNciName = "=nvoSmI1_5"
                Else
                    nciName = "UNVT_hardware_input_15to16"
                    configurationPropertyNciName = "=nvoHwI1516_SmI15"
                End If
                formatName = "ModeSmInput" & index + 1

            End If

            'Look for the variable!
            ComInputNv = CType(CType(Me.Device, Lon.LonDevice).LonMarkObjects("FreeProg").GetObjectFromQuery("NetworkVariables:ProgrammaticName " & configurationPropertyNciName, False), Lon.INetworkVariable)

            If ComInputNv Is Nothing Then
                Return Nothing
            End If

            formatToApply = New TypeFormatInfo(nciName, FileScope.First, CType(Me.Device, Lon.LonDevice).ProgramId)
            ComInputNv.ChangeFormat(formatToApply)

            If Not ComInputNv.RootFieldNode.Nodes Is Nothing AndAlso index < ComInputNv.RootFieldNode.Nodes.Count Then
                If isWireless Then
                    If getMode Then
                        Return ComInputNv.RootFieldNode.Nodes(formatName)
                    Else
                        Return ComInputNv.RootFieldNode.Nodes(index)
                    End If
                Else
                    'Smart Input or HwInput on Pid 15:16
                    If Me.GetNumberOfInputs() < NeuronChipPlatform.NumberOfPids Then
                        'Smart Input.
                        If getMode Then
                            ' On devices with fewer than 16 inputs the smart-input variable holds
                            ' five values followed by five modes, so the mode for index 0 is node
                            ' 5. The bound check above covers only the value index, not index + 5.
                            Return ComInputNv.RootFieldNode.Nodes(index + 5)
                        Else
                            Return ComInputNv.RootFieldNode.Nodes(index)
                        End If
                    Else
                        'HwInput 15:16
                        If getMode Then
                            ' When the device has 16 or more inputs, the smart input shares the
                            ' network variable used by hardware inputs 15 and 16. The offsets used
                            ' here put the value at index + 5 and the mode at index + 10, so index
                            ' 0 reads node 5 for the value and node 10 for the mode.
                            Return ComInputNv.RootFieldNode.Nodes(index + NeuronChipPlatform.NumberOfPersistentValues)
                        Else
                            Return ComInputNv.RootFieldNode.Nodes(index + 5)
                        End If
                    End If
                End If

            End If
            Return Nothing
        End Function

        Public Function GetFreeProgObject() As Lon.ILonMarkObject
            ' The FreeProg object is found by type index and may be Nothing on devices without
            ' one.
            Return DirectCast(Me.Device.GetEntityFromQuery("LonMarkObjects:TypeIndex=" & PlatformInformation.FreeProgLonMarkObjectTypeIndex), Lon.ILonMarkObject)
        End Function

        ''' <summary>
        ''' Gets the object Options Configuration Property.
        ''' </summary>
        ''' <returns>A configuration property.</returns>
        Public Function GetOptionsCp() As Lon.IConfigurationProperty
            Return DirectCast(GetFreeProgObject().GetObjectFromQuery("ConfigurationProperties:TypeIndex=" & PlatformInformation.ObjectOptionsTypeIndex, False), Lon.IConfigurationProperty)
        End Function

#End Region

#Region "Private Methods"
        Private Function GetNumberOfInputs() As Integer
            ' Load the value if required.
            If Me.m_NumberOfInputs = -1 Then
                Me.m_NumberOfInputs = Me.Device.GetAllEntitiesFromQuery("LonMarkObjects:ProgrammaticName LIKE HwInput*").Count
            End If

            Return Me.m_NumberOfInputs
        End Function

        Private Function GetNumberOfOutputs() As Integer
            ' Load the value if required.
            If Me.m_NumberOfOutputs = -1 Then
                Me.m_NumberOfOutputs = Me.Device.GetAllEntitiesFromQuery("LonMarkObjects:ProgrammaticName LIKE HwOutput*").Count
            End If

            Return Me.m_NumberOfOutputs
        End Function

        Private Function GetNumberOfFloatingOutputs() As Integer
            ' Load the value if required.
            If Me.m_NumberOfFloatingOutputs = -1 Then
                Dim total As Integer = Me.GetNumberOfOutputs()
                Me.m_NumberOfFloatingOutputs = 0
                For index As Integer = 1 To total
                    ' Node 11 of each output's signal-type property is read as a flag. Flagged
                    ' outputs are counted in pairs, so five flagged outputs yield 2 floating
                    ' outputs.
                    If CType(CType(Me.Device.GetEntityFromQuery(String.Format("LonMarkObjects:ProgrammaticName=HwOutput{0}/ConfigurationProperties:TypeIndex={1}", index, PlatformInformation.OutputSignalTypesTypeIndex)), Braretix.Network.Data.Lon.IConfigurationProperty).RootFieldNode.Nodes(11), Braretix.Shared.Properties.ObjectProperty).Value() Then
                        Me.m_NumberOfFloatingOutputs = Me.m_NumberOfFloatingOutputs + 1
                    End If
                Next
                Me.m_NumberOfFloatingOutputs \= 2
            End If

            Return Me.m_NumberOfFloatingOutputs
        End Function

        Private Function GetNumberOfSchedules() As Integer
            ' Load the value if necessary.
            If Me.m_NumberOfSchedules = -1 Then
                ' VAV and VAV-S devices always report one schedule; other devices count Sch*
                ' LonMark objects.
                If Me.IsVav Then
                    Me.m_NumberOfSchedules = 1 'VAVs only have one Schedule.
                Else
                    Me.m_NumberOfSchedules = Me.Device.GetAllEntitiesFromQuery("LonMarkObjects:ProgrammaticName LIKE Sch*").Count
                End If
            End If

            Return Me.m_NumberOfSchedules
        End Function

        Private Function GetNumberOfNvi() As Integer
            ' Load the value if required.
            If Me.m_NumberOfNvi = -1 Then
                Me.m_NumberOfNvi = Me.Device.GetAllEntitiesFromQuery("LonMarkObjects/NetworkVariables:ProgrammaticName LIKE nviFP_*").Count
            End If

            Return Me.m_NumberOfNvi
        End Function

        Private Function GetNumberOfNvo() As Integer
            ' Load the value if required.
            If Me.m_NumberOfNvo = -1 Then
                Me.m_NumberOfNvo = Me.Device.GetAllEntitiesFromQuery("LonMarkObjects/NetworkVariables:ProgrammaticName LIKE nvoFP_*").Count
            End If

            Return Me.m_NumberOfNvo
        End Function

#End Region

#Region "CodeImportExport"

#Region "Method Overrides"

        Protected Overrides Function GetDeviceBackupMaximumSize() As Integer
            Return TotalCodeBackupSize
        End Function

        Public Overrides Function CheckBackupSize() As Boolean
            ' The size is recomputed before it is checked, so a stale cached size is not used.
            Me.ProjectInformation.UpdateProjectSize()
            Dim projectSize As Integer = Me.ProjectInformation.ProjectSize

            ' Sizes below 1 (no project) or above 97216 bytes are rejected.
            If projectSize < 1 OrElse projectSize > Me.GetDeviceBackupMaximumSize() Then
                Return False
            Else
                NLog.LogManager.GetLogger("PlatformTraceSource").Info(String.Format(My.Resources.Model_Strings.NeuronChipPlatform_ImportFromDevice_ReadingInfo, projectSize))
                Return True
            End If
        End Function

        ''' <summary>
        ''' Writes the project data to the device backup.
        ''' </summary>
        ''' <param name="project">The project.</param>
        ''' <param name="data">The project data to write.</param>
        Protected Overrides Sub WriteProjectDataToDeviceBackup(ByVal project As Project, ByVal data As Byte())
            Dim ft As FileTransfer = New FileTransfer()
            ft.FileIndex = 13

            ft.StartPosition = CodeBackup1StartPosition

            ' Data up to 64480 bytes goes entirely to file 13 starting at offset 1024. Anything
            ' larger is split: 70000 bytes writes 64480 to file 13 and the remaining 5520 to file
            ' 14 from offset 0. Both blocks together hold 97216 bytes (TotalCodeBackupSize).
            If data.Length > CodeBackup1Size Then

                Dim bloc1 As Byte() = New Byte(CodeBackup1Size - 1) {}
                Array.Copy(data, 0, bloc1, 0, CodeBackup1Size)
                ft.Data = bloc1
                CType(Me.Device, Lon.LonDevice).WriteFtpFile(ft)

                Dim bloc2 As Byte() = New Byte(data.Length - CodeBackup1Size - 1) {}
                Array.Copy(data, CodeBackup1Size, bloc2, 0, data.Length - CodeBackup1Size)

                ' The same FileTransfer is reused, so FileIndex and StartPosition must be reset
                ' before the second write.
                ft.FileIndex = 14

                ft.StartPosition = CodeBackup2StartPosition
                ft.Data = bloc2
                CType(Me.Device, Lon.LonDevice).WriteFtpFile(ft)
            Else
                ft.Data = data
                CType(Me.Device, Lon.LonDevice).WriteFtpFile(ft)
            End If

            ' The stored ProjectSize is the only record of how many bytes to read back, so it must
            ' match the data just written before project information is written to the device.
            Me.ProjectInformation.UpdateBackupInformation()

            Me.ProjectInformation.ProjectSize = data.Length

            Me.ProjectInformation.WriteToDevice(project)
        End Sub

        Protected Overrides Function ReadProjectDataFromDeviceBackup() As Byte()

            Dim projectSize As Integer = Me.ProjectInformation.ProjectSize

            Dim data As Byte() = Nothing
            Dim ft As FileTransfer = New FileTransfer()
            ft.FileIndex = 13
            ft.StartPosition = CodeBackup1StartPosition

            ' Mirrors the write split: sizes above 64480 read the first 64480 bytes from file 13
            ' at offset 1024 and the rest from file 14 at offset 0.
            If projectSize > CodeBackup1Size Then

                data = New Byte(projectSize - 1) {}
                ft.ReadBufferLength = CodeBackup1Size

                ' Reading part1.
                CType(Me.Device, Lon.LonDevice).ReadFtpFile(ft)
                Dim part1 As Byte() = ft.Data
                Array.Copy(part1, 0, data, 0, CodeBackup1Size)

                ft.FileIndex = 14
                ft.StartPosition = CodeBackup2StartPosition
                ft.ReadBufferLength = projectSize - CodeBackup1Size

                CType(Me.Device, Lon.LonDevice).ReadFtpFile(ft)
                part1 = ft.Data
                ' part1.Length is used as the copy length, so a short second read leaves the tail
                ' of data as zeros instead of throwing.
                Array.Copy(part1, 0, data, CodeBackup1Size, part1.Length)
            Else
                ft.ReadBufferLength = projectSize
                CType(Me.Device, Lon.LonDevice).ReadFtpFile(ft)
                data = ft.Data
            End If

            Return data
        End Function

        ''' <summary>
        ''' Returns a list of file names that can be used to load legacy projects (v1).
        ''' </summary>
        Protected Overrides Function GetLegacyProjectFilenames() As String()
            ' Both the bare name and the name with the project save extension are tried.
            Return {"Project", "Project" & Braretix.Gpl.Info.Odm.OdmInfo.ProjectSaveExtension}
        End Function

        Protected Overrides Function CreateInternalPointsResourceWriter(project As Project) As ResourceWriter
            Dim allResources As New List(Of ResourceUsageInfo)()
            allResources.AddRange(project.ResourceManager.GetResources(GetType(NeuronChipConstantEnum), False))
            allResources.AddRange(project.ResourceManager.GetResources(GetType(NeuronChipConstantNumeric), False))
            allResources.AddRange(project.ResourceManager.GetResources(GetType(NeuronChipHardwareInput), False))
            allResources.AddRange(project.ResourceManager.GetResources(GetType(NeuronChipHardwareOutput), False))
            allResources.AddRange(project.ResourceManager.GetResources(GetType(NeuronChipVariableEnum), False))
            allResources.AddRange(project.ResourceManager.GetResources(GetType(NeuronChipVariableNumeric), False))
            allResources.AddRange(project.ResourceManager.GetResources(GetType(NeuronChipNetworkVariableInput), False))
            allResources.AddRange(project.ResourceManager.GetResources(GetType(NeuronChipNetworkVariableOutput), False))

            allResources.AddRange(project.ResourceManager.GetResources(GetType(NeuronChipSmartSensorOutputResource), False))
            allResources.AddRange(project.ResourceManager.GetResources(GetType(NeuronChipWirelessInputResource), False))

            allResources.AddRange(project.ResourceManager.GetResources(GetType(NeuronChipVavPressureModuleResource), False))
            allResources.AddRange(project.ResourceManager.GetResources(GetType(NeuronChipVavFlowSensorResource), False))
            allResources.AddRange(project.ResourceManager.GetResources(GetType(NeuronChipVavDamperResource), False))

            Dim writer = New NeuronChipResourceWriter(project, allResources)

            Return writer
        End Function

        Protected Overrides Function GetInternalPointsFilename() As String
            Return "InternalPoints"
        End Function

#End Region

#End Region

#Region "Shared Data ==> Should Be Externalized"

        ''' <summary>
        ''' Method that validates that the value to set into the Radio Button List doesn't cause a Data overflow.
        ''' </summary>
        ''' <param name="value"></param>
        ''' <returns></returns>
        Public Overrides Function ValidateValue(ByVal value As Integer) As Integer

            ' Integer values outside ±83886.08 are rejected. The message shows truncated bounds
            ' (-83886..83886), since an integer cannot hold the decimals.
            If value < MinimumNumericValue OrElse value > MaximumNumericValue Then
                Throw New ArgumentOutOfRangeException("", String.Format(My.Resources.Model_Strings.General_ValidValueRange, Math.Truncate(MinimumNumericValue), Math.Truncate(MaximumNumericValue)))
            End If
            Return value
        End Function

        ''' <summary>
        ''' Method that validates that the value to set into the Radio Button List doesn't cause a Data overflow.
        ''' </summary>
        ''' <param name="value"></param>
        ''' <returns></returns>
        Public Overrides Function ValidateValue(ByVal value As Double) As Double
            ' Round the value to 2 decimals.
            value = Math.Round(value, 2)
            If value < MinimumNumericValue OrElse value > MaximumNumericValue Then
                Throw New ArgumentOutOfRangeException("", String.Format(My.Resources.Model_Strings.General_ValidValueRange, MinimumNumericValue, MaximumNumericValue))
            End If
            Return value
        End Function

        ''' <summary>
        ''' Retrieves the Range of a Numeric Value.
        ''' </summary>
        ''' <returns></returns>
        Public Overrides Function GetNumericValuesRange() As Range
            Return New NeuronChipRange(MinimumNumericValue, MaximumNumericValue)
        End Function

#End Region

#Region "Setup Stage"

        ''' <summary>
        ''' Sets up a Neuron Chip device to a new GPL running state.
        ''' </summary>
        Public Overrides Sub SetupDeviceForGpl()
            Dim installer = New InitialSetupManager(Me)
            installer.SetupDeviceForGpl()

            NLog.LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipPlatform_SetupDeviceForGpl_DeviceReady)
        End Sub

        ''' <summary>
        ''' Checks if the device is ready to be programed for GPL tool.
        ''' </summary>
        ''' <returns>True if the device is version v2 compatible, false otherwise.</returns>
        Public Overrides Function IsDeviceReadyForGpl() As Boolean
            NLog.LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipPlatform_SetupDeviceForGpl_VerifyDevice)
            Dim manager As New InitialSetupManager(Me)
            If manager.IsDeviceReadyForGpl Then
                NLog.LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipPlatform_SetupDeviceForGpl_DeviceReady)
                Return True
            Else
                Return False
            End If
        End Function

#End Region


#Region "Neuron Chip specific (Debugging)"

        ''' <summary>
        ''' Retrieves if the device is online.
        ''' </summary>
        ''' <returns>true if the device is online, false otherwise</returns>
        Public Overrides Function IsDeviceCurrentlyOnline() As Boolean
            ' Unlike DeviceIsOnline, this always performs a synchronous refresh, with no throttle
            ' and no WorkOffline check.
            CType(Me.Device, Lon.LonDevice).RefreshState()
            Return CType(Me.Device, Lon.LonDevice).State = Lon.DeviceState.Online
        End Function

        ''' <summary>
        ''' Retrieves if the device is ready to debug the project.
        ''' </summary>
        ''' <param name="compiler">Compiler</param>
        ''' <returns>
        ''' true if the device is ready for debug, false otherwise.
        ''' </returns>
        ''' <remarks>
        ''' This method compares the application checksum read from the device to the checksum of the compiled project. 
        ''' </remarks>
        Public Overrides Function IsDeviceReadyToDebug(ByVal compiler As Compilation.IProjectCompiler) As Boolean
            'Check if the Application CheckSum matches the one in the Neuron Chip.
            If compiler.Output Is Nothing OrElse compiler.Output.CompilationSucceeded = False Then
                Return False
            Else
                Dim match As Boolean = True

                'Read the compiled byte code.
                Dim deployedChecksum = CType(compiler.Output, Braretix.Gpl.Model.Compilation.StackBased.StackBasedOutput).ByteCode
                'Read the checkSum on the Neuron Chip.
                Dim appChecksum = GetDeviceApplicationCRC()

                ' Only the first two bytes are compared, which is the length of the CRC read from
                ' the device. Both arrays must hold at least two bytes or indexing throws.
                For i As Integer = 0 To 1
                    If deployedChecksum(i) <> appChecksum(i) Then
                        match = False
                    End If
                Next
                Return match
            End If
        End Function

        Private Function GetDeviceApplicationCRC() As Byte()
            Dim transfer As New FileTransfer()
            Try
                ' Reads two bytes from position 0 of file index 12 (the value of
                ' HiLowSelFirstNviIndex). Any read failure is rethrown unchanged.
                transfer.FileIndex = NeuronChip.NeuronChipPlatform.HiLowSelFirstNviIndex
                transfer.ReadBufferLength = 2
                transfer.StartPosition = 0
                CType(Me.Device, Lon.LonDevice).ReadFtpFile(transfer)
                Return transfer.Data()
            Catch ex As Exception
                Throw
            End Try
        End Function

        Private Sub FormatDeviceVariables()

            Dim nci As Lon.INetworkVariable = Nothing

            ' Change the Nci for the internal Constant, if not done. 
            ' All of them are in this condition. No changes on specific constants parameters!
            Dim data As String = String.Empty

            ' Stepping 0..30 by 31 visits only index 0, which is the one enum-constant variable.
            ' The numeric loop below visits 0, 7, 14 and 21, one for each block of seven up to 28.
            For i As Integer = 0 To NeuronChipPlatform.NumberOfInternalTimers Step NeuronChipPlatform.NumberOfEnumConstants
                nci = Me.GetNciForConstant(i, False, data)

                ' check if the necessary values has changed before setting them.
                If nci IsNot Nothing AndAlso Not String.Equals(nci.Format.FormatName, data, StringComparison.InvariantCultureIgnoreCase) Then
                    nci.ChangeFormat(New TypeFormatInfo(data, FileScope.First, CType(Me.Device, Lon.LonDevice).ProgramId), True)
                End If

            Next

            data = String.Empty

            For i As Integer = 0 To NeuronChipPlatform.NumberOfNumericConstants - 1 Step 7
                nci = Me.GetNciForConstant(i, True, data)

                ' check if the necessary values has changed before setting them.
                If nci IsNot Nothing AndAlso Not String.Equals(nci.Format.FormatName, data, StringComparison.InvariantCultureIgnoreCase) Then
                    nci.ChangeFormat(New TypeFormatInfo(data, FileScope.First, CType(Me.Device, Lon.LonDevice).ProgramId), True)
                End If

            Next

        End Sub

        Public Overrides Function CreateSynchronizationManager() As SynchronizationManager
            Return New Configuration.NeuronChip.NeuronChipSynchronizationManager(Me, Nothing)
        End Function

        ''' <summary>
        ''' Handles when a Device Connection state changes.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub OnDeviceStateChanged(ByVal sender As Object, ByVal e As Lon.DeviceStateChangedEventArgs)
            Me.OnDeviceConnectionStateChanged(e)
        End Sub

        ''' <summary>
        ''' Gets the version of device.
        ''' </summary>
        ''' <returns>Returns the version read from the device.</returns>
        Protected Overrides Function ReadVersionFromDevice() As Version
            ' The "NodeObject.CPMainVersion" return the main version of the device.
            Dim mainVersionCp As Lon.IConfigurationProperty = CType(CType(Me.Device, Lon.LonDevice).LonMarkObjects("NodeObject").GetObjectFromQuery("ConfigurationProperties:TypeIndex=165", False), Lon.IConfigurationProperty)

            ' The "NodeObject.CPFunctionalProfileVersion" return the sub version of the device.
            Dim subVersionCp As Lon.IConfigurationProperty = CType(CType(Me.Device, Lon.LonDevice).LonMarkObjects("NodeObject").GetObjectFromQuery("ConfigurationProperties:TypeIndex=166", False), Lon.IConfigurationProperty)

            ' Force the sub Version to be refreshed from the device.
            subVersionCp.Refresh(False)

            ' Version is built from configuration property 165 as the major part and 166 as the
            ' minor part.
            Return New Version(CType(mainVersionCp.Value, Integer), CInt(subVersionCp.Value))
        End Function

        ''' <summary>
        ''' Releases the resources and unhooks the device events.
        ''' </summary>
        Protected Overrides Sub InternalDispose()
            MyBase.InternalDispose()

            ' The handler is removed only while a device is still attached, which mirrors the
            ' AddHandler in the constructor.
            If Me.Device IsNot Nothing Then
                RemoveHandler CType(Me.Device, Lon.LonDevice).DeviceStateChanged, AddressOf OnDeviceStateChanged
            End If
        End Sub

#End Region

#Region "Neuron chip only public methods"

        ''' <summary>
        ''' Allows the device to free the memory and stop the code currently executing on the device if any.
        ''' </summary>
        Public Sub ResetProgramObject()
            ' Defaults are a 2-second poll interval and a 30-second timeout.
            Me.ResetProgramObject(2000, 30000)
        End Sub

        ''' <summary>
        ''' Allows the device to free the memory and stop the code currently executing on the device if any.
        ''' </summary>
        ''' <param name="pollInterval">Poll interval for the query</param>
        ''' <param name="timeOut">Timeout (in milliseconds) of the query</param>
        Public Sub ResetProgramObject(ByVal pollInterval As Integer, ByVal timeOut As Integer)
            Dim freeProgObject As Lon.ILonMarkObject = Me.GetFreeProgObject()

            If freeProgObject Is Nothing Then
                ' Without a FreeProg object the device cannot be reset, so this is reported as an
                ' unsupported device.
                Throw New NotSupportedException(My.Resources.Model_Strings.NeuronChipOutputSender_InternalSendOutputToDevice_DeviceNotSuported)
            End If

            Dim reentryGuard As Boolean = True
            Dim isProgramError As Boolean = False
            Try

                ' Send the following requests to the device in that specific order.
                freeProgObject.SendRequest(Lon.Drf.ObjectRequest.ReleaseMemory)
                freeProgObject.SendRequest(Lon.Drf.ObjectRequest.StopObjectCode)

                ' Throttle for the pollInterval value specified by user
                Threading.Thread.Sleep(pollInterval)
                Dim startTime As Date = Date.Now
                ' The timeout is kept in whole seconds: 30000 ms gives 30 s, and 1500 ms gives
                ' only 1 s. A poll sleep can push the total wait past the timeout by up to one
                ' pollInterval.
                Dim timeOutDelay As New TimeSpan(0, 0, timeOut \ 1000)

                ' Now check if the device is responsive to a request and that it is not in "ProgrammingFail" state.
                While Date.Now.Subtract(startTime) < timeOutDelay
                    ' Any failure while reading the status is taken as the device still being busy
                    ' and is retried after another pollInterval. Only a NetworkException from the
                    ' two requests above escapes to the outer handler.
                    Try
                        freeProgObject.RefreshStatus()

                        ' Status has been read. We validate the IsProgramError property.
                        reentryGuard = False
                        isProgramError = freeProgObject.Status.ProgrammingFail

                        ' Break from the reading.
                        Exit While

                    Catch ex As Exception
                        ' The device is not responsive yet. This happens, because the device needs some time
                        ' to process the requests (especially ReleaseMemory and StopObjectCode)
                        ' Let's try again after a small delay. 
                        Threading.Thread.Sleep(pollInterval)
                    End Try

                End While
            Catch ex As Lon.NetworkException
                Throw New Exception("Unable to communicate with the device.", ex)
            End Try

            ' A programming failure takes precedence over the timeout, and it is raised as a
            ' CompilationException so the send path can report that the code did not start.
            If isProgramError Then
                ' Throw an exception to warn the user that we must reset the program.
                Throw New Gpl.Model.Compilation.CompilationException(My.Resources.Model_Strings.NeuronChipOutputSender_InternalSendOutputToDevice_CodeNotStarted)
            ElseIf reentryGuard Then
                ' The device had not completed the requested program state change in the expected delay.
                Throw New Exception("The device had not completed the requested program state change in the expected delay.")
            End If

        End Sub

#End Region

    End Class
End Namespace
