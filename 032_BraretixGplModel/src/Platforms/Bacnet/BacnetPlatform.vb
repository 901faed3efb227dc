' Adapts the shared platform model to a BACnet device: it picks a device template from the
' device's model id, answers requirement and resource-quota questions from that template, and
' builds the compiler, debugger, toolbox and synchronization objects for projects that target the
' device. The device's services are fetched through the IDevice it was built with, and the
' template must be loaded before anything reads it, which is why the constructor loads it before
' hooking events and checking the model type. Online state is refreshed in a throttled background
' task, while the model-type check runs once per instance after the device is first seen online.
' Project backups are written to and read from a device file at a fixed offset, with the size kept
' in the project information block. Extra and blocked requirement names live in shared lists that
' apply to every instance.
Imports System.ComponentModel

Imports Braretix.Gpl.Info.Odm
Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Gpl.Model.Compilation.Bacnet
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration.Bacnet.ViewModel
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Debug
Imports Braretix.Gpl.Model.Debug.Bacnet
Imports Braretix.Gpl.Model.Logging
Imports Braretix.Gpl.Model.Platforms.Common
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Toolboxes
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Network.Data.Services
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Tools
Imports NLog

Namespace Platforms.Bacnet

    ''' <summary>
    ''' Provides device-specific information and functionality for the Bacnet product.
    ''' </summary>
    <SupportsDevice("IsDeviceSupported")>
    <DeviceTemplateManagerProvider("GetDeviceTemplateManager"), ChangeDeviceTemplateProvider("ChangeDeviceTemplate")>
    Public Class BacnetPlatform
        Inherits CommonPlatform
        Implements ISupportsDeviceTemplate
        Implements IInternalVariablesHolder

#Region "Inner Declarations"

        ''' <summary>
        ''' Start position of the device backup file used to store the project.
        ''' </summary>
        Private Const CodeBackupStartPosition As Integer = 1024

        ''' <summary>
        ''' Password used to reset the Bacnet device in default mode.
        ''' </summary>
        Public Const DeviceResetPassword As String = "1234"

#End Region

#Region "Private Member Variables"
        ''' <summary>
        ''' Bacnet service associated with the device.
        ''' </summary>
        Private m_BacnetService As IBacnetService

        ''' <summary>
        ''' Contains the static collection of supported requiements for a Bacnet device. This
        ''' is used to avoid recreating the same list over and over.
        ''' </summary>
        Private m_StaticSupportedRequirements As New List(Of String)

        ''' <summary>
        ''' Time the last background state refresh was started; its initial default value makes the
        ''' first DeviceIsOnline call always start a refresh.
        ''' </summary>
        Private m_DateOfLastStateRefresh As System.DateTime
        ''' <summary>
        ''' Background refresh started by DeviceIsOnline; a new one is started only once this one
        ''' has completed, so refreshes never overlap.
        ''' </summary>
        Private m_CurrentRefreshStateTask As System.Threading.Tasks.Task

        ''' <summary>
        ''' Requirement names added through AddRequirement without a leading dash, stored in lower
        ''' case and shared by every instance.
        ''' </summary>
        Private Shared _AdditionnalRequirements As New List(Of String)
        ''' <summary>
        ''' Requirement names added through AddRequirement with a leading dash; SupportsRequirement
        ''' checks them before any other source, so they override even the template.
        ''' </summary>
        Private Shared _AntiRequirements As New List(Of String)

        ''' <summary>
        ''' Contains all the information related to the project (memory usage, version...)
        ''' </summary>
        Private m_ProjectInformation As New BacnetProjectInformation(Me)

        ''' <summary>
        ''' Stores the template of the device.
        ''' </summary>
        Private m_DeviceTemplate As DeviceTemplate

        Private m_DeviceMacAddress As String
        ''' <summary>
        ''' A list of resource types used to count the maximum number of resource. This is only filled the first time the list of resource types must be computed.
        ''' </summary>
        Private m_ResourceTypes As New List(Of Type)
        ''' <summary>
        ''' Set once VerifyModelType has compared and, if needed, corrected the database model id;
        ''' it stays False after a failed attempt so a later connection change retries.
        ''' </summary>
        Private m_ModelTypeVerified As Boolean

        ''' <summary>
        ''' Logger used for non-fatal failures while saving extra project files.
        ''' </summary>
        Private m_Logger As Logger = LogManager.GetLogger(LoggerNameProvider.Platform + ".Bacnet")

        ''' <summary>
        ''' Built with this platform when the instance is created and exposed unchanged through
        ''' ConfigurationWriter.
        ''' </summary>
        Private m_ConfigurationWriter As New BacnetDeviceConfigurationWriter(Me)
#End Region

