' Models a BACnet hardware input on the IP2 platform and keeps one control-element binding,
' "BacnetHardwareIO", between the input's BACnet object URI and its hardware IO URI. Both
' constructors create the configuration data handler and the binding manager, and the binding
' owner guid round-trips through custom serialization. The binding is re-registered and set up
' whenever something it depends on changes: resource setup, index change, a single-ownership
' relation from an IO module, or a new signal interpretation. It is only refreshed outside
' deserialization and when a module resource is found. Format parameters built here fill the REST
' URI templates used for the binding paths, runtime objects, and binding and favorite URIs.
Imports Braretix.Shared.Collections
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Extensions
Imports Braretix.Shared.Identity
Imports Braretix.Shared.Serialization
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP2.Resource.Extensions
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Shapes.Blocks.IP2

Namespace Configuration.IP2

  ''' <summary>
  ''' Represents an <see cref="IP2Platform"/> BACnet hardware input resource.
  ''' </summary>
  <Serializable>
  <Platforms.PlatformInheritedSurrogate>
  <IP2DevicePackageRequirement("com.braretix.dcaf.bacnet")>
  <IP2DevicePackageRequirement("com.braretix.dcaf.extensioniomodule")>
  <ResourceBlockInfo(GetType(IP2BacnetHardwareInput))>
  <PlatformResource(GetType(IP2Platform))>
  <ObjectJsonWriter(GetType(IP2HardwareInputResourceGfxJsonWriter))>
  <ObjectJsonReader(GetType(IP2HardwareInputResourceGfxJsonReader))>
  Public Class IP2BacnetHardwareInputResource
    Inherits BacnetIPHardwareInputResource
    Implements IIP2Resource,
               ICustomTrendLogIdProvider,
               IObjectPropertyContainerIdentityKeyDriven,
               IBindingOwner,
               IIP2RuntimeObjectsProvider,
               IIP2BindingUriProvider,
               IIP2FavoriteUriProvider

#Region "Constants"

    ''' <summary>
    ''' The name of the BacnetHardwareIO binding.
    ''' </summary>
    Public Const BacnetHardwareIOBindingName As String = "BacnetHardwareIO"

#End Region

#Region "Fields"

    ''' <summary>
    ''' Marked NonSerialized but still persisted, written and read by hand in GetObjectData and
    ''' SetObjectData under the key "m_BindingOwnerGuid".
    ''' </summary>
    <NonSerialized>
    Private m_BindingOwnerGuid As String

    ''' <summary>
    ''' Not serialized, so it is rebuilt in both constructors through InitializeBindingManager.
    ''' </summary>
    <NonSerialized>
    Private m_BindingManager As IP2ResourceBindingManager

    ''' <summary>
    ''' Not serialized; each constructor creates a new handler bound to this instance.
    ''' </summary>
    <NonSerialized>
    Private m_ConfigurationDataHandler As IP2ResourceConfigurationDataHandler

#End Region

