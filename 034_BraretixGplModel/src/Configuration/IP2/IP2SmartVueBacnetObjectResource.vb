' Models one BACnet object of a SmartVue module on the IP2 platform and links it to the module's
' input through two bindings. One binding carries the value and out-of-service state, and the
' other carries reliability. The binding manager is built in both constructors and registers the
' two binding setups by name. TryRefreshBinding later runs those setups on resource setup, on
' index change and when a module association is added. Each setup builds its endpoint paths from
' device REST request templates filled in with FormatParameters. Identity, configuration requests
' and URIs are delegated to IP2ResourceExtensions.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Gpl.Model.Configuration.IP2.ChangeDetection
Imports Braretix.Gpl.Model.Configuration.IP2.Resource.Extensions
Imports Braretix.Network.Data
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Identity
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.ObjectRead.Json

Namespace Configuration.IP2
    <Serializable, PlatformInheritedSurrogate>
    <IP2DevicePackageRequirement("com.braretix.dcaf.bacnet")>
    <IP2DevicePackageRequirement("com.braretix.dcaf.subnet")>
    <ResourceBlockInfoAttribute(GetType(Shapes.Blocks.IP2.IP2SmartVueModule))>
    <PlatformResource(GetType(IP2Platform))>
    <ObjectJsonWriter(GetType(Synchronization.IP2SmartVueObjectResourceGfxJsonWriter))>
    <ObjectJsonReader(GetType(Synchronization.IP2SmartVueObjectResourceGfxJsonReader))>
    Public Class IP2SmartVueBacnetObjectResource
        Inherits BacnetIPSmartVueObjectResource
        Implements IIP2Resource
        Implements ICustomTrendLogIdProvider
        Implements IObjectPropertyContainerIdentityKeyDriven
        Implements IIP2RuntimeObjectsProvider
        Implements IBindingOwner
        Implements IIP2BindingUriProvider
        Implements IIP2FavoriteUriProvider

        ''' <summary>
        ''' These two names are the keys used for registration, refresh and the binding-id format
        ''' parameters, so all of those lookups depend on them matching.
        ''' </summary>
        Public Const BacnetSmartVueInputBindingName As String = "BacnetSmartVueInput"
        Public Const BacnetSmartVueInputReliabilityBindingName As String = "BacnetSmartVueInputReliability"

        ''' <summary>
        ''' Although marked NonSerialized, the binding owner guid is persisted by hand through
        ''' GetObjectData and SetObjectData under the key "m_BindingOwnerGuid".
        ''' </summary>
        <NonSerialized> Private m_BindingOwnerGuid As String
        <NonSerialized> Private m_BindingManager As IP2ResourceBindingManager
        ''' <summary>
        ''' Created per instance as a field initializer with Me, so it already exists when the
        ''' constructor bodies run.
        ''' </summary>
        <NonSerialized> Private m_ConfigurationDataHandler As IP2ResourceConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of IP2SmartVueObjectGfxConfigurationAnalyzer)(Me)

#Region " IP2Resource "