#Region "Properties"

        ''' <summary>
        ''' Contains all the information related to the project (memory usage, version...)
        ''' </summary>
        Public ReadOnly Property ProjectInformation As ProjectInformation
            Get
                ' The field holds the Bacnet-specific type; backup code casts this property back
                ' to BacnetProjectInformation to reach the size and backup members.
                Return m_ProjectInformation
            End Get
        End Property

        ''' <summary>
        ''' Indicates whether the device is currently online. The state of the device is
        ''' refreshed in the background.
        ''' </summary>
        Public Overrides ReadOnly Property DeviceIsOnline As Boolean
            Get
                ' Working offline short-circuits everything, including the background refresh
                ' below.
                If WorkOffline Then
                    Return False
                End If

                ' Each service may be absent; every use below tests for Nothing, and a missing
                ' BACnet service means the device is reported offline.
                Dim connectionService As IConnectionService = Me.Device.GetService(Of IConnectionService)()
                Dim databaseDeviceInfoService As IDatabaseDeviceInformationService = Me.Device.GetService(Of IDatabaseDeviceInformationService)()
                Dim bacnetService As IBacnetService = Me.Device.GetService(Of IBacnetService)()

                ' Throttles refreshes: a new one may start only when more than
                ' DeviceStateRefreshThrottleInterval milliseconds have passed since the last
                ' start.
                If System.DateTime.Now.Subtract(m_DateOfLastStateRefresh).TotalMilliseconds > DeviceStateRefreshThrottleInterval Then
                    ' A refresh still running is left alone and no new task is queued; the
                    ' throttle time is only reset when a task is actually started.
                    If m_CurrentRefreshStateTask Is Nothing OrElse m_CurrentRefreshStateTask.IsCompleted Then
                        If m_CurrentRefreshStateTask IsNot Nothing Then
                            m_CurrentRefreshStateTask.Dispose()
                        End If

                        ' The refresh runs in the background, so this getter never waits for the
                        ' device; the value returned below reflects the state left by an earlier
                        ' refresh.
                        m_CurrentRefreshStateTask = System.Threading.Tasks.Task.Run(
                            Sub()
                                ' The cached database information is refreshed first so its Online
                                ' flag is current before deciding whether to query the device.
                                If databaseDeviceInfoService IsNot Nothing Then
                                    DirectCast(databaseDeviceInfoService, ISupportCaching).RefreshInformation()
                                End If

                                ' The BACnet state is queried only when the database does not
                                ' report the device offline, or when there is no database service
                                ' at all.
                                If databaseDeviceInfoService Is Nothing OrElse databaseDeviceInfoService.Online Then
                                    If bacnetService IsNot Nothing Then
                                        bacnetService.RefreshState()
                                    End If
                                End If
                            End Sub)
                        m_DateOfLastStateRefresh = System.DateTime.Now
                    End If
                End If

                ' Checks run from the broadest to the most specific: a closed connection, then a
                ' database entry marked offline, then the BACnet state.
                If connectionService IsNot Nothing AndAlso Not connectionService.IsOpen Then
                    Return False
                ElseIf databaseDeviceInfoService IsNot Nothing AndAlso Not databaseDeviceInfoService.Online Then
                    Return False
                ElseIf bacnetService IsNot Nothing Then
                    ' Any status other than NotOnline or Unknown counts as online, which is looser
                    ' than IsDeviceCurrentlyOnline, where only Operational counts.
                    Select Case bacnetService.State
                        Case DeviceStatus.NotOnline, DeviceStatus.Unknown
                            Return False
                        Case Else
                            Return True
                    End Select
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' Gets the template of the device.
        ''' </summary>
        Public ReadOnly Property DeviceTemplate As DeviceTemplate Implements ISupportsDeviceTemplate.DeviceTemplate
            Get
                Return m_DeviceTemplate
            End Get
        End Property

        Public ReadOnly Property DeviceMacAddress As String
            Get
                ' Not cached: each read asks the BACnet service for its MAC bytes again and
                ' formats them as dotted decimal.
                Return ReadMacAddressFromDevice()
            End Get
        End Property

        Public Overrides ReadOnly Property DefaultEndianness As Endianness
            Get
                Return Endianness.BigEndian
            End Get
        End Property

        Public ReadOnly Property ConfigurationWriter As BacnetDeviceConfigurationWriter
            Get
                Return m_ConfigurationWriter
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Instanciates a new platform based on the specified device.
        ''' </summary>
        ''' <param name="device">The device used when communicating with the device.</param>
        ''' <param name="synchronizingObject">An ISynchronizeInvoke object used to support
        ''' asynchronous calls to the device.</param>
        Public Sub New(ByVal device As IDevice, ByVal synchronizingObject As ISynchronizeInvoke)
            ' The base constructor runs first, so Device is available to the calls below.
            MyBase.New(device, synchronizingObject)

            ' Cached for the methods that talk to the device directly, such as backups, CRC reads
            ' and private-data requests.
            m_BacnetService = device.GetService(Of IBacnetService)()

            ' The template must be loaded before VerifyModelType, because ReadModelTypeFromDevice
            ' reads its firmware upgrade component; SupportsRequirement and the quota methods also
            ' need it.
            LoadDeviceTemplate()

            ' The device must expose a connection service here, since the handler is attached
            ' without a null check; InternalDispose detaches the same handler.
            AddHandler device.GetService(Of IConnectionService)().ConnectionStateChanged,
                AddressOf OnNetworkDeviceConnectionStateChanged

            Dim deviceInfoSrv = device.GetService(Of IDatabaseDeviceInformationService)()
            If deviceInfoSrv IsNot Nothing Then
                ' A model id change in the database reloads the template, so requirements and
                ' quotas follow the new model.
                AddHandler deviceInfoSrv.ModelIdChanged, AddressOf OnModelTypeChanged
            End If

            ' Runs only if the device is already online; otherwise it is tried again on each
            ' connection state change.
            Me.VerifyModelType()
        End Sub

#Region "ISupportsDeviceTemplate Implementation"

        ''' <summary>
        ''' OVERRIDE. Bacnet Only. Checks that the platform supports the specified requirement
        ''' in the device template, datapoint templates and this platform.
        ''' It also checks for a list of supported global requirements that are not in the device
        ''' template such as "bacnet".
        ''' </summary>
        Public Overrides Function SupportsRequirement(ByVal requirementName As String) As Boolean
            ' An empty or missing requirement is treated as satisfied.
            If String.IsNullOrEmpty(requirementName) Then
                Return True
            End If

            ' Blocked names win over every other source, including the template's own
            ' requirements.
            If _AntiRequirements.Contains(requirementName.ToLower()) Then
                Return False
            End If

            ' Both lists hold lower-case names, so the lookup lowers the argument; for example
            ' "BACnet" matches the static "bacnet" entry.
            If m_StaticSupportedRequirements.Contains(requirementName.ToLower()) OrElse _AdditionnalRequirements.Contains(requirementName.ToLower()) Then
                Return True
            End If

            ' The template's requirements component is optional; without it, only the static and
            ' additional lists can satisfy a requirement.
            Dim component As RequirementsComponent = CType(Me.m_DeviceTemplate.GetComponent(GetType(RequirementsComponent)), RequirementsComponent)

            If component IsNot Nothing Then
                ' Iterate over the requirements and compare in a case-insensitive way
                For Each deviceRequirement As String In component.Requirements
                    If String.Equals(deviceRequirement, requirementName, System.StringComparison.InvariantCultureIgnoreCase) Then
                        Return True
                    End If
                Next
            End If

            Return False
        End Function

        Public Function SupportsExtendedIO() As Boolean
            ' True when the loaded template declares an extended I/O component.
            Return Me.DeviceTemplate.IsComponentSupported(GetType(ExtendedIOComponent))
        End Function