#Region "Properties"

    ''' <summary>
    ''' Overridden only to mark the object name as part of the identity key; the value is the base
    ''' property.
    ''' </summary>
    <IdentityKeyRelatedProperty(True)>
    Public Overrides ReadOnly Property ObjectName As ReflectionMemberProperty(Of String)
      Get
        Return MyBase.ObjectName
      End Get
    End Property

    ''' <summary>
    ''' Overridden only to attach the range value representation; the value comes from the base.
    ''' </summary>
    <ValueRepresentation(ValueRepresentation.RangeRepresentation)>
    Public Overrides ReadOnly Property CovPeriod As Network.Data.PropertyWithUnits(Of Integer)
      Get
        Return MyBase.CovPeriod
      End Get
    End Property

    ''' <summary>
    ''' Overridden only to attach the range value representation; the value comes from the base.
    ''' </summary>
    <ValueRepresentation(ValueRepresentation.RangeRepresentation)>
    Public Overrides ReadOnly Property CovMinSendTime As Network.Data.PropertyWithUnits(Of Integer)
      Get
        Return MyBase.CovMinSendTime
      End Get
    End Property

    ''' <summary>
    ''' Hidden from property browsing; the value comes from the base.
    ''' </summary>
    <System.ComponentModel.Browsable(False)>
    Public Overrides ReadOnly Property Tags As GenericProperty(Of ObjectPropertyContainerCollection(Of TagComponent))
      Get
        Return MyBase.Tags
      End Get
    End Property

    ''' <summary>
    ''' With no access modifier this class property is Public; the binding methods below reach the
    ''' manager through it.
    ''' </summary>
    ReadOnly Property BindingManager As IP2ResourceBindingManager
      Get
        Return m_BindingManager
      End Get
    End Property

    Public ReadOnly Property ConfigurationDataHandler As IP2ResourceConfigurationDataHandler Implements IIP2Resource.ConfigurationDataHandler
      Get
        Return m_ConfigurationDataHandler
      End Get
    End Property

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Both constructors run the same two steps after the base constructor, so a new or
    ''' deserialized instance always has a handler and a binding manager.
    ''' </summary>
    Public Sub New(index As Integer)
      MyBase.New(index)
      ' The handler is parameterized with the hardware input Gfx configuration analyzer for change
      ' detection.
      m_ConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of ChangeDetection.IP2HardwareInputGfxConfigurationAnalyzer)(Me)
      Me.InitializeBindingManager()
    End Sub

    ''' <summary>
    ''' Initializes a new instance of <see cref="IP2BacnetHardwareInputResource"/> 
    ''' based on serialized data.
    ''' </summary>
    ''' <param name="info">Serialization data</param>
    ''' <param name="context">Serialization context</param>
    Protected Sub New(info As SerializationInfo, context As StreamingContext)
      ' The binding owner guid generated in this constructor is replaced in SetObjectData when a
      ' non-empty stored guid is present.
      MyBase.New(info, context)
      m_ConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of ChangeDetection.IP2HardwareInputGfxConfigurationAnalyzer)(Me)
      Me.InitializeBindingManager()
    End Sub

    Private Sub InitializeBindingManager()
      ' Each instance starts with a freshly generated owner guid, which the binding manager
      ' reports through IBindingOwner.Guid.
      m_BindingOwnerGuid = IP2BindingManagementResource.GenerateBindingOwnerGuid()
      m_BindingManager = New IP2ResourceBindingManager(Me)
    End Sub

#End Region

#Region "Public methods"

    ''' <summary>
    ''' The binding is refreshed after the base setup has run, so it is built from the configured
    ''' resource.
    ''' </summary>
    Protected Overrides Sub InternalSetupResource()
      MyBase.InternalSetupResource()
      Me.TryRefreshBinding(BacnetHardwareIOBindingName)
    End Sub

    ''' <summary>
    ''' Bindings are unregistered before the base delete runs, while the resource still exists.
    ''' </summary>
    Public Overrides Sub Delete()
      Me.BindingManager.UnregisterBindings()
      MyBase.Delete()
    End Sub

#End Region

#Region "Protected methods"

    ''' <inheritdoc/>
    Protected Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
      MyBase.GetObjectData(info, context)

      ' Stored under the field name, which is the same key SetObjectData reads back.
      info.AddValue("m_BindingOwnerGuid", m_BindingOwnerGuid)
    End Sub

    ''' <inheritdoc/>
    Protected Overrides Sub SetObjectData(info As SerializationInfo)
      MyBase.SetObjectData(info)

      Dim sBindingOwnerGuid As String = Nothing
      ' A missing key yields the empty default, and an empty value leaves the
      ' constructor-generated guid in place.
      SerializationTools.TryGetElementInSerializationInfo(info, "m_BindingOwnerGuid", sBindingOwnerGuid, String.Empty)
      If Not String.IsNullOrEmpty(sBindingOwnerGuid) Then
        m_BindingOwnerGuid = sBindingOwnerGuid
      End If
    End Sub


