' Models one hardware output point of an IO module on the IP2 platform, on top of the BACnet IP
' hardware output resource. It keeps a single binding named BacnetHardwareIO that couples the
' point's BACnet write endpoint (element A) with its hardware IO write endpoint (element B). Both
' endpoint URIs are built from the "WriteBacnet" and "WriteHardwareIO" component request
' templates, filled with format parameters such as hardware id, module number, object type and the
' binding's own id. The binding is registered and set up again after resource setup, after an
' index change, after a signal type change and when a single-ownership relation from an
' IP2BacnetIOModuleResource is added, but only outside deserialization and once a module resource
' is found. The binding owner GUID is created in each constructor and replaced on deserialization
' by a stored non-empty value, and bindings are unregistered before the base delete runs.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP2.Resource.Extensions
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.Identity
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization
Namespace Configuration.IP2

    ''' <summary>
    ''' The JSON writer and reader attributes name the hardware output Gfx synchronization types,
    ''' and the package requirements list both the BACnet and the extension IO module packages,
    ''' where the IO module resource lists only the latter.
    ''' </summary>
    <Serializable>
    <PlatformInheritedSurrogate>
    <IP2DevicePackageRequirement("com.braretix.dcaf.bacnet")>
    <IP2DevicePackageRequirement("com.braretix.dcaf.extensioniomodule")>
    <ResourceBlockInfo(GetType(Shapes.Blocks.IP2.IP2BacnetHardwareOutput))>
    <PlatformResource(GetType(IP2Platform))>
    <[Shared].ObjectWrite.Json.ObjectJsonWriter(GetType(Synchronization.IP2HardwareOutputResourceGfxJsonWriter))>
    <[Shared].ObjectRead.Json.ObjectJsonReader(GetType(Synchronization.IP2HardwareOutputResourceGfxJsonReader))>
    Public Class IP2BacnetHardwareOutputResource

        Inherits BacnetIPHardwareOutputResource

        Implements IIP2Resource
        Implements ICustomTrendLogIdProvider
        Implements IObjectPropertyContainerIdentityKeyDriven
        Implements IBindingOwner
        Implements IIP2RuntimeObjectsProvider
        Implements IIP2BindingUriProvider
        Implements IIP2FavoriteUriProvider

        ''' <summary>
        ''' This is the only name RegisterBinding accepts, and it is also the key used to look up
        ''' the binding id for the "bacnetIOBindingId" format parameter.
        ''' </summary>
        Public Const BacnetHardwareIOBindingName As String = "BacnetHardwareIO"

        ''' <summary>
        ''' The formatter does not store this field itself; GetObjectData writes it explicitly under
        ''' "m_BindingOwnerGuid" so the owner identity survives a round trip, while the manager is
        ''' rebuilt in each constructor.
        ''' </summary>
        <NonSerialized>
        Private m_BindingOwnerGuid As String

        <NonSerialized>
        Private m_BindingManager As IP2ResourceBindingManager

        ''' <summary>
        ''' The field initializer runs in both constructors, so every instance, a deserialized one
        ''' included, gets a new handler that uses the hardware output change analyzer; the handler
        ''' itself is never restored from stored data.
        ''' </summary>
        <NonSerialized>
        Private m_ConfigurationDataHandler As IP2ResourceConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of ChangeDetection.IP2HardwareOutputGfxConfigurationAnalyzer)(Me)

        ''' <summary>
        ''' Both constructors end by creating the GUID and the binding manager, so BindingManager is
        ''' set as soon as construction finishes.
        ''' </summary>
        Public Sub New(index As Integer)
            MyBase.New(index)
            Me.InitializeBindingManager()
        End Sub

        Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitializeBindingManager()
        End Sub

        ''' <summary>
        ''' A new GUID is generated on every call; for a deserialized instance, SetObjectData
        ''' replaces it only when the stored value is non-empty.
        ''' </summary>
        Private Sub InitializeBindingManager()
            Me.m_BindingOwnerGuid = IP2BindingManagementResource.GenerateBindingOwnerGuid()
            Me.m_BindingManager = New IP2ResourceBindingManager(Me)
        End Sub

        ''' <summary>
        ''' Overridden only to attach the identity-key attribute; the getter returns the base value
        ''' unchanged.
        ''' </summary>
        <IdentityKeyRelatedProperty(True)>
        Public Overrides ReadOnly Property ObjectName As ReflectionMemberProperty(Of String)
            Get
                Return MyBase.ObjectName
            End Get
        End Property

        ''' <summary>
        ''' This override and the three timing overrides below only tag the base properties as
        ''' network configuration values; the values themselves are passed through.
        ''' </summary>
        <ValueRepresentation(ValueRepresentation.NetworkConfigValue)>
        Public Overrides ReadOnly Property MinimumOnTime As Network.Data.PropertyWithUnits(Of Integer)
            Get
                Return MyBase.MinimumOnTime
            End Get
        End Property

        <ValueRepresentation(ValueRepresentation.NetworkConfigValue)>
        Public Overrides ReadOnly Property MinimumOffTime As Network.Data.PropertyWithUnits(Of Integer)
            Get
                Return MyBase.MinimumOffTime
            End Get
        End Property

        <ValueRepresentation(ValueRepresentation.NetworkConfigValue)>
        Public Overrides ReadOnly Property CovPeriod As Network.Data.PropertyWithUnits(Of Integer)
            Get
                Return MyBase.CovPeriod
            End Get
        End Property

        <ValueRepresentation(ValueRepresentation.NetworkConfigValue)>
        Public Overrides ReadOnly Property CovMinSendTime As Network.Data.PropertyWithUnits(Of Integer)
            Get
                Return MyBase.CovMinSendTime
            End Get
        End Property

        ''' <summary>
        ''' Hidden from property browsers; the value is the base value unchanged.
        ''' </summary>
        <ComponentModel.Browsable(False)>
        Public Overrides ReadOnly Property Tags As GenericProperty(Of ObjectPropertyContainerCollection(Of TagComponent))
            Get
                Return MyBase.Tags
            End Get
        End Property

        ''' <summary>
        ''' The family is named after BacnetIPObjectResource rather than after this type, so this
        ''' resource's keys fall in that family.
        ''' </summary>
        Public ReadOnly Property IdentityFamily As String Implements IIdentityKeyProvider.IdentityFamily
            Get
                Return GetType(BacnetIPObjectResource).Name
            End Get
        End Property

        Private ReadOnly Property IComponentFormatParameterProvider_FormatParameters As Dictionary(Of String, DeviceTemplates.ComponentFormatParameter) Implements DeviceTemplates.IComponentFormatParameterProvider.FormatParameters
            Get
                ' Dictionary.Add throws ArgumentException on a duplicate key, so the base
                ' parameters must not already hold any of the four keys added here.
                Dim formatParameters = Me.GetComponentFormatParameters()
                formatParameters.Add("hardwareId", New DeviceTemplates.ComponentFormatParameter(Me.GetFormatParameterHardwareId(), Me.GetPatternFormatParameterHardwareId()))
                formatParameters.Add("moduleId", New DeviceTemplates.ComponentFormatParameter(Me.GetModuleNumber, Me.GetPatternFormatParameterModuleId()))
                ' GetFormatParameterObjectType throws InvalidOperationException for object types
                ' other than binary or analog output, which makes reading this whole property
                ' throw.
                formatParameters.Add("objectType", New DeviceTemplates.ComponentFormatParameter(Me.GetFormatParameterObjectType(), Me.GetPatternFormatParameterObjectType()))
                ' When GetBinding returns Nothing, for example before the binding is registered,
                ' the null-conditional passes Nothing as the value instead of throwing.
                formatParameters.Add("bacnetIOBindingId", New DeviceTemplates.ComponentFormatParameter(Me.BindingManager.GetBinding(BacnetHardwareIOBindingName)?.Id.Value))
                Return formatParameters
            End Get
        End Property

        Private ReadOnly Property IGfxConfigurableObject_Id As String Implements IGfxConfigurableObject.Id
            Get
                Return Me.GetResourceConfigurationId()
            End Get
        End Property

        ''' <summary>
        ''' Returns the GUID set by InitializeBindingManager or, later, by SetObjectData; nothing
        ''' else in this class changes it.
        ''' </summary>
        Private ReadOnly Property IBindingOwner_Guid As String Implements IBindingOwner.Guid
            Get
                Return Me.m_BindingOwnerGuid
            End Get
        End Property

        ReadOnly Property BindingManager As IP2ResourceBindingManager
            Get
                Return Me.m_BindingManager
            End Get
        End Property

        Public ReadOnly Property ConfigurationDataHandler As IP2ResourceConfigurationDataHandler Implements IIP2ResourceConfigurationDataHandlerProvider.ConfigurationDataHandler
            Get
                Return Me.m_ConfigurationDataHandler
            End Get
        End Property

        ''' <summary>
        ''' The refresh runs after the base setup has finished; TryRefreshBinding does nothing here
        ''' while no module resource is found.
        ''' </summary>
        Protected Overrides Sub InternalSetupResource()
            MyBase.InternalSetupResource()

            Me.TryRefreshBinding(BacnetHardwareIOBindingName)
        End Sub

        ''' <summary>
        ''' Bindings are unregistered first, while the resource still exists, and only then does the
        ''' base deletion run.
        ''' </summary>
        Public Overrides Sub [Delete]()
            Me.BindingManager.UnregisterBindings()
            MyBase.Delete()
        End Sub

        ''' <summary>
        ''' The key written here must match the one SetObjectData reads, or the owner GUID is lost
        ''' on reload.
        ''' </summary>
        Protected Overrides Sub GetObjectData(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)
            info.AddValue("m_BindingOwnerGuid", Me.m_BindingOwnerGuid)
        End Sub

        Protected Overrides Sub SetObjectData(info As Runtime.Serialization.SerializationInfo)
            MyBase.SetObjectData(info)

            Dim bindingOwnerGuid As String = Nothing
            ' A missing entry yields String.Empty; a missing or empty value keeps the GUID from
            ' the constructor, so data saved without the key gets a new owner GUID.
            SerializationTools.TryGetElementInSerializationInfo(info, "m_BindingOwnerGuid", bindingOwnerGuid, String.Empty)
            If Not String.IsNullOrEmpty(bindingOwnerGuid) Then
                Me.m_BindingOwnerGuid = bindingOwnerGuid
            End If
        End Sub

        ''' <summary>
        ''' The hardware id, (Index + 1) Mod 100, is one of the parameters substituted into the
        ''' binding URIs, so an index change rebuilds the binding.
        ''' </summary>
        Protected Overrides Sub OnIndexChanged(oldIndex As Integer, newIndex As Integer)
            MyBase.OnIndexChanged(oldIndex, newIndex)

            Me.TryRefreshBinding(BacnetHardwareIOBindingName)
        End Sub

        Protected Overrides Sub NotifyRelationAdded(relation As ResourceRelationship)
            MyBase.NotifyRelationAdded(relation)

            ' Only a single-ownership relation from an IP2BacnetIOModuleResource triggers the
            ' refresh; every other relation reaches only the base handler.
            If TypeOf relation.FromResource Is IP2BacnetIOModuleResource AndAlso relation.Type = ResourceRelationshipType.SingleOwnership Then
                Me.TryRefreshBinding(BacnetHardwareIOBindingName)
            End If
        End Sub

        ''' <summary>
        ''' The binding is rebuilt after the base has updated the configuration for the new signal
        ''' type.
        ''' </summary>
        Protected Overrides Sub UpdateConfigurationAfterSignalTypeChanged()
            MyBase.UpdateConfigurationAfterSignalTypeChanged()

            Me.TryRefreshBinding(BacnetHardwareIOBindingName)
        End Sub

        Private Function GetKey() As String Implements IIdentityKeyProvider.GetKey
            Return Me.GetResourceIdentityKey()
        End Function

        Private Sub ValidateKey() Implements IIdentityKeyDriven.ValidateKey
            Me.ValidateResourceIdentityKey()
        End Sub

        Private Function GetKeySiblings() As List(Of IIdentityKeyDriven) Implements IIdentityKeyDriven.GetKeySiblings
            Return Me.GetResourceIdentityKeySiblings()
        End Function

        Private Function GetKeyRelatedProperties() As List(Of ObjectProperty) Implements IObjectPropertyContainerIdentityKeyDriven.GetKeyRelatedProperties
            Return Me.GetResourceIdentityKeyRelatedProperties()
        End Function

        ''' <summary>
        ''' Returns the same constant for every instance, whatever its index or module.
        ''' </summary>
        Public Function GetResourceTrendLogOffset() As Integer Implements ICustomTrendLogIdProvider.GetResourceTrendLogOffset
            Const IO_MODULES_TREND_LOG_OFFSET As Integer = 200000
            Return IO_MODULES_TREND_LOG_OFFSET
        End Function

        ''' <summary>
        ''' DirectCast throws if the trend log resource is of another type; a Nothing resource
        ''' yields an empty list instead.
        ''' </summary>
        Public Overrides Function GetTrendLogRecords() As List(Of Platforms.IP.ITrendLogRecord)
            Dim trendLogResource = DirectCast(Me.GetTrendLogResource(), BacnetIPObjectResource)
            Return If(trendLogResource?.GetTrendLogRecords(),
                New List(Of Platforms.IP.ITrendLogRecord)())
        End Function

        ''' <summary>
        ''' This provider and the two below each return either an empty list or a list of exactly
        ''' one request, and never Nothing.
        ''' </summary>
        Public Function ProvideWriteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2ConfigurationRequestProvider.ProvideWriteRequests
            Dim writeRequests = New List(Of IP2ConfigurationRequest)()

            Dim writeRequest = Me.CreateDeviceConfigurationWriteRequest()
            If writeRequest IsNot Nothing Then
                writeRequests.Add(writeRequest)
            End If

            Return writeRequests
        End Function

        Public Function ProvideReadRequests() As List(Of IP2ConfigurationRequest) Implements IIP2ConfigurationRequestProvider.ProvideReadRequests
            Dim readRequests = New List(Of IP2ConfigurationRequest)()

            Dim readRequest = Me.CreateDeviceConfigurationReadRequest()
            If readRequest IsNot Nothing Then
                readRequests.Add(readRequest)
            End If

            Return readRequests
        End Function

        Public Function ProvideDeleteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2ConfigurationRequestProvider.ProvideDeleteRequests
            Dim deleteRequests = New List(Of IP2ConfigurationRequest)()

            Dim deleteRequest = Me.CreateDeviceConfigurationDeleteRequest()
            If deleteRequest IsNot Nothing Then
                deleteRequests.Add(deleteRequest)
            End If

            Return deleteRequests
        End Function

        ''' <summary>
        ''' Worked example: Index 0 gives "1", Index 98 gives "99" and Index 99 wraps to "0", so ids
        ''' repeat every 100 indices.
        ''' </summary>
        Public Function GetHardwareId() As String
            Const MODULO_VALUE = 100
            Return ((Me.Index + 1) Mod MODULO_VALUE).ToString()
        End Function

        Private Function GetFormatParameterHardwareId() As String
            Return Me.GetHardwareId()
        End Function

        ''' <summary>
        ''' Maps the object type to the path segment used as the objectType format parameter; any
        ''' other type throws.
        ''' </summary>
        Private Function GetFormatParameterObjectType() As String
            Select Case Me.ObjectType
                Case ObjectType.BinaryOutput
                    Return "binary-outputs"
                Case ObjectType.AnalogOutput
                    Return "analog-outputs"
                Case Else
                    Throw New InvalidOperationException($"Unsupported {NameOf(ObjectType)}: {Me.ObjectType}")
            End Select
        End Function

        ''' <summary>
        ''' Each pattern is a named-group regex paired with its parameter value; the hardware and
        ''' module ids match one or more digits.
        ''' </summary>
        Private Function GetPatternFormatParameterHardwareId() As String
            Return "(?<hardwareId>\d+)"
        End Function

        Private Function GetPatternFormatParameterModuleId() As String
            Return "(?<moduleId>\d+)"
        End Function

        ''' <summary>
        ''' Builds "(?&lt;objectType&gt;binary-outputs|analog-outputs)", which matches exactly the
        ''' two values GetFormatParameterObjectType can return.
        ''' </summary>
        Private Function GetPatternFormatParameterObjectType() As String
            Return $"(?<objectType>{String.Join("|", "binary-outputs", "analog-outputs")})"
        End Function

        ''' <summary>
        ''' This is the setup delegate handed to the binding manager in RegisterBinding; it fills
        ''' all five binding settings from the resource's current state.
        ''' </summary>
        Public Sub SetupBacnetHardwareIOBinding(binding As ControlElementBinding)
            ' Initial synchronization runs from element A, the BACnet endpoint, to element B, the
            ' hardware IO endpoint.
            binding.InitDirection.Value = BindingSynchronizationDirection.FromAToB
            binding.ElementA.Value = Me.GetBacnetBindingPath()
            binding.ElementB.Value = Me.GetHardwareIOBindingPath()
            binding.SyncAToB.Value = Me.GetBacnetToHardwareIOSynchronization()
            binding.SyncBToA.Value = Me.GetHardwareIOToBacnetSynchronization()
        End Sub

        ''' <summary>
        ''' Takes the URI of the named request template for this device platform, substitutes the
        ''' format parameters and makes the result absolute; GetHardwareIOBindingPath does the same
        ''' for "WriteHardwareIO".
        ''' </summary>
        Private Function GetBacnetBindingPath() As String
            Return DeviceTemplates.DeviceRestComponent.MakeAbsoluteUri(
                DeviceTemplates.DeviceRestComponent.FormatParameters(
                    DeviceTemplates.DeviceRestComponent.GetComponentRequestFromObject(Me.DevicePlatform, Me, "WriteBacnet").Uri,
                    Me.IComponentFormatParameterProvider_FormatParameters))
        End Function

        Private Function GetHardwareIOBindingPath() As String
            Return DeviceTemplates.DeviceRestComponent.MakeAbsoluteUri(
                DeviceTemplates.DeviceRestComponent.FormatParameters(
                    DeviceTemplates.DeviceRestComponent.GetComponentRequestFromObject(Me.DevicePlatform, Me, "WriteHardwareIO").Uri,
                    Me.IComponentFormatParameterProvider_FormatParameters))
        End Function

        ''' <summary>
        ''' Both directions are configured identically, with an on-change trigger and with
        ''' priorities and out-of-service state synchronized; each call creates new objects, so the
        ''' two directions share no instances.
        ''' </summary>
        Private Function GetBacnetToHardwareIOSynchronization() As ControlElementSynchronization
            Dim trigger = New BindingSynchronizationOnChangeTrigger()

            Dim synchronization = New ControlElementSynchronization()
            synchronization.Options.Value.SyncPriorities.Value = True
            synchronization.Options.Value.SyncOutOfService.Value = True
            synchronization.Triggers.Value.Add(trigger)

            Return synchronization
        End Function

        Private Function GetHardwareIOToBacnetSynchronization() As ControlElementSynchronization
            Dim trigger = New BindingSynchronizationOnChangeTrigger()

            Dim synchronization = New ControlElementSynchronization()
            synchronization.Options.Value.SyncPriorities.Value = True
            synchronization.Options.Value.SyncOutOfService.Value = True
            synchronization.Triggers.Value.Add(trigger)

            Return synchronization
        End Function

        ''' <summary>
        ''' Throws ArgumentException for any name other than BacnetHardwareIOBindingName.
        ''' </summary>
        Private Sub RegisterBinding(name As String)
            Select Case name
                Case BacnetHardwareIOBindingName
                    Me.BindingManager.RegisterBinding(BacnetHardwareIOBindingName, GetType(ControlElementBinding), AddressOf Me.SetupBacnetHardwareIOBinding)
                Case Else
                    Throw New ArgumentException($"Unsupported binding name: {name}")
            End Select
        End Sub

        Private Function HasBinding(name As String) As Boolean
            Return Me.BindingManager.HasBinding(name)
        End Function

        ''' <summary>
        ''' Registration comes first, so SetupBinding is always called with a name that was just
        ''' registered with the manager.
        ''' </summary>
        Private Sub RefreshBinding(name As String)
            Me.RegisterBinding(name)
            Me.BindingManager.SetupBinding(name)
        End Sub

        ''' <summary>
        ''' Returns False without touching the binding while deserializing or while no module
        ''' resource is found; otherwise it refreshes and returns True. The callers in this class
        ''' ignore the result.
        ''' </summary>
        Private Function TryRefreshBinding(name As String)
            If Me.InDeserializationProcess Then
                Return False
            End If

            If Me.GetModuleResource() Is Nothing Then
                Return False
            End If

            Me.RefreshBinding(name)

            Return True
        End Function

        ''' <summary>
        ''' Exposes exactly one runtime object, a HardwareOutput built from the "WriteHardwareIO"
        ''' request.
        ''' </summary>
        Private Function ProvideRuntimeObjects() As IP2RuntimeObjectCollection Implements IIP2RuntimeObjectsProvider.ProvideRuntimeObjects
            Return New IP2RuntimeObjectCollection({Me.CreateRuntimeObjectFromRequest(IP2RuntimeObjectType.HardwareOutput, "WriteHardwareIO")})
        End Function

        ''' <summary>
        ''' Binding URIs point at the hardware IO endpoint and favorite URIs at the BACnet endpoint,
        ''' matching elements B and A of SetupBacnetHardwareIOBinding.
        ''' </summary>
        Private Function GetBindingAbsoluteUri() As String Implements IIP2BindingUriProvider.GetBindingAbsoluteUri
            Return Me.GetComponentRequestAbsoluteUri("WriteHardwareIO")
        End Function

        Private Function GetFavoriteAbsoluteUri() As String Implements IIP2FavoriteUriProvider.GetFavoriteAbsoluteUri
            Return Me.GetComponentRequestAbsoluteUri("WriteBacnet")
        End Function

    End Class

End Namespace
