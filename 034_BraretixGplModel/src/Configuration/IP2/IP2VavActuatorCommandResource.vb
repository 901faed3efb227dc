' Models the command resource of a VAV actuator for the IP2 platform, adding IP2 configuration
' requests, runtime objects, URIs and one binding to the BACnet IP resource it extends. Both
' constructors build the configuration data handler and then call InitializeBindingManager. That
' method generates a binding owner GUID and registers the BacnetHardwareIO binding with
' SetupBacnetHardwareIOBinding as its setup callback. The binding joins two endpoint URIs,
' WriteBacnet and WriteHardwareIO, built from named device requests whose placeholders are filled
' from FormatParameters. InternalSetupResource refreshes the binding unless deserialization is in
' progress, and Delete unregisters the bindings before the base deletion runs.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Architecture
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP.Synchronization
Imports Braretix.Gpl.Model.Configuration.IP2.ChangeDetection
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Gpl.Model.Configuration.IP2.Resource.Extensions
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Gpl.Model.Shapes.Blocks.IP2
Imports Braretix.Network.Data
Imports Braretix.Shared.Identity
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization

Namespace Configuration.IP2
    ''' <summary>
    ''' Class defining attributes and services for a primary port command resource
    ''' of a VAV Router.
    ''' </summary>
    <Serializable()>
    <PlatformInheritedSurrogate()>
    <IP2DevicePackageRequirement("com.braretix.dcaf.bacnet")>
    <IP2DevicePackageRequirement("com.braretix.dcaf.extensioniomodule")>
    <ResourceBlockInfo(GetType(IP2VavInternalActuator))>
    <PlatformResource(GetType(IP2Platform))>
    <ObjectJsonWriter(GetType(IP2VavActuatorCommandResourceGfxJsonWriter))>
    <ObjectJsonReader(GetType(IP2VavActuatorCommandResourceGfxJsonReader))>
    Public Class IP2VavActuatorCommandResource
        Inherits BacnetIPVavActuatorCommandResource
        Implements IIP2Resource
        Implements ICustomTrendLogIdProvider
        Implements IObjectPropertyContainerIdentityKeyDriven
        Implements IBindingOwner
        Implements IIP2RuntimeObjectsProvider
        Implements IIP2BindingUriProvider
        Implements IIP2FavoriteUriProvider

#Region "Constant"
        ''' <summary>
        ''' Name under which the single binding is registered, refreshed and looked up. The same
        ''' constant keys RegisterBinding, TryRefreshBinding and the bacnetIOBindingId format
        ''' parameter.
        ''' </summary>
        Public Const BacnetHardwareIOBindingName As String = "BacnetHardwareIO"
#End Region

#Region "Attributes"
        ''' <summary>
        ''' Generated in InitializeBindingManager and excluded from field serialization. It is
        ''' carried instead by GetObjectData and taken back by SetObjectData when the stored value
        ''' is non-empty.
        ''' </summary>
        <NonSerialized>
        Private m_BindingOwnerGuid As String

        ''' <summary>
        ''' Not serialized; every constructor builds a new one, which owns registration of the
        ''' BacnetHardwareIO binding.
        ''' </summary>
        <NonSerialized>
        Private m_BindingManager As IP2ResourceBindingManager

        ''' <summary>
        ''' Created in both constructors with the VAV actuator command analyzer type and exposed
        ''' through ConfigurationDataHandler.
        ''' </summary>
        <NonSerialized>
        Private m_ConfigurationDataHandler As IP2ResourceConfigurationDataHandler
#End Region