#End Region

#Region "Private methods"

    ''' <summary>
    ''' The hardware id in the binding URIs is derived from Index, so an index change must rebuild
    ''' the binding.
    ''' </summary>
    Protected Overrides Sub OnIndexChanged(oldIndex As Integer, newIndex As Integer)
      MyBase.OnIndexChanged(oldIndex, newIndex)
      Me.TryRefreshBinding(BacnetHardwareIOBindingName)
    End Sub

    Protected Overrides Sub NotifyRelationAdded(relation As ResourceRelationship)
      MyBase.NotifyRelationAdded(relation)

      ' Only a single-ownership relation coming from a BACnet IO module triggers a refresh; any
      ' other relation changes nothing here.
      If TypeOf relation.FromResource Is IP2BacnetIOModuleResource AndAlso relation.Type = ResourceRelationshipType.SingleOwnership Then
        Me.TryRefreshBinding(BacnetHardwareIOBindingName)
      End If
    End Sub

    Protected Overrides Sub UpdateConfigurationAfterSignalInterpretationChanged(oldValue As Object)
      MyBase.UpdateConfigurationAfterSignalInterpretationChanged(oldValue)
      ' The signal interpretation can change the object type, which feeds the objectType format
      ' parameter, so the binding is rebuilt.
      Me.TryRefreshBinding(BacnetHardwareIOBindingName)
    End Sub

    Protected Overrides Sub UpdateDefaultRange(action As ConfigurationAction)
      Dim effectiveAction As ConfigurationAction = action
      ' ShortTimer and LongTimer interpretations, or CheckOutOfRange being false, force Reset even
      ' when Assign was requested, so Default then carries no range attribute.
      If (New IP.BacnetIPInputSignalInterpretation() {BacnetIPInputSignalInterpretation.ShortTimer, BacnetIPInputSignalInterpretation.LongTimer}.Contains(Me.SignalInterpretation.Value)) OrElse Not Me.CheckOutOfRange.Value Then
        '   do not add if no out of range is defined in the configuration, or if range should not be used
        effectiveAction = ConfigurationAction.Reset
      End If
      ' Attribute changes are queued on the batch updater and grouped in one scope that is
      ' released at End Using.
      Using batchUpdateScope = PropertyAttributeBatchUpdateScope.Acquire(Me)
        If effectiveAction = ConfigurationAction.Assign Then
          ' The range spans Minimum to Maximum converted to Double, for example 0 to 100 becomes a
          ' RangeAttribute(0.0, 100.0, True).
          batchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.Default, New RangeAttribute(CDbl(Me.Minimum.Value), CDbl(Me.Maximum.Value), True))
        Else
          ' The removal targets whatever RangeAttribute Default currently has.
          batchUpdateScope.BatchUpdater.QueuePropertyAttributeRemoval(Me.Default, Me.Default.GetAttribute(Of RangeAttribute)())
        End If
      End Using
    End Sub

#End Region

