' Represents an IP2 VAV differential pressure input that links a BACnet object to a hardware IO
' point on an extension module. Besides the configuration data handler, the resource owns a
' binding manager with one registered binding, "BacnetHardwareIO". That binding's element A is the
' BACnet write URI and element B is the hardware IO write URI; both are built from component
' request templates filled in with FormatParameters. The binding is refreshed after resource
' setup, except while deserializing, and unregistered before deletion. The binding owner GUID is
' persisted through GetObjectData and SetObjectData. Trend log records come from the linked trend
' log resource.
Imports System.ComponentModel
Imports System.Runtime.Serialization

Imports Braretix.Gpl.Model.Configuration.IP.BacnetExtensions
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Platforms.IP.Extensions
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Gpl.Model.Platforms.IP2.Rest
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Gpl.Model.Configuration.IP2.Resource.Extensions
Imports Braretix.Gpl.Model.Configuration.IP2.ChangeDetection
Imports Braretix.Shared.Identity
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization
Imports Braretix.Network.Data
Imports Braretix.Gpl.Model.Shapes.Blocks.IP2

Namespace Configuration.IP2

   <ObjectJsonWriter(GetType(IP2VavDiffPressureResourceGfxJsonWriter))>
<ObjectJsonReader(GetType(IP2VavDiffPressureResourceGfxJsonReader))>
<Serializable()> <PlatformInheritedSurrogate()>
<IP2DevicePackageRequirement("com.braretix.dcaf.bacnet")>
<IP2DevicePackageRequirement("com.braretix.dcaf.extensioniomodule")>
<ResourceBlockInfo(GetType(IP2VavDiffPressure))>
<PlatformResource(GetType(IP2Platform))>
Public Class IP2VavDiffPressureResource : Inherits BacnetIPVavDiffPressureResource : Implements IIP2Resource _
                                       , ICustomTrendLogIdProvider, IIdentityKeyDriven, IObjectPropertyContainerIdentityKeyDriven _
                                       , IBindingOwner, IIP2RuntimeObjectsProvider, IIP2BindingUriProvider, IIP2FavoriteUriProvider

   ''' <summary>
   ''' Binding name used for three things: registration, refresh during setup, and the lookup that
   ''' supplies the bacnetIOBindingId format parameter. All three must use this same constant.
   ''' </summary>
   Public Const BacnetHardwareIOBindingName As String = "BacnetHardwareIO"

   ''' <summary>
   ''' Builds the configuration handler and the binding manager. Both are NonSerialized and so must
   ''' be created in each constructor before setup, Delete or FormatParameters touch them.
   ''' </summary>
   Public Sub New(index As Integer)
      MyBase.New(index)
      m_ConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of IP2VavDiffPressureGfxConfigurationAnalyzer)(Me)
      InitializeBindingManager()
   End Sub

   ''' <summary>
   ''' Deserialization constructor. It repeats the handler and binding-manager setup because neither
   ''' field is restored from the stream.
   ''' </summary>
   Protected Sub New(info As SerializationInfo, context As StreamingContext)
      MyBase.New(info, context)
      m_ConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of IP2VavDiffPressureGfxConfigurationAnalyzer)(Me)
      InitializeBindingManager()
   End Sub