#Region "Properties"
        ''' <summary>
        ''' Property holding the name of the resource.
        ''' </summary>
        <IdentityKeyRelatedProperty(True)>
        Public Overrides ReadOnly Property ObjectName As ReflectionMemberProperty(Of String)
            Get
                Return MyBase.ObjectName
            End Get
        End Property

        ''' <summary>
        ''' Property holding the admissible change of delta.
        ''' </summary>
        <ValueRepresentation(ValueRepresentation.Raw)>
        Public Overrides ReadOnly Property CovPeriod As PropertyWithUnits(Of Integer)
            Get
                Return MyBase.CovPeriod
            End Get
        End Property

        ''' <summary>
        ''' Property holding the constant representation between measurements.
        ''' </summary>
        <ValueRepresentation(ValueRepresentation.Raw)>
        Public Overrides ReadOnly Property CovMinSendTime As PropertyWithUnits(Of Integer)
            Get
                Return MyBase.CovMinSendTime
            End Get
        End Property

        ''' <summary>
        ''' Uses the name of BacnetIPObjectResource, not this subclass's type name, as the identity
        ''' family.
        ''' </summary>
        Public ReadOnly Property IdentityFamily As String Implements IIdentityKeyDriven.IdentityFamily
            Get
                Return GetType(BacnetIPObjectResource).Name
            End Get
        End Property

        Private ReadOnly Property FormatParameters As Dictionary(Of String, ComponentFormatParameter) Implements IComponentFormatParameterProvider.FormatParameters
            Get
                ' Starts from the shared component parameters and adds four more. Dictionary.Add
                ' throws on a duplicate key, so the base set must not already hold any of these
                ' names.
                Dim parameters As Dictionary(Of String, ComponentFormatParameter) = Me.GetComponentFormatParameters()

                ' Each parameter pairs a value with a regex named group. For example, index 4
                ' gives hardwareId "5", which the pattern (?<hardwareId>\d+) accepts.
                parameters.Add("hardwareId", New ComponentFormatParameter(Me.GetFormatParameterHardwareId(), Me.GetPatternFormatParameterHardwareId()))
                ' GetModuleNumber is fixed at 1, so moduleId is always "1".
                parameters.Add("moduleId", New ComponentFormatParameter(CStr(Me.GetModuleNumber()), Me.GetPatternFormatParameterModuleId()))
                parameters.Add("objectType", New ComponentFormatParameter(Me.GetFormatParameterObjectType(), Me.GetPatternFormatParameterObjectType()))

                ' When GetBinding yields Nothing, the null-conditional makes the value Nothing
                ' instead of throwing. This parameter is given no match pattern.
                parameters.Add("bacnetIOBindingId", New ComponentFormatParameter(Me.BindingManager.GetBinding(BacnetHardwareIOBindingName)?.Id.Value))

                Return parameters

            End Get
        End Property

        Private ReadOnly Property IGfxConfigurableObject_Id As String Implements IGfxConfigurableObject.Id
            Get
                Return Me.GetResourceConfigurationId()
            End Get
        End Property

        ''' <summary>
        ''' Property holding the tags linked to the resource.
        ''' </summary>
        ''' <remarks> Bacnet IP2 is based on priority array; the concept of tags is not relevant.</remarks>
        <Browsable(False)>
        Public Overrides ReadOnly Property Tags As GenericProperty(Of ObjectPropertyContainerCollection(Of TagComponent))
            Get
                Return MyBase.Tags
            End Get
        End Property

        ''' <summary>
        ''' Exposes the owner GUID that InitializeBindingManager generates and SetObjectData may
        ''' replace.
        ''' </summary>
        Private ReadOnly Property IBindingOwner_Guid As String Implements IBindingOwner.Guid
            Get
                Return m_BindingOwnerGuid
            End Get
        End Property

        Public ReadOnly Property BindingManager As IP2ResourceBindingManager
            Get
                Return Me.m_BindingManager
            End Get
        End Property

        Public ReadOnly Property ConfigurationDataHandler As IP2ResourceConfigurationDataHandler Implements IIP2Resource.ConfigurationDataHandler
            Get
                Return Me.m_ConfigurationDataHandler
            End Get
        End Property
#End Region

#Region "Construction"
        ''' <summary>
        ''' IP2VavActuatorCommandResource Constructor.
        ''' </summary>
        ''' <param name="index">The index of the resource.</param>
        Public Sub New(ByVal index As Integer)
            MyBase.New(index)

            'Setup the handler of the iP2 configuration data
            Me.m_ConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of IP2VavActuatorCommandGfxConfigurationAnalyzer)(Me)
            ' Each new instance gets a fresh binding owner GUID and its own binding manager.
            Me.InitializeBindingManager()

        End Sub
        '''<summary>
        ''' Deserialization ctor.
        '''</summary>
        '''<param name="info">Class holding the information serialized</param>
        '''<param name="context">Describes the source and destination
        '''of a given serialized stream</param>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)

            'Setup the handler of the iP2 configuration data
            Me.m_ConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of IP2VavActuatorCommandGfxConfigurationAnalyzer)(Me)
            Me.InitializeBindingManager()

        End Sub

        ''' <summary>
        ''' Generates the owner GUID and creates the manager for this owner. It then registers
        ''' BacnetHardwareIO as a ControlElementBinding whose endpoints and synchronization are
        ''' filled by SetupBacnetHardwareIOBinding.
        ''' </summary>
        Private Sub InitializeBindingManager()
            Me.m_BindingOwnerGuid = IP2BindingManagementResource.GenerateBindingOwnerGuid()
            Me.m_BindingManager = New IP2ResourceBindingManager(Me)
            Me.m_BindingManager.RegisterBinding(IP2VavActuatorCommandResource.BacnetHardwareIOBindingName, GetType(ControlElementBinding), AddressOf Me.SetupBacnetHardwareIOBinding)
        End Sub

        Protected Overrides Sub InternalSetupResource()
            MyBase.InternalSetupResource()

            ' TryRefreshBinding does nothing while deserializing. Otherwise it asks the manager to
            ' set up the registered binding by name.
            Me.TryRefreshBinding(BacnetHardwareIOBindingName)

        End Sub

        Public Overrides Sub Delete()
            ' Bindings owned by this resource are removed before the base deletion runs.
            Me.BindingManager.UnregisterBindings()

            MyBase.Delete()

        End Sub