#Region "IIdentityKeyProvider Implementation"

    ''' <summary>
    ''' The family is the name of BacnetIPObjectResource rather than this class, so identity keys
    ''' are grouped with that base family.
    ''' </summary>
    Public ReadOnly Property IdentityFamily As String Implements IIdentityKeyDriven.IdentityFamily
      Get
        Return GetType(BacnetIPObjectResource).Name
      End Get
    End Property

    ''' <inheritdoc/>
    Private Function GetKey() As String Implements IIdentityKeyProvider.GetKey
      Return Me.GetResourceIdentityKey()
    End Function

    ''' <inheritdoc/>
    Private Sub ValidateKey() Implements IIdentityKeyDriven.ValidateKey
      Me.ValidateResourceIdentityKey()
    End Sub

    ''' <inheritdoc/>
    Private Function GetKeySiblings() As List(Of IIdentityKeyDriven) Implements IIdentityKeyDriven.GetKeySiblings
      Return Me.GetResourceIdentityKeySiblings()
    End Function

#End Region

#Region "IObjectPropertyContainerIdentityKeyDriven Implementation"

    Private Function GetKeyRelatedProperties() As List(Of ObjectProperty) Implements IObjectPropertyContainerIdentityKeyDriven.GetKeyRelatedProperties
      Return Me.GetResourceIdentityKeyRelatedProperties()
    End Function

#End Region

#Region "ICustomTrendLogIdProvider Implementation"

    ''' <summary>
    ''' The trend log offset for this resource is the fixed value 100000.
    ''' </summary>
    Public Function GetResourceTrendLogOffset() As Integer Implements ICustomTrendLogIdProvider.GetResourceTrendLogOffset
      Return 100000
    End Function

    Public Overrides Function GetTrendLogRecords() As List(Of ITrendLogRecord)
      ' A null trend log resource makes ?. yield Nothing and falls back to an empty list.
      ' DirectCast throws if the resource is some other type.
      Return If(DirectCast(Me.GetTrendLogResource(), BacnetIPObjectResource)?.GetTrendLogRecords(), New List(Of ITrendLogRecord))
    End Function

#End Region

#Region "IConfigurableResource Implementation"

    ''' <inheritdoc/>
    Public Overloads Function ProvideWriteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideWriteRequests
      ' Each Provide*Requests method returns at most one device configuration request, and an
      ' empty list when the creator returns Nothing.
      Dim requests = New List(Of IP2ConfigurationRequest)()
      '   add global device configuration request
      Dim configurationRequest As IP2ConfigurationRequest = Me.CreateDeviceConfigurationWriteRequest()
      If configurationRequest IsNot Nothing Then
        requests.Add(configurationRequest)
      End If
      Return requests
    End Function

    ''' <inheritdoc/>
    Public Overloads Function ProvideReadRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideReadRequests
      Dim requests = New List(Of IP2ConfigurationRequest)()
      '   add global device configuration request
      Dim configurationRequest As IP2ConfigurationRequest = Me.CreateDeviceConfigurationReadRequest()
      If configurationRequest IsNot Nothing Then
        requests.Add(configurationRequest)
      End If
      Return requests
    End Function

    ''' <inheritdoc/>
    Public Overloads Function ProvideDeleteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideDeleteRequests
      Dim requests = New List(Of IP2ConfigurationRequest)()
      '   add global device configuration request
      Dim configurationRequest As IP2ConfigurationRequest = Me.CreateDeviceConfigurationDeleteRequest()
      If configurationRequest IsNot Nothing Then
        requests.Add(configurationRequest)
      End If
      Return requests
    End Function

#End Region

#Region "Gfx Configuration APIs"

    Private ReadOnly Property Id As String Implements IGfxConfigurableObject.Id
      Get
        Return Me.GetResourceConfigurationId()
      End Get
    End Property

    Public Function GetHardwareId() As String
      ' Index is zero-based and the id wraps at 100. Index 0 gives "1", index 98 gives "99", index
      ' 99 gives "0", and index 150 gives "51".
      Return CStr((Me.Index + 1) Mod 100)
    End Function

#End Region

#Region "IComponentFormatParameterProvider Implementation"

    ''' <inheritdoc/>
    Private ReadOnly Property FormatParameters As Dictionary(Of String, ComponentFormatParameter) Implements IComponentFormatParameterProvider.FormatParameters
      Get
        ' The base dictionary is extended in place; Dictionary.Add throws if a key such as
        ' "hardwareId" is already present.
        Dim parameters As Dictionary(Of String, ComponentFormatParameter) = Me.GetComponentFormatParameters()

        parameters.Add("hardwareId", New ComponentFormatParameter(Me.GetFormatParameterHardwareId(), Me.GetPatternFormatParameterHardwareId()))
        parameters.Add("moduleId", New ComponentFormatParameter(CStr(Me.GetModuleNumber()), Me.GetPatternFormatParameterModuleId()))
        parameters.Add("objectType", New ComponentFormatParameter(Me.GetFormatParameterObjectType(), Me.GetPatternFormatParameterObjectType()))

        ' When no binding is registered the ?. chain passes Nothing as the binding id.
        parameters.Add("bacnetIOBindingId", New ComponentFormatParameter(BindingManager.GetBinding(BacnetHardwareIOBindingName)?.Id.Value))

        Return parameters
      End Get
    End Property

    Private Function GetFormatParameterHardwareId() As String
      Return Me.GetHardwareId()
    End Function

    Private Function GetFormatParameterObjectType() As String
      Dim objectTypeString As String
      ' Only binary, analog and multi-state inputs map to a path segment; any other type throws,
      ' which makes FormatParameters throw too.
      Select Case Me.ObjectType
        Case Network.Data.Bacnet.ObjectType.BinaryInput
          objectTypeString = "binary-inputs"
        Case Network.Data.Bacnet.ObjectType.AnalogInput
          objectTypeString = "analog-inputs"
        Case Network.Data.Bacnet.ObjectType.MultiStateInput
          objectTypeString = "multi-state-inputs"
        Case Else
          Throw New InvalidOperationException($"Unsupported {NameOf(BacnetIPObjectResource.ObjectType)}: {Me.ObjectType}")
      End Select
      Return objectTypeString
    End Function

    Private Function GetPatternFormatParameterHardwareId() As String
      ' These patterns are regex named groups matching the values produced above, so URIs can be
      ' parsed back into parameters. Hardware and module ids match digits only.
      Return "(?<hardwareId>\d+)"
    End Function

    Private Function GetPatternFormatParameterModuleId() As String
      Return "(?<moduleId>\d+)"
    End Function

    Private Function GetPatternFormatParameterObjectType() As String
      ' Expands to "(?<objectType>multi-state-inputs|binary-inputs|analog-inputs)", the same three
      ' strings GetFormatParameterObjectType can return.
      Return $"(?<objectType>{String.Join("|", {"multi-state-inputs", "binary-inputs", "analog-inputs"})})"
    End Function

