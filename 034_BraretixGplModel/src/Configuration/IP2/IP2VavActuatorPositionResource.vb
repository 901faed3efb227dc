' Models an IP2 VAV actuator position resource on top of the BACnet IP actuator position resource,
' adding a binding between its BACnet endpoint and its hardware IO endpoint, device configuration
' requests, identity hooks and URI format parameters. Both constructors build a configuration data
' handler and then a binding manager that registers one binding, BacnetHardwareIO, with a setup
' callback. InternalSetupResource refreshes that binding unless deserialization is in progress,
' and Delete unregisters all bindings before the base delete. The binding owner GUID is generated
' at construction and replaced in SetObjectData when a stored non-empty value is found. The format
' parameters fill the "WriteBacnet" and "WriteHardwareIO" request templates used for binding
' paths, runtime objects and backup URIs.
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP2.Resource.Extensions
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Gpl.Model.Shapes.Blocks.IP2
Imports Braretix.Network.Data
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Identity
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization

Namespace Configuration.IP2
    <Serializable()>
    <PlatformInheritedSurrogate()>
    <IP2DevicePackageRequirement("com.braretix.dcaf.bacnet")>
    <IP2DevicePackageRequirement("com.braretix.dcaf.extensioniomodule")>
    <PlatformResource(GetType(IP2Platform))>
    <ResourceBlockInfo(GetType(IP2VavInternalActuator))>
    <ObjectJsonWriter(GetType(IP2VavActuatorPositionResourceGfxJsonWriter))>
    <ObjectJsonReader(GetType(IP2VavActuatorPositionResourceGfxJsonReader))>
    Public Class IP2VavActuatorPositionResource
        Inherits BacnetIPVavActuatorPositionResource
        Implements IIP2Resource, ICustomTrendLogIdProvider, IObjectPropertyContainerIdentityKeyDriven, IBindingOwner, IIP2RuntimeObjectsProvider, IIP2BindingUriProvider, IIP2FavoriteUriProvider

        ''' <summary>
        ''' Single key used to register, refresh and look up the binding, and to read its id into
        ''' the bacnetIOBindingId format parameter.
        ''' </summary>
        Public Const BacnetHardwareIOBindingName As String = "BacnetHardwareIO"

        ''' <summary>
        ''' Not part of default serialization but written and read by hand in GetObjectData and
        ''' SetObjectData under the key "m_BindingOwnerGuid".
        ''' </summary>
        <NonSerialized()>
        Private m_BindingOwnerGuid As String
        ''' <summary>
        ''' Rebuilt by both constructors, because non-serialized fields are not restored on
        ''' deserialization.
        ''' </summary>
        <NonSerialized()>
        Private m_BindingManager As IP2ResourceBindingManager
        <NonSerialized()>
        Private m_ConfigurationDataHandler As IP2ResourceConfigurationDataHandler

#Region "Properties"

        ''' <summary>
        ''' Overridden only to attach the identity attribute; the value still comes from the base
        ''' property.
        ''' </summary>
        <IdentityKeyRelatedProperty(True)>
        Public Overrides ReadOnly Property ObjectName As ReflectionMemberProperty(Of String)
            Get
                Return MyBase.ObjectName
            End Get
        End Property

        ''' <summary>
        ''' Overridden only to change the value representation; the value is the base one.
        ''' </summary>
        <ValueRepresentation(ValueRepresentation.None)>
        Public Overrides ReadOnly Property CovPeriod As PropertyWithUnits(Of Integer)
            Get
                Return MyBase.CovPeriod
            End Get
        End Property

        <ValueRepresentation(ValueRepresentation.None)>
        Public Overrides ReadOnly Property CovMinSendTime As PropertyWithUnits(Of Integer)
            Get
                Return MyBase.CovMinSendTime
            End Get
        End Property

        ''' <summary>
        ''' Hides tags from the property browser without changing the stored value.
        ''' </summary>
        <ComponentModel.Browsable(False)>
        Public Overrides ReadOnly Property Tags As GenericProperty(Of ObjectPropertyContainerCollection(Of TagComponent))
            Get
                Return MyBase.Tags
            End Get
        End Property

#End Region