#Region "Additional requirements"
        ''' <summary>
        ''' Clears both shared lists, affecting every platform instance at once.
        ''' </summary>
        Public Shared Sub ResetRequirements()
            _AdditionnalRequirements.Clear()
            _AntiRequirements.Clear()
        End Sub

        Public Shared Sub AddRequirement(ByVal value As String)
            Dim requirement As List(Of String)
            ' A leading dash routes the value to the blocked list; for example "-wireless" blocks
            ' "wireless" and "Wireless" adds "wireless" as supported.
            If value.StartsWith("-") Then
                requirement = _AntiRequirements
            Else
                requirement = _AdditionnalRequirements
            End If

            ' Trim removes dashes from both ends and the value is lowered; a value of only dashes
            ' becomes empty and is ignored, and duplicates are not added twice.
            Dim val As String = value.Trim("-"c).ToLower()
            If Not String.IsNullOrEmpty(val) AndAlso Not requirement.Contains(val) Then
                requirement.Add(val)
            End If
        End Sub
#End Region

#End Region

#Region "SupportsDevice Static Function"

        ''' <summary>
        ''' Checks whether this platform supports the specified device.
        ''' </summary>
        Friend Shared Function IsDeviceSupported(ByVal device As IDevice) As Boolean
            ' A null device, or one without a BACnet service, is never supported.
            Dim bacnetService As IBacnetService = If(device Is Nothing,
                Nothing,
                device.GetService(Of IBacnetService)())
            If (bacnetService Is Nothing) Then
                Return False
            End If

            Dim deviceInfo As IDeviceInformationService = device.GetService(Of IDeviceInformationService)
            Dim dbDeviceInfo As IDatabaseDeviceInformationService = device.GetService(Of IDatabaseDeviceInformationService)

            ' Third-party devices are rejected because they have no matching template here.
            If dbDeviceInfo IsNot Nothing AndAlso dbDeviceInfo.ThirdParty Then
                'We do not support this third party device without a templace
                Return False
            End If

            ' Unlike LoadDeviceTemplate, the database model id is preferred here and the live
            ' device information is the fallback.
            Dim modelType As String = String.Empty
            If dbDeviceInfo IsNot Nothing Then
                modelType = dbDeviceInfo.ModelId
            ElseIf deviceInfo IsNot Nothing Then
                modelType = deviceInfo.ModelId
            End If

            ' An empty model id is accepted and falls through; a non-empty one must map to a known
            ' template.
            If Not String.IsNullOrEmpty(modelType) AndAlso BacnetDeviceTemplateManager.Instance.GetTemplateForModelType(modelType) Is Nothing Then
                'The model type is set but does not exists, this is a template mismatch
                Return False
            End If

            ' Outside debug builds, a device with a model id must report the expected vendor
            ' identifier; debug builds and devices without a model id skip this check.
            If Not Platform.IsDebugVersion AndAlso
                Not String.IsNullOrEmpty(modelType) AndAlso
                bacnetService.DeviceObject.VendorIdentifier <> OdmInfo.BacnetVendorId Then
                Return False
            End If

            Return True
        End Function

        Public Shared Function GetDeviceTemplateManager() As BacnetDeviceTemplateManager
            ' Named by the DeviceTemplateManagerProvider attribute on the class; it returns the
            ' single shared template manager.
            Return BacnetDeviceTemplateManager.Instance
        End Function
#End Region

        ''' <summary>
        ''' Change the device template of this device.
        ''' </summary>
        ''' <param name="deviceTemplate">The new device template of this device.</param>
        Public Shared Sub ChangeDeviceTemplate(ByVal device As IDevice, ByVal deviceTemplate As DeviceTemplate)
            ' Only the model type of the chosen template is forwarded; this instance's template is
            ' reloaded by OnModelTypeChanged when the database service raises ModelIdChanged.
            ChangeDeviceModelId(device, deviceTemplate.ModelType)
        End Sub