#End Region

#Region "Binding setup"

    Public Sub SetupBacnetHardwareIOBinding(binding As ControlElementBinding)
      ' Element A is the BACnet object and element B the hardware IO, so FromBToA initializes the
      ' BACnet side from the hardware IO.
      binding.InitDirection.Value = BindingSynchronizationDirection.FromBToA
      binding.ElementA.Value = Me.GetBacnetBindingPath()
      binding.ElementB.Value = Me.GetHardwareIOBindingPath()
      binding.SyncAToB.Value = Me.GetBacnetToHardwareIOSynchronization()
      binding.SyncBToA.Value = Me.GetHardwareIOToBacnetSynchronization()
    End Sub

    Private Function GetBacnetBindingPath() As String
      ' Both paths resolve a named component request and substitute this resource's format
      ' parameters into its URI template before making it absolute.
      Dim bacnetComponent = DeviceRestComponent.GetComponentRequestFromObject(Me.DevicePlatform, Me, "WriteBacnet")
      Return DeviceRestComponent.MakeAbsoluteUri(DeviceRestComponent.FormatParameters(bacnetComponent.Uri, Me.FormatParameters))
    End Function

    Private Function GetHardwareIOBindingPath() As String
      Dim hardwareIOComponent = DeviceRestComponent.GetComponentRequestFromObject(Me.DevicePlatform, Me, "WriteHardwareIO")
      Return DeviceRestComponent.MakeAbsoluteUri(DeviceRestComponent.FormatParameters(hardwareIOComponent.Uri, Me.FormatParameters))
    End Function

    ''' <summary>
    ''' The BACnet-to-hardware direction syncs the value and out-of-service state on each change.
    ''' </summary>
    Private Function GetBacnetToHardwareIOSynchronization() As ControlElementSynchronization
      Dim onChangeTrigger As New BindingSynchronizationOnChangeTrigger()
      Dim synchronization = New ControlElementSynchronization()
      synchronization.Options.Value.SyncValue.Value = True
      synchronization.Options.Value.SyncOutOfService.Value = True
      synchronization.Triggers.Value.Add(onChangeTrigger)
      Return synchronization
    End Function

    ''' <summary>
    ''' Configured the same as the opposite direction, so both sides sync value and out-of-service
    ''' state on change.
    ''' </summary>
    Private Function GetHardwareIOToBacnetSynchronization() As ControlElementSynchronization
      Dim onChangeTrigger As New BindingSynchronizationOnChangeTrigger()
      Dim synchronization = New ControlElementSynchronization()
      synchronization.Options.Value.SyncValue.Value = True
      synchronization.Options.Value.SyncOutOfService.Value = True
      synchronization.Triggers.Value.Add(onChangeTrigger)

      Return synchronization
    End Function

#End Region

#Region "IBindingOwner Implementation"

    Private ReadOnly Property Guid As String Implements IBindingOwner.Guid
      Get
        Return m_BindingOwnerGuid
      End Get
    End Property

    ''' <summary>
    ''' Only the BacnetHardwareIO name is accepted; any other name throws ArgumentException.
    ''' </summary>
    Private Sub RegisterBinding(name As String)
      Select Case name
        Case BacnetHardwareIOBindingName
          ' The manager is given the binding type and SetupBacnetHardwareIOBinding as the callback
          ' that fills in its paths and synchronizations.
          Me.BindingManager.RegisterBinding(BacnetHardwareIOBindingName, GetType(ControlElementBinding), AddressOf SetupBacnetHardwareIOBinding)
        Case Else
          Throw New ArgumentException($"Unsupported binding name: {name}")
      End Select
    End Sub

    Private Function HasBinding(name As String) As Boolean
      Return Me.BindingManager.HasBinding(name)
    End Function

    ''' <summary>
    ''' Registration has to come before SetupBinding so the manager has the named binding and its
    ''' setup callback to apply.
    ''' </summary>
    Private Sub RefreshBinding(name As String)
      Me.RegisterBinding(name)
      Me.BindingManager.SetupBinding(name)
    End Sub

    ''' <summary>
    ''' Returns False without touching the binding during deserialization or when GetModuleResource
    ''' returns Nothing; the callers in this class ignore the result.
    ''' </summary>
    Private Function TryRefreshBinding(name As String)
      If Me.InDeserializationProcess Then
        Return False
      End If
      If GetModuleResource() Is Nothing Then
        Return False
      End If
      RefreshBinding(name)
      Return True
    End Function