#Region "Interface Properties"

        ReadOnly Property IdentityFamily As String Implements IIdentityKeyDriven.IdentityFamily
            Get
                ' The family is the BacnetIPObjectResource type name, not this class name.
                Return GetType(BacnetIPObjectResource).Name
            End Get
        End Property

        Private ReadOnly Property FormatParameters As Dictionary(Of String, ComponentFormatParameter) Implements IComponentFormatParameterProvider.FormatParameters
            Get
                ' Four entries are added to the common parameters; Dictionary.Add throws if a key
                ' is already present in the returned dictionary.
                Dim parameters = Me.GetComponentFormatParameters()

                ' Each entry pairs a value getter with a regex whose named group has the same name
                ' as the key.
                parameters.Add("hardwareId", New ComponentFormatParameter(GetFormatParameterHardwareId, GetPatternFormatParameterHardwareId))
                parameters.Add("moduleId", New ComponentFormatParameter(GetModuleNumber, GetPatternFormatParameterModuleId))
                parameters.Add("objectType", New ComponentFormatParameter(GetFormatParameterObjectType, GetPatternFormatParameterObjectType))
                ' Has no pattern, and its value is Nothing when GetBinding finds no binding under
                ' the name.
                parameters.Add("bacnetIOBindingId", New ComponentFormatParameter(BindingManager.GetBinding(BacnetHardwareIOBindingName)?.Id.Value))

                Return parameters
            End Get
        End Property

        Private ReadOnly Property Id As String Implements IGfxConfigurableObject.Id
            Get
                Return Me.GetResourceConfigurationId()
            End Get
        End Property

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

        ReadOnly Property ConfigurationDataHandler As IP2ResourceConfigurationDataHandler Implements IIP2Resource.ConfigurationDataHandler
            Get
                Return m_ConfigurationDataHandler
            End Get
        End Property

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Order matters: the handler is created first, then InitializeBindingManager registers the
        ''' binding against this instance.
        ''' </summary>
        Public Sub New(index As Integer)
            MyBase.New(index)

            ' The handler is parameterized by the analyzer type used for change detection of this
            ' resource kind.
            m_ConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of ChangeDetection.IP2VavActuatorPositionGfxConfigurationAnalyzer)(Me)

            InitializeBindingManager()
        End Sub

#Region "Serialization"

        ''' <summary>
        ''' Repeats the index constructor's setup since handler, manager and GUID are all
        ''' non-serialized.
        ''' </summary>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)

            m_ConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of ChangeDetection.IP2VavActuatorPositionGfxConfigurationAnalyzer)(Me)

            InitializeBindingManager()
        End Sub

#End Region

#Region "Binding manager"

        Private Sub InitializeBindingManager()
            ' Always a new GUID here; SetObjectData may later replace it with the persisted one.
            m_BindingOwnerGuid = IP2BindingManagementResource.GenerateBindingOwnerGuid()
            m_BindingManager = New IP2ResourceBindingManager(Me)

            ' Registration only records the name, binding type and the callback that fills
            ' endpoints and sync rules; RefreshBinding asks the manager to set the binding up.
            m_BindingManager.RegisterBinding(BacnetHardwareIOBindingName, GetType(ControlElementBinding), AddressOf SetupBacnetHardwareIOBinding)
        End Sub

#End Region

#End Region

#Region "Methods"

        Protected Overrides Sub InternalSetupResource()
            MyBase.InternalSetupResource()

            ' Runs after the base setup so the binding is rebuilt with the resource's current
            ' state; skipped while deserializing.
            TryRefreshBinding(BacnetHardwareIOBindingName)
        End Sub

        Public Overrides Sub Delete()
            ' Bindings are removed before the base delete.
            BindingManager.UnregisterBindings()

            MyBase.Delete()
        End Sub