#Region "Overrides of CommonPlatform"
        ''' <summary>
        ''' Creates a compiler that will produce the necessary byte code and initialize data, in
        ''' conjunction with a Bacnet-stack-based code generator, for the project.
        ''' </summary>
        ''' <returns>A compiler.</returns>
        Public Overrides Function CreateCompiler() As IProjectCompiler
            ' The pre-build tasks are added in this order, so the shape, persistence, SmartVue and
            ' duplicate-name checks come before general configuration validation.
            Dim compiler As New BacnetProjectCodeCompiler(Me)
            compiler.PreBuildTasks.Add(New Compilation.Tasks.ShapeRequirementsBuildTask(Me))
            compiler.PreBuildTasks.Add(New Compilation.Tasks.PersistenceCheckBuildTask(Me))
            compiler.PreBuildTasks.Add(New Compilation.Bacnet.Tasks.SmartVueBuildTask(Me))
            compiler.PreBuildTasks.Add(New Compilation.Bacnet.Tasks.DuplicateObjectNameCheckBuildTask(Me))
            compiler.PreBuildTasks.Add(New Compilation.Tasks.ConfigurationValidationBuildTask(Me))
            Return compiler
        End Function

        ''' <summary>
        ''' Creates a GPL debugger.
        ''' </summary>
        Public Overrides Function CreateDebugger() As GplDebugger
            ' The debugger shares this platform's synchronizing object so its callbacks are
            ' marshalled the same way as the platform's.
            Return New BacnetDebugger(Me, Me.SynchronizingObject)
        End Function

        Public Overrides Function CreateOutputSender() As OutputSender
            Return New BacnetOutputSender()
        End Function

        ''' <summary>
        ''' OVERRIDE. Creates a new instance of the default toolbox for this platform.
        ''' Also has to add to that toolbox all the extensions declared by it's extensions.
        ''' </summary>
        Public Overrides Function GetDefaultToolbox() As Toolbox
            ' The embedded resource name is built from the namespace of Project, so the XML must
            ' be embedded under that namespace.
            Using stream = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream(GetType(Project).Namespace & ".BacnetDefaultToolbox.xml")
                ' The stream is disposed when the Using block ends, so the toolbox has to finish
                ' reading it in its constructor; extension items are merged before it is returned.
                Dim toolbox As New Toolbox(stream)
                Me.MergeToolboxWithExtensions(toolbox)
                Return toolbox
            End Using
        End Function

        ''' <summary>
        ''' Returns a stream on Bacnet block replace xml.
        ''' </summary>
        ''' <returns>A System.IO.Stream instance.</returns>
        Protected Overrides Function GetPlatformSpecificBlockReplaceXml() As IO.Stream
            ' The caller owns the returned stream; the resource is located by the same naming rule
            ' as the default toolbox.
            Return System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream(GetType(Project).Namespace & ".BacnetBlockReplace.xml")
        End Function

        Public Overrides Sub InitializeVariableNameResolver(ByVal variableNameResolver As ObjectTypePropertyNameAliasCollection)
            ' The base aliases are registered first, then the BACnet alarm-limit aliases are added
            ' on top of them.
            MyBase.InitializeVariableNameResolver(variableNameResolver)

            ' Each pair maps a nested alarm limit path on a view model to a flat property name, so
            ' both spellings resolve to the same variable.
            With variableNameResolver
                'Register the alarm properties, first for the analog values
                .AddObjectTypePropertyNameAlias(GetType(BacnetAnalogValueResourceViewModel), "Alarm/LimitEnable/LowLimit", "LowlimitEnable")
                .AddObjectTypePropertyNameAlias(GetType(BacnetAnalogValueResourceViewModel), "Alarm/LimitEnable/HighLimit", "HighlimitEnable")
                .AddObjectTypePropertyNameAlias(GetType(BacnetHardwareInputResourceViewModel), "Alarm/LimitEnable/LowLimit", "LowlimitEnable")
                .AddObjectTypePropertyNameAlias(GetType(BacnetHardwareInputResourceViewModel), "Alarm/LimitEnable/HighLimit", "HighlimitEnable")
                .AddObjectTypePropertyNameAlias(GetType(BacnetHardwareOutputResourceViewModel), "Alarm/LimitEnable/LowLimit", "LowlimitEnable")
                .AddObjectTypePropertyNameAlias(GetType(BacnetHardwareOutputResourceViewModel), "Alarm/LimitEnable/HighLimit", "HighlimitEnable")
                .AddObjectTypePropertyNameAlias(GetType(BacnetAnalogWirelessInputResourceViewModel), "Alarm/LimitEnable/LowLimit", "LowlimitEnable")
                .AddObjectTypePropertyNameAlias(GetType(BacnetAnalogWirelessInputResourceViewModel), "Alarm/LimitEnable/HighLimit", "HighlimitEnable")

                'Then for the SMV
                .AddObjectTypePropertyNameAlias(GetType(BacnetSmartVueModuleResourceViewModel), "SmartVueInputObjects\[[0-9]+\]/Alarm/LimitEnable/LowLimit", "LowlimitEnable")
                .AddObjectTypePropertyNameAlias(GetType(BacnetSmartVueModuleResourceViewModel), "SmartVueInputObjects\[[0-9]+\]/Alarm/LimitEnable/HighLimit", "HighlimitEnable")
                .AddObjectTypePropertyNameAlias(GetType(BacnetSmartVueInputObjectPropertyViewModel), "Alarm/LimitEnable/LowLimit", "LowlimitEnable")
                .AddObjectTypePropertyNameAlias(GetType(BacnetSmartVueInputObjectPropertyViewModel), "Alarm/LimitEnable/HighLimit", "HighlimitEnable")
            End With
        End Sub

        Public Overrides Function GetMaximumNumberOfResource(ByVal resourceType As Type) As Integer
            ' Select Case True takes the first true case, so the order of these checks decides
            ' which quota applies.
            Select Case True
                ' The three internal resource types are not BACnet resources but still draw their
                ' quota from named template components.
                Case resourceType Is GetType(PersistentValueResource)
                    Return m_DeviceTemplate.GetComponentMaximumQuantity("PersistentStorage")

                Case resourceType Is GetType(InternalTimerResource)
                    Return m_DeviceTemplate.GetComponentMaximumQuantity("InternalTimer")

                Case resourceType Is GetType(InternalVariableResource)
                    Return m_DeviceTemplate.GetComponentMaximumQuantity("InternalVariable")

                ' Any other type that does not derive from BacnetResource has no quota here.
                Case Not resourceType.IsSubclassOf(GetType(BacnetResource))
                    Return 0

                ' A fixed quantity on the type wins over a template-driven one, even when the type
                ' also carries a configuration-info attribute.
                Case resourceType.IsDefined(GetType(FixedResourceQuantityAttribute), True)
                    Return CType(resourceType.GetCustomAttributes(GetType(FixedResourceQuantityAttribute), True)(0), FixedResourceQuantityAttribute).Quantity

                Case resourceType.IsDefined(GetType(ResourceConfigurationInfoAttribute), True)
                    ' The attribute's component name selects the template component whose maximum
                    ' quantity is returned.
                    Dim attribute As ResourceConfigurationInfoAttribute = CType(resourceType.GetCustomAttributes(GetType(ResourceConfigurationInfoAttribute), True)(0), ResourceConfigurationInfoAttribute)
                    Return m_DeviceTemplate.GetComponentMaximumQuantity(attribute.ComponentName)

                Case Else
                    Return 0
            End Select
        End Function
#End Region

#Region "Backup file"
        Public Function GetCodeBackupMemoryMapEntry() As MemoryMapEntry
            ' The template must contain a memory map with a "CodeBackup" entry; the cast result is
            ' used without a null check.
            Return CType(m_DeviceTemplate.GetComponent(GetType(MemoryMapComponent)),  _
                MemoryMapComponent).GetEntry("CodeBackup")
        End Function

        Protected Overrides Function GetDeviceBackupMaximumSize() As Integer
            ' The first CodeBackupStartPosition bytes of the backup file are not used for project
            ' data; for example a 65536-byte entry leaves 64512 bytes.
            Return GetCodeBackupMemoryMapEntry.TotalLength - CodeBackupStartPosition
        End Function

        Public Overrides Function CheckBackupSize() As Boolean
            ' The size is recomputed before it is read, so the check uses the current project.
            DirectCast(ProjectInformation, BacnetProjectInformation).UpdateProjectSize()
            Dim projectSize As Integer = DirectCast(ProjectInformation, BacnetProjectInformation).ProjectSize

            ' A size of zero or less, or one larger than the usable backup area, means the backup
            ' cannot hold the project.
            If projectSize < 1 OrElse projectSize > Me.GetDeviceBackupMaximumSize() Then
                Return False
            End If

            LogManager.GetLogger("PlatformTraceSource").Info(String.Format(My.Resources.Model_Strings.NeuronChipPlatform_ImportFromDevice_ReadingInfo, projectSize))
            Return True
        End Function

        Protected Overrides Sub WriteProjectDataToDeviceBackup(ByVal project As Project, ByVal data As Byte())
            Dim entry As MemoryMapEntry = Me.GetCodeBackupMemoryMapEntry()
            ' The backup file is addressed through the file id from the memory map entry.
            Dim file As DeviceFile = m_BacnetService.GetObject(Of DeviceFile)(entry.FileId)

            'Writting the file
            file.WriteFile(CodeBackupStartPosition, True, data)

            ' Update the project information block in the project, indicating that a
            ' project is in the backup file
            DirectCast(Me.ProjectInformation, BacnetProjectInformation).UpdateBackupInformation()
            ' The data length is stored before the information block is written, so the stored
            ' size matches the bytes just written; ReadProjectDataFromDeviceBackup reads back
            ' exactly that many bytes.
            DirectCast(Me.ProjectInformation, BacnetProjectInformation).ProjectSize = data.Length
            DirectCast(Me.ProjectInformation, BacnetProjectInformation).WriteToDevice(project)
        End Sub

        Protected Overrides Function ReadProjectDataFromDeviceBackup() As Byte()
            Dim entry As MemoryMapEntry = Me.GetCodeBackupMemoryMapEntry()
            Dim file As DeviceFile = m_BacnetService.GetObject(Of DeviceFile)(entry.FileId)
            ' Reads ProjectSize bytes starting at the same offset used when writing, so the size
            ' in the project information must be current.
            Return file.ReadFile(CodeBackupStartPosition, DirectCast(ProjectInformation, BacnetProjectInformation).ProjectSize, True)
        End Function