#Region " Identity "

        ''' <summary>
        ''' Overridden only to attach IdentityKeyRelatedProperty(True); the value itself comes from
        ''' the base class.
        ''' </summary>
        <IdentityKeyRelatedProperty(True)>
        Public Overrides ReadOnly Property ObjectName As ReflectionMemberProperty(Of String)
            Get
                Return MyBase.ObjectName
            End Get
        End Property

        ''' <summary>
        ''' CovPeriod and CovMinSendTime are overridden only to attach the Raw value representation.
        ''' </summary>
        <ValueRepresentationAttribute(ValueRepresentation.Raw)>
        Public Overrides ReadOnly Property CovPeriod As PropertyWithUnits(Of Integer)
            Get
                Return MyBase.CovPeriod
            End Get
        End Property

        <ValueRepresentationAttribute(ValueRepresentation.Raw)>
        Public Overrides ReadOnly Property CovMinSendTime As PropertyWithUnits(Of Integer)
            Get
                Return MyBase.CovMinSendTime
            End Get
        End Property

        ''' <summary>
        ''' The identity family is the name of BacnetIPObjectResource rather than of this class, so
        ''' identity keys are grouped under that family.
        ''' </summary>
        ReadOnly Property IdentityFamily As String Implements IIdentityKeyDriven.IdentityFamily
            Get
                Return GetType(BacnetIPObjectResource).Name
            End Get
        End Property

#End Region

#Region " Configuration "

        ReadOnly Property ConfigurationDataHandler As IP2ResourceConfigurationDataHandler Implements IIP2Resource.ConfigurationDataHandler
            Get
                Return m_ConfigurationDataHandler
            End Get
        End Property

        Private ReadOnly Property GfxConfigurableObjectId As String Implements IGfxConfigurableObject.Id
            Get
                Return IP2ResourceExtensions.GetResourceConfigurationId(Me)
            End Get
        End Property

#End Region

#Region " Bindings "

        Private ReadOnly Property Guid As String Implements IBindingOwner.Guid
            Get
                Return m_BindingOwnerGuid
            End Get
        End Property

        ReadOnly Property BindingManager As IP2ResourceBindingManager
            Get
                Return m_BindingManager
            End Get
        End Property

#End Region

#Region " Tags "

        ''' <summary>
        ''' Hidden from property browsing; the value is unchanged from the base.
        ''' </summary>
        <ComponentModel.Browsable(False)>
        Public Overrides ReadOnly Property Tags As GenericProperty(Of ObjectPropertyContainerCollection(Of TagComponent))
            Get
                Return MyBase.Tags
            End Get
        End Property

#End Region

#End Region

#Region " Constructors "

        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
            InitializeBindingManager()
        End Sub

        Protected Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            InitializeBindingManager()
        End Sub

        ''' <summary>
        ''' Every construction generates a new owner guid and a fresh manager. The two bindings are
        ''' only registered here, with their binding type and setup callback; building them is left
        ''' to TryRefreshBinding through SetupBinding.
        ''' </summary>
        Private Sub InitializeBindingManager()
            m_BindingOwnerGuid = IP2BindingManagementResource.GenerateBindingOwnerGuid()
            m_BindingManager = New IP2ResourceBindingManager(Me)

            m_BindingManager.RegisterBinding(IP2SmartVueBacnetObjectResource.BacnetSmartVueInputBindingName, GetType(ControlElementBinding), AddressOf SetupBacnetSmartVueInputBinding)
            m_BindingManager.RegisterBinding(IP2SmartVueBacnetObjectResource.BacnetSmartVueInputReliabilityBindingName, GetType(PropertyBinding), AddressOf SetupBacnetSmartVueInputReliabilityBinding)
        End Sub

#End Region

#Region " Overrides "

        ''' <summary>
        ''' The bindings are refreshed after the base setup. TryRefreshBinding skips them while
        ''' deserializing or when no module resource is related yet.
        ''' </summary>
        Protected Overrides Sub InternalSetupResource()
            MyBase.InternalSetupResource()
            'Bindings
            TryRefreshBinding(BacnetSmartVueInputBindingName)
            TryRefreshBinding(BacnetSmartVueInputReliabilityBindingName)
        End Sub

        ''' <summary>
        ''' Bindings are unregistered before the base deletion runs.
        ''' </summary>
        Public Overrides Sub Delete()
            BindingManager.UnregisterBindings()
            MyBase.Delete()
        End Sub

        Protected Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)
            'IP2
            info.AddValue("m_BindingOwnerGuid", m_BindingOwnerGuid)
        End Sub

        ''' <summary>
        ''' A missing key yields an empty string, which leaves m_BindingOwnerGuid as it already was,
        ''' so older data without the key still loads.
        ''' </summary>
        Protected Overrides Sub SetObjectData(ByVal info As Runtime.Serialization.SerializationInfo)
            MyBase.SetObjectData(info)
            'Not vital property, to avoid blocking the load
            Dim bindingOwnerGuid As String = Nothing
            SerializationTools.TryGetElementInSerializationInfo(info, "m_BindingOwnerGuid", bindingOwnerGuid, String.Empty)
            If Not String.IsNullOrEmpty(bindingOwnerGuid) Then
                m_BindingOwnerGuid = bindingOwnerGuid
            End If
        End Sub

        ''' <summary>
        ''' Re-runs both binding setups so their paths and format parameters reflect the new index.
        ''' </summary>
        Protected Overrides Sub OnIndexChanged(ByVal oldIndex As Integer, ByVal newIndex As Integer)
            MyBase.OnIndexChanged(oldIndex, newIndex)
            TryRefreshBinding(BacnetSmartVueInputBindingName)
            TryRefreshBinding(BacnetSmartVueInputReliabilityBindingName)
        End Sub

        ''' <summary>
        ''' Only an Association whose FromResource is an IP2SmartVueModuleResource triggers setup.
        ''' Before such a relation exists, GetModuleResource is Nothing and TryRefreshBinding does
        ''' nothing.
        ''' </summary>
        Protected Overrides Sub NotifyRelationAdded(ByVal relation As ResourceRelationship)
            MyBase.NotifyRelationAdded(relation)
            'Add and setup the bindings when the smartVueModuleResource is related!
            If TypeOf relation.FromResource Is IP2SmartVueModuleResource _
            AndAlso relation.Type = ResourceRelationshipType.Association Then
                TryRefreshBinding(BacnetSmartVueInputBindingName)
                TryRefreshBinding(BacnetSmartVueInputReliabilityBindingName)
            End If
        End Sub