#Region "Serialization"

        Protected Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
            MyBase.GetObjectData(info, context)

            ' The key must match the one read in SetObjectData.
            info.AddValue("m_BindingOwnerGuid", m_BindingOwnerGuid)
        End Sub

        Protected Overrides Sub SetObjectData(info As SerializationInfo)
            MyBase.SetObjectData(info)

            Dim bindingOwnerGuid As String = Nothing
            ' Missing entries default to String.Empty, which the check below treats like an empty
            ' value.
            SerializationTools.TryGetElementInSerializationInfo(info, "m_BindingOwnerGuid", bindingOwnerGuid, String.Empty)

            ' Keeps the GUID generated by the constructor when the data has no stored owner GUID.
            If Not String.IsNullOrEmpty(bindingOwnerGuid) Then
                m_BindingOwnerGuid = bindingOwnerGuid
            End If
        End Sub

#End Region

#Region "Identity"

        ''' <summary>
        ''' The identity members all delegate to shared resource extension helpers.
        ''' </summary>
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

#End Region

        Public Function GetResourceTrendLogOffset() As Integer Implements ICustomTrendLogIdProvider.GetResourceTrendLogOffset
            ' Constant offset, the same for every instance.
            Return 100000
        End Function

        Public Overrides Function GetTrendLogRecords() As List(Of ITrendLogRecord)
            ' Gives an empty list when no trend log resource exists; DirectCast throws if one
            ' exists but is not a BacnetIPObjectResource.
            Return If(DirectCast(Me.GetTrendLogResource(), BacnetIPObjectResource)?.GetTrendLogRecords(), New List(Of ITrendLogRecord))
        End Function

#Region "Request synchronization"

        ''' <summary>
        ''' Each Provide method returns a list of zero or one request: a Nothing request from the
        ''' creator yields an empty list.
        ''' </summary>
        Public Function ProvideWriteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideWriteRequests
            Dim requests = New List(Of IP2ConfigurationRequest)

            ' The cast to the interface reaches the request-creating helper defined for
            ' IIP2Resource.
            Dim deviceRequest = DirectCast(Me, IIP2Resource).CreateDeviceConfigurationWriteRequest

            If deviceRequest IsNot Nothing Then
                requests.Add(deviceRequest)
            End If

            Return requests
        End Function

        Public Function ProvideReadRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideReadRequests
            Dim requests = New List(Of IP2ConfigurationRequest)

            Dim deviceRequest = DirectCast(Me, IIP2Resource).CreateDeviceConfigurationReadRequest

            If deviceRequest IsNot Nothing Then
                requests.Add(deviceRequest)
            End If

            Return requests
        End Function

        Public Function ProvideDeleteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideDeleteRequests
            Dim requests = New List(Of IP2ConfigurationRequest)

            Dim deviceRequest = DirectCast(Me, IIP2Resource).CreateDeviceConfigurationDeleteRequest

            If deviceRequest IsNot Nothing Then
                requests.Add(deviceRequest)
            End If

            Return requests
        End Function

#End Region

#Region "Resource runtime objects"

        Public Function GetHardwareId() As String
            ' Index is taken one-based and wrapped at 100 and the Integer result is converted to
            ' String: index 0 gives "1", 98 gives "99", 99 gives "0", 150 gives "51".
            Return (Index + 1) Mod 100
        End Function

        Public Function GetModuleNumber() As Integer
            ' The module number is always 1, whatever the index.
            Return 1
        End Function

        Private Function GetFormatParameterHardwareId() As String
            Return GetHardwareId()
        End Function

        Private Function GetFormatParameterObjectType() As String
            ' The value must match the literal in the objectType pattern below.
            Return "analog-inputs"
        End Function

        Private Function GetPatternFormatParameterHardwareId() As String
            ' Matches one or more digits into the hardwareId group.
            Return "(?<hardwareId>\d+)"
        End Function

        Private Function GetPatternFormatParameterModuleId() As String
            Return "(?<moduleId>\d+)"
        End Function

        Private Function GetPatternFormatParameterObjectType() As String
            ' Only the literal analog-inputs matches, captured as objectType.
            Return "(?<objectType>analog-inputs)"
        End Function

#End Region

#Region "Hardware IO binding"

        ''' <summary>
        ''' Element A is the BACnet endpoint and element B the hardware IO endpoint, so FromBToA
        ''' makes the first sync copy hardware IO state to BACnet.
        ''' </summary>
        Public Sub SetupBacnetHardwareIOBinding(binding As ControlElementBinding)
            ' Setup initial sync direction
            binding.InitDirection.Value = BindingSynchronizationDirection.FromBToA
            binding.ElementA.Value = GetBacnetBindingPath()
            binding.ElementB.Value = GetHardwareIOBindingPath()
            binding.SyncAToB.Value = GetBacnetToHardwareIOSynchronization()
            binding.SyncBToA.Value = GetHardwareIOToBacnetSynchronization()
        End Sub

        Private Function GetBacnetBindingPath() As String
            ' Takes the "WriteBacnet" request template of the device platform, substitutes the
            ' format parameters, then makes it absolute; FormatParameters is rebuilt on each call.
            Return DeviceRestComponent.MakeAbsoluteUri(DeviceRestComponent.FormatParameters(DeviceRestComponent.GetComponentRequestFromObject(DevicePlatform, Me, "WriteBacnet").Uri, FormatParameters))
        End Function

        Private Function GetHardwareIOBindingPath() As String
            Return DeviceRestComponent.MakeAbsoluteUri(DeviceRestComponent.FormatParameters(DeviceRestComponent.GetComponentRequestFromObject(DevicePlatform, Me, "WriteHardwareIO").Uri, FormatParameters))
        End Function

        ''' <summary>
        ''' Both directions get the same settings, value and out-of-service synced on change, but
        ''' each needs its own sync and trigger objects.
        ''' </summary>
        Private Function GetBacnetToHardwareIOSynchronization() As ControlElementSynchronization
            Dim trigger = New BindingSynchronizationOnChangeTrigger()

            Dim sync As New ControlElementSynchronization()
            sync.Options.Value.SyncValue.Value = True
            sync.Options.Value.SyncOutOfService.Value = True
            ' DirectCast throws if the triggers value is not a PowerList.
            DirectCast(sync.Triggers.Value, PowerList(Of BindingSynchronizationTrigger)).Add(trigger)

            Return sync
        End Function

        Private Function GetHardwareIOToBacnetSynchronization() As ControlElementSynchronization
            Dim trigger = New BindingSynchronizationOnChangeTrigger()

            Dim sync As New ControlElementSynchronization()
            sync.Options.Value.SyncValue.Value = True
            sync.Options.Value.SyncOutOfService.Value = True
            DirectCast(sync.Triggers.Value, PowerList(Of BindingSynchronizationTrigger)).Add(trigger)

            Return sync
        End Function

        Private Function HasBinding(name As String) As Boolean
            Return BindingManager.HasBinding(name)
        End Function

        Private Sub RefreshBinding(name As String)
            BindingManager.SetupBinding(name)
        End Sub

        ''' <summary>
        ''' Returns False without touching the binding during deserialization, True after a refresh;
        ''' callers here ignore the result.
        ''' </summary>
        Private Function TryRefreshBinding(name As String)
            If InDeserializationProcess Then
                Return False
            End If

            RefreshBinding(name)

            Return True
        End Function

#End Region

#Region "RuntimeObjectProvider implementation"

        ''' <summary>
        ''' Exposes a single hardware input runtime object built from the "WriteHardwareIO" request.
        ''' </summary>
        Private Function ProvideRuntimeObjects() As IP2RuntimeObjectCollection Implements IIP2RuntimeObjectsProvider.ProvideRuntimeObjects
            Return New IP2RuntimeObjectCollection({
                DirectCast(Me, IIP2Resource).CreateRuntimeObjectFromRequest(IP2RuntimeObjectType.HardwareInput, "WriteHardwareIO")
            })
        End Function

#End Region

#Region "Configuration backup"

        Private Function GetBindingAbsoluteUri() As String Implements IIP2BindingUriProvider.GetBindingAbsoluteUri
            ' Uses the same request as the binding's element B.
            Return Me.GetComponentRequestAbsoluteUri("WriteHardwareIO")
        End Function

        Private Function GetFavoriteAbsoluteUri() As String Implements IIP2FavoriteUriProvider.GetFavoriteAbsoluteUri
            ' Uses the same request as the binding's element A.
            Return Me.GetComponentRequestAbsoluteUri("WriteBacnet")
        End Function

#End Region

#End Region

    End Class
End Namespace