#End Region

#Region "Project loading/saving"

        Protected Overrides Function GetLegacyProjectFilenames() As String()
            ' Older projects stored on the device under this name are still recognised when
            ' loading.
            Return {"Project.zgpi"}
        End Function

#Region "Internal variable Point"
        Protected Overrides Function CreateInternalPointsResourceWriter(ByVal project As Project) As ResourceWriter
            ' Collects the internal point resources in a fixed type order; that order is the order
            ' in which the resource writer receives them.
            Dim list As New List(Of ResourceUsageInfo)
            list.AddRange(project.ResourceManager.GetResources(GetType(BacnetAnalogValueResource), False))
            list.AddRange(project.ResourceManager.GetResources(GetType(BacnetBinaryValueResource), False))
            list.AddRange(project.ResourceManager.GetResources(GetType(BacnetMultiStateValueResource), False))
            list.AddRange(project.ResourceManager.GetResources(GetType(BacnetHardwareInputResource), False))
            list.AddRange(project.ResourceManager.GetResources(GetType(BacnetHardwareOutputResource), False))

            list.AddRange(project.ResourceManager.GetResources(GetType(BacnetLightAndSunblindModuleInputResource), True))
            list.AddRange(project.ResourceManager.GetResources(GetType(BacnetLightOutputResource), True))
            list.AddRange(project.ResourceManager.GetResources(GetType(BacnetSunblindOutputResource), True))
            list.AddRange(project.ResourceManager.GetResources(GetType(BacnetMultiSensorResource), False))
            list.AddRange(project.ResourceManager.GetResources(GetType(BacnetPidResource), False))
            list.AddRange(project.ResourceManager.GetResources(GetType(BacnetWirelessInputResource), True))
            list.AddRange(project.ResourceManager.GetResources(GetType(BacnetSmartVueModuleResource), False))


            list.AddRange(project.ResourceManager.GetResources(GetType(BacnetVavActuatorResource), True))
            list.AddRange(project.ResourceManager.GetResources(GetType(BacnetVavDiffPressureResource), True))

            ' The writer's XML is what SaveExternalProjectFiles stores as Info\InternalPoints.xml.
            Return New BacnetResourceWriter(project, list)
        End Function
#End Region

        Public Overrides Function SaveExternalProjectFiles(ByVal project As Project) As List(Of ZipEntry)

            ' The model name and type are written to custom properties before the base save, so
            ' they are already set when the base files are produced.
            If Not Me.DeviceTemplate Is Nothing Then
                project.Properties.CustomProperties.WriteProperty("DeviceModelName", Me.DeviceTemplate.ModelName)
                project.Properties.CustomProperties.WriteProperty("DeviceModelType", Me.DeviceTemplate.ModelType)
            End If

            ' The base entries are returned together with the optional LCD and internal-point
            ' entries added below.
            Dim externalFiles As List(Of ZipEntry) = MyBase.SaveExternalProjectFiles(project)

            ' Each extra file is saved in its own Try, so a failure in one is only logged and does
            ' not stop the other or the project save.
            Try
                ' Add Lcd Screen xml in the project file in Info directory
                Dim LcdScreenResourceCustomizableInfo As BacnetLcdScreenCustomizableResource =
                    CType(project.ResourceManager.GetResourceInfo(GetType(BacnetLcdScreenCustomizableResource), 0),
                    BacnetLcdScreenCustomizableResource)

                Dim memStream As IO.MemoryStream = New System.IO.MemoryStream
                Dim xmlDoc As System.Xml.XmlDocument = New System.Xml.XmlDocument()

                ' Only the first customizable LCD screen resource is saved; without one, no
                ' LcdScreen.xml entry is added.
                If LcdScreenResourceCustomizableInfo IsNot Nothing Then
                    xmlDoc.LoadXml(LcdScreenResourceCustomizableInfo.ConfigHolder.ToXml())
                    xmlDoc.Save(memStream)
                    externalFiles.Add(New ZipEntry("Info\LcdScreen.xml", memStream))
                End If

            Catch ex As Exception
                m_Logger.Debug("Error while saving LcdScreen.xml in the project file.", ex)
            End Try

            Try
                ' Add the Variable Point in the memory stream in the project file, Info directory
                Dim ms As IO.MemoryStream = New IO.MemoryStream()

                Dim xmlDoc As New Xml.XmlDocument
                ' The XML is parsed and saved again through XmlDocument rather than written as the
                ' raw string.
                xmlDoc.LoadXml(Me.CreateInternalPointsResourceWriter(project).ToXml)

                xmlDoc.Save(ms)
                externalFiles.Add(New ZipEntry("Info\InternalPoints.xml", ms))

            Catch ex As Exception
                m_Logger.Debug("Error while saving InternalPoints.xml in the project file.", ex)
            End Try

            Return externalFiles
        End Function
#End Region

        Public Overrides Function CreateSynchronizationManager() As SynchronizationManager
            ' No extra synchronization argument is passed for BACnet.
            Return New BacnetSynchronizationManager(Me, Nothing)
        End Function