#End Region

#Region " IIP2ConfigurationProvider "

        ''' <summary>
        ''' The write, read and delete providers share one pattern: they return at most one device
        ''' configuration request, and an empty list when the extension yields Nothing.
        ''' </summary>
        Function ProvideWriteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideWriteRequests
            Dim requests As New List(Of IP2ConfigurationRequest)
#Region " Devices "
            Dim internalDeviceRequest As IP2ConfigurationRequest = IP2ResourceExtensions.CreateDeviceConfigurationWriteRequest(Me)
            If internalDeviceRequest IsNot Nothing Then
                requests.Add(internalDeviceRequest)
            End If
#End Region
            Return requests
        End Function

        Function ProvideReadRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideReadRequests
            Dim requests As New List(Of IP2ConfigurationRequest)
#Region " Devices "
            Dim internalDeviceRequest As IP2ConfigurationRequest = IP2ResourceExtensions.CreateDeviceConfigurationReadRequest(Me)
            If internalDeviceRequest IsNot Nothing Then
                requests.Add(internalDeviceRequest)
            End If
#End Region
            Return requests
        End Function

        Function ProvideDeleteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideDeleteRequests
            Dim requests As New List(Of IP2ConfigurationRequest)
#Region " Devices "
            Dim internalDeviceRequest As IP2ConfigurationRequest = IP2ResourceExtensions.CreateDeviceConfigurationDeleteRequest(Me)
            If internalDeviceRequest IsNot Nothing Then
                requests.Add(internalDeviceRequest)
            End If
#End Region
            Return requests
        End Function

#End Region

#Region " IIdentityKeyDriven "

        ''' <summary>
        ''' The key, its validation, its siblings and its key-related properties are all computed by
        ''' IP2ResourceExtensions from this instance.
        ''' </summary>
        Private Function GetKey() As String Implements IIdentityKeyProvider.GetKey
            Return IP2ResourceExtensions.GetResourceIdentityKey(Me)
        End Function

        Private Sub ValidateKey() Implements IIdentityKeyDriven.ValidateKey
            IP2ResourceExtensions.ValidateResourceIdentityKey(Me)
        End Sub

        Private Function GetKeySiblings() As List(Of IIdentityKeyDriven) Implements IIdentityKeyDriven.GetKeySiblings
            Return IP2ResourceExtensions.GetResourceIdentityKeySiblings(Me)
        End Function

#End Region

