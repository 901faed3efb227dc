' Adapts the general IP device platform to IP2 devices that are driven over REST. It decides which
' devices it supports, supplies IP2 templates, compiler, debugger, output sender and
' synchronization manager, and maps resource types through a surrogate resolver. It also reports
' online state with a throttled background refresh, writes timer values and resource configuration
' through REST requests, and builds JSON reader and writer resolvers. Platform extensions are
' consulted after the defaults in compiler creation, enum mapping and serializer registration. The
' constructor must register this assembly's surrogates before the resource methods resolve any
' type.
Imports System.ComponentModel
Imports System.Net
Imports System.Reflection

Imports Braretix.Gpl.Model.CodeLibrary
Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Gpl.Model.Platforms.IP2.Rest
Imports Braretix.Gpl.Model.Toolboxes
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Rest.Enumerations
Imports Braretix.Network.Data.Rest.Requests
Imports Braretix.Network.Data.Rest.Services
Imports Braretix.Network.Data.Rest.Services.V2.IP
Imports Braretix.Network.Data.Services
Imports Newtonsoft.Json.Linq
Imports RestSharp
Imports Braretix.Shared.Tools
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.ObjectWrite

Namespace Platforms.IP2
''' <summary>
''' The strings in these attributes match the shared methods IsDeviceSupported,
''' GetDeviceTemplateManager and ChangeDeviceTemplate below, so a rename must change both.
''' </summary>
<SupportsDevice("IsDeviceSupported")>
<DeviceTemplateManagerProvider("GetDeviceTemplateManager")>
<ChangeDeviceTemplateProvider("ChangeDeviceTemplate")>
Public Class IP2Platform
    Inherits Platforms.IP.IPPlatform

    ''' <summary>
    ''' Logger named after the platform logger name with an ".IP2" suffix, set once in the
    ''' constructor.
    ''' </summary>
    Private m_Logger As NLog.Logger

    ''' <summary>
    ''' Hides the base property with a typed view of the same object; the DirectCast holds because
    ''' CreateDeviceRequirementManager below returns an IP2DeviceRequirementManager.
    ''' </summary>
    Public Shadows ReadOnly Property DeviceRequirementManager As IP2DeviceRequirementManager
        Get
            Return DirectCast(MyBase.DeviceRequirementManager, IP2DeviceRequirementManager)
        End Get
    End Property

    Public Sub New(device As IDevice, synchronizingObject As ISynchronizeInvoke)
        MyBase.New(device, synchronizingObject)
        ' The logger name is the shared platform name plus ".IP2", so IP2 output can be filtered
        ' separately from the base IP platform.
        m_Logger = NLog.LogManager.GetLogger(Braretix.Gpl.Model.Logging.LoggerNameProvider.Platform & ".IP2")
        ' Registers this assembly with the surrogate resolver so the Resolve calls in
        ' CreateResource, GetResourceMode, GetResourceMinimumIndex and GetMaximumNumberOfResource
        ' can map its derived resource types. This must happen before those methods run.
        InheritedTypesSurrogateResolver.Register(Assembly.GetExecutingAssembly())
        InitializePlatformExtensions()
    End Sub

    ''' <summary>
    ''' Attaches the REST graphics service to the device while the base platform registers its
    ''' device services.
    ''' </summary>
    Protected Overrides Sub RegisterDeviceServices(device As IDevice)
        device.AddService(New RestGfxService(device))
    End Sub

    ''' <summary>
    ''' Accepts only DynamicDevice instances. The model id comes from the database information
    ''' service when present, otherwise from the plain device information service. A device whose
    ''' model id is still unknown is accepted; otherwise an IP2 template must exist for that model.
    ''' </summary>
    Friend Shared Function IsDeviceSupported(device As IDevice) As Boolean
        If Not TypeOf device Is DynamicDevice Then Return False

        Dim modelId As String = String.Empty
        Dim databaseDeviceInformationService As IDatabaseDeviceInformationService = device.GetService(Of IDatabaseDeviceInformationService)()
        If databaseDeviceInformationService IsNot Nothing Then
            modelId = databaseDeviceInformationService.ModelId
        Else
            Dim deviceInformationService As IDeviceInformationService = device.GetService(Of IDeviceInformationService)()
            If deviceInformationService IsNot Nothing Then
                modelId = deviceInformationService.ModelId
            End If
        End If

        ' Empty or null model id counts as supported, so a device that has not reported its model
        ' yet is not rejected.
        If String.IsNullOrEmpty(modelId) Then Return True
        Return IP2DeviceTemplateManager.Instance.GetTemplateForModelType(modelId) IsNot Nothing
    End Function

#Region "GPL Framework"
    Public Shared Function GetDeviceTemplateManager() As IP2DeviceTemplateManager
        Return IP2DeviceTemplateManager.Instance
    End Function

    ''' <summary>
    ''' Switches the device to the template's model type, then refreshes the services of the V1 REST
    ''' database information service, if present, so they follow the new model id.
    ''' </summary>
    Public Shared Sub ChangeDeviceTemplate(device As IDevice, deviceTemplate As DeviceTemplate)

        ChangeDeviceModelId(device, deviceTemplate.ModelType)

        Dim deviceInformationService As Network.Data.Rest.Services.V1.IP.RestDatabaseDeviceInformationService = device.GetService(Of Network.Data.Rest.Services.V1.IP.RestDatabaseDeviceInformationService)()
        If deviceInformationService IsNot Nothing Then
            deviceInformationService.RefreshServices()
        End If
    End Sub
#End Region

#Region "Compiler"
    ''' <summary>
    ''' Builds the IP2 compiler with its pre-build checks in a fixed order: shape requirements,
    ''' persistence, configuration validation, resource references, namespaces, then duplicate
    ''' object names. Each IP platform extension then gets the compiler to add its own tasks after
    ''' these defaults.
    ''' </summary>
    Public Overrides Function CreateCompiler() As IProjectCompiler
        Dim compiler = New Compilation.IP2.IP2ProjectCodeCompiler(Me)
        compiler.PreBuildTasks.Add(New Compilation.Tasks.ShapeRequirementsBuildTask(Me))
        compiler.PreBuildTasks.Add(New Compilation.Tasks.PersistenceCheckBuildTask(Me))
        compiler.PreBuildTasks.Add(New Compilation.Tasks.ConfigurationValidationBuildTask(Me))
        compiler.PreBuildTasks.Add(New Compilation.Tasks.ResourceReferencesBuildTask(Me))
        compiler.PreBuildTasks.Add(New Compilation.IP.Tasks.IPNameSpacesCheckBuildTask(Me))
        ' Duplicate object names are reported with Error severity here, so they stop the build
        ' instead of only warning.
        compiler.PreBuildTasks.Add(New Compilation.IP.Tasks.IPDuplicateObjectNameCheckBuildTask(Me, Compilation.ErrorSeverity.Error))
        For Each ipPlatformExtension In GetPlatformExtensions().OfType(Of IPPlatformExtension)()
            ipPlatformExtension.OnCompilerCreated(compiler)
        Next
        Return compiler
    End Function

#End Region

#Region "Debugger"
    Public Overrides Function CreateDebugger() As Debug.GplDebugger
        Return New Debug.IP2.IP2Debugger(Me, 1, SynchronizingObject)
    End Function

#End Region

#Region "Output Sender"
    ''' <summary>
    ''' Creates the IP2 output sender and lets the base add its sender tasks before returning it.
    ''' </summary>
    Public Overrides Function CreateOutputSender() As OutputSender
        Dim result = New Compilation.IP2.IP2OutputSender()
        AddOutputSenderTasks(result)
        Return result
    End Function