#End Region

#Region "IIP2RuntimeObjectsProvider Implementation"

    ''' <inheritdoc/>
    Private Function ProvideRuntimeObjects() As IP2RuntimeObjectCollection Implements IIP2RuntimeObjectsProvider.ProvideRuntimeObjects
      ' The collection holds one HardwareInput runtime object built from the WriteHardwareIO
      ' request, the same component used for the binding's hardware side.
      Return New IP2RuntimeObjectCollection({
          Me.CreateRuntimeObjectFromRequest(IP2RuntimeObjectType.HardwareInput, "WriteHardwareIO")})
    End Function

#End Region

#Region "IIP2BindingUriProvider Implementation"

    ''' <inheritdoc/>
    Private Function GetBindingAbsoluteUri() As String Implements IIP2BindingUriProvider.GetBindingAbsoluteUri
      ' The binding URI points to the hardware IO component, which is element B of the binding.
      Return Me.GetComponentRequestAbsoluteUri("WriteHardwareIO")
    End Function

#End Region

#Region "IIP2FavoriteUriProvider Implementation"

    ''' <inheritdoc/>
    Private Function GetFavoriteAbsoluteUri() As String Implements IIP2FavoriteUriProvider.GetFavoriteAbsoluteUri
      ' The favorite URI points to the BACnet component, which is element A of the binding.
      Return Me.GetComponentRequestAbsoluteUri("WriteBacnet")
    End Function

#End Region

  End Class

End Namespace