#Region " IObjectPropertyContainerIdentityKeyDriven "

        Private Function GetKeyRelatedProperties() As List(Of ObjectProperty) Implements IObjectPropertyContainerIdentityKeyDriven.GetKeyRelatedProperties
            Return IP2ResourceExtensions.GetResourceIdentityKeyRelatedProperties(Me)
        End Function

#End Region

#Region " ICustomTrendLogIdProvider "

        ''' <summary>
        ''' The value is a fixed constant, the same for every instance.
        ''' </summary>
        Public Function GetResourceTrendLogOffset() As Integer Implements ICustomTrendLogIdProvider.GetResourceTrendLogOffset
            Return 800000
        End Function

#End Region

#Region " ITrendLogRecordsProvider "

        ''' <summary>
        ''' Never returns Nothing: when GetTrendLogResource yields no resource, the result is an
        ''' empty list.
        ''' </summary>
        Public Overrides Function GetTrendLogRecords() As List(Of ITrendLogRecord)
            Dim trendLogResource As BacnetIPObjectResource = GetTrendLogResource()
            Return If(trendLogResource?.GetTrendLogRecords(), New List(Of ITrendLogRecord))
        End Function

#End Region

#Region " IComponentFormatParameterProvider "

        ''' <summary>
        ''' Starts from the extension's parameter dictionary and adds five entries. Dictionary.Add
        ''' throws if any of those keys is already present. The first three entries pair a value
        ''' with a named-group regex pattern. The binding ids are Nothing while a binding does not
        ''' exist yet. Reading this property throws when the object type or input type is
        ''' unsupported.
        ''' </summary>
        Private ReadOnly Property FormatParameters As Dictionary(Of String, ComponentFormatParameter) Implements IComponentFormatParameterProvider.FormatParameters
            Get
                Dim parameters As Dictionary(Of String, ComponentFormatParameter) = IP2ResourceExtensions.GetComponentFormatParameters(Me)

                'Module Id
                parameters.Add("moduleId", New ComponentFormatParameter(CStr(GetModuleNumber()), GetPatternFormatParameterModuleId()))
                'Object Type
                parameters.Add("objectType", New ComponentFormatParameter(GetFormatParameterObjectType(), GetPatternFormatParameterObjectType()))
                'Input Type
                parameters.Add("inputType", New ComponentFormatParameter(GetFormatParameterInputType(), GetPatternFormatParameterInputType()))
                'Smart Vue Input Binding Id
                parameters.Add("bacnetSmartVueInputBindingId", New ComponentFormatParameter(BindingManager.GetBinding(IP2SmartVueBacnetObjectResource.BacnetSmartVueInputBindingName)?.Id.Value))
                parameters.Add("bacnetSmartVueInputReliabilityBindingId", New ComponentFormatParameter(BindingManager.GetBinding(IP2SmartVueBacnetObjectResource.BacnetSmartVueInputReliabilityBindingName)?.Id.Value))

                Return parameters
            End Get
        End Property

        ''' <summary>
        ''' AnalogInput gives "analog-inputs" and BinaryInput gives "binary-inputs". Any other
        ''' object type throws InvalidOperationException.
        ''' </summary>
        Private Function GetFormatParameterObjectType() As String
            Select Case ObjectType
                Case Network.Data.Bacnet.ObjectType.AnalogInput
                    Return "analog-inputs"
                Case Network.Data.Bacnet.ObjectType.BinaryInput
                    Return "binary-inputs"
                Case Else
                    Throw New InvalidOperationException(String.Format("Unsupported {0}: {1}", NameOf(ObjectType), ObjectType))
            End Select
        End Function

        ''' <summary>
        ''' For example, Co2 gives "sensor-co2". An input type outside the four listed throws
        ''' InvalidOperationException.
        ''' </summary>
        Private Function GetFormatParameterInputType() As String
            Select Case InputType.Value
                Case Common.SmartVueInputType.SpaceTemp
                    Return "sensor-temperature"
                Case Common.SmartVueInputType.Humidity
                    Return "sensor-humidity"
                Case Common.SmartVueInputType.Co2
                    Return "sensor-co2"
                Case Common.SmartVueInputType.Motion
                    Return "sensor-motion"
                Case Else
                    Throw New InvalidOperationException(String.Format("Unsupported {0}: {1}", NameOf(InputType), InputType.Value))
            End Select
        End Function

        ''' <summary>
        ''' Each pattern captures a named group. The alternatives for objectType and inputType must
        ''' stay identical to the strings returned by the two mapping functions above. For example,
        ''' the object type pattern is "(?&lt;objectType&gt;analog-inputs|binary-inputs)".
        ''' </summary>
        Private Function GetPatternFormatParameterModuleId() As String
            Return "(?<moduleId>\d+)"
        End Function

        Private Function GetPatternFormatParameterObjectType() As String
            Return String.Format("(?<objectType>{0})", String.Join("|", "analog-inputs", "binary-inputs"))
        End Function

        Private Function GetPatternFormatParameterInputType() As String
            Return String.Format("(?<inputType>{0})", String.Join("|", "sensor-temperature", "sensor-humidity", "sensor-co2", "sensor-motion"))
        End Function

#End Region

#Region " Bindings "

#Region " BacnetSmartVueInputBindingName "

        ''' <summary>
        ''' Element A is the BACnet write endpoint and element B is the SmartVue input endpoint. The
        ''' initial direction is FromBToA, and both directions sync value and out-of-service on
        ''' change.
        ''' </summary>
        Sub SetupBacnetSmartVueInputBinding(ByVal binding As ControlElementBinding)
            binding.InitDirection.Value = BindingSynchronizationDirection.FromBToA
            'Element A - Bacnet => write-bacnet
            binding.ElementA.Value = GetBacnetBindingPath()
            'Element B - SmartVue => write-smartvue-input
            binding.ElementB.Value = GetSmartVueInputBindingPath()
            binding.SyncAToB.Value = GetBacnetToSmartVueInputSynchronization()
            binding.SyncBToA.Value = GetSmartVueInputToBacnetSynchronization()
        End Sub

        Private Function GetBacnetBindingPath() As String
            ' Takes the URI of the "WriteBacnet" component request, substitutes this resource's
            ' FormatParameters and makes the result absolute.
            Dim target As String = DeviceTemplates.DeviceRestComponent.FormatParameters(DeviceTemplates.DeviceRestComponent.GetComponentRequestFromObject(DevicePlatform, Me, "WriteBacnet").Uri, FormatParameters)
            target = DeviceTemplates.DeviceRestComponent.MakeAbsoluteUri(target)

            Return target
        End Function

        Private Function GetSmartVueInputBindingPath() As String
            Dim target As String = DeviceTemplates.DeviceRestComponent.FormatParameters(DeviceTemplates.DeviceRestComponent.GetComponentRequestFromObject(DevicePlatform, Me, "WriteSmartVueInput").Uri, FormatParameters)
            target = DeviceTemplates.DeviceRestComponent.MakeAbsoluteUri(target)

            Return target
        End Function

        ''' <summary>
        ''' Each call creates its own trigger and synchronization, so the two directions never share
        ''' an instance.
        ''' </summary>
        Private Function GetBacnetToSmartVueInputSynchronization() As ControlElementSynchronization
            Dim trigger As New BindingSynchronizationOnChangeTrigger
            Dim sync As New ControlElementSynchronization
            sync.Options.Value.SyncValue.Value = True
            sync.Options.Value.SyncOutOfService.Value = True
            sync.Triggers.Value.Add(trigger)

            Return sync
        End Function

        Private Function GetSmartVueInputToBacnetSynchronization() As ControlElementSynchronization
            Dim trigger As New BindingSynchronizationOnChangeTrigger
            Dim sync As New ControlElementSynchronization
            sync.Options.Value.SyncValue.Value = True
            sync.Options.Value.SyncOutOfService.Value = True
            sync.Triggers.Value.Add(trigger)

            Return sync
        End Function