#End Region

#Region "Synchronization"
    Public Overrides Function CreateSynchronizationManager() As Configuration.SynchronizationManager
        Return New Configuration.IP2.Synchronization.IP2SynchronizationManager(Me, Nothing)
    End Function

#End Region

#Region "Device templates"
    ''' <summary>
    ''' Looks up the template for the model type and falls back to the template registered as
    ''' "Default". If neither exists, Nothing is returned.
    ''' </summary>
    Protected Overrides Function GetTemplateForDeviceModelType(modelType As String) As DeviceTemplate
        Dim template As DeviceTemplate = IP2DeviceTemplateManager.Instance.GetTemplateForModelType(modelType)
        If template IsNot Nothing Then
            Return template
        Else
            Return IP2DeviceTemplateManager.Instance.GetTemplateForModelType("Default")
        End If
    End Function
#End Region

#Region "Toolbox"
    ''' <summary>
    ''' Starts from the base IP requirement set, then swaps the "ip" and "ip.bacnet" tags for "ip2"
    ''' and "ip2.bacnet", so shapes that need the IP1 tags are not offered on this platform.
    ''' </summary>
    Protected Overrides Sub InitializeStaticRequirements()
        MyBase.InitializeStaticRequirements()

        StaticSupportedRequirements.Remove("ip")
        StaticSupportedRequirements.Remove("ip.bacnet")
        StaticSupportedRequirements.Add("ip2")
        StaticSupportedRequirements.Add("ip2.bacnet")
    End Sub

    Public Overrides Function GetDefaultToolbox() As Toolbox
        ' Loads the default IP2 toolbox from an embedded resource and merges extension items into
        ' it. The stream is closed when the method returns.
        Using stream = Assembly.GetExecutingAssembly().GetManifestResourceStream("Braretix.Gpl.Model.IP2DefaultToolbox.xml")
            Dim toolbox = New Toolbox(stream)
            MergeToolboxWithExtensions(toolbox)
            Return toolbox
        End Using
    End Function

    Protected Overrides Function GetPlatformSpecificBlockReplaceXml() As IO.Stream
        Return Assembly.GetExecutingAssembly().GetManifestResourceStream("Braretix.Gpl.Model.IP2BlockReplace.xml")
    End Function

