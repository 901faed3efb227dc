' Models a flood network group as a BACnet-visible resource on the IP2 platform, deriving its
' BACnet object instance from its index and keeping one control binding, named AtriusBacnet, that
' links the group's Atrius component URI to its WriteBacnet URI. Both constructors create the
' binding manager and register that binding with SetupAtriusBacnetBinding as the callback that
' fills it. Setup, index changes and group number changes rebuild the binding later, but never
' while deserialization is in progress. The binding URIs are filled from the format parameters
' groupId, bacnetId and atriusBacnetBindingId, so any value behind those parameters must trigger a
' refresh when it changes. The GFX JSON writer at the end packages a BACnet write request,
' serialized by the companion BACnet writer, followed by a write request for the binding.
Imports System.ComponentModel
Imports Braretix.Gpl.Configuration.IP2.ByteLight.ChangeDetection
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP.ByteLight
Imports Braretix.Gpl.Model.Configuration.IP2.ByteLight
Imports Braretix.Gpl.Model.Configuration.IP2.Resource.Extensions
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Network.Data
Imports Braretix.Shared.Identity
Imports Braretix.Shared.Properties
Imports System.Reflection
Imports System.Runtime.Serialization
Imports Braretix.Shared.Serialization
Namespace Model.Configuration.IP2.ByteLight

    ''' <summary>
    ''' The JSON reader and writer attributes send GFX serialization of this resource through the
    ''' reader class and through the GFX writer class defined at the end of this file.
    ''' </summary>
    <Serializable>
    <Platforms.PlatformInheritedSurrogate,
        Platforms.IP2.IP2DevicePackageRequirement("com.braretix.dcaf.bacnet"),
        Platforms.IP2.IP2DevicePackageRequirement("com.braretix.dcaf.atriusnetwork")>
    <Description("Flood Network Group")>
    <ResourceBlockInfo(GetType(Shapes.Blocks.IP2.ByteLight.IP2ByteLightGroup)),
        PlatformResource(GetType(Platforms.IP2.IP2Platform)),
        Braretix.Shared.ObjectRead.Json.ObjectJsonReader(GetType(IP2ByteLightGroupResourceGfxJsonReader)),
        Braretix.Shared.ObjectWrite.Json.ObjectJsonWriter(GetType(Synchronization.ByteLight.IP2ByteLightGroupResourceGfxJsonWriter))>
    Public Class IP2ByteLightGroupResource
        Inherits ByteLightGroupResource
        Implements IIP2Resource
        Implements IBindingOwner
        Implements IObjectPropertyContainerIdentityKeyDriven
        Implements IIP2RuntimeObjectsProvider, IIP2BindingUriProvider

        ''' <summary>
        ''' Both constructors end in InitializeBindingManager because the guid and manager fields
        ''' are NonSerialized, so every instance must rebuild them, including one restored from a
        ''' stream.
        ''' </summary>
        Public Sub New(index As Integer)
            MyBase.New(index)
            InitializeBindingManager()
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
            InitializeBindingManager()
        End Sub

        ''' <summary>
        ''' Gives the instance a freshly generated binding owner guid and creates a manager owned by
        ''' this resource. It then registers AtriusBacnet as a ControlElementBinding, with
        ''' SetupAtriusBacnetBinding as the callback that fills its contents.
        ''' </summary>
        Private Sub InitializeBindingManager()
            m_BindingOwnerGuid = IP2BindingManagementResource.GenerateBindingOwnerGuid()
            m_BindingManager = New IP2ResourceBindingManager(Me)

            m_BindingManager.RegisterBinding(AtriusBacnetBindingName, GetType(ControlElementBinding), Sub(x) SetupAtriusBacnetBinding(x))
        End Sub

        ''' <summary>
        ''' The four identity key members delegate to the generic resource helpers, so this class
        ''' adds only its IdentityFamily and the key attribute on ObjectName.
        ''' </summary>
        Private Function GetKey() As String Implements IIdentityKeyProvider.GetKey
            Return GetResourceIdentityKey()
        End Function

        Private Sub ValidateKey() Implements IIdentityKeyDriven.ValidateKey
            ValidateResourceIdentityKey()
        End Sub

        Private Function GetKeySiblings() As List(Of IIdentityKeyDriven) Implements IIdentityKeyDriven.GetKeySiblings
            Return GetResourceIdentityKeySiblings()
        End Function

        Private Function GetKeyRelatedProperties() As List(Of ObjectProperty) Implements IObjectPropertyContainerIdentityKeyDriven.GetKeyRelatedProperties
            Return GetResourceIdentityKeyRelatedProperties()
        End Function

        ''' <summary>
        ''' Offset added to the one-based index to form the BACnet object instance. The platform
        ''' extension recognizes analog output instances strictly between 20000 and 21000 as this
        ''' resource type.
        ''' </summary>
        Public Const BacnetObjectOffset As Integer = 20000

        Public Const AtriusBacnetBindingName As String = "AtriusBacnet"

        ''' <summary>
        ''' Index 0 gives 0 + 1 + 20000 = 20001, and index 5 gives 20006. Runtime objects subtract
        ''' one again, so their identifiers equal Index + 20000.
        ''' </summary>
        Public Overrides ReadOnly Property ObjectInstance As Integer
            Get
                Return MyBase.Index + 1 + BacnetObjectOffset
            End Get
        End Property

        ''' <summary>
        ''' Overridden only to mark the name as identity-key-related; the value still comes from the
        ''' base class.
        ''' </summary>
        <IdentityKeyRelatedProperty(True)>
        Public Overrides ReadOnly Property ObjectName As ReflectionMemberProperty(Of String)
            Get
                Return MyBase.ObjectName
            End Get
        End Property

        ''' <summary>
        ''' Both COV overrides only change the value representation attribute and return the base
        ''' values unchanged.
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
        ''' The family is the BacnetIPObjectResource type name, not this class's own name, so this
        ''' resource's identity keys share a family string with anything else that reports that
        ''' name.
        ''' </summary>
        Public ReadOnly Property IdentityFamily As String Implements IIdentityKeyDriven.IdentityFamily
            Get
                Return GetType(BacnetIPObjectResource).Name
            End Get
        End Property

        ''' <summary>
        ''' Reentrancy flag, not serialized. It is set while OnResourcePropertyChanged reacts to a
        ''' change, so property changes raised by that reaction are not handled a second time.
        ''' </summary>
        <NonSerialized> Private m_ManualChange As Boolean

        Private Property ManualChange As Boolean
            Get
                Return m_ManualChange
            End Get
            Set(value As Boolean)
                m_ManualChange = value
            End Set
        End Property


        ''' <summary>
        ''' Builds the parameters that fill component request URI templates: the base parameters
        ''' plus groupId, bacnetId (ObjectInstance, e.g. 20001 for index 0) and the binding id. The
        ''' binding id is Nothing when no AtriusBacnet binding exists. Dictionary.Add throws if the
        ''' base set already holds one of these keys.
        ''' </summary>
        Private ReadOnly Property ComponentFormatParameters As Dictionary(Of String, ComponentFormatParameter) Implements IComponentFormatParameterProvider.FormatParameters
            Get
                Dim params As Dictionary(Of String, ComponentFormatParameter) = GetComponentFormatParameters()
                params.Add("groupId", New ComponentFormatParameter(GroupNumber.Value))
                params.Add("bacnetId", New ComponentFormatParameter(ObjectInstance))
                params.Add("atriusBacnetBindingId", New ComponentFormatParameter(BindingManager.GetBinding(AtriusBacnetBindingName)?.Id.Value))
                Return params
            End Get
        End Property

        ''' <summary>
        ''' Overridden only to place the group number in the Flood Network category.
        ''' </summary>
        <Category("Flood Network")>
        Public Overrides ReadOnly Property GroupNumber As GenericProperty(Of Integer)
            Get
                Return MyBase.GroupNumber
            End Get
        End Property

        ''' <summary>
        ''' Browsable(False) hides channel number, timeout and tags from property browsing; their
        ''' values are the base ones.
        ''' </summary>
        <Browsable(False)>
        Public Overrides ReadOnly Property ChannelNumber As GenericProperty(Of Integer)
            Get
                Return MyBase.ChannelNumber
            End Get
        End Property

        <Browsable(False)>
        Public Overrides ReadOnly Property Timeout As PropertyWithUnits(Of Single)
            Get
                Return MyBase.Timeout
            End Get
        End Property

        ReadOnly Property Id As String Implements Synchronization.IGfxConfigurableObject.Id
            Get
                Return GetResourceConfigurationId()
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

        <Browsable(False)>
        Public Overrides ReadOnly Property Tags As GenericProperty(Of ObjectPropertyContainerCollection(Of TagComponent))
            Get
                Return MyBase.Tags
            End Get
        End Property

        Public ReadOnly Property ConfigurationDataHandler As IP2ResourceConfigurationDataHandler Implements IIP2ResourceConfigurationDataHandlerProvider.ConfigurationDataHandler
            Get
                Return m_ConfigurationDataHandler
            End Get
        End Property


        ''' <summary>
        ''' Rebuilt in InitializeBindingManager; GetObjectData and SetObjectData carry it across
        ''' serialization explicitly.
        ''' </summary>
        <NonSerialized> Private m_BindingOwnerGuid As String

        <NonSerialized> Private m_BindingManager As IP2ResourceBindingManager

        ''' <summary>
        ''' Removes this resource's bindings from the manager first, then runs the base deletion.
        ''' </summary>
        Public Overrides Sub Delete()
            BindingManager.UnregisterBindings()
            MyBase.Delete()
        End Sub

        ''' <summary>
        ''' Stores the guid under the field name, which is the same key that SetObjectData reads
        ''' through NameOf.
        ''' </summary>
        Protected Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
            MyBase.GetObjectData(info, context)
            info.AddValue("m_BindingOwnerGuid", m_BindingOwnerGuid)
        End Sub


        ''' <summary>
        ''' A missing or empty stored guid leaves the current value in place instead of overwriting
        ''' it.
        ''' </summary>
        Protected Overrides Sub SetObjectData(info As SerializationInfo)
            MyBase.SetObjectData(info)

            Dim bindingOwnerGuid As String = Nothing
            SerializationTools.TryGetElementInSerializationInfo(info, NameOf(m_BindingOwnerGuid), bindingOwnerGuid, String.Empty)
            If Not String.IsNullOrEmpty(bindingOwnerGuid) Then
                m_BindingOwnerGuid = bindingOwnerGuid
            End If
        End Sub


        ''' <summary>
        ''' Created by a field initializer, so it exists for both constructors. Configuration is
        ''' analyzed with the ByteLight group GFX analyzer.
        ''' </summary>
        <NonSerialized> Private m_ConfigurationDataHandler As IP2ResourceConfigurationDataHandler =
                        New IP2ResourceGenericConfigurationDataHandler(Of IP2ByteLightGroupGfxConfigurationAnalyzer)(Me)

        ''' <summary>
        ''' The binding URIs use bacnetId, which follows the index, so an index change rebuilds the
        ''' binding after the base handling.
        ''' </summary>
        Protected Overrides Sub OnIndexChanged(oldIndex As Integer, newIndex As Integer)
            MyBase.OnIndexChanged(oldIndex, newIndex)
            TryRefreshBinding(AtriusBacnetBindingName)
        End Sub

        ''' <summary>
        ''' groupId also feeds the binding URIs, so a group number change rebuilds the binding.
        ''' </summary>
        Private Sub OnGroupNumberChanged()
            TryRefreshBinding(AtriusBacnetBindingName)
        End Sub

        ''' <summary>
        ''' Create all the requests to write the configuration of the resource to the IP2 platform.
        ''' </summary>
        Public Function ProvideWriteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2ConfigurationRequestProvider.ProvideWriteRequests
            Dim requests As New List(Of IP2ConfigurationRequest)

            Dim request = CreateDeviceConfigurationWriteRequest()
            ' A Nothing request yields an empty list; otherwise the list holds exactly one
            ' request.
            If request IsNot Nothing Then
                requests.Add(request)
            End If

            Return requests
        End Function

        ''' <summary>
        ''' Create all the requests to read the configuration of the resource from the IP2 platform.
        ''' </summary>
        Public Function ProvideReadRequests() As List(Of IP2ConfigurationRequest) Implements IIP2ConfigurationRequestProvider.ProvideReadRequests
            Dim requests As New List(Of IP2ConfigurationRequest)

            Dim request = CreateDeviceConfigurationReadRequest()
            ' Same pattern as the write case: either an empty list or a list with one read
            ' request.
            If request IsNot Nothing Then
                requests.Add(request)
            End If

            Return requests
        End Function

        ''' <summary>
        ''' Create all the requests to delete the configuration of the resource on the IP2 platform.
        ''' </summary>
        Public Function ProvideDeleteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2ConfigurationRequestProvider.ProvideDeleteRequests
            Dim requests As New List(Of IP2ConfigurationRequest)

            Dim request = CreateDeviceConfigurationDeleteRequest()
            ' Same pattern: either an empty list or a list with one delete request.
            If request IsNot Nothing Then
                requests.Add(request)
            End If

            Return requests
        End Function

        Protected Overrides Function ICustomTrendLogIdProvider_GetResourceTrendLogOffset() As Integer
            Return 2020000
        End Function

        Public Overrides Function GetTrendLogRecords() As List(Of ITrendLogRecord)
            ' DirectCast throws if the trend log resource exists but is not a
            ' BacnetIPObjectResource. When that resource is Nothing, the null-conditional call
            ' yields Nothing and If substitutes an empty list.
            Return If(DirectCast(GetTrendLogResource(), BacnetIPObjectResource)?.GetTrendLogRecords(), New List(Of ITrendLogRecord))
        End Function

        ''' <summary>
        ''' Element A is the Atrius URI and element B the WriteBacnet URI. Initialization copies
        ''' from A to B, and afterwards each direction synchronizes on change with priorities.
        ''' </summary>
        Public Sub SetupAtriusBacnetBinding(binding As ControlElementBinding)
            binding.InitDirection.Value = BindingSynchronizationDirection.FromAToB

            binding.ElementA.Value = GetAtriusBindingPath()
            binding.ElementB.Value = GetBacnetBindingPath()

            binding.SyncAToB.Value = GetAtriusToBacnetSynchronization()
            binding.SyncBToA.Value = GetBacnetToAtriusSynchronization()
        End Sub

        ''' <summary>
        ''' Looks up this resource's component request named Atrius on the device platform, fills
        ''' its URI template from FormatParameters and makes the result absolute.
        ''' </summary>
        Private Function GetAtriusBindingPath() As String
            Return DeviceRestComponent.MakeAbsoluteUri(
                DeviceRestComponent.FormatParameters(DeviceRestComponent.GetComponentRequestFromObject(DevicePlatform, Me, "Atrius").Uri,
                                                                                                       DirectCast(Me, IComponentFormatParameterProvider).FormatParameters)
                                                    )

        End Function

        ''' <summary>
        ''' Same steps as the Atrius path, but for the WriteBacnet request; GetBindingAbsoluteUri
        ''' also reports this request's URI.
        ''' </summary>
        Private Function GetBacnetBindingPath() As String
            Return DeviceRestComponent.MakeAbsoluteUri(
                DeviceRestComponent.FormatParameters(DeviceRestComponent.GetComponentRequestFromObject(DevicePlatform, Me, "WriteBacnet").Uri,
                                                                                                       DirectCast(Me, IComponentFormatParameterProvider).FormatParameters)
                                                    )

        End Function

        ''' <summary>
        ''' Each call returns a new synchronization with a new on-change trigger, so the two
        ''' directions never share these objects.
        ''' </summary>
        Private Function GetAtriusToBacnetSynchronization() As ControlElementSynchronization
            Dim trigger = New BindingSynchronizationOnChangeTrigger()
            Dim synchronization = New ControlElementSynchronization()
            synchronization.Options.Value.SyncPriorities.Value = True
            synchronization.Triggers.Value.Add(trigger)
            Return synchronization
        End Function

        ''' <summary>
        ''' Built the same way as the Atrius-to-BACnet direction.
        ''' </summary>
        Private Function GetBacnetToAtriusSynchronization() As ControlElementSynchronization
            Dim trigger = New BindingSynchronizationOnChangeTrigger()
            Dim synchronization = New ControlElementSynchronization()
            synchronization.Options.Value.SyncPriorities.Value = True
            synchronization.Triggers.Value.Add(trigger)
            Return synchronization
        End Function

        Private Function HasBinding(name As String) As Boolean
            Return BindingManager.HasBinding(name)
        End Function

        Private Sub RefreshBinding(name As String)
            BindingManager.SetupBinding(name)
        End Sub

        ''' <summary>
        ''' Declared without a return type, so it returns Object, and every caller here ignores the
        ''' value. During deserialization it returns False without touching the binding; otherwise
        ''' it asks the manager to set the binding up again and returns True.
        ''' </summary>
        Private Function TryRefreshBinding(name As String)
            If InDeserializationProcess Then
                Return False
            Else
                RefreshBinding(name)
                Return True
            End If
        End Function

        ''' <summary>
        ''' Adds the Alarm property holding an analog BACnet alarm, then links that alarm back to
        ''' this resource through AlarmProperty.
        ''' </summary>
        Protected Overrides Sub InitializeAlarmProperties()
            Properties.Add(New GenericProperty(Of BacnetIPAlarm)(Me, "Alarm", New BacnetIPAnalogAlarm))
            AlarmProperty.Value.SetResource(Me)
        End Sub

        ''' <summary>
        ''' A change is handled only outside a reentrant pass, outside deserialization, and when the
        ''' root event's value really differs. Object.Equals treats two Nothing values as equal.
        ''' </summary>
        Protected Function ShouldHandleChange(e As PropertyValueChangedEventArgs) As Boolean
            If ManualChange Then
                Return False
            End If

            If InDeserializationProcess Then
                Return False
            End If

            If Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' ManualChange is reset in Finally, so it is cleared even if the refresh throws. The base
        ''' handler runs whether or not the change was handled here.
        ''' </summary>
        Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)
            If ShouldHandleChange(e) Then
                Try
                    ManualChange = True

                    ' Compared by reference against this resource's GroupNumber property object.
                    If e.RootEvent.Property Is GroupNumber Then
                        OnGroupNumberChanged()
                    End If
                Finally
                    ManualChange = False
                End Try
            End If
            MyBase.OnResourcePropertyChanged(e)
        End Sub

        ''' <summary>
        ''' Once base setup is done, the binding is rebuilt so that its URIs reflect the configured
        ''' resource.
        ''' </summary>
        Protected Overrides Sub InternalSetupResource()
            MyBase.InternalSetupResource()
            TryRefreshBinding(AtriusBacnetBindingName)
        End Sub

        ''' <summary>
        ''' Create the runtime objects associated with this resource.
        ''' </summary>
        Public Function ProvideRuntimeObjects() As IP2RuntimeObjectCollection Implements IIP2RuntimeObjectsProvider.ProvideRuntimeObjects
            ' Both runtime objects use identifier ObjectInstance - 1, which is Index + 20000 (e.g.
            ' 20000 for index 0). The Atrius request gives a ByteLightGroup object and the
            ' WriteBacnet request a BacnetByteLightGroup object.
            Dim atriusRuntimeObject = CreateRuntimeObjectFromRequest(New IP2RuntimeObjectSimpleIdentifier(IP2RuntimeObjectType.ByteLightGroup, ObjectInstance - 1), "Atrius")
            Dim bacnetRuntimeObject = CreateRuntimeObjectFromRequest(New IP2RuntimeObjectSimpleIdentifier(IP2RuntimeObjectType.BacnetByteLightGroup, ObjectInstance - 1), "WriteBacnet")
            Return New IP2RuntimeObjectCollection({atriusRuntimeObject, bacnetRuntimeObject})
        End Function

        Private Function IIP2BindingUriProvider_GetBindingAbsoluteUri() As String Implements IIP2BindingUriProvider.GetBindingAbsoluteUri
            Return GetComponentRequestAbsoluteUri("WriteBacnet")
        End Function

    End Class
End Namespace

Namespace Model.Configuration.IP2.Synchronization.ByteLight
    ''' <summary>
    ''' The GFX writer below registers this writer for the WriteBacnet request. Its JSON attributes
    ''' come from the provider named in the attribute.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2ByteLightGroupResourceJsonAttributeProvider))>
    Public Class IP2ByteLightGroupResourceBacnetJsonWriter
        Inherits IP2ObjectResourceBacnetJsonWriter


        ''' <summary>
        ''' Shadows the base property with a typed view. The getter uses DirectCast, so a base value
        ''' of another type throws.
        ''' </summary>
        Public Shadows Property ObjectToWrite As IP2ByteLightGroupResource
            Get
                Return DirectCast(MyBase.ObjectToWrite, IP2ByteLightGroupResource)
            End Get
            Set(value As IP2ByteLightGroupResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        ''' <summary>
        ''' Accepts this resource type and any type derived from it.
        ''' </summary>
        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2ByteLightGroupResource).IsAssignableFrom(objectType)
        End Function
    End Class

    Public Class IP2ByteLightGroupResourceGfxJsonWriter
        Inherits IP2GfxConfigurableResourceJsonWriter

        Public Shadows Property ObjectToWrite As IP2ByteLightGroupResource
            Get
                Return DirectCast(MyBase.ObjectToWrite, IP2ByteLightGroupResource)
            End Get
            Set(value As IP2ByteLightGroupResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2ByteLightGroupResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Package order is the BACnet write request first, then the binding requests.
        ''' </summary>
        Protected Overrides Function GetRequestsToPackage() As List(Of IP2ConfigurationRequest)
            Dim requests As New List(Of IP2ConfigurationRequest)
            requests.Add(GetBacnetWriteRequest())
            requests.AddRange(GetBindingWriteRequests())
            Return requests
        End Function

        Private Function GetBacnetWriteRequest() As IP2ConfigurationRequest
            ' The callback makes the resolver use the BACnet JSON writer for the resource's
            ' runtime type when the WriteBacnet request is serialized.
            Return CreateConfigurationWriteRequest("WriteBacnet", Sub(writerResolver)
                                                                      writerResolver.RegisterObjectWriter(ObjectToWrite.GetType, GetType(IP2ByteLightGroupResourceBacnetJsonWriter))
                                                                  End Sub
            )
        End Function

        Private Function GetBindingWriteRequests() As List(Of IP2ConfigurationRequest)
            Dim requests As New List(Of IP2ConfigurationRequest)

            ' Whatever GetBinding returns is passed as is, as the content of the
            ' WriteAtriusBacnetBinding request.
            Dim atriusBacnetBinding = ObjectToWrite.BindingManager.GetBinding(IP2ByteLightGroupResource.AtriusBacnetBindingName)
            requests.Add(CreateConfigurationWriteRequest("WriteAtriusBacnetBinding", atriusBacnetBinding, Nothing))

            Return requests
        End Function
    End Class
End Namespace