#End Region

#Region " BacnetSmartVueInputReliabilityBindingName "

        ''' <summary>
        ''' The reliability binding uses the same endpoints as the input binding with "/reliability"
        ''' appended. Only the B-to-A direction gets an on-change synchronization, while A-to-B is
        ''' set to Nothing.
        ''' </summary>
        Sub SetupBacnetSmartVueInputReliabilityBinding(ByVal binding As PropertyBinding)
            binding.InitDirection.Value = BindingSynchronizationDirection.FromBToA
            'Element A - Bacnet => write-bacnet
            binding.ElementA.Value = GetBacnetReliabilityBindingPath()
            'Element B - SmartVue => write-smartvue-input
            binding.ElementB.Value = GetSmartVueInputReliabilityBindingPath()
            binding.SyncAToB.Value = GetBacnetToSmartVueInputReliabilitySynchronization()
            binding.SyncBToA.Value = GetSmartVueInputToBacnetReliabilitySynchronization()
        End Sub

        Private Function GetBacnetReliabilityBindingPath() As String
            ' Trailing slashes and backslashes are trimmed first, so "x/" and "x" both become
            ' "x/reliability".
            Return String.Format("{0}/{1}", GetBacnetBindingPath().TrimEnd("/"c, "\"c), "reliability")
        End Function

        Private Function GetSmartVueInputReliabilityBindingPath() As String
            Return String.Format("{0}/{1}", GetSmartVueInputBindingPath().TrimEnd("/"c, "\"c), "reliability")
        End Function

        Private Function GetBacnetToSmartVueInputReliabilitySynchronization() As PropertySynchronization
            Return Nothing
        End Function

        Private Function GetSmartVueInputToBacnetReliabilitySynchronization() As PropertySynchronization
            Dim trigger As New BindingSynchronizationOnChangeTrigger
            Dim sync As New PropertySynchronization
            sync.Triggers.Value.Add(trigger)

            Return sync
        End Function

#End Region

#Region " Refresh "

        Private Sub RefreshBinding(ByVal name As String)
            Me.BindingManager.SetupBinding(name)
        End Sub

        ''' <summary>
        ''' Returns False without touching the binding during deserialization or while no module
        ''' resource is related, and True once SetupBinding has run. Callers in this class ignore
        ''' the result.
        ''' </summary>
        Private Function TryRefreshBinding(ByVal name As String) As Boolean
            If InDeserializationProcess Then 'The deserialization process will restore the coherence between entities
                Return False
            End If
            If GetModuleResource() Is Nothing Then
                Return False
            End If
            RefreshBinding(name)

            Return True
        End Function