#End Region

#Region "Resources"
    ''' <summary>
    ''' Each resource query first maps the type through the surrogate resolver, so a derived type
    ''' registered in the constructor is handled as the type it stands in for.
    ''' </summary>
    Public Overrides Function CreateResource(resourceType As Type, index As Integer) As ResourceUsageInfo
        resourceType = InheritedTypesSurrogateResolver.Resolve(resourceType)
        Return MyBase.CreateResource(resourceType, index)
    End Function

    Public Overrides Function GetResourceMode(resourceType As Type) As ResourceMode
        resourceType = InheritedTypesSurrogateResolver.Resolve(resourceType)
        Return MyBase.GetResourceMode(resourceType)
    End Function

    Public Overrides Function GetResourceMinimumIndex(resourceType As Type) As Integer
        resourceType = InheritedTypesSurrogateResolver.Resolve(resourceType)
        Return MyBase.GetResourceMinimumIndex(resourceType)
    End Function

    ''' <summary>
    ''' After surrogate mapping, the PID analog value resource has no limit, and control numeric
    ''' variables are limited by the current device template's "ControlNumericVariable" quantity.
    ''' Every other type uses the base limit.
    ''' </summary>
    Public Overrides Function GetMaximumNumberOfResource(resourceType As Type) As Integer
        resourceType = InheritedTypesSurrogateResolver.Resolve(resourceType)
        Select Case True
            Case resourceType Is GetType(IP2BacnetPidAnalogValueResource)
                Return Integer.MaxValue
            Case resourceType Is GetType(IP2ControlNumericVariableResource)
                Return DeviceTemplate.GetComponentMaximumQuantity("ControlNumericVariable")
            Case Else
                Return MyBase.GetMaximumNumberOfResource(resourceType)
        End Select
    End Function

    ''' <summary>
    ''' Internal variable resources are refused outright on this platform; all other types defer to
    ''' the base. The type is not passed through the surrogate resolver first.
    ''' </summary>
    Public Overrides Function IsResourceSupported(resourceType As Type) As Boolean
        If resourceType Is GetType(InternalVariableResource) Then
            Return False
        End If
        Return MyBase.IsResourceSupported(resourceType)
    End Function

#End Region

#Region "AutoIncrement"
    Public Overrides Function CreateAutoIncrementHelper(project As Project) As AutoIncrementHelper
        Return New AdvancedAutoIncrementHelper(project)
    End Function

#End Region

#Region "Persistence"
    ''' <summary>
    ''' Returns an empty JSON configuration. WriteResourceConfigurationDataToDevice accepts only
    ''' such empty or null data and builds its requests from the resource itself.
    ''' </summary>
    Public Overrides Function GetResourceConfigurationData(res As AdvancedConfigurableResource) As IResourceConfigurationData
        Return New JsonResourceConfigurationData(String.Empty)
    End Function

    ''' <summary>
    ''' Any non-empty data throws InvalidOperationException, so configuration reaches the device
    ''' only through the requests that the resource produces.
    ''' </summary>
    Public Overrides Sub WriteResourceConfigurationDataToDevice(res As AdvancedConfigurableResource, data As IResourceConfigurationData)
        'Avoid altering configuration
        If data IsNot Nothing AndAlso Not data.IsEmpty Then
            Throw New InvalidOperationException(String.Format("The specified {0} cannot be sent to the device.",
                                                              NameOf(data)))
        End If

        WriteResourceConfigurationToDevice(res)
    End Sub

    ''' <summary>
    ''' Sends the resource's own write requests through an IP2 request handler. Resources that do
    ''' not provide requests, or that return an empty list, are skipped without error.
    ''' </summary>
    Public Sub WriteResourceConfigurationToDevice(res As AdvancedConfigurableResource)
        Dim requestProvider = TryCast(res, Configuration.IP2.Synchronization.IIP2ConfigurationRequestProvider)
        If requestProvider Is Nothing Then Return

        Dim requests = requestProvider.ProvideWriteRequests()
        If requests.Count = 0 Then Return

        Dim handler As New Configuration.IP2.Synchronization.IP2ConfigurationRequestHandler(Me)
        handler.SendRequests(requests)
    End Sub

    ''' <summary>
    ''' The resource must implement IIP2Resource, or the DirectCast throws InvalidCastException;
    ''' reading is delegated to its configuration data handler.
    ''' </summary>
    Public Overrides Function GetResourceConfigurationDataFromDevice(res As AdvancedConfigurableResource) As IResourceConfigurationData
        Return DirectCast(res, Configuration.IP2.IIP2Resource).ConfigurationDataHandler.ReadConfigurationDataFromDevice(Me, Nothing)
    End Function

    ''' <summary>
    ''' Assignment also goes to the resource's IIP2Resource configuration handler; saveAfter is
    ''' passed through to it unchanged.
    ''' </summary>
    Public Overrides Sub AssignResourceConfigurationData(res As AdvancedConfigurableResource, data As IResourceConfigurationData, saveAfter As Boolean)
        DirectCast(res, Configuration.IP2.IIP2Resource).ConfigurationDataHandler.AssignConfigurationData(data, saveAfter)
    End Sub

#End Region

#Region "Online Debugger"
    ''' <summary>
    ''' The device is ready to debug only when the byte-code hash read from the device equals the
    ''' hash computed from the compiler output, byte for byte. compiler.Output must be an IP2Output,
    ''' or the cast throws.
    ''' </summary>
    Public Overrides Function IsDeviceReadyToDebug(compiler As IProjectCompiler) As Boolean
        Dim program = New IP2Program(1, Me, Nothing, DirectCast(compiler.Output, Compilation.IP2.IP2Output))
        Dim currentDeviceHash = program.ReadDeviceByteCodeHash()
        Dim projectDeviceHash = program.ComputeByteCodeHash()
        Return projectDeviceHash.SequenceEqual(currentDeviceHash)
    End Function