#Region "Cross Platform Interaction Support"

        Public Overrides Function IsDeviceReadyForGpl() As Boolean
            ' BACnet devices need no preparation before GPL use, which matches the empty
            ' SetupDeviceForGpl.
            Return True
        End Function

        Public Overrides Function IsDeviceReadyToDebug(ByVal compiler As Compilation.IProjectCompiler) As Boolean
            ' Debugging is refused when there is no compiled output or compilation failed.
            If compiler.Output Is Nothing OrElse Not compiler.Output.CompilationSucceeded Then
                Return False
            End If

            ' This may occur when the output to device process is aborted no having been made at
            ' all. If this is the case, the device application cannot be in sync with the project.
            ' In this case letting the application run the debugger could result in strange
            ' behaviors being observed since either there will be a device application preventing
            ' us from starting the debugger *or* no application will be running because of an
            ' an incompatible CRC.

            ' On a Bacnet device, the CRC for a compiled is simply a 2 byte sum.
            Dim bytecode As Byte() = DirectCast(compiler.Output, StackBasedOutput).ByteCode
            ' Throws NotSupportedException through GetDeviceApplicationCRC when the compiled-code
            ' file is missing.
            Dim crc As Byte() = Me.GetDeviceApplicationCRC()

            Dim deviceAppFirstByteCrcIndex As Integer = 0
            Dim compiledApplicationFirstByteCrcIndex As Integer = 0

            Dim sameCode As Boolean = True

            ' Compares the first two bytes of the compiled bytecode with the two bytes read from
            ' the device; for example {18, 52} against {18, 53} stops at the second byte and
            ' returns False.
            For i As Integer = 0 To 1
                If bytecode(compiledApplicationFirstByteCrcIndex) <> crc(deviceAppFirstByteCrcIndex) Then
                    sameCode = False
                    Exit For
                End If

                deviceAppFirstByteCrcIndex += 1
                compiledApplicationFirstByteCrcIndex += 1
            Next

            Return sameCode
        End Function

        Private Function GetDeviceApplicationCRC() As Byte()

            ' The template's memory map must contain a "CompiledCode" entry, which gives both the
            ' file id and the offset of the stored CRC.
            Dim MemoryMapEntry As MemoryMapEntry = DirectCast(m_DeviceTemplate.GetComponent(GetType(MemoryMapComponent)), MemoryMapComponent).GetEntry("CompiledCode")
            Dim file As DeviceFile = m_BacnetService.GetObject(Of DeviceFile)(MemoryMapEntry.FileId)
            If file Is Nothing Then
                Throw New NotSupportedException(My.Resources.Model_Strings.NeuronChipOutputSender_InternalSendOutputToDevice_DeviceNotSuported)
            End If
            ' Reads exactly two bytes at the entry's offset, the length the comparison in
            ' IsDeviceReadyToDebug expects.
            Return file.ReadFile(MemoryMapEntry.FileOffset + 0, 2, True)

        End Function

        ''' <summary>
        ''' Nothing to prepare on BACnet; see IsDeviceReadyForGpl.
        ''' </summary>
        Public Overrides Sub SetupDeviceForGpl()
        End Sub

        Public Overrides Function IsDeviceCurrentlyOnline() As Boolean
            ' Refreshes synchronously, unlike DeviceIsOnline, then treats only the Operational
            ' status as online.
            m_BacnetService.RefreshState()
            Return m_BacnetService.State = DeviceStatus.Operational
        End Function

#End Region

#Region "Device availability and template matching"

        ''' <summary>
        ''' Called when the connection state of the device has been changed.
        ''' </summary>
        ''' <param name="sender">The device.</param>
        ''' <param name="e">Arguments of the event.</param>
        Private Sub OnNetworkDeviceConnectionStateChanged(ByVal sender As Object, ByVal e As ConnectionStateChangedEventArgs)
            ' The base handling runs first, then the model type is checked, which only proceeds
            ' once the device is online.
            Me.OnDeviceConnectionStateChanged(e)
            Me.VerifyModelType()
        End Sub

        Private Sub OnModelTypeChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Rebuilds both the template and the static requirement list for the new model id.
            Me.LoadDeviceTemplate()
        End Sub

        ''' <summary>
        ''' Loads the Bacnet device template. 
        ''' There is no need of a synchronization with the device: the selection of the template 
        ''' is done during the DeviceConnected event (see OnDeviceManagerDeviceConnected).
        ''' </summary>
        Private Sub LoadDeviceTemplate()
            ' Get the device model and load the correct template
            Dim deviceInfoService As IDeviceInformationService = Me.Device.GetService(Of IDeviceInformationService)()
            ' Live device information is preferred here; the database value is used only when
            ' there is no information service.
            Dim databaseDeviceInfoService As IDatabaseDeviceInformationService =
                Me.Device.GetService(Of IDatabaseDeviceInformationService)()

            Dim modelType As String = String.Empty
            If deviceInfoService IsNot Nothing Then
                modelType = deviceInfoService.ModelId
            ElseIf databaseDeviceInfoService IsNot Nothing Then
                modelType = databaseDeviceInfoService.ModelId
            End If

            ' An unknown or empty model id gives Nothing, in which case the "Default" template is
            ' used so later code always has a template.
            m_DeviceTemplate = BacnetDeviceTemplateManager.Instance.GetTemplateForModelType(modelType)

            If m_DeviceTemplate Is Nothing Then
                m_DeviceTemplate = BacnetDeviceTemplateManager.Instance.GetTemplateForModelType("Default")
            End If

            ' The list is rebuilt on every load, so requirements from a previous template do not
            ' remain.
            m_StaticSupportedRequirements.Clear()
            'Legacy name, to prevent conflicts with Zigate requirement
            m_StaticSupportedRequirements.Add("bacnet")
            m_StaticSupportedRequirements.Add("advancedmath")
            m_StaticSupportedRequirements.Add("wireless")
            m_StaticSupportedRequirements.Add("advancedplatforms")
            m_StaticSupportedRequirements.Add("nullabletype")
            ' The debug requirement exists only in debug builds, so features that depend on it are
            ' unavailable otherwise.
            If Platform.IsDebugVersion Then
                m_StaticSupportedRequirements.Add("debug")
            End If

            ' Each template component becomes a "template:" requirement in lower case; for example
            ' a component named ExtendedIO yields "template:extendedio".
            For Each comp As Platforms.Common.DeviceTemplates.DeviceTemplateComponent In m_DeviceTemplate.Components
                m_StaticSupportedRequirements.Add("template:" + comp.Name.ToLower())
            Next
        End Sub

#Region "Refresh from Device"

        Protected Overrides Function ReadVersionFromDevice() As Version

            ' The property is refreshed first so the version comes from the device rather than a
            ' cached value.
            m_BacnetService.DeviceObject.ApplicationSoftwareVersionProperty.RefreshValue()

            ' The version string must contain the "A:" marker followed by a parseable version; for
            ' example "x A:1.4.2" gives version 1.4.2.
            Return New System.Version(m_BacnetService.DeviceObject.ApplicationSoftwareVersion.Substring(
                m_BacnetService.DeviceObject.ApplicationSoftwareVersion.IndexOf("A:") + 2))
        End Function

        Public Function ReadMacAddressFromDevice() As String
            Dim mac As String = ""
            Dim macArray() As Byte = m_BacnetService.MacAddress

            For iCounter As Integer = 0 To macArray.Length - 1

                mac &= macArray.GetValue(iCounter)

                If iCounter <> macArray.Length - 1 Then
                    mac &= "."
                End If

            Next
            Return mac
        End Function

        Public Function ReadHardwareIdentifierFromDevice() As String
            ' Sends a private-data request and returns the reply formatted by BinaryConverter.
            Dim result As Byte() = m_BacnetService.SendPrivateData(7, New Byte() {&H2})

            Return BinaryConverter.ToString(result, 16)
        End Function

        Public Function ReadModelTypeFromDevice() As String
            ' Without a firmware upgrade component in the template, the model type cannot be
            ' requested and an empty string is returned.
            Dim deviceTemplateFirmwareUpgradeComponent As FirmwareUpgradeComponent =
                DirectCast(m_DeviceTemplate.GetComponent(GetType(FirmwareUpgradeComponent)), FirmwareUpgradeComponent)

            If deviceTemplateFirmwareUpgradeComponent Is Nothing Then
                Return String.Empty
            End If

            ' The template's version id is sent as a single byte, so a value above 255 makes CByte
            ' throw an overflow error.
            Dim param As Byte() = New Byte() {CByte(deviceTemplateFirmwareUpgradeComponent.VersionId)}

            Dim result As Byte() = Me.m_BacnetService.SendPrivateData(4, param)

            Return BinaryConverter.ToString(result, 16)
        End Function

        ''' <summary>
        ''' Verify if the GUIID in Dev DB corresponds to the one read from the device
        ''' If not, update the Dev DB.
        ''' </summary>
        Private Sub VerifyModelType()
            ' A Static local in an instance method is kept per instance; it stops re-entry, for
            ' example when a connection event arrives while a check is still running.
            Static verificationInProgress As Boolean = False

            If verificationInProgress Then
                Return
            End If

            ' The check runs once per instance after it succeeds.
            If m_ModelTypeVerified Then
                Return
            End If

            ' Reading DeviceIsOnline may also start a background state refresh.
            If Not Me.DeviceIsOnline Then
                Return
            End If

            verificationInProgress = True

            Try
                Dim modelId As String = ReadModelTypeFromDevice()
                Dim deviceInfoService As IDatabaseDeviceInformationService = Device.GetService(Of IDatabaseDeviceInformationService)
                Dim deviceInfoModelId As String = String.Empty

                If deviceInfoService IsNot Nothing Then
                    deviceInfoModelId = deviceInfoService.ModelId
                End If

                ' The device value is treated as correct: the comparison ignores case, and on a
                ' mismatch the database model id is replaced with it.
                If deviceInfoService IsNot Nothing AndAlso Not String.Equals(modelId, deviceInfoModelId, StringComparison.InvariantCultureIgnoreCase) Then
                    ErrorManager.LogMessage("The model of the device '" + Me.Device.Name + "' was incorrect. It has been changed to the correct one.", "Device model error", MessageSeverity.Warning)
                    ' Changing the model id raises ModelIdChanged when it is handled, which
                    ' reloads the template through OnModelTypeChanged.
                    deviceInfoService.ChangeModelId(modelId)
                End If

                ' Marked verified only when no exception occurred, so a failed read is retried on
                ' a later connection change.
                m_ModelTypeVerified = True

            Catch ex As Exception
                ErrorManager.LogError(ex, "Unable to read the model type of the device. The error was: ")

            Finally
                ' The re-entry guard is cleared on both success and failure.
                verificationInProgress = False
            End Try
        End Sub
        Public Overrides Function GetEnumerationManagers(ByVal project As Project) As List(Of IEnumerationManager)
            ' The base managers are kept and the state-text resource is added to them when a
            ' project is given.
            Dim mgrs As List(Of IEnumerationManager) = MyBase.GetEnumerationManagers(project)
            If Not project Is Nothing Then
                ' The state-text resource is created inactive at index 0 and used as an
                ' enumeration manager.
                mgrs.Add(project.ResourceManager.CreateInactiveResource(GetType(StateTextResource), 0))
            End If
            Return mgrs
        End Function

        Public Function GetNotificationObjectResources(ByVal resourceManager As ResourceManager) As List(Of BacnetNotificationClassResource)
            Dim notificationObjects As New List(Of BacnetNotificationClassResource)
            ' One inactive notification class resource is created for each index up to the
            ' template quota; a quota of zero returns an empty list.
            For i As Integer = 0 To GetMaximumNumberOfResource(GetType(BacnetNotificationClassResource)) - 1
                'WE WANT TO CREATE RESOURCES EVEN IF THEY ARE NOT ASSIGNED TO MULTSTATEOUTPUT

                Dim notificationProp As BacnetNotificationClassResource = CType(resourceManager.CreateInactiveResource(GetType(BacnetNotificationClassResource), i), BacnetNotificationClassResource)
                notificationObjects.Add(notificationProp)
            Next
            Return notificationObjects
        End Function


#End Region

#End Region

#Region "Dispose Member"

        Protected Overrides Sub InternalDispose()
            ' The base cleanup runs first, then the handlers attached in the constructor are
            ' detached from the same services.
            MyBase.InternalDispose()
            Dim deviceInfoService As IDatabaseDeviceInformationService
            If Not Me.Device Is Nothing Then
                ' Uses the same services the constructor hooked, so the connection service must
                ' still be present on the device.
                RemoveHandler Me.Device.GetService(Of IConnectionService)().ConnectionStateChanged, AddressOf OnNetworkDeviceConnectionStateChanged

                deviceInfoService = Device.GetService(Of IDatabaseDeviceInformationService)
                If Not deviceInfoService Is Nothing Then
                    RemoveHandler deviceInfoService.ModelIdChanged, AddressOf OnModelTypeChanged
                End If
            End If
        End Sub


#End Region


        Private Function IInternalVariablesHolder_GetPresentValue(ByVal index As Integer) As Single Implements IInternalVariablesHolder.GetPresentValue
            ' New Byte(10) makes an 11-byte buffer; the requested index is written starting at
            ' offset 1.
            Dim parameters As Byte() = New Byte(10) {} 'add 1 byte for category
            parameters(0) = &H30  ' first byte is InternalVariable category : 48 =&H30
            BinaryConverter.PutBytes(index, parameters, 1)
            parameters(6) = 0
            ' The present value is read as a Single from offset 7 of the private-data reply.
            Dim ret As Byte() = m_BacnetService.SendPrivateData(6, parameters)
            Return BinaryConverter.ToSingle(ret, 7)
        End Function

        Public Function IsVendorIdentifierAllowed() As Boolean
            ' Debug builds accept any vendor.
            If Not Platform.IsDebugVersion Then
                ' Unlike IsDeviceSupported, which reads the cached device object, this reads the
                ' vendor property from the device each time.
                Dim memObjectId As New ObjectIdentifier(ObjectType.Device, m_BacnetService.DeviceInstance)
                Dim memVendorId As Integer = CType(
                    m_BacnetService.ReadObjectProperty(memObjectId, PropertyIdentifier.VendorIdentifier, GetType(Integer)),
                    Integer)

                ' The configured vendor id is kept as a string and parsed for the comparison, so
                ' it must be a valid integer.
                Return (memVendorId = Integer.Parse(OdmInfo.BacnetVendorId))
            Else
                Return True
            End If
        End Function


        Protected Overrides Sub RegisterReferenceAnalysisHandlers(ByVal analyzer As ReferenceAnalyzer)
            ' The base handlers are registered first and the BACnet-specific handlers are added
            ' after them.
            MyBase.RegisterReferenceAnalysisHandlers(analyzer)

            analyzer.RegisterAnalysisHandler(New BacnetSmartVueReferenceAnalysisHandler)
            analyzer.RegisterAnalysisHandler(New BacnetAssociationRelationReferenceAnalysisHandler)
            analyzer.RegisterAnalysisHandler(New BacnetNetworkValueReferenceAnalysisHandler)
            analyzer.RegisterAnalysisHandler(New BacnetLiveVariableReferenceAnalysisHandler)
            analyzer.RegisterAnalysisHandler(New BacnetNotificationClassReferenceAnalysisHandler)
            ' Only SmartVue module resources are passed to the shared limited-resource handler.
            analyzer.RegisterAnalysisHandler(New CommonILimitedResourceReferenceAnalysisHandler({GetType(BacnetSmartVueModuleResource)}))
            analyzer.RegisterAnalysisHandler(New CommonVariableOnViewModelReferenceAnalysisHandler())
        End Sub

        Public Function GetSupportedCommandableNumber(resourceType As Type) As Integer
            ' A type with no quota on this template cannot be commanded at all.
            If Me.GetMaximumNumberOfResource(resourceType) <= 0 Then
                'Resource not supported at all
                Return 0
            End If

            ' The type must carry a configuration-info attribute; its component name is used to
            ' find the priority variant below.
            Dim resConfigInfo As ResourceConfigurationInfoAttribute = resourceType.GetCustomAttributes(GetType(ResourceConfigurationInfoAttribute), True).FirstOrDefault
            If resConfigInfo Is Nothing Then
                Return 0
            End If

            ' The priority component is named after the base component with a "WithPriority"
            ' suffix; for example "AnalogValue" is looked up as "AnalogValueWithPriority".
            Dim withPriorityComponent = Me.DeviceTemplate.GetComponent(resConfigInfo.ComponentName & "WithPriority")
            If withPriorityComponent Is Nothing Then
                'Resource not supported or overwriting is not supported
                Return 0
            End If

            ' The priority component's quota, which can differ from the resource's overall quota.
            Return withPriorityComponent.MaximumQuantity
        End Function

        Public Overrides Sub ValidateResourcesRenumbering(renumberingInfo As Configuration.ResourceRenumberInfoColllection)
            ' An empty renumbering returns at once, and the base validation is skipped as well.
            If renumberingInfo.Count = 0 Then
                Return
            End If

            MyBase.ValidateResourcesRenumbering(renumberingInfo)

            If renumberingInfo.ContainsType(GetType(BacnetHardwareOutputResource)) Then
                'Validate that the floating output is still valid
                Dim hardwareOutputResources = renumberingInfo.GetResources(GetType(BacnetHardwareOutputResource))
                ' Floating outputs are checked only when at least one renumbered hardware output
                ' has the Floating signal type.
                If hardwareOutputResources.Where(Function(res) CType(res, BacnetHardwareOutputResource).SignalType.Value = OutputSignalType.Floating).FirstOrDefault IsNot Nothing Then
                    'At least one Floating Output has changed signal type
                    Dim renumbering = renumberingInfo.GetResourceIndexesMapping(GetType(BacnetHardwareOutputResource))
                    ' Every floating output in the project is checked, reached through the
                    ' resource manager of the first renumbered hardware output.
                    Dim floatingOutputs = hardwareOutputResources(0).ResourceManager.GetResources(GetType(BacnetFloatingOutputResource), True)
                    For Each floatingOutputRes As BacnetFloatingOutputResource In floatingOutputs

                        'Check if any of the output have moved
                        If renumbering.ContainsKey(floatingOutputRes.OpenOutput.Value) OrElse renumbering.ContainsKey(floatingOutputRes.CloseOutput.Value) Then
                            'One moved, should be that both outputs moved

                            Dim newOpenOutput = If(renumbering.ContainsKey(floatingOutputRes.OpenOutput.Value), renumbering(floatingOutputRes.OpenOutput.Value), floatingOutputRes.OpenOutput.Value)
                            ' An index missing from the mapping keeps its old value; for example
                            ' open 2 and close 3 with mapping {2 to 5} validates the pair (5, 3).
                            Dim newCloseOutput = If(renumbering.ContainsKey(floatingOutputRes.CloseOutput.Value), renumbering(floatingOutputRes.CloseOutput.Value), floatingOutputRes.CloseOutput.Value)

                            ' Asks the floating output itself whether the new open and close
                            ' indexes still form a valid pair.
                            floatingOutputRes.ValidateOutputIndexPair(CInt(newOpenOutput), CInt(newCloseOutput))
                        End If
                    Next
                End If
            End If
        End Sub
    End Class

End Namespace