#End Region

#End Region

#Region " IIP2RuntimeObjectsProvider "

        ''' <summary>
        ''' Exposes a single SmartVueInput runtime object, built from the "WriteBacnet" request.
        ''' </summary>
        Private Function ProvideRuntimeObjects() As IP2RuntimeObjectCollection Implements IIP2RuntimeObjectsProvider.ProvideRuntimeObjects
            Return New IP2RuntimeObjectCollection({IP2ResourceExtensions.CreateRuntimeObjectFromRequest(Me, IP2RuntimeObjectType.SmartVueInput, "WriteBacnet")})
        End Function

#End Region

#Region " IIP2BindingUriProvider "

        ''' <summary>
        ''' Bindings target the SmartVue input request, while favorites below target the BACnet
        ''' write request.
        ''' </summary>
        Private Function GetBindingAbsoluteUri() As String Implements IIP2BindingUriProvider.GetBindingAbsoluteUri
            Return IP2ResourceExtensions.GetComponentRequestAbsoluteUri(Me, "WriteSmartVueInput")
        End Function

#End Region

#Region " IIP2FavoriteUriProvider "

        Private Function GetFavoriteAbsoluteUri() As String Implements IIP2FavoriteUriProvider.GetFavoriteAbsoluteUri
            Return IP2ResourceExtensions.GetComponentRequestAbsoluteUri(Me, "WriteBacnet")
        End Function

#End Region

    End Class

End Namespace