#End Region

#Region "Online Mode"
    ''' <summary>
    ''' Starts a background state refresh at most once per throttle interval, then answers from the
    ''' services' current state. The answer can therefore reflect the previous refresh rather than
    ''' the one just started.
    ''' </summary>
    Public Overrides ReadOnly Property DeviceIsOnline As Boolean
        Get
            ' Forcing offline status
            If WorkOffline Then Return False

            Dim connectionService As IConnectionService = Device.GetService(Of IConnectionService)()
            Dim databaseDeviceInformationService As IDatabaseDeviceInformationService = Device.GetService(Of IDatabaseDeviceInformationService)()
            Dim restDeviceInformationService As V2.IP.RestDeviceInformationService = Device.GetService(Of V2.IP.RestDeviceInformationService)()

            ' RefreshState is very slow so we throttle it
            If DateTime.Now.Subtract(m_DateOfLastStateRefresh).TotalMilliseconds > DeviceStateRefreshThrottleInterval Then
                If m_CurrentRefreshStateTask Is Nothing OrElse m_CurrentRefreshStateTask.IsCompleted Then
                    If m_CurrentRefreshStateTask IsNot Nothing Then
                        ' Release previous task if completed
                        m_CurrentRefreshStateTask.Dispose()
                    End If
                    ' The task refreshes the cached database information first, and asks the REST
                    ' service for its state only when there is no database service or the database
                    ' reports the device online, so an offline device skips the slow REST call.
                    m_CurrentRefreshStateTask = Threading.Tasks.Task.Run(Sub()
                                                             If databaseDeviceInformationService IsNot Nothing Then DirectCast(databaseDeviceInformationService, ISupportCaching).RefreshInformation()
                                                             If databaseDeviceInformationService Is Nothing OrElse databaseDeviceInformationService.Online Then
                                                                 If restDeviceInformationService IsNot Nothing Then restDeviceInformationService.RefreshState()
                                                             End If
                                                         End Sub)
                    ' The timestamp is taken when the task starts, not when it finishes, so the
                    ' interval is measured between starts.
                    m_DateOfLastStateRefresh = DateTime.Now
                End If
            End If

            ' Checks run in order: a closed connection, an offline database entry, or a missing
            ' REST service each give False. Otherwise, every REST state except upload in progress
            ' or powering off counts as online.
            If connectionService IsNot Nothing AndAlso Not connectionService.IsOpen Then Return False
            If databaseDeviceInformationService IsNot Nothing AndAlso Not databaseDeviceInformationService.Online Then Return False
            If restDeviceInformationService IsNot Nothing Then
                Select Case restDeviceInformationService.State
                    Case RestDeviceStatus.UploadInProgress, RestDeviceStatus.PoweringOff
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
    ''' Refreshes the REST state synchronously and reports online only for the Operational state.
    ''' This is stricter than DeviceIsOnline, which accepts every state other than upload and
    ''' power-off.
    ''' </summary>
    Public Overrides Function IsDeviceCurrentlyOnline() As Boolean
        Dim restDeviceInformationService As V2.IP.RestDeviceInformationService = Device.GetService(Of V2.IP.RestDeviceInformationService)()
        If restDeviceInformationService IsNot Nothing Then
            restDeviceInformationService.RefreshState()
            Return restDeviceInformationService.State = RestDeviceStatus.Operational
        Else
            Return False
        End If
    End Function

#End Region

#Region "Platform Extension Support"
    ''' <summary>
    ''' Registers the string forms the device uses for these enum members: the V1 entries first,
    ''' then those of the IP2 BACnet network value resource, then each platform extension's entries.
    ''' </summary>
    Public Overrides Sub InitializeEnumMemberRepresentationMapper(enumMemberRepresentationMapper As EnumMemberRepresentationMapper)
        'V1 specific
        enumMemberRepresentationMapper.AddToMap(Of Network.Data.Units.EngineeringUnits)(Network.Data.Units.EngineeringUnits.Ph, "Ph")
        enumMemberRepresentationMapper.AddToMap(Of ModbusRegisterType)(ModbusRegisterType.Coil, "Coils")
        enumMemberRepresentationMapper.AddToMap(Of ModbusPointDataType)(ModbusPointDataType.Uint16, "Uint16")
        enumMemberRepresentationMapper.AddToMap(Of ModbusPointDataType)(ModbusPointDataType.Uint32, "Uint32")
        enumMemberRepresentationMapper.AddToMap(Of ModbusPointAccessType)(ModbusPointAccessType.[ReadOnly], "Read")
        enumMemberRepresentationMapper.AddToMap(Of ModbusPointAccessType)(ModbusPointAccessType.[WriteOnly], "Write")
        enumMemberRepresentationMapper.AddToMap(Of Configuration.Common.LightAndSunblindOutputType)(Configuration.Common.LightAndSunblindOutputType.LightDimming0_10V, "LightDimming")
        enumMemberRepresentationMapper.AddToMap(Of Configuration.Common.LightAndSunblindOutputType)(Configuration.Common.LightAndSunblindOutputType.LightDali, "LightDali")
        enumMemberRepresentationMapper.AddToMap(Of Configuration.Common.LightAndSunblindOutputType)(Configuration.Common.LightAndSunblindOutputType.SunBlind230V, "SunBlind230V")
        enumMemberRepresentationMapper.AddToMap(Of Configuration.Common.LightAndSunblindOutputType)(Configuration.Common.LightAndSunblindOutputType.Sunblind12_24V, "SunBlind12VOr24V")
        enumMemberRepresentationMapper.AddToMap(Of Configuration.Common.LightAndSunblindOutputType)(Configuration.Common.LightAndSunblindOutputType.SunblindSMI230V, "SunBlindSMI")
        enumMemberRepresentationMapper.AddToMap(Of Configuration.Common.LightAndSunblindOutputType)(Configuration.Common.LightAndSunblindOutputType.SunblindSMI12_24V, "SunBlindSMILV")

        'V2 specific
        IP2BacnetNetworkValueResource.InitializeEnumMemberRepresentationMapper(enumMemberRepresentationMapper)

        For Each ext In GetPlatformExtensions()
            ext.InitializeEnumMemberRepresentationMapper(enumMemberRepresentationMapper)
        Next
    End Sub
#End Region

#Region "Configuration Data Serialization"

    ''' <summary>
    ''' Builds a reader resolver with the IP2 JSON readers for configuration types, then lets each
    ''' IP platform extension register further readers after the defaults.
    ''' </summary>
    Public Function CreateConfigurationDefaultReaderResolver() As ObjectReaderResolver
        Dim resolver As New ObjectReaderResolver()
        RegisterConfigurationDefaultReaders(resolver)
        For Each ext In GetPlatformExtensions().OfType(Of IPPlatformExtension)()
            ext.RegisterConfigurationDefaultReaders(resolver)
        Next
        Return resolver
    End Function

    ''' <summary>
    ''' Each line pairs a configuration type with the JSON reader type used to read it; the alarm
    ''' subtypes have their own readers besides the general alarm reader.
    ''' </summary>
    Private Sub RegisterConfigurationDefaultReaders(resolver As ObjectReaderResolver)
        resolver.RegisterObjectReader(GetType(IPResource), GetType(Configuration.IP2.Synchronization.IPResourceJsonReader))
        resolver.RegisterObjectReader(GetType(BacnetIPObjectResource), GetType(Configuration.IP2.Synchronization.IP2ObjectResourceBacnetJsonReader))
        resolver.RegisterObjectReader(GetType(BacnetIPObjectValueResource), GetType(Configuration.IP2.Synchronization.IP2ObjectValueResourceBacnetJsonReader))
        resolver.RegisterObjectReader(GetType(BacnetIPTransitionsProperty), GetType(Configuration.IP2.Synchronization.IP2TransitionsPropertyJsonReader))
        resolver.RegisterObjectReader(GetType(BacnetIPLookupTable), GetType(Configuration.IP2.Synchronization.IP2LookupTableJsonReader))
        resolver.RegisterObjectReader(GetType(BacnetIPLookupTableEntry), GetType(Configuration.IP2.Synchronization.IP2LookupTableEntryJsonReader))
        resolver.RegisterObjectReader(GetType(BacnetIPAlarm), GetType(Configuration.IP2.Synchronization.IP2AlarmJsonReader))
        resolver.RegisterObjectReader(GetType(BacnetIPAnalogAlarm), GetType(Configuration.IP2.Synchronization.IP2AnalogAlarmJsonReader))
        resolver.RegisterObjectReader(GetType(BacnetIPBInaryAlarm), GetType(Configuration.IP2.Synchronization.IP2BinaryAlarmJsonReader))
        resolver.RegisterObjectReader(GetType(BacnetIPMultiStateAlarm), GetType(Configuration.IP2.Synchronization.IP2MultiStateAlarmJsonReader))
        resolver.RegisterObjectReader(GetType(BacnetIPTrendLogAlarm), GetType(Configuration.IP2.Synchronization.IP2TrendLogAlarmJsonReader))
        resolver.RegisterObjectReader(GetType(BacnetIPLimitsProperty), GetType(Configuration.IP2.Synchronization.IP2LimitsPropertyJsonReader))
        resolver.RegisterObjectReader(GetType(BacnetIPDaysOfWeekProperty), GetType(Configuration.IP2.Synchronization.IP2DaysOfWeekPropertyJsonReader))
        resolver.RegisterObjectReader(GetType(BacnetIPNotificationRecipient), GetType(Configuration.IP2.Synchronization.IP2NotificationRecipientJsonReader))
        resolver.RegisterObjectReader(GetType(BacnetIPRecipient), GetType(Configuration.IP2.Synchronization.IP2RecipientJsonReader))
        resolver.RegisterObjectReader(GetType(LcdScreenTextLineInfo), GetType(Configuration.IP2.Synchronization.IP2LcdScreenTextLineInfoJsonReader))
        resolver.RegisterObjectReader(GetType(LcdScreenFavoriteGroupInfo), GetType(Configuration.IP2.Synchronization.IP2LcdScreenFavoriteGroupInfoJsonReader))
    End Sub

    ''' <summary>
    ''' Mirrors CreateConfigurationDefaultReaderResolver for writing: defaults first, then each IP
    ''' platform extension's writers.
    ''' </summary>
    Public Function CreateConfigurationDefaultWriterResolver() As ObjectWriterResolver
        Dim resolver As New ObjectWriterResolver()
        RegisterConfigurationDefaultWriters(resolver)
        For Each ext In GetPlatformExtensions().OfType(Of IPPlatformExtension)()
            ext.RegisterConfigurationDefaultWriters(resolver)
        Next
        Return resolver
    End Function

    ''' <summary>
    ''' Each line pairs a configuration type with the JSON writer type used to write it.
    ''' </summary>
    Private Sub RegisterConfigurationDefaultWriters(resolver As ObjectWriterResolver)
        resolver.RegisterObjectWriter(GetType(IPResource), GetType(Configuration.IP2.Synchronization.IPResourceJsonWriter))
        resolver.RegisterObjectWriter(GetType(BacnetIPObjectResource), GetType(Configuration.IP2.Synchronization.IP2ObjectResourceBacnetJsonWriter))
        resolver.RegisterObjectWriter(GetType(BacnetIPObjectReference), GetType(Configuration.IP2.Synchronization.IP2ObjectReferenceJsonWriter))
        resolver.RegisterObjectWriter(GetType(BacnetIPObjectValueResource), GetType(Configuration.IP2.Synchronization.IP2ObjectValueResourceBacnetJsonWriter))
        resolver.RegisterObjectWriter(GetType(BacnetIPTransitionsProperty), GetType(Configuration.IP2.Synchronization.IP2TransitionsPropertyJsonWriter))
        resolver.RegisterObjectWriter(GetType(BacnetIPLookupTable), GetType(Configuration.IP2.Synchronization.IP2LookupTableJsonWriter))
        resolver.RegisterObjectWriter(GetType(BacnetIPLookupTableEntry), GetType(Configuration.IP2.Synchronization.IP2LookupTableEntryJsonWriter))
        resolver.RegisterObjectWriter(GetType(BacnetIPAlarm), GetType(Configuration.IP2.Synchronization.IP2AlarmJsonWriter))
        resolver.RegisterObjectWriter(GetType(BacnetIPAnalogAlarm), GetType(Configuration.IP2.Synchronization.IP2AnalogAlarmJsonWriter))
        resolver.RegisterObjectWriter(GetType(BacnetIPBInaryAlarm), GetType(Configuration.IP2.Synchronization.IP2BinaryAlarmJsonWriter))
        resolver.RegisterObjectWriter(GetType(BacnetIPMultiStateAlarm), GetType(Configuration.IP2.Synchronization.IP2MultiStateAlarmJsonWriter))
        resolver.RegisterObjectWriter(GetType(BacnetIPTrendLogAlarm), GetType(Configuration.IP2.Synchronization.IP2TrendLogAlarmJsonWriter))
        resolver.RegisterObjectWriter(GetType(BacnetIPLimitsProperty), GetType(Configuration.IP2.Synchronization.IP2LimitsPropertyJsonWriter))
        resolver.RegisterObjectWriter(GetType(BacnetIPDaysOfWeekProperty), GetType(Configuration.IP2.Synchronization.IP2DaysOfWeekPropertyJsonWriter))
        resolver.RegisterObjectWriter(GetType(BacnetIPNotificationRecipient), GetType(Configuration.IP2.Synchronization.IP2NotificationRecipientJsonWriter))
        resolver.RegisterObjectWriter(GetType(BacnetIPRecipient), GetType(Configuration.IP2.Synchronization.IP2RecipientJsonWriter))
        resolver.RegisterObjectWriter(GetType(LcdScreenTextLineInfo), GetType(Configuration.IP2.Synchronization.IP2LcdScreenTextLineInfoJsonWriter))
        resolver.RegisterObjectWriter(GetType(LcdScreenFavoriteGroupInfo), GetType(Configuration.IP2.Synchronization.IP2LcdScreenFavoriteGroupInfoJsonWriter))
    End Sub