#End Region

#Region "Serialization"
        Protected Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)

            ' Only the owner GUID is added; the binding manager and configuration handler are
            ' rebuilt by the constructors.
            info.AddValue("m_BindingOwnerGuid", Me.m_BindingOwnerGuid)

        End Sub

        Protected Overrides Sub SetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo)
            MyBase.SetObjectData(info)

            Dim bindingOwnerGuid As String = Nothing

            ' A missing entry yields String.Empty, which the check below treats as absent, so
            ' m_BindingOwnerGuid is left unchanged.
            SerializationTools.TryGetElementInSerializationInfo(info, "m_BindingOwnerGuid", bindingOwnerGuid, String.Empty)

            If Not String.IsNullOrEmpty(bindingOwnerGuid) Then
                Me.m_BindingOwnerGuid = bindingOwnerGuid
            End If

        End Sub
#End Region

#Region "Identity"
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
#End Region

#Region "Trend Logs"
        ''' <summary>
        ''' Fixed offset of 200000 for the trend log ids of this resource type.
        ''' </summary>
        Public Function GetResourceTrendLogOffset() As Integer Implements ICustomTrendLogIdProvider.GetResourceTrendLogOffset
            Return 200000
        End Function

        Public Overrides Function GetTrendLogRecords() As List(Of ITrendLogRecord)
            ' Records come from a separate trend log resource. When none is found, an empty list
            ' is returned rather than Nothing.
            Dim resBacnetTrendLog As BacnetIPObjectResource = Me.GetTrendLogResource()

            Return If(resBacnetTrendLog?.GetTrendLogRecords(), New List(Of ITrendLogRecord)())
        End Function
#End Region

#Region "IIP2Resource"

        ''' <summary>
        ''' Returns zero or one request; the list is empty when the extension produces no write
        ''' request. The read and delete providers below follow the same rule.
        ''' </summary>
        Public Function ProvideWriteRequests() As System.Collections.Generic.List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideWriteRequests
            Dim writeRequests As New List(Of IP2ConfigurationRequest)()

            Dim request As IP2ConfigurationRequest = Me.CreateDeviceConfigurationWriteRequest()

            If request IsNot Nothing Then
                writeRequests.Add(request)
            End If

            Return writeRequests
        End Function

        Public Function ProvideReadRequests() As System.Collections.Generic.List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideReadRequests
            Dim readRequests As New List(Of IP2ConfigurationRequest)()
            Dim request As IP2ConfigurationRequest = Me.CreateDeviceConfigurationReadRequest()

            If request IsNot Nothing Then
                readRequests.Add(request)
            End If

            Return readRequests
        End Function

        Public Function ProvideDeleteRequests() As System.Collections.Generic.List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideDeleteRequests
            Dim deleteRequests As New List(Of IP2ConfigurationRequest)()

            Dim request As IP2ConfigurationRequest = Me.CreateDeviceConfigurationDeleteRequest()

            If request IsNot Nothing Then
                deleteRequests.Add(request)
            End If

            Return deleteRequests
        End Function

#End Region

#Region "Services"
        Public Function GetHardwareId() As String
            ' Gives the one-based index wrapped below 100. Index 0 gives "1", index 98 gives "99",
            ' index 99 gives "0", and index 150 gives "51".
            Return CStr((Me.Index + 1) Mod 100)
        End Function

        Public Function GetModuleNumber() As Integer
            Return 1
        End Function

        Private Function GetFormatParameterHardwareId() As String
            Return Me.GetHardwareId()
        End Function

        Private Function GetFormatParameterObjectType() As String

            ' This literal is the only value the objectType pattern below accepts.
            Return "analog-outputs"

        End Function

        Private Function GetPatternFormatParameterHardwareId() As String

            ' Digits only, matching the output of GetHardwareId.
            Return "(?<hardwareId>\d+)"

        End Function

        Private Function GetPatternFormatParameterModuleId() As String

            Return "(?<moduleId>\d+)"

        End Function

        Private Function GetPatternFormatParameterObjectType() As String

            Return "(?<objectType>analog-outputs)"

        End Function

#End Region

#Region "Binding Services"
        Public Sub SetupBacnetHardwareIOBinding(ByVal binding As ControlElementBinding)
            ' The initial synchronization runs from element A, the BACnet write endpoint, to
            ' element B, the hardware IO write endpoint. Each direction gets its own on-change
            ' synchronization.
            binding.InitDirection.Value = BindingSynchronizationDirection.FromAToB
            binding.ElementA.Value = Me.GetBacnetBindingPath
            binding.ElementB.Value = Me.GetHardwareIOBindingPath
            binding.SyncAToB.Value = CType(Me.GetBacnetToHardwareIOSynchronization(), BindingSynchronization)

            binding.SyncBToA.Value = CType(Me.GetHardwareIOToBacnetSynchronization(), BindingSynchronization)

        End Sub

        Private Function GetBacnetBindingPath() As String
            ' Finds this resource's device request named WriteBacnet, fills its URI placeholders
            ' from FormatParameters and makes the result absolute. GetHardwareIOBindingPath does
            ' the same with WriteHardwareIO.
            Return DeviceRestComponent.MakeAbsoluteUri(DeviceRestComponent.FormatParameters(DeviceRestComponent.GetComponentRequestFromObject(Me.DevicePlatform, Me, "WriteBacnet").Uri, Me.FormatParameters))
        End Function

        Private Function GetHardwareIOBindingPath() As String
            Return DeviceRestComponent.MakeAbsoluteUri(DeviceRestComponent.FormatParameters(DeviceRestComponent.GetComponentRequestFromObject(Me.DevicePlatform, Me, "WriteHardwareIO").Uri, Me.FormatParameters))
        End Function

        Private Function GetBacnetToHardwareIOSynchronization() As ControlElementSynchronization
            ' New trigger and synchronization objects are built on each call. Priorities and
            ' out-of-service state are synchronized, with one on-change trigger.
            Dim trigger As BindingSynchronizationOnChangeTrigger = New BindingSynchronizationOnChangeTrigger()
            Dim sync As ControlElementSynchronization = New ControlElementSynchronization()
            sync.Options.Value.SyncPriorities.Value = True
            sync.Options.Value.SyncOutOfService.Value = True

            sync.Triggers.Value.Add(trigger)

            Return sync
        End Function

        ''' <summary>
        ''' Same settings as the BACnet-to-hardware direction, but as separate instances so the two
        ''' directions share no objects.
        ''' </summary>
        Private Function GetHardwareIOToBacnetSynchronization() As ControlElementSynchronization
            Dim trigger As BindingSynchronizationOnChangeTrigger = New BindingSynchronizationOnChangeTrigger()
            Dim sync As ControlElementSynchronization = New ControlElementSynchronization()
            sync.Options.Value.SyncPriorities.Value = True
            sync.Options.Value.SyncOutOfService.Value = True

            sync.Triggers.Value.Add(trigger)

            Return sync

        End Function
#End Region

#Region "Resource Bindings"
        Private Function HasBinding(ByVal name As String) As Boolean

            Return Me.BindingManager.HasBinding(name)

        End Function

        Private Sub RefreshBinding(ByVal name As String)

            Me.BindingManager.SetupBinding(name)

        End Sub

        Private Function TryRefreshBinding(ByVal name As String)
            ' Returns False without touching the binding during deserialization. Otherwise it
            ' returns True after the manager sets the binding up.
            If Me.InDeserializationProcess Then
                Return False
            End If

            Me.RefreshBinding(name)
            Return True
        End Function
#End Region

#Region "Runtime Objects"
        Private Function IIP2RuntimeObjectsProvider_ProvideRuntimeObjects() As IP2RuntimeObjectCollection Implements IIP2RuntimeObjectsProvider.ProvideRuntimeObjects
            ' Exactly one runtime object, a hardware output built from the WriteHardwareIO
            ' request.
            Dim runtimeObjects As IP2RuntimeObject = Me.CreateRuntimeObjectFromRequest(IP2RuntimeObjectType.HardwareOutput, "WriteHardwareIO")

            Return New IP2RuntimeObjectCollection({runtimeObjects})

        End Function

#End Region

#Region "Resource Binding URIs"
        ''' <summary>
        ''' The binding URI targets the hardware IO write request, while the favorite URI below
        ''' targets the BACnet write request.
        ''' </summary>
        Private Function GetBindingAbsoluteUri() As String Implements IIP2BindingUriProvider.GetBindingAbsoluteUri

            Return Me.GetComponentRequestAbsoluteUri("WriteHardwareIO")

        End Function
#End Region

#Region "Resource Favorite URIs"
        Private Function GetFavoriteAbsoluteUri() As String Implements IIP2FavoriteUriProvider.GetFavoriteAbsoluteUri
            Return Me.GetComponentRequestAbsoluteUri("WriteBacnet")
        End Function
#End Region

    End Class
End Namespace