#Region "Bindings"

   ''' <summary>
   ''' Generates a fresh owner GUID and creates the manager for this resource. It then registers the
   ''' single binding, with ControlElementBinding as its type and SetupBacnetHardwareIOBinding as
   ''' the callback that fills in its endpoints and sync rules.
   ''' </summary>
   Private Sub InitializeBindingManager()
      m_BindingOwnerGuid = IP2BindingManagementResource.GenerateBindingOwnerGuid()
      m_BindingManager = New IP2ResourceBindingManager(Me)
      m_BindingManager.RegisterBinding(BacnetHardwareIOBindingName, GetType(ControlElementBinding), AddressOf SetupBacnetHardwareIOBinding)
   End Sub

   ''' <summary>
   ''' Runs the base setup first, so index and platform data are in place, then rebuilds the binding
   ''' so its URIs match the current format parameters.
   ''' </summary>
   Protected Overrides Sub InternalSetupResource()
      MyBase.InternalSetupResource()

      TryRefreshBinding(BacnetHardwareIOBindingName)
   End Sub

   ''' <summary>
   ''' Unregisters the bindings while the resource and its URIs are still intact, then lets the base
   ''' class delete the resource.
   ''' </summary>
   Public Overrides Sub Delete()
      BindingManager.UnregisterBindings()

      MyBase.Delete()
   End Sub

   ''' <summary>
   ''' Marked NonSerialized, yet GetObjectData writes it explicitly under the key
   ''' "m_BindingOwnerGuid" and SetObjectData reads it back.
   ''' </summary>
   <NonSerialized()>
   Private m_BindingOwnerGuid As String

   <NonSerialized()>
   Private m_BindingManager As IP2ResourceBindingManager

   Private ReadOnly Property BindingOwnerGuid As String Implements IBindingOwner.Guid
      Get
         Return m_BindingOwnerGuid
      End Get
   End Property

   Public ReadOnly Property BindingManager As IP2ResourceBindingManager
      Get
         Return m_BindingManager
      End Get
   End Property

#End Region
#Region "Resource Base Data"

   <IdentityKeyRelatedProperty(True)>
   Public Overrides ReadOnly Property ObjectName As ReflectionMemberProperty(Of String)
      Get
         Return MyBase.ObjectName
      End Get
   End Property

   ''' <summary>
   ''' The override only attaches ValueRepresentation.Enable. The value is the base property.
   ''' </summary>
   <ValueRepresentation(ValueRepresentation.Enable)>
   Public Overrides ReadOnly Property CovPeriod As PropertyWithUnits(Of Integer)
      Get
         Return MyBase.CovPeriod
      End Get
   End Property

   ''' <summary>
   ''' The override only attaches ValueRepresentation.Enable. The value is the base property.
   ''' </summary>
   <ValueRepresentation(ValueRepresentation.Enable)>
   Public Overrides ReadOnly Property CovMinSendTime As PropertyWithUnits(Of Integer)
      Get
         Return MyBase.CovMinSendTime
      End Get
   End Property

   <Browsable(False)>
   Public Overrides ReadOnly Property Tags As GenericProperty(Of ObjectPropertyContainerCollection(Of TagComponent))
      Get
         Return MyBase.Tags
      End Get
   End Property

   Public ReadOnly Property IdentityFamily As String Implements IIdentityKeyDriven.IdentityFamily
      Get
         Return GetType(BacnetIPObjectResource).Name
      End Get
   End Property

   ''' <summary>
   ''' Extends the base parameters with four keys that the request URI templates substitute. For
   ''' Index 4 the values are hardwareId "5", moduleId "1" and objectType "analog-inputs". Because
   ''' Dictionary.Add throws ArgumentException on an existing key, the base parameters must not
   ''' already contain these names.
   ''' </summary>
   Private ReadOnly Property FormatParameters As Dictionary(Of String, ComponentFormatParameter) Implements IComponentFormatParameterProvider.FormatParameters
      Get
         Dim format As Dictionary(Of String, ComponentFormatParameter)

         format = Me.GetComponentFormatParameters

         format.Add("hardwareId", New ComponentFormatParameter(GetFormatParameterHardwareId, GetPatternFormatParameterHardwareId))
         format.Add("moduleId", New ComponentFormatParameter(CStr(GetModuleNumber), GetPatternFormatParameterModuleId))
         format.Add("objectType", New ComponentFormatParameter(GetFormatParameterObjectType, GetPatternFormatParameterObjectType))
         ' If the binding is not registered yet, the null-conditional operator makes the value
         ' Nothing instead of throwing.
         format.Add("bacnetIOBindingId", New ComponentFormatParameter(Me.BindingManager.GetBinding(BacnetHardwareIOBindingName)?.Id.Value))

         Return format
      End Get
   End Property

   Private ReadOnly Property Id As String Implements IGfxConfigurableObject.Id
      Get
         Return Me.GetResourceConfigurationId()
      End Get
   End Property

#End Region

#Region "Configuration Data Management"

   Public ReadOnly Property ConfigurationDataHandler As IP2ResourceConfigurationDataHandler Implements IIP2Resource.ConfigurationDataHandler
      Get
         Return m_ConfigurationDataHandler
      End Get
   End Property

   <NonSerialized()>
   Private m_ConfigurationDataHandler As IP2ResourceConfigurationDataHandler

#End Region
#Region "Serializable"

   ''' <summary>
   ''' Stores the binding owner GUID alongside the base data so the binding keeps its owner across
   ''' saves.
   ''' </summary>
   Protected Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
      MyBase.GetObjectData(info, context)

      info.AddValue("m_BindingOwnerGuid", m_BindingOwnerGuid)
   End Sub

   Protected Overrides Sub SetObjectData(info As SerializationInfo)
      Dim str_binding_owner_guid As String = Nothing

      MyBase.SetObjectData(info)

      ' A missing key yields String.Empty. Only a non-empty stored GUID replaces the current
      ' m_BindingOwnerGuid.
      SerializationTools.TryGetElementInSerializationInfo(info, "m_BindingOwnerGuid", str_binding_owner_guid, String.Empty)
      If Not String.IsNullOrEmpty(str_binding_owner_guid) Then
         m_BindingOwnerGuid = str_binding_owner_guid
      End If
   End Sub

#End Region
#Region "IIdentityKeyProvider"

   Private Function keyIdentityKeyProvider_GetKey() As String Implements IIdentityKeyProvider.GetKey
      Return Me.GetResourceIdentityKey
   End Function

#End Region
#Region "IIdentityKeyDriven"

   Private Sub keyIdentityKeyDriven_ValidateKey() Implements IIdentityKeyDriven.ValidateKey
      Me.ValidateResourceIdentityKey()
   End Sub

   Private Function keyIdentityKeyDriven_GetKeySiblings() As List(Of IIdentityKeyDriven) Implements IIdentityKeyDriven.GetKeySiblings
      Return Me.GetResourceIdentityKeySiblings()
   End Function

#End Region
#Region "IObjectPropertyContainerIdentityKeyDriven"

   Private Function keyPropertyContainer_GetKeyRelatedProperties() As System.Collections.Generic.List(Of ObjectProperty) Implements IObjectPropertyContainerIdentityKeyDriven.GetKeyRelatedProperties
      Return Me.GetResourceIdentityKeyRelatedProperties()
   End Function

#End Region
#Region "TrendLogResource"

   ''' <summary>
   ''' Returns the fixed offset 100000 for every instance, whatever its index.
   ''' </summary>
   Public Function GetResourceTrendLogOffset() As Integer Implements ICustomTrendLogIdProvider.GetResourceTrendLogOffset
      Return 100000
   End Function

   ''' <summary>
   ''' Delegates to the linked trend log resource. An empty list is returned when there is no linked
   ''' resource or when it returns Nothing. CType throws if the linked resource is not a
   ''' BacnetIPObjectResource.
   ''' </summary>
   Public Overrides Function GetTrendLogRecords() As System.Collections.Generic.List(Of ITrendLogRecord)
      Dim bacnet As BacnetIPObjectResource

      bacnet = CType(Me.GetTrendLogResource, BacnetIPObjectResource)
      Return If(bacnet?.GetTrendLogRecords, New List(Of ITrendLogRecord))
   End Function

#End Region
#Region "DeviceObject Synchronization"

   ''' <summary>
   ''' Returns a list with zero or one request, depending on whether
   ''' CreateDeviceConfigurationWriteRequest returns Nothing. The read and delete providers follow
   ''' the same rule.
   ''' </summary>
   Public Function ProvideWriteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideWriteRequests
      Dim requests As New List(Of IP2ConfigurationRequest)
      Dim req As IP2ConfigurationRequest

      req = Me.CreateDeviceConfigurationWriteRequest()
      If Not req Is Nothing Then
         requests.Add(req)
      End If

      Return requests
   End Function

   Public Function ProvideReadRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideReadRequests
      Dim requests As New List(Of IP2ConfigurationRequest)
      Dim req As IP2ConfigurationRequest

      req = Me.CreateDeviceConfigurationReadRequest()
      If Not req Is Nothing Then
         requests.Add(req)
      End If

      Return requests
   End Function

   Public Function ProvideDeleteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideDeleteRequests
      Dim requests As New List(Of IP2ConfigurationRequest)
      Dim req As IP2ConfigurationRequest

      req = Me.CreateDeviceConfigurationDeleteRequest()
      If Not req Is Nothing Then
         requests.Add(req)
      End If

      Return requests
   End Function