#End Region

#Region "Shape Reference Analysis"
    ''' <summary>
    ''' Keeps the base reference handlers and adds the IP2 association relation handler.
    ''' </summary>
    Protected Overrides Sub RegisterReferenceAnalysisHandlers(analyzer As ReferenceAnalyzer)
        MyBase.RegisterReferenceAnalysisHandlers(analyzer)
        analyzer.RegisterAnalysisHandler(New IP2AssociationRelationReferenceAnalysisHandler())
    End Sub
#End Region

#Region "Templating"
    ''' <summary>
    ''' Builds a set-value request for an IP2 timer or an internal timer, and throws for any other
    ''' block. It sends the request, and on a 404 for an IP2 timer it configures that timer's
    ''' resource on the device and retries once. A second 404 is rethrown. Other failures, and any
    ''' 404 for an internal timer, propagate at once.
    ''' </summary>
    Protected Overrides Sub SetTimerBlockValue(block As Shapes.Blocks.ILimitedResource, value As UInteger)
        If block Is Nothing Then Throw New ArgumentNullException(NameOf(block), $"{NameOf(block)} argument cannot be null.")

        Dim restRequestCreationInfo As Object = Nothing
        Select Case True
            Case TypeOf block Is Shapes.Blocks.IP2.IP2Timer
                restRequestCreationInfo = CreateTimerBlockSetValueRequest(DirectCast(block, Shapes.Blocks.IP2.IP2Timer), value)
            Case TypeOf block Is Shapes.Blocks.InternalTimer
                restRequestCreationInfo = CreateInternalTimerBlockSetValueRequest(DirectCast(block, Shapes.Blocks.InternalTimer), value)
        End Select

        ' Reached when the block is neither timer kind, because the Select leaves the request info
        ' as Nothing.
        If restRequestCreationInfo Is Nothing Then Throw New ArgumentException($"{block?.GetType().FullName} is not a timer block.", NameOf(block))
        Dim repeat = True
        Dim firstRun = True
        While repeat
            Try
                Device.GetService(Of IRestCommunicationService)().SendRequest(restRequestCreationInfo)
                repeat = False
            Catch ex As RestRequestException When ex.Response.StatusCode = HttpStatusCode.NotFound AndAlso TypeOf block Is Shapes.Blocks.IP2.IP2Timer
                ' The first 404 is taken to mean the timer is not yet configured on the device, so
                ' it is configured and the loop sends again.
                If firstRun Then
                    DirectCast(block.IndexProperty.Resource, Configuration.IP2.IP2TimerResource).ConfigureDevice(Me)
                    firstRun = False
                Else
                    ' We don't want to loop more than once.
                    Throw
                End If
            End Try
        End While
    End Sub

    ''' <summary>
    ''' Uses the "Timer"/"SetValue" request definition, formatted from the timer's resource. The
    ''' doubled braces escape String.Format, so a value of 30 gives the body {"$value": 30}.
    ''' </summary>
    Private Function CreateTimerBlockSetValueRequest(block As Shapes.Blocks.IP2.IP2Timer, value As UInteger) As Object
        Dim requestInfo = DeviceRestComponent.GetComponentRequestFromName(Me, "Timer", "SetValue")
        If requestInfo Is Nothing Then Throw New InvalidOperationException("Missing definition of timer set value request")
        Dim creationInfo = requestInfo.GetCreationInfo(DirectCast(block.IndexProperty.Resource, IComponentFormatParameterProvider))
        creationInfo.Body = New SimpleBodyCreationInfo(String.Format("{{""$value"": {0}}}", value), BodyType.Text)
        Return GenericRequestFactory.CreateRequest(creationInfo)
    End Function

    ''' <summary>
    ''' Uses the "InternalTimer"/"SetValue" definition with a programId query parameter of "1" and
    ''' puts the block index in the body; index 4 and value 30 give {"id": 4, "value": 30}.
    ''' </summary>
    Private Function CreateInternalTimerBlockSetValueRequest(block As Shapes.Blocks.InternalTimer, value As UInteger) As Object
        Dim requestInfo = DeviceRestComponent.GetComponentRequestFromName(Me, "InternalTimer", "SetValue")
        If requestInfo Is Nothing Then Throw New InvalidOperationException("Missing SetValue request definition for InternalTimer component")
        Dim index As Integer = block.IndexProperty.Index

        Dim queryParameters = New Dictionary(Of String, ComponentFormatParameter)
        queryParameters.Add("programId", New ComponentFormatParameter("1"))

        Dim creationInfo = requestInfo.GetCreationInfo(queryParameters)
        creationInfo.Body = New SimpleBodyCreationInfo(String.Format("{{""id"": {0}, ""value"": {1}}}", index, value), BodyType.Text)
        Return GenericRequestFactory.CreateRequest(creationInfo)
    End Function
#End Region

    ''' <summary>
    ''' Asks the device for its overrides, which throws on request errors, and treats each top-level
    ''' JSON property name as a resource id. Ids are matched case-insensitively against the IIP2
    ''' resources, and the first match is taken. Names with no matching resource are skipped, and a
    ''' resource matched twice, for example by "Timer1" and "timer1", is added once.
    ''' </summary>
    Public Overrides Function GetOverriddenResources(resourceManager As Configuration.ResourceManager) As List(Of ResourceUsageInfo)
        Dim requestInfo As DeviceRestComponentRequestInfo = DeviceRestComponent.GetComponentRequestFromName(Me, "Configuration", "GetOverrides")
        If requestInfo Is Nothing Then
            Throw New InvalidOperationException("Missing GetOverrides request definition for GFX Configuration service")
        End If
        Dim request = GenericRequestFactory.CreateRequest(requestInfo.GetCreationInfo())

        ' We want to throw exceptions in case of errors
        Dim response As IRestResponse = Device.GetService(Of IRestCommunicationService)().SendRequest(request)
        Dim result As New List(Of ResourceUsageInfo)
        ' An empty or null response body means no overrides, and an empty list is returned without
        ' parsing.
        If String.IsNullOrEmpty(response.Content) Then Return result
        Dim obj = JObject.Parse(response.Content)
        For Each pair In obj.Children(Of JProperty)()
            Dim component As String = pair.Name
            Dim resource As IIP2Resource = resourceManager.GetResources(Of IIP2Resource)().FirstOrDefault(Function(r) String.Equals(r.Id, component, StringComparison.InvariantCultureIgnoreCase))
            If resource IsNot Nothing AndAlso Not result.Contains(DirectCast(resource, ResourceUsageInfo)) Then
                result.Add(DirectCast(resource, ResourceUsageInfo))
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Supplies the IP2 manager that the shadowed DeviceRequirementManager property casts to.
    ''' </summary>
    Protected Overrides Function CreateDeviceRequirementManager() As DeviceRequirementManager
        Return New IP2DeviceRequirementManager(Me)
    End Function

End Class
End Namespace
