' Models a multi-state BACnet input on an IP2 light-and-sunblind module, and the module that owns
' it, as serializable IP2 platform resources. The input resource keeps a binding manager with two
' named bindings. One links the BACnet endpoint to the light/sunblind input for value and
' out-of-service. The other links their reliability sub-paths. Both URIs are filled from
' FormatParameters, which combine module number, object type and input id, so bindings are rebuilt
' on setup, on index changes and when a module takes single ownership. Both classes hand out
' write, read and delete configuration requests as lists holding zero or one request.
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Gpl.Model.Shapes.Blocks.IP2
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Network.Data
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Identity
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization
Imports Braretix.Gpl.Model.Configuration.IP2.ChangeDetection
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Gpl.Model.Configuration.IP2.Resource.Extensions

Namespace Configuration.IP2

  <Serializable>
  <PlatformInheritedSurrogate()>
  <IP2DevicePackageRequirement("com.braretix.dcaf.bacnet")>
  <IP2DevicePackageRequirement("com.braretix.dcaf.subnet", "2.3")>
  <ResourceBlockInfo(GetType(IP2BacnetLightSunblindModuleInput))>
  <PlatformResource(GetType(IP2Platform))>
  <ObjectJsonWriter(GetType(IP2LightAndSunblindModuleInputResourceGfxJsonWriter))>
  <ObjectJsonReader(GetType(IP2LightAndSunblindModuleInputResourceGfxJsonReader))>
  Public Class IP2BacnetLightAndSunblindModuleInputResource
    Inherits BacnetIPLightAndSunblindModuleInputResource
    Implements IIP2Resource, ICustomTrendLogIdProvider, IObjectPropertyContainerIdentityKeyDriven, IBindingOwner, IIP2RuntimeObjectsProvider, IIP2BindingUriProvider

    'unique binding names acting as a key for the binding 
    Public Const BacnetLightSunblindInputBindingName As String = "BacnetLightSunblindInput"
    ''' <summary>
    ''' RegisterBinding maps this key to a PropertyBinding, while the first key maps to a
    ''' ControlElementBinding; FormatParameters also looks both keys up to publish the binding ids.
    ''' </summary>
    Public Const BacnetLightSunblindInputReliabilityBindingName As String = "BacnetLightSunblindInputReliability"

    ''' <summary>
    ''' Skipped by default serialization; GetObjectData writes it explicitly, and SetObjectData
    ''' replaces the constructor-generated value only when a non-empty one was stored.
    ''' </summary>
    <NonSerialized> Private m_BindingOwnerGuid As String

    ''' <summary>
    ''' NonSerialized, so it is recreated by InitializeBindingManager in both constructors rather
    ''' than restored from the stream.
    ''' </summary>
    <NonSerialized> Private m_BindingManager As IP2ResourceBindingManager

    ''' <summary>
    ''' The field initializer runs in every constructor, including the deserialization one, so the
    ''' handler is never missing after a load.
    ''' </summary>
    <NonSerialized> Private m_ConfigurationDataHandler As IP2ResourceConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of IP2LightSunblindInputGfxConfigurationAnalyzer)(Me)

    Public ReadOnly Property IdentityFamily As String Implements IIdentityKeyProvider.IdentityFamily
      Get
        ' The family is the name of the base BACnet object resource type, not this class, so
        ' identity keys are produced under that shared family.
        Return GetType(BacnetIPObjectResource).Name
      End Get
    End Property

    ''' <summary>
    ''' Only adds the identity-key attribute; the value still comes from the base class, so the
    ''' object name takes part in key-related properties.
    ''' </summary>
    <IdentityKeyRelatedProperty(True)>
    Public Overrides ReadOnly Property ObjectName As ReflectionMemberProperty(Of String)
      Get
        Return MyBase.ObjectName
      End Get
    End Property

    ''' <summary>
    ''' Overridden only to attach the value-representation attribute; the value is the base one.
    ''' </summary>
    <ValueRepresentation>
    Public Overrides ReadOnly Property CovMinSendTime As PropertyWithUnits(Of Integer)
      Get
        Return MyBase.CovMinSendTime
      End Get
    End Property

    ''' <summary>
    ''' Same pattern as CovMinSendTime: base value, attribute added here.
    ''' </summary>
    <ValueRepresentation>
    Public Overrides ReadOnly Property CovPeriod As PropertyWithUnits(Of Integer)
      Get
        Return MyBase.CovPeriod
      End Get
    End Property

    ''' <summary>
    ''' Hidden from property grids; the collection itself is unchanged.
    ''' </summary>
    <ComponentModel.Browsable(False)>
    Public Overrides ReadOnly Property Tags As GenericProperty(Of ObjectPropertyContainerCollection(Of TagComponent))
      Get
        Return MyBase.Tags
      End Get
    End Property

    ''' <summary>
    ''' Starts from the base parameter set and adds five entries; Add throws if the base already
    ''' holds one of these keys, and reading this property throws for any object type but
    ''' MultiStateInput. Example: module 2 with input id 3 yields moduleId "2" and inputId "3", each
    ''' paired with a named-group pattern.
    ''' </summary>
    Private ReadOnly Property FormatParameters() As Dictionary(Of String, ComponentFormatParameter) Implements IComponentFormatParameterProvider.FormatParameters
      Get
        Dim parameters = GetComponentFormatParameters()

        parameters.Add("moduleId", New ComponentFormatParameter(CStr(GetModuleNumber()), GetPatternFormatParameterModuleId()))
        parameters.Add("objectType", New ComponentFormatParameter(GetFormatParameterObjectType(), GetPatternFormatParameterObjectType()))
        parameters.Add("inputId", New ComponentFormatParameter(GetFormatParameterInputId(), GetPatternFormatParameterInputId()))
        ' The null-conditional makes the id Nothing while the binding is not yet registered, so
        ' this property can be read before the bindings exist.
        parameters.Add("bacnetLightSunblindInputBindingId", New ComponentFormatParameter(BindingManager.GetBinding(BacnetLightSunblindInputBindingName)?.Id.Value))
        parameters.Add("bacnetLightSunblindInputReliabilityBindingId", New ComponentFormatParameter(BindingManager.GetBinding(BacnetLightSunblindInputReliabilityBindingName)?.Id.Value))

        Return parameters
      End Get
    End Property

    Private ReadOnly Property IGfxConfigurableObject_Id() As String Implements Synchronization.IGfxConfigurableObject.Id
      Get
        Return GetResourceConfigurationId()
      End Get
    End Property

    Private ReadOnly Property IBindingOwner_Guid() As String Implements IBindingOwner.Guid
      Get
        Return m_BindingOwnerGuid
      End Get
    End Property

    Public ReadOnly Property ConfigurationDataHandler As IP2ResourceConfigurationDataHandler Implements IIP2Resource.ConfigurationDataHandler
      Get
        Return m_ConfigurationDataHandler
      End Get
    End Property

    Public ReadOnly Property BindingManager As IP2ResourceBindingManager
      Get
        Return m_BindingManager
      End Get
    End Property

    ''' <summary>
    ''' Standard constructor used when this object is to be serialized.
    ''' </summary>
    Public Sub New(ByVal index As Integer)
      MyBase.New(index)

      InitializeBindingManager()
    End Sub

    ''' <summary>
    ''' Constructor used when this object is to be de-serialized.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)

      InitializeBindingManager()
    End Sub

    Private Sub InitializeBindingManager()
      ' A fresh guid per construction; for a loaded object SetObjectData may overwrite it with the
      ' persisted one.
      m_BindingOwnerGuid = IP2BindingManagementResource.GenerateBindingOwnerGuid()
      m_BindingManager = New IP2ResourceBindingManager(Me)
    End Sub

    ''' <summary>
    ''' Base setup runs first so module relations and index are in place before binding paths are
    ''' computed.
    ''' </summary>
    Protected Overrides Sub InternalSetupResource()
      MyBase.InternalSetupResource()

      'an __init__() to setup bindings 
      TryRefreshBinding(BacnetLightSunblindInputBindingName)
      ' Each TryRefreshBinding call returns False and leaves bindings untouched while
      ' deserializing or when no module resource is found.
      TryRefreshBinding(BacnetLightSunblindInputReliabilityBindingName)
    End Sub

    Public Overrides Sub Delete()
      ' Bindings are unregistered while the resource is still intact, before the base class tears
      ' it down.
      BindingManager.UnregisterBindings()

      MyBase.Delete()
    End Sub

    ''' <summary>
    ''' Override this method if there are serialization aspects to handle in child classes.
    ''' </summary>
    Protected Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.GetObjectData(info, context)

      ' The key equals NameOf(m_BindingOwnerGuid), which is the name SetObjectData reads back.
      info.AddValue("m_BindingOwnerGuid", m_BindingOwnerGuid)
    End Sub

    ''' <summary>
    ''' Override this method if there are de-serialization aspects to handle in child classes.
    ''' </summary>
    Protected Overrides Sub SetObjectData(ByVal info As SerializationInfo)
      MyBase.SetObjectData(info)

      Dim bindingOwnerGuid As String = Nothing
      ' Defaults to an empty string when the element is absent, so older data keeps the generated
      ' guid.
      SerializationTools.TryGetElementInSerializationInfo(info, NameOf(m_BindingOwnerGuid), bindingOwnerGuid, [String].Empty)
      If Not [String].IsNullOrEmpty(bindingOwnerGuid) Then
        m_BindingOwnerGuid = bindingOwnerGuid
      End If
    End Sub

    ''' <summary>
    ''' The index feeds GetInputId and therefore both binding URIs, so both bindings are
    ''' re-registered and set up again after a move.
    ''' </summary>
    Protected Overrides Sub OnIndexChanged(ByVal oldIndex As Integer, ByVal newIndex As Integer)
      MyBase.OnIndexChanged(oldIndex, newIndex)

      TryRefreshBinding(BacnetLightSunblindInputBindingName)
      TryRefreshBinding(BacnetLightSunblindInputReliabilityBindingName)
    End Sub

    ''' <summary>
    ''' Notify this object that a linked resource has been added, so we can update the state of this object accordingly.
    ''' </summary>
    Protected Overrides Sub NotifyRelationAdded(ByVal relation As ResourceRelationship)
      MyBase.NotifyRelationAdded(relation)

      ' Only a single-ownership relation coming from the module triggers a refresh, because the
      ' module supplies the input offset and module number used in the paths.
      If TypeOf relation.FromResource Is IP2BacnetLightAndSunblindModuleResource AndAlso relation.Type = ResourceRelationshipType.SingleOwnership Then
        TryRefreshBinding(BacnetLightSunblindInputBindingName)
        TryRefreshBinding(BacnetLightSunblindInputReliabilityBindingName)
      End If
    End Sub

    Private Function IObjectPropertyContainerIdentityKeyDriven_GetKey() As String Implements IIdentityKeyProvider.GetKey
      Return GetResourceIdentityKey()
    End Function

    Private Sub IObjectPropertyContainerIdentityKeyDriven_ValidateKey() Implements IIdentityKeyDriven.ValidateKey
      ValidateResourceIdentityKey()
    End Sub

    Private Function IObjectPropertyContainerIdentityKeyDriven_GetKeySiblings() As List(Of IIdentityKeyDriven) Implements IIdentityKeyDriven.GetKeySiblings
      Return GetResourceIdentityKeySiblings()
    End Function

    Private Function IObjectPropertyContainerIdentityKeyDriven_GetKeyRelatedProperties() As List(Of ObjectProperty) Implements IObjectPropertyContainerIdentityKeyDriven.GetKeyRelatedProperties
      Return GetResourceIdentityKeyRelatedProperties()
    End Function

    Public Function GetResourceTrendLogOffset() As Integer Implements ICustomTrendLogIdProvider.GetResourceTrendLogOffset
      ' Fixed offset reported to the trend-log id scheme for this resource type.
      Return 100000
    End Function

    Public Overrides Function GetTrendLogRecords() As List(Of ITrendLogRecord)
      ' DirectCast throws if the trend-log resource is some other non-null type; when it is
      ' Nothing, an empty list is returned.
      Dim resource = DirectCast(GetTrendLogResource(), BacnetIPObjectResource)

      Return If(resource?.GetTrendLogRecords(), New List(Of ITrendLogRecord))
    End Function

    ''' <summary>
    ''' The list is empty when no write request is created; the read and delete providers below
    ''' follow the same shape.
    ''' </summary>
    Public Function ProvideWriteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideWriteRequests
      Dim requests = New List(Of IP2ConfigurationRequest)

      Dim request = CreateDeviceConfigurationWriteRequest()

      If request IsNot Nothing Then
        requests.Add(request)
      End If

      Return requests
    End Function

    Public Function ProvideReadRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideReadRequests
      Dim requests = New List(Of IP2ConfigurationRequest)

      Dim request = CreateDeviceConfigurationReadRequest()

      If request IsNot Nothing Then
        requests.Add(request)
      End If

      Return requests
    End Function

    Public Function ProvideDeleteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideDeleteRequests
      Dim requests = New List(Of IP2ConfigurationRequest)

      Dim request = CreateDeviceConfigurationDeleteRequest()

      If request IsNot Nothing Then
        requests.Add(request)
      End If

      Return requests
    End Function

    ''' <summary>
    ''' Converts the global Index to a 1-based number within the module. Example: Index 7 and a
    ''' module offset of 4 give 7 + 1 - 4 = 4; without a module the offset is 0, giving Index + 1.
    ''' The Integer is returned through implicit conversion to String.
    ''' </summary>
    Public Function GetInputId() As String
      Dim numberOfInputsBeforeModule As Integer = If(GetModuleResource()?.GetLightAndSunblindInputOffset(), 0)
      Dim lightAndSunblindInputNumber As Integer = Index + 1 - numberOfInputsBeforeModule

      Return lightAndSunblindInputNumber
    End Function

    Private Function GetFormatParameterInputId() As String
      Return GetInputId()
    End Function

    Private Function GetFormatParameterObjectType() As String
      ' Only MultiStateInput maps to a path segment; any other type throws, which also makes
      ' FormatParameters and both binding paths throw.
      Select Case ObjectType
        Case Network.Data.Bacnet.ObjectType.MultiStateInput
          Return "multi-state-inputs"
        Case Else
          Throw New InvalidOperationException($"Unsupported {NameOf(ObjectType)}: {ObjectType}")
      End Select
    End Function

    ''' <summary>
    ''' Named-group regular expressions passed with the values to ComponentFormatParameter; the
    ''' group names match the dictionary keys used in FormatParameters.
    ''' </summary>
    Private Function GetPatternFormatParameterInputId() As String
      Return "(?<inputId>\d+)"
    End Function

    Private Function GetPatternFormatParameterModuleId() As String
      Return "(?<moduleId>\d+)"
    End Function

    Private Function GetPatternFormatParameterObjectType() As String
      Return "(?<objectType>multi-state-inputs)"
    End Function

    ''' <summary>
    ''' Element A is the BACnet endpoint and element B the light/sunblind input. Initialization
    ''' copies from B to A, and afterward either side pushes value and out-of-service on change.
    ''' </summary>
    Public Sub SetupBacnetLightSunblindInputBinding(ByVal binding As ControlElementBinding)
      binding.InitDirection.Value = BindingSynchronizationDirection.FromBToA
      binding.ElementA.Value = GetBacnetBindingPath()
      binding.ElementB.Value = GetLightSunblindInputBindingPath()
      binding.SyncAToB.Value = GetBacnetToLightSunblindInputSynchronization()
      binding.SyncBToA.Value = GetLightSunblindInputToBacnetSynchronization()
    End Sub

    Private Function GetBacnetBindingPath() As String
      ' Takes the URI template of the "WriteBacnet" component request for this object, substitutes
      ' the FormatParameters values, and makes the result absolute.
      Return DeviceRestComponent.MakeAbsoluteUri(DeviceRestComponent.FormatParameters(DeviceRestComponent.GetComponentRequestFromObject(DevicePlatform, Me, "WriteBacnet").Uri, FormatParameters))
    End Function

    Private Function GetLightSunblindInputBindingPath() As String
      ' Same construction as the BACnet path but from the "WriteLightSunblindInput" request, which
      ' is also the request used for runtime objects and the binding URI.
      Return DeviceRestComponent.MakeAbsoluteUri(DeviceRestComponent.FormatParameters(DeviceRestComponent.GetComponentRequestFromObject(DevicePlatform, Me, "WriteLightSunblindInput").Uri, FormatParameters))
    End Function

    ''' <summary>
    ''' A new synchronization and trigger per call, so the two directions never share instances.
    ''' </summary>
    Private Function GetBacnetToLightSunblindInputSynchronization() As ControlElementSynchronization
      Dim onChangeTrigger = New BindingSynchronizationOnChangeTrigger()

      Dim sync = New ControlElementSynchronization()

      sync.Options.Value.SyncValue.Value = True
      sync.Options.Value.SyncOutOfService.Value = True

      sync.Triggers.Value.Add(onChangeTrigger)

      Return sync
    End Function

    ''' <summary>
    ''' Mirrors the A-to-B setup: value and out-of-service, on change.
    ''' </summary>
    Private Function GetLightSunblindInputToBacnetSynchronization() As ControlElementSynchronization
      Dim onChangeTrigger As New BindingSynchronizationOnChangeTrigger()

      Dim sync As New ControlElementSynchronization()

      sync.Options.Value.SyncValue.Value = True
      sync.Options.Value.SyncOutOfService.Value = True

      sync.Triggers.Value.Add(onChangeTrigger)

      Return sync
    End Function

    ''' <summary>
    ''' Reliability starts from the input side, and only the B-to-A direction gets a
    ''' synchronization, because the A-to-B one is Nothing.
    ''' </summary>
    Public Sub SetupBacnetLightSunblindInputReliabilityBinding(ByVal binding As PropertyBinding)
      binding.InitDirection.Value = BindingSynchronizationDirection.FromBToA
      binding.ElementA.Value = GetBacnetReliabilityBindingPath()
      binding.ElementB.Value = GetLightSunblindInputReliabilityBindingPath()
      binding.SyncAToB.Value = GetBacnetToLightSunblindInputReliabilitySynchronization()
      binding.SyncBToA.Value = GetLightSunblindInputToBacnetReliabilitySynchronization()
    End Sub

    Private Function GetBacnetReliabilityBindingPath() As String
      ' Trailing separators are trimmed first so the suffix never doubles a slash: "x/" and "x"
      ' both become "x/reliability".
      Return $"{GetBacnetBindingPath().TrimEnd("/"c, "\"c)}/reliability"
    End Function

    Private Function GetLightSunblindInputReliabilityBindingPath() As String
      Return $"{GetLightSunblindInputBindingPath().TrimEnd("/"c, "\"c)}/reliability"
    End Function

    Private Function GetBacnetToLightSunblindInputReliabilitySynchronization() As PropertySynchronization
      ' Returning Nothing leaves the BACnet-to-input reliability direction without
      ' synchronization.
      Return Nothing
    End Function

    ''' <summary>
    ''' Only an on-change trigger; no options are set, unlike the control-element synchronizations.
    ''' </summary>
    Private Function GetLightSunblindInputToBacnetReliabilitySynchronization() As PropertySynchronization
      Dim onChangeTrigger As New BindingSynchronizationOnChangeTrigger()

      Dim sync As New PropertySynchronization()

      sync.Triggers.Value.Add(onChangeTrigger)

      Return sync
    End Function

    ''' <summary>
    ''' Maps each binding key to its binding type and setup callback; an unknown name throws
    ''' ArgumentException.
    ''' </summary>
    Private Sub RegisterBinding(ByVal name As String)
      Select Case name
        Case BacnetLightSunblindInputBindingName
          BindingManager.RegisterBinding(BacnetLightSunblindInputBindingName, GetType(ControlElementBinding), AddressOf SetupBacnetLightSunblindInputBinding)
        Case BacnetLightSunblindInputReliabilityBindingName
          BindingManager.RegisterBinding(BacnetLightSunblindInputReliabilityBindingName, GetType(PropertyBinding), AddressOf SetupBacnetLightSunblindInputReliabilityBinding)
        Case Else
          Throw New ArgumentException($"Unsupported binding name: {name}")
      End Select
    End Sub

    ''' <summary>
    ''' Registration must come before SetupBinding, since setup runs the callback stored at
    ''' registration.
    ''' </summary>
    Private Sub RefreshBinding(ByVal name As String)
      RegisterBinding(name)

      BindingManager.SetupBinding(name)
    End Sub

    ''' <summary>
    ''' The guards keep bindings from being built with incomplete state, such as a missing module
    ''' offset or module number during load.
    ''' </summary>
    Private Function TryRefreshBinding(ByVal name As String) As Boolean
      If InDeserializationProcess Then Return False
      If GetModuleResource() Is Nothing Then Return False

      RefreshBinding(name)

      Return True
    End Function

    Private Function IIP2RuntimeObjectsProvider_ProvideRuntimeObjects() As IP2RuntimeObjectCollection Implements IIP2RuntimeObjectsProvider.ProvideRuntimeObjects
      ' Exposes a single runtime object built from the same request as the input binding path.
      Dim objectsCollection = New IP2RuntimeObjectCollection({CreateRuntimeObjectFromRequest(IP2RuntimeObjectType.LightSunblindInput, "WriteLightSunblindInput")})

      Return objectsCollection
    End Function

    Private Function IIP2BindingUriProvider_GetBindingAbsoluteUri() As String Implements IIP2BindingUriProvider.GetBindingAbsoluteUri
      ' Uses the same "WriteLightSunblindInput" request, so this URI shares its component request
      ' with element B of the bindings.
      Return GetComponentRequestAbsoluteUri("WriteLightSunblindInput")
    End Function

  End Class

  ''' <summary>
  ''' The owning module resource; it has no bindings and only forwards configuration requests and
  ''' base format parameters.
  ''' </summary>
  <Serializable>
  <PlatformInheritedSurrogate()>
  <IP2DevicePackageRequirement("com.braretix.dcaf.subnet", "2.3")>
  <PlatformResource(GetType(IP2Platform))>
  <ObjectJsonWriter(GetType(IP2LightAndSunblindModuleResourceGfxJsonWriter))>
  <ObjectJsonReader(GetType(IP2LightAndSunblindModuleResourceGfxJsonReader))>
  Public Class IP2BacnetLightAndSunblindModuleResource
    Inherits BacnetIPLightAndSunblindModuleResource
    Implements IIP2Resource

    ''' <summary>
    ''' Same pattern as the input resource, but with the module analyzer type.
    ''' </summary>
    <NonSerialized> Private m_ConfigurationDataHandler As IP2ResourceConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of IP2LightSunblindModuleGfxConfigurationAnalyzer)(Me)

    ''' <summary>
    ''' Adds nothing to the base parameters, unlike the input resource.
    ''' </summary>
    Private ReadOnly Property IP2ComponentFormatParameterProvider_FormatParameters() As Dictionary(Of String, ComponentFormatParameter) Implements IComponentFormatParameterProvider.FormatParameters
      Get
        Return GetComponentFormatParameters()
      End Get
    End Property

    Private ReadOnly Property IGfxConfigurableObject_Id() As String Implements Synchronization.IGfxConfigurableObject.Id
      Get
        Return GetResourceConfigurationId()
      End Get
    End Property

    Public ReadOnly Property ConfigurationDataHandler As IP2ResourceConfigurationDataHandler Implements IIP2Resource.ConfigurationDataHandler
      Get
        Return m_ConfigurationDataHandler
      End Get
    End Property

    ''' <summary>
    ''' Standard constructor used when this object is to be serialized.
    ''' </summary>
    Public Sub New(ByVal index As Integer)
      MyBase.New(index)
    End Sub

    ''' <summary>
    ''' Constructor used when this object is to be de-serialized.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' A list with at most one request; read and delete follow the same shape.
    ''' </summary>
    Public Function ProvideWriteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideWriteRequests
      Dim requests = New List(Of IP2ConfigurationRequest)

      Dim request = CreateDeviceConfigurationWriteRequest()

      If request IsNot Nothing Then
        requests.Add(request)
      End If

      Return requests
    End Function

    Public Function ProvideReadRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideReadRequests
      Dim requests = New List(Of IP2ConfigurationRequest)

      Dim request = CreateDeviceConfigurationReadRequest()

      If request IsNot Nothing Then
        requests.Add(request)
      End If

      Return requests
    End Function

    Public Function ProvideDeleteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideDeleteRequests
      Dim requests = New List(Of IP2ConfigurationRequest)

      Dim request = CreateDeviceConfigurationDeleteRequest()

      If request IsNot Nothing Then
        requests.Add(request)
      End If

      Return requests
    End Function

  End Class

End Namespace