#End Region

#Region "IO Binding"

   ''' <summary>
   ''' The objectType value and its capture pattern below must stay in step, so the pattern matches
   ''' exactly this literal.
   ''' </summary>
   Private Function GetFormatParameterObjectType() As String
      Return "analog-inputs"
   End Function

   Private Function GetPatternFormatParameterObjectType() As String
      Return "(?<objectType>analog-inputs)"
   End Function

   ''' <summary>
   ''' Produces the one-based hardware number wrapped into 0 to 99. Index 0 gives "1", Index 98
   ''' gives "99", Index 99 gives "0", and Index 150 gives "51".
   ''' </summary>
   Public Function GetHardwareId() As String
      Return CStr((Index + 1) Mod 100)
   End Function

   Private Function GetFormatParameterHardwareId() As String
      Return GetHardwareId()
   End Function

   ''' <summary>
   ''' Named regex group that captures the hardwareId value back out of a formatted URI. It accepts
   ''' any run of digits.
   ''' </summary>
   Private Function GetPatternFormatParameterHardwareId() As String
      Return "(?<hardwareId>\d+)"
   End Function
   ''' <summary>
   ''' Always 1. It feeds the moduleId format parameter as a string.
   ''' </summary>
   Public Function GetModuleNumber() As Integer
      Return 1
   End Function
   Private Function GetPatternFormatParameterModuleId() As String
      Return "(?<moduleId>\d+)"
   End Function

   ''' <summary>
   ''' Callback invoked by the binding manager. It initialises from B to A, meaning from hardware IO
   ''' to BACnet. It sets the two endpoint URIs and installs independent synchronization rules for
   ''' each direction.
   ''' </summary>
   Public Sub SetupBacnetHardwareIOBinding(binding As ControlElementBinding)
      binding.InitDirection.Value = BindingSynchronizationDirection.FromBToA
      binding.ElementA.Value = GetBacnetBindingPath()
      binding.ElementB.Value = GetHardwareIOBindingPath()
      binding.SyncAToB.Value = GetBacnetToHardwareIOSynchronization()
      binding.SyncBToA.Value = GetHardwareIOToBacnetSynchronization()
   End Sub

   Private Function GetBacnetBindingPath() As String
      Dim write_bacnet_uri As String
      ' Resolves the "WriteBacnet" request template for this resource, substitutes the current
      ' FormatParameters, and converts the result to an absolute URI. FormatParameters is rebuilt
      ' on every call, including the bacnetIOBindingId lookup.
      write_bacnet_uri = DeviceRestComponent.MakeAbsoluteUri(DeviceRestComponent.FormatParameters(DeviceRestComponent.GetComponentRequestFromObject(Me.DevicePlatform, Me, "WriteBacnet").Uri, Me.FormatParameters))
      Return write_bacnet_uri
   End Function

   Private Function GetHardwareIOBindingPath() As String
      Dim write_hardware_io_uri As String

      ' Same resolution as the BACnet path, but using the "WriteHardwareIO" request template.
      write_hardware_io_uri = DeviceRestComponent.MakeAbsoluteUri(DeviceRestComponent.FormatParameters(DeviceRestComponent.GetComponentRequestFromObject(Me.DevicePlatform, Me, "WriteHardwareIO").Uri, Me.FormatParameters))

      Return write_hardware_io_uri
   End Function

   ''' <summary>
   ''' Copies both value and out-of-service state whenever A changes. Fresh objects are created on
   ''' each call so that the A-to-B and B-to-A settings never share instances.
   ''' </summary>
   Private Function GetBacnetToHardwareIOSynchronization() As ControlElementSynchronization
      Dim sync_a_to_b As New BindingSynchronizationOnChangeTrigger
      Dim synchronization As New ControlElementSynchronization()

      synchronization.Options.Value.SyncValue.Value = True
      synchronization.Options.Value.SyncOutOfService.Value = True

      synchronization.Triggers.Value.Add(sync_a_to_b)

      Return synchronization
   End Function

   ''' <summary>
   ''' Mirrors the A-to-B rules for the opposite direction, using its own trigger and
   ''' synchronization objects.
   ''' </summary>
   Private Function GetHardwareIOToBacnetSynchronization() As ControlElementSynchronization
      Dim sync_b_to_a As New BindingSynchronizationOnChangeTrigger
      Dim synchronization As New ControlElementSynchronization()

      synchronization.Options.Value.SyncValue.Value = True
      synchronization.Options.Value.SyncOutOfService.Value = True

      synchronization.Triggers.Value.Add(sync_b_to_a)

      Return synchronization
   End Function

   Private Function HasBinding(name As String) As Boolean
      Return BindingManager.HasBinding(name)
   End Function

   Private Sub RefreshBinding(name As String)
      BindingManager.SetupBinding(name)
   End Sub

   ''' <summary>
   ''' Returns False without touching the binding while InDeserializationProcess is set, because
   ''' binding setup cannot run at that stage. Otherwise it re-runs the registered setup callback
   ''' and returns True.
   ''' </summary>
   Private Function TryRefreshBinding(name As String)
      If InDeserializationProcess Then
         Return False
      End If

      RefreshBinding(name)

      Return True
   End Function

#End Region
#Region "IIP2RuntimeObjectsProvider"

   ''' <summary>
   ''' Supplies exactly one runtime object, of type HardwareInput, built from the "WriteHardwareIO"
   ''' request.
   ''' </summary>
   Private Function ProvideRuntimeObjects() As IP2RuntimeObjectCollection Implements IIP2RuntimeObjectsProvider.ProvideRuntimeObjects
      Return New IP2RuntimeObjectCollection({Me.CreateRuntimeObjectFromRequest(IP2RuntimeObjectType.HardwareInput, "WriteHardwareIO")})
   End Function

#End Region

#Region "IIP2BindingUriProvider"

   ''' <summary>
   ''' Binding targets use the hardware IO request URI, whereas favorites use the BACnet request
   ''' URI.
   ''' </summary>
   Private Function GetBindingAbsoluteUri() As String Implements IIP2BindingUriProvider.GetBindingAbsoluteUri
      Return Me.GetComponentRequestAbsoluteUri("WriteHardwareIO")
   End Function

#End Region
#Region "Favorites"

   ''' <summary>
   ''' Favorites point at the "WriteBacnet" request, the same template that forms binding element A.
   ''' </summary>
   Private Function GetFavoriteAbsoluteUri() As String Implements IIP2FavoriteUriProvider.GetFavoriteAbsoluteUri
      Return Me.GetComponentRequestAbsoluteUri("WriteBacnet")
   End Function

#End Region

End Class

End Namespace
