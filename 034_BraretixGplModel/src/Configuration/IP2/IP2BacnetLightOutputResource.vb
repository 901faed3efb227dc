' Models one light output of an IP2 BACnet light-and-sunblind module as a configuration resource.
' It extends the BACnet IP light output with two bindings that tie the device's BACnet object
' endpoint to its light-output REST endpoint. Each binding is named by a constant, and
' TryRefreshBinding registers it with the per-instance binding manager and sets it up after
' resource setup, on index change and when an owning module relation is added, but not while
' deserializing or while no module resource is found. Binding endpoints are request URIs filled
' from FormatParameters, whose module, object type and output id values follow the current index
' and module offset. Device configuration read, write and delete requests are each returned as a
' list of zero or one entry, and the binding owner GUID is the only extra field written on
' serialization.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP2.ChangeDetection
Imports Braretix.Gpl.Model.Configuration.IP2.Resource.Extensions
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Gpl.Model.Shapes.Blocks.IP2
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.Identity
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization

Namespace Configuration.IP2
    ''' <summary>
    ''' Both constructors build the configuration data handler and then a new binding manager, so
    ''' neither non-serialized field is left unset after either construction path.
    ''' </summary>
    <Serializable>
    <PlatformInheritedSurrogate>
    <IP2DevicePackageRequirement("com.braretix.dcaf.bacnet")>
    <IP2DevicePackageRequirement("com.braretix.dcaf.subnet", "2.3")>
    <ResourceBlockInfo(GetType(IP2BacnetLightOutput))>
    <PlatformResource(GetType(IP2Platform))>
    <ObjectJsonWriter(GetType(IP2LightOutputResourceGfxJsonWriter))>
    <ObjectJsonReader(GetType(IP2LightOutputResourceGfxJsonReader))>
    Public Class IP2BacnetLightOutputResource
        Inherits BacnetIPLightOutputResource
        Implements IIP2Resource
        Implements ICustomTrendLogIdProvider
        Implements IObjectPropertyContainerIdentityKeyDriven
        Implements IBindingOwner
        Implements IIP2RuntimeObjectsProvider
        Implements IIP2BindingUriProvider

        ''' <summary>
        ''' These names are the keys in the binding manager. RegisterBinding accepts only these two
        ''' and throws ArgumentException for any other name, and FormatParameters looks both up to
        ''' publish their ids.
        ''' </summary>
        Public Const BacnetLightOutputBindingName As String = "BacnetLightOutput"
        Public Const BacnetLightOutputReliabilityBindingName As String = "BacnetLightOutputReliability"

        ''' <summary>
        ''' Identifies this resource as binding owner. InitializeBindingManager generates it, and
        ''' SetObjectData can replace it with a non-empty serialized value.
        ''' </summary>
        <NonSerialized>
        Private m_BindingOwnerGuid As String

        ''' <summary>
        ''' NonSerialized, so binding registrations are not stored with the object and the manager
        ''' is recreated in each constructor.
        ''' </summary>
        <NonSerialized>
        Private m_BindingManager As IP2ResourceBindingManager

        <NonSerialized>
        Private m_ConfigurationDataHandler As IP2ResourceConfigurationDataHandler

        ''' <summary>
        ''' Runs once before the type is first used and maps this resource type, under the key Dali,
        ''' to the DALI property change handler type in the shared change manager.
        ''' </summary>
        Shared Sub New()
            LightAndSunblindResourcePropertyChangeManager.RegisterPropertyChangeHandlerType(
                GetType(IP2BacnetLightOutputResource), "Dali", GetType(BacnetIPLightOutputDaliPropertyChangeHandler))
        End Sub

        ''' <summary>
        ''' The configuration handler is created before the binding manager, and both receive Me. No
        ''' binding is registered here; that waits for TryRefreshBinding.
        ''' </summary>
        Public Sub New(index As Integer)
            MyBase.New(index)
            m_ConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of IP2LightOutputGfxConfigurationAnalyzer)(Me)
            InitializeBindingManager()
        End Sub

        ''' <summary>
        ''' Deserialization constructor. The handler and binding manager are recreated here because
        ''' both fields are marked NonSerialized.
        ''' </summary>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
            m_ConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of IP2LightOutputGfxConfigurationAnalyzer)(Me)
            InitializeBindingManager()
        End Sub

        Private Sub InitializeBindingManager()
            m_BindingOwnerGuid = IP2BindingManagementResource.GenerateBindingOwnerGuid()
            m_BindingManager = New IP2ResourceBindingManager(Me)
        End Sub

        ''' <summary>
        ''' The attribute marks the object name as part of the identity key. The override only adds
        ''' the attribute and returns the base property.
        ''' </summary>
        <IdentityKeyRelatedProperty(True)>
        Public Overrides ReadOnly Property ObjectName As ReflectionMemberProperty(Of String)
            Get
                Return MyBase.ObjectName
            End Get
        End Property

        ''' <summary>
        ''' This override and the next three only change attributes: output type becomes write-only,
        ''' the two COV timing values read-only, and Tags hidden from browsing. Values still come
        ''' from the base class.
        ''' </summary>
        <ValueRepresentation(ValueRepresentation.Writeonly)>
        Public Overrides ReadOnly Property OutputType As GenericProperty(Of LightAndSunblindOutputType)
            Get
                Return MyBase.OutputType
            End Get
        End Property

        <ValueRepresentation(ValueRepresentation.Readonly)>
        Public Overrides ReadOnly Property CovMinSendTime As PropertyWithUnits(Of Integer)
            Get
                Return MyBase.CovMinSendTime
            End Get
        End Property

        <ValueRepresentation(ValueRepresentation.Readonly)>
        Public Overrides ReadOnly Property CovPeriod As PropertyWithUnits(Of Integer)
            Get
                Return MyBase.CovPeriod
            End Get
        End Property

        <Browsable(False)>
        Public Overrides ReadOnly Property Tags As GenericProperty(Of ObjectPropertyContainerCollection(Of TagComponent))
            Get
                Return MyBase.Tags
            End Get
        End Property

        ''' <summary>
        ''' Key of the DALI control gear driven by this output, picked from the gears read off the
        ''' device. Hidden until the module catalogue shows it for addressable outputs.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property DaliControlGearInstance As GenericProperty(Of String)
            Get
                ' Depends on InitializeProperties having added an entry under this exact name.
                ' DirectCast throws if the stored property is of another type.
                Return DirectCast(Me.Properties("DaliControlGearInstance"), GenericProperty(Of String))
            End Get
        End Property

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()
            ' Added after the base properties with an empty string as default. The name must match
            ' the one read by DaliControlGearInstance.
            Me.Properties.Add(New GenericProperty(Of String)(Me, "DaliControlGearInstance", String.Empty))
            Me.Save()
        End Sub

        ''' <summary>
        ''' Returns the name of the base BacnetIPObjectResource type rather than this class's, so
        ''' this resource reports the same family as any type returning that name.
        ''' </summary>
        Public ReadOnly Property IdentityFamily As String Implements IIdentityKeyDriven.IdentityFamily
            Get
                Return GetType(BacnetIPObjectResource).Name
            End Get
        End Property

        ''' <summary>
        ''' Builds placeholder values for request URI templates. It starts from the common component
        ''' parameters and adds module number, object type and output id, each with a regex pattern
        ''' that captures it back, plus the ids of both bindings. An unregistered binding yields
        ''' Nothing through the null-conditional. Dictionary.Add throws if the common set already
        ''' holds one of these keys. The dictionary is rebuilt on every get, so values always follow
        ''' the current index and module.
        ''' </summary>
        Private ReadOnly Property FormatParameters As Dictionary(Of String, ComponentFormatParameter) Implements IComponentFormatParameterProvider.FormatParameters
            Get
                Dim parameters As Dictionary(Of String, ComponentFormatParameter) = Me.GetComponentFormatParameters()
                ' Example: module number 3 becomes moduleId "3", which the pattern
                ' (?<moduleId>\d+) matches back.
                parameters.Add("moduleId", New ComponentFormatParameter(CStr(GetModuleNumber()), GetPatternFormatParameterModuleId()))
                parameters.Add("objectType", New ComponentFormatParameter(GetFormatParameterObjectType(), GetPatternFormatParameterObjectType()))
                parameters.Add("outputId", New ComponentFormatParameter(GetFormatParameterOutputId(), GetPatternFormatParameterOutputId()))
                parameters.Add("bacnetLightOutputBindingId", New ComponentFormatParameter(BindingManager.GetBinding(BacnetLightOutputBindingName)?.Id.Value))
                parameters.Add("bacnetLightOutputReliabilityBindingId", New ComponentFormatParameter(BindingManager.GetBinding(BacnetLightOutputReliabilityBindingName)?.Id.Value))
                Return parameters
            End Get
        End Property

        Private ReadOnly Property IGfxConfigurableObject_Id As String Implements IGfxConfigurableObject.Id
            Get
                Return Me.GetResourceConfigurationId()
            End Get
        End Property

        Private ReadOnly Property IBindingOwner_Guid As String Implements IBindingOwner.Guid
            Get
                Return m_BindingOwnerGuid
            End Get
        End Property

        Public ReadOnly Property BindingManager As IP2ResourceBindingManager
            Get
                Return m_BindingManager
            End Get
        End Property

        Public ReadOnly Property ConfigurationDataHandler As IP2ResourceConfigurationDataHandler Implements IIP2Resource.ConfigurationDataHandler
            Get
                Return m_ConfigurationDataHandler
            End Get
        End Property

        ''' <summary>
        ''' Both bindings are refreshed after base setup. TryRefreshBinding skips them while
        ''' deserializing or when no module resource is found.
        ''' </summary>
        Protected Overrides Sub InternalSetupResource()
            MyBase.InternalSetupResource()
            TryRefreshBinding(BacnetLightOutputBindingName)
            TryRefreshBinding(BacnetLightOutputReliabilityBindingName)
        End Sub

        ''' <summary>
        ''' Bindings are unregistered first, before the base delete runs.
        ''' </summary>
        Public Overrides Sub Delete()
            BindingManager.UnregisterBindings()
            MyBase.Delete()
        End Sub

        ''' <summary>
        ''' Only the binding owner GUID is added beyond the base data. The binding manager and
        ''' configuration handler are rebuilt on load instead of stored.
        ''' </summary>
        Protected Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
            MyBase.GetObjectData(info, context)
            info.AddValue(NameOf(m_BindingOwnerGuid), m_BindingOwnerGuid)
        End Sub

        ''' <summary>
        ''' A missing or empty stored value leaves m_BindingOwnerGuid unchanged. The empty default
        ''' passed to the helper makes both cases take the same path.
        ''' </summary>
        Protected Overrides Sub SetObjectData(info As SerializationInfo)
            MyBase.SetObjectData(info)
            Dim bindingScopeName As String = Nothing
            SerializationTools.TryGetElementInSerializationInfo(info, NameOf(m_BindingOwnerGuid), bindingScopeName, String.Empty)
            If Not String.IsNullOrEmpty(bindingScopeName) Then
                m_BindingOwnerGuid = bindingScopeName
            End If
        End Sub

        ''' <summary>
        ''' The output id, and so both binding URIs, depend on Index, so both bindings are rebuilt
        ''' when it changes.
        ''' </summary>
        Protected Overrides Sub OnIndexChanged(oldIndex As Integer, newIndex As Integer)
            MyBase.OnIndexChanged(oldIndex, newIndex)
            TryRefreshBinding(BacnetLightOutputBindingName)
            TryRefreshBinding(BacnetLightOutputReliabilityBindingName)
        End Sub

        ''' <summary>
        ''' Only a single-ownership relation whose source is an IP2 BACnet light-and-sunblind module
        ''' resource triggers the refresh. Other relations leave the bindings as they are.
        ''' </summary>
        Protected Overrides Sub NotifyRelationAdded(relation As ResourceRelationship)
            MyBase.NotifyRelationAdded(relation)
            If TypeOf relation.FromResource Is IP2BacnetLightAndSunblindModuleResource AndAlso relation.Type = ResourceRelationshipType.SingleOwnership Then
                TryRefreshBinding(BacnetLightOutputBindingName)
                TryRefreshBinding(BacnetLightOutputReliabilityBindingName)
            End If
        End Sub

        Private Function IIdentityKeyProvider_GetKey() As String Implements IIdentityKeyProvider.GetKey
            Return Me.GetResourceIdentityKey()
        End Function

        Private Sub IIdentityKeyDriven_ValidateKey() Implements IIdentityKeyDriven.ValidateKey
            Me.ValidateResourceIdentityKey()
        End Sub

        Private Function IIdentityKeyDriven_GetKeySiblings() As List(Of IIdentityKeyDriven) Implements IIdentityKeyDriven.GetKeySiblings
            Return Me.GetResourceIdentityKeySiblings()
        End Function

        Private Function IObjectPropertyContainerIdentityKeyDriven_GetKeyRelatedProperties() As List(Of ObjectProperty) Implements IObjectPropertyContainerIdentityKeyDriven.GetKeyRelatedProperties
            Return Me.GetResourceIdentityKeyRelatedProperties()
        End Function

        ''' <summary>
        ''' Returns the fixed value 200000 for every instance, independent of index or module.
        ''' </summary>
        Public Function GetResourceTrendLogOffset() As Integer Implements ICustomTrendLogIdProvider.GetResourceTrendLogOffset
            Return 200000
        End Function

        ''' <summary>
        ''' Returns an empty list when no trend log resource is found, or when it returns Nothing,
        ''' so callers never receive Nothing.
        ''' </summary>
        Public Overrides Function GetTrendLogRecords() As List(Of ITrendLogRecord)
            Dim trendLogResource As BacnetIPObjectResource = Me.GetTrendLogResource()
            Return If(trendLogResource?.GetTrendLogRecords(), New List(Of ITrendLogRecord)())
        End Function

        ''' <summary>
        ''' This method and the next two each return a list of zero or one request: the device
        ''' configuration request is added only when the helper returns one.
        ''' </summary>
        Public Function ProvideWriteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideWriteRequests
            Dim writeRequests As New List(Of IP2ConfigurationRequest)

            Dim deviceConfigurationWriteRequest As IP2ConfigurationRequest = Me.CreateDeviceConfigurationWriteRequest()
            If deviceConfigurationWriteRequest IsNot Nothing Then
                writeRequests.Add(deviceConfigurationWriteRequest)
            End If

            Return writeRequests
        End Function

        Public Function ProvideReadRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideReadRequests
            Dim readRequests As New List(Of IP2ConfigurationRequest)

            Dim deviceConfigurationReadRequest As IP2ConfigurationRequest = Me.CreateDeviceConfigurationReadRequest()
            If deviceConfigurationReadRequest IsNot Nothing Then
                readRequests.Add(deviceConfigurationReadRequest)
            End If

            Return readRequests
        End Function

        Public Function ProvideDeleteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideDeleteRequests
            Dim deleteRequests As New List(Of IP2ConfigurationRequest)

            Dim deviceConfigurationDeleteRequest As IP2ConfigurationRequest = Me.CreateDeviceConfigurationDeleteRequest()
            If deviceConfigurationDeleteRequest IsNot Nothing Then
                deleteRequests.Add(deviceConfigurationDeleteRequest)
            End If

            Return deleteRequests
        End Function

        ''' <summary>
        ''' The output id is one-based within the module: Index plus one minus the module's light
        ''' output offset, using an offset of 0 when there is no module. Example: index 9 with
        ''' offset 8 gives "2"; index 0 with no module gives "1".
        ''' </summary>
        Public Function GetOutputId() As String
            Dim bacnetOffset As Integer = If(GetModuleResource()?.GetLightOutputOffset(), 0)
            Return CStr(Index + 1 - bacnetOffset)
        End Function

        Private Function GetFormatParameterOutputId() As String
            Return GetOutputId()
        End Function

        ''' <summary>
        ''' Maps the BACnet object type to its URI path segment. Any type other than analog or
        ''' binary output throws, which also stops FormatParameters and every binding path built
        ''' from it.
        ''' </summary>
        Private Function GetFormatParameterObjectType() As String
            Select Case ObjectType
                Case ObjectType.AnalogOutput
                    Return "analog-outputs"
                Case ObjectType.BinaryOutput
                    Return "binary-outputs"
                Case Else
                    Throw New InvalidOperationException(String.Format("Unsupported {0}: {1}", NameOf(ObjectType), ObjectType))
            End Select
        End Function

        Private Function GetPatternFormatParameterOutputId() As String
            Return "(?<outputId>\d+)"
        End Function

        Private Function GetPatternFormatParameterModuleId() As String
            Return "(?<moduleId>\d+)"
        End Function

        ''' <summary>
        ''' The pattern accepts exactly the two segments GetFormatParameterObjectType can return:
        ''' (?&lt;objectType&gt;binary-outputs|analog-outputs).
        ''' </summary>
        Private Function GetPatternFormatParameterObjectType() As String
            Return String.Format("(?<objectType>{0})", String.Join("|", "binary-outputs", "analog-outputs"))
        End Function

#Region "BacnetLightOutputBinding"
        ''' <summary>
        ''' Element A is the BACnet write endpoint and element B the light output endpoint. Initial
        ''' synchronization runs from B to A, and both directions sync priorities and out-of-service
        ''' on change.
        ''' </summary>
        Public Sub SetupBacnetLightOutputBinding(binding As ControlElementBinding)
            binding.InitDirection.Value = BindingSynchronizationDirection.FromBToA
            binding.ElementA.Value = GetBacnetBindingPath()
            binding.ElementB.Value = GetLightOutputBindingPath()
            binding.SyncAToB.Value = GetBacnetToLightOutputSynchronization()
            binding.SyncBToA.Value = GetLightOutputToBacnetSynchronization()
        End Sub

        ''' <summary>
        ''' Looks up the request named WriteBacnet for this resource, fills its URI template from
        ''' FormatParameters and makes it absolute. FormatParameters is evaluated on each call, so
        ''' the path reflects the current index and module.
        ''' </summary>
        Private Function GetBacnetBindingPath() As String
            Dim componentRequest = DeviceRestComponent.GetComponentRequestFromObject(DevicePlatform, Me, "WriteBacnet")
            Dim formattedUri = DeviceRestComponent.FormatParameters(componentRequest.Uri, FormatParameters)
            Dim uri As String = DeviceRestComponent.MakeAbsoluteUri(formattedUri)
            Return uri
        End Function

        Private Function GetLightOutputBindingPath() As String
            Dim componentRequest = DeviceRestComponent.GetComponentRequestFromObject(DevicePlatform, Me, "WriteLightOutput")
            Dim formattedUri = DeviceRestComponent.FormatParameters(componentRequest.Uri, FormatParameters)
            Dim uri As String = DeviceRestComponent.MakeAbsoluteUri(formattedUri)
            Return uri
        End Function

        ''' <summary>
        ''' Each call creates new trigger and synchronization objects, so the two binding directions
        ''' never share instances.
        ''' </summary>
        Private Function GetBacnetToLightOutputSynchronization() As ControlElementSynchronization
            Dim onChangeTrigger As New BindingSynchronizationOnChangeTrigger()
            Dim synchronization As New ControlElementSynchronization()
            synchronization.Options.Value.SyncPriorities.Value = True
            synchronization.Options.Value.SyncOutOfService.Value = True
            synchronization.Triggers.Value.Add(onChangeTrigger)
            Return synchronization
        End Function

        Private Function GetLightOutputToBacnetSynchronization() As ControlElementSynchronization
            Dim onChangeTrigger As New BindingSynchronizationOnChangeTrigger()
            Dim synchronization As New ControlElementSynchronization()
            synchronization.Options.Value.SyncPriorities.Value = True
            synchronization.Options.Value.SyncOutOfService.Value = True
            'Add customization if needed here
            synchronization.Triggers.Value.Add(onChangeTrigger)
            Return synchronization
        End Function

#End Region 'BacnetLightOutputBinding

#Region "LightOutputReliabilityBinding"
        ''' <summary>
        ''' The reliability binding uses the same two endpoints with /reliability appended. A-to-B
        ''' synchronization is set to Nothing, while B-to-A has an on-change trigger.
        ''' </summary>
        Public Sub SetupBacnetLightOutputReliabilityBinding(binding As PropertyBinding)
            binding.InitDirection.Value = BindingSynchronizationDirection.FromBToA
            binding.ElementA.Value = GetBacnetReliabilityBindingPath()
            binding.ElementB.Value = GetLightOutputReliabilityBindingPath()
            binding.SyncAToB.Value = GetBacnetToLightOutputReliabilitySynchronization()
            binding.SyncBToA.Value = GetLightOutputToBacnetReliabilitySynchronization()
        End Sub

        Private Function GetBacnetReliabilityBindingPath() As String
            ' Trailing slashes and backslashes are trimmed first to avoid a doubled separator.
            ' Example: a path ending in "out/" becomes "out/reliability".
            Dim propertyPath As String = String.Format("{0}/reliability", GetBacnetBindingPath().TrimEnd("/"c, "\"c))
            Return propertyPath
        End Function

        Private Function GetLightOutputReliabilityBindingPath() As String
            Dim propertyPath As String = String.Format("{0}/reliability", GetLightOutputBindingPath().TrimEnd("/"c, "\"c))
            Return propertyPath
        End Function

        Private Function GetBacnetToLightOutputReliabilitySynchronization() As PropertySynchronization
            Return Nothing
        End Function

        Private Function GetLightOutputToBacnetReliabilitySynchronization() As PropertySynchronization
            Dim onChangeTrigger As New BindingSynchronizationOnChangeTrigger()
            Dim synchronization As New PropertySynchronization()
            'Add customization if needed here
            synchronization.Triggers.Value.Add(onChangeTrigger)
            Return synchronization
        End Function

#End Region 'LightOutputReliabilityBinding

        ''' <summary>
        ''' Registers the binding type and a setup callback under the name. The callback casts the
        ''' object it receives to the matching binding type before filling it.
        ''' </summary>
        Private Sub RegisterBinding(name As String)
            Select Case name
                Case BacnetLightOutputBindingName
                    BindingManager.RegisterBinding(BacnetLightOutputBindingName, GetType(ControlElementBinding), Sub(a) SetupBacnetLightOutputBinding(CType(a, ControlElementBinding)))
                Case BacnetLightOutputReliabilityBindingName
                    BindingManager.RegisterBinding(BacnetLightOutputReliabilityBindingName, GetType(PropertyBinding), Sub(a) SetupBacnetLightOutputReliabilityBinding(CType(a, PropertyBinding)))
                Case Else
                    Throw New ArgumentException(String.Format("Unsupported binding name: {0}", name))
            End Select
        End Sub

        ''' <summary>
        ''' Registration must come before SetupBinding for the same name. Each refresh therefore
        ''' registers the binding again before setting it up.
        ''' </summary>
        Private Sub RefreshBinding(name As String)
            RegisterBinding(name)
            BindingManager.SetupBinding(name)
        End Sub

        ''' <summary>
        ''' Returns False without touching the binding manager while deserializing or while
        ''' GetModuleResource gives Nothing. Current callers ignore the result.
        ''' </summary>
        Private Function TryRefreshBinding(name As String) As Boolean
            If InDeserializationProcess Then Return False
            If GetModuleResource() Is Nothing Then Return False
            RefreshBinding(name)
            Return True
        End Function

        ''' <summary>
        ''' Exposes one light-output runtime object built from the WriteLightOutput request, the
        ''' same request behind element B of the bindings.
        ''' </summary>
        Private Function ProvideRuntimeObjects() As IP2RuntimeObjectCollection Implements IIP2RuntimeObjectsProvider.ProvideRuntimeObjects
            Return New IP2RuntimeObjectCollection(New IP2RuntimeObject() {Me.CreateRuntimeObjectFromRequest(IP2RuntimeObjectType.LightOutput, "WriteLightOutput")})
        End Function

        ''' <summary>
        ''' Returns the absolute WriteLightOutput URI, matching the light-output endpoint these
        ''' bindings use.
        ''' </summary>
        Private Function GetBindingAbsoluteUri() As String Implements IIP2BindingUriProvider.GetBindingAbsoluteUri
            Return Me.GetComponentRequestAbsoluteUri("WriteLightOutput")
        End Function
    End Class
End Namespace
