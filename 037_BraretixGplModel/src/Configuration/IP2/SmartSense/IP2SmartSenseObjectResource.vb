' Models a SmartSense sensor input on the IP2 platform and keeps it tied to a BACnet-side element
' on the device through two bindings: a control-element binding for value and out-of-service, and
' a property binding for reliability. Both constructors build a binding manager that registers the
' two binding names with their setup callbacks. Setup, index changes and attachment to a
' SmartSense module each re-run those callbacks through TryRefreshBinding. Each callback builds
' its element paths from the device REST request URIs, filled in from FormatParameters. The write,
' read and delete providers each return at most one device configuration request.
#Region "Imports"

Imports System.ComponentModel
Imports System.Runtime.Serialization

Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP.Synchronization
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.Configuration.IP2.ChangeDetection.SmartSense
Imports Braretix.Gpl.Model.Configuration.IP2.Resource.Extensions
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization.SmartSense
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Platforms.IP.SmartSense
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Gpl.Model.Shapes.Blocks.IP2.SmartSense
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.Collections
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization

Imports GplSmartSense = Braretix.Gpl.Model.Configuration.IP.SmartSense

#End Region

Namespace Configuration.IP2.SmartSense


    ''' <summary>
    ''' Binds this SmartSense object resource to the IP2 platform, the IP2 SmartSense module block
    ''' and a Gfx JSON writer, and declares the bacnet and subnet device packages it requires.
    ''' </summary>
    <Serializable()>
    <PlatformInheritedSurrogate()>
    <ResourceBlockInfo(GetType(IP2SmartSenseModule))>
    <PlatformResource(GetType(IP2Platform))>
    <IP2DevicePackageRequirement("com.braretix.dcaf.bacnet")>
    <IP2DevicePackageRequirement("com.braretix.dcaf.subnet", "2.3")>
    <ObjectJsonWriter(GetType(IP2SmartSenseObjectResourceGfxJsonWriter))>
    Public Class IP2SmartSenseObjectResource
        Inherits SmartSenseObjectResource
        Implements IIP2Resource, IIP2RuntimeObjectsProvider, IBindingOwner, IIP2BindingUriProvider

#Region "Members"

        ''' <summary>
        ''' Key under which the control-element binding is registered, set up and looked up.
        ''' FormatParameters also uses it to read that binding's id.
        ''' </summary>
        Public Const BacnetSmartSenseInputBindingName As String = "BacnetSmartSenseInput"
        ''' <summary>
        ''' Key for the reliability property binding, used in the same way as the input binding
        ''' name.
        ''' </summary>
        Public Const BacnetSmartSenseInputReliabilityBindingName As String = "BacnetSmartSenseInputReliability"

        ''' <summary>
        ''' Not covered by default serialization. GetObjectData writes it by hand and SetObjectData
        ''' reads it back.
        ''' </summary>
        <NonSerialized()>
        Private m_BindingOwnerGuid As String

        ''' <summary>
        ''' Not serialized, so each constructor rebuilds it through InitializeBindingManager.
        ''' </summary>
        <NonSerialized()>
        Private m_BindingManager As IP2ResourceBindingManager

        ''' <summary>
        ''' A VB field initializer runs in every constructor, so deserialized instances also get a
        ''' handler. It is built around this resource and uses the SmartSense Gfx configuration
        ''' analyzer.
        ''' </summary>
        <NonSerialized()>
        Private m_ConfigurationDataHandler As IP2ResourceConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of IP2SmartSenseObjectGfxConfigurationAnalyzer)(Me)

#End Region

#Region "Properties"

        ''' <summary>
        ''' Only returns the base value. The override exists at this level but adds no attribute.
        ''' </summary>
        Public Overrides ReadOnly Property CovIncrement As PropertyWithUnits(Of Single)
            Get
                Return MyBase.CovIncrement
            End Get
        End Property

        ''' <summary>
        ''' Same value as the base. The override only tags the property with the Cov value
        ''' representation.
        ''' </summary>
        <ValueRepresentation(ValueRepresentation.Cov)>
        Public Overrides ReadOnly Property CovPeriod As PropertyWithUnits(Of Integer)
            Get
                Return MyBase.CovPeriod
            End Get
        End Property

        ''' <summary>
        ''' Same value as the base. The override only adds the Cov value representation attribute.
        ''' </summary>
        <ValueRepresentation(ValueRepresentation.Cov)>
        Public Overrides ReadOnly Property CovMinSendTime As PropertyWithUnits(Of Integer)
            Get
                Return MyBase.CovMinSendTime
            End Get
        End Property

        ''' <summary>
        ''' Hidden from property browsing through Browsable(False). The value itself comes from the
        ''' base.
        ''' </summary>
        <Browsable(False)>
        Public Overrides ReadOnly Property Tags As GenericProperty(Of ObjectPropertyContainerCollection(Of TagComponent))
            Get
                Return MyBase.Tags
            End Get
        End Property

        ''' <summary>
        ''' Starts from the base component parameters and adds module, object type and input type,
        ''' each with a regex pattern for parsing them back. It also adds the two binding ids.
        ''' Dictionary.Add throws if the base set already holds one of these keys. An unsupported
        ''' object or input type makes this getter throw InvalidOperationException.
        ''' </summary>
        Public ReadOnly Property FormatParameters() As Dictionary(Of String, ComponentFormatParameter) Implements IComponentFormatParameterProvider.FormatParameters
            Get
                Dim formatParams = GetComponentFormatParameters()

                ' Example: module number 3 gives value "3", matched later by the pattern
                ' (?<moduleId>\d+).
                formatParams.Add("moduleId", New ComponentFormatParameter(CStr(GetModuleNumber()), GetPatternFormatParameterModuleId()))
                formatParams.Add("objectType", New ComponentFormatParameter(GetFormatParameterObjectType(), GetPatternFormatParameterObjectType()))
                formatParams.Add("inputType", New ComponentFormatParameter(GetFormatParameterInputType(), GetPatternFormatParameterInputType()))

                ' The null-conditional chain yields Nothing when the binding is not created yet or
                ' has no id, so the parameter is then added without a value.
                formatParams.Add("bindingId", New ComponentFormatParameter(BindingManager.GetBinding(BacnetSmartSenseInputBindingName)?.Id?.Value))
                formatParams.Add("bindingReliabilityId", New ComponentFormatParameter(BindingManager.GetBinding(BacnetSmartSenseInputReliabilityBindingName)?.Id?.Value))

                Return formatParams
            End Get
        End Property

#End Region

#Region "IBindingOwner"

        ''' <summary>
        ''' Exposes the resource configuration id as the Gfx object id.
        ''' </summary>
        Public ReadOnly Property Id As String Implements IGfxConfigurableObject.Id
            Get
                Return GetResourceConfigurationId()
            End Get
        End Property

        ''' <summary>
        ''' Private implementation of IBindingOwner.Guid, readable only through the interface.
        ''' </summary>
        Private ReadOnly Property Guid As String Implements IBindingOwner.Guid
            Get
                Return Me.m_BindingOwnerGuid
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

#Region "Methods"

        ''' <summary>
        ''' Constructor for a new resource at the given index. Binding management must exist before
        ''' any refresh can run.
        ''' </summary>
        Public Sub New(index As Integer)
            MyBase.New(index)

            'Initialize the binding manager
            InitializeBindingManager()
        End Sub

        ''' <summary>
        ''' Deserialization constructor. The base restores the serialized state, then the
        ''' non-serialized binding manager is rebuilt.
        ''' </summary>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)

            'Initialize the binding manager
            InitializeBindingManager()
        End Sub

        ''' <summary>
        ''' Each call generates a new owner guid and a new manager. Both bindings are registered by
        ''' name with their binding type and the setup callback that fills them in.
        ''' </summary>
        Private Sub InitializeBindingManager()
            Me.m_BindingOwnerGuid = IP2BindingManagementResource.GenerateBindingOwnerGuid()
            Me.m_BindingManager = New IP2ResourceBindingManager(Me)
            Me.m_BindingManager.RegisterBinding(BacnetSmartSenseInputBindingName, GetType(ControlElementBinding), AddressOf SetupBacnetSmartSenseInputBinding)
            Me.m_BindingManager.RegisterBinding(BacnetSmartSenseInputReliabilityBindingName, GetType(PropertyBinding), AddressOf SetupBacnetSmartSenseInputReliabilityBinding)
        End Sub

        ''' <summary>
        ''' After base setup, asks for both bindings to be set up. TryRefreshBinding skips them
        ''' while deserializing or when no parent module exists yet.
        ''' </summary>
        Protected Overrides Sub InternalSetupResource()
            MyBase.InternalSetupResource()

            'Setup the bindings
            TryRefreshBinding(BacnetSmartSenseInputBindingName)
            TryRefreshBinding(BacnetSmartSenseInputReliabilityBindingName)
        End Sub

        ''' <summary>
        ''' Bindings are unregistered before the base deletes the resource, while the manager is
        ''' still usable.
        ''' </summary>
        Public Overrides Sub Delete()
            'Unregister all bindings
            BindingManager.UnregisterBindings()

            MyBase.Delete()
        End Sub

#Region "SERIALIZATION"

        ''' <summary>
        ''' Persists the binding owner guid alongside the base data, since the field is marked
        ''' NonSerialized.
        ''' </summary>
        Protected Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
            MyBase.GetObjectData(info, context)
            info.AddValue("m_BindingOwnerGuid", Me.m_BindingOwnerGuid)
        End Sub

        ''' <summary>
        ''' The stored guid is applied only when present and non-empty. Otherwise the current value
        ''' is kept, because the default read is String.Empty.
        ''' </summary>
        Protected Overrides Sub SetObjectData(info As SerializationInfo)
            MyBase.SetObjectData(info)

            Dim bindingOwnerGuid As String = Nothing
            SerializationTools.TryGetElementInSerializationInfo(info, "m_BindingOwnerGuid", bindingOwnerGuid, String.Empty)
            If (Not String.IsNullOrEmpty(bindingOwnerGuid)) Then
                Me.m_BindingOwnerGuid = bindingOwnerGuid
            End If
        End Sub

#End Region

        ''' <summary>
        ''' After the index changes, both bindings are set up again so their paths and
        ''' synchronizations are rebuilt from current data.
        ''' </summary>
        Protected Overrides Sub OnIndexChanged(oldIndex As Integer, newIndex As Integer)
            MyBase.OnIndexChanged(oldIndex, newIndex)

            'Update the format parameters of the bindings
            TryRefreshBinding(BacnetSmartSenseInputBindingName)
            TryRefreshBinding(BacnetSmartSenseInputReliabilityBindingName)
        End Sub

        Protected Overrides Sub NotifyRelationAdded(relation As ResourceRelationship)
            MyBase.NotifyRelationAdded(relation)

            'Resource added to a module => Update the objects
            If (TypeOf relation.FromResource Is IP2SmartSenseModuleResource AndAlso relation.Type = ResourceRelationshipType.SingleOwnership) Then
                TryRefreshBinding(BacnetSmartSenseInputBindingName)
                TryRefreshBinding(BacnetSmartSenseInputReliabilityBindingName)
            End If
        End Sub

#Region "IResource"

        ''' <summary>
        ''' Returns one write request, or an empty list when the create call yields Nothing.
        ''' </summary>
        Public Function ProvideWriteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideWriteRequests
            Dim requests As New List(Of IP2ConfigurationRequest)

            'THE ORDER IS IMPORTANT!
            Dim request As IP2ConfigurationRequest = CreateDeviceConfigurationWriteRequest()
            If (request IsNot Nothing) Then
                requests.Add(request)
            End If

            Return requests
        End Function

        ''' <summary>
        ''' Returns one read request, or an empty list when no request is produced.
        ''' </summary>
        Public Function ProvideReadRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideReadRequests
            Dim requests As New List(Of IP2ConfigurationRequest)

            'THE ORDER IS IMPORTANT!
            Dim request As IP2ConfigurationRequest = CreateDeviceConfigurationReadRequest()
            If (request IsNot Nothing) Then
                requests.Add(request)
            End If

            Return requests
        End Function

        ''' <summary>
        ''' Returns one delete request, or an empty list when no request is produced.
        ''' </summary>
        Public Function ProvideDeleteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideDeleteRequests
            Dim requests As New List(Of IP2ConfigurationRequest)

            'THE ORDER IS IMPORTANT!
            Dim request As IP2ConfigurationRequest = CreateDeviceConfigurationDeleteRequest()
            If (request IsNot Nothing) Then
                requests.Add(request)
            End If

            Return requests
        End Function

#End Region

#Region "ITrendLogProvider"

        ''' <summary>
        ''' DirectCast throws if the trend log resource exists but is not a BacnetIPObjectResource.
        ''' </summary>
        Public Overrides Function GetTrendLogRecords() As List(Of ITrendLogRecord)
            Dim trendLog As BacnetIPObjectResource = DirectCast(GetTrendLogResource(), BacnetIPObjectResource)

            ' Returns an empty list in two cases: there is no trend log resource, or that resource
            ' returns Nothing for its records.
            Return If(If(trendLog IsNot Nothing, trendLog.GetTrendLogRecords(), Nothing), New List(Of ITrendLogRecord))
        End Function

#End Region

#Region "Format parameters"

        ''' <summary>
        ''' Maps the BACnet object type to its URI segment. Only analog and binary inputs are
        ''' supported, and any other type throws.
        ''' </summary>
        Private Function GetFormatParameterObjectType() As String
            Select Case Me.ObjectType
                Case Network.Data.Bacnet.ObjectType.AnalogInput : Return "analog-inputs"
                Case Network.Data.Bacnet.ObjectType.BinaryInput : Return "binary-inputs"
                Case Else
                    Throw New InvalidOperationException($"Unsupported {NameOf(Me.ObjectType)}: {Me.ObjectType}")
            End Select
        End Function

        ''' <summary>
        ''' Maps the SmartSense input type to its sensor URI segment. Five types are supported and
        ''' any other value throws.
        ''' </summary>
        Private Function GetFormatParameterInputType() As String
            Select Case Me.InputType.Value
                Case GplSmartSense.SmartSenseInputType.SpaceTemp
                    Return "sensor-temperature"
                Case GplSmartSense.SmartSenseInputType.Humidity
                    Return "sensor-humidity"
                Case GplSmartSense.SmartSenseInputType.CO2
                    Return "sensor-co2"
                Case GplSmartSense.SmartSenseInputType.Motion
                    Return "sensor-motion"
                Case GplSmartSense.SmartSenseInputType.LuxLevel
                    Return "sensor-illuminance"
                Case Else
                    Throw New InvalidOperationException($"Unsupported {NameOf(Me.InputType)}: {Me.InputType.Value}")
            End Select
        End Function

        ''' <summary>
        ''' Named group capturing one or more digits, pairing with the module number value.
        ''' </summary>
        Private Function GetPatternFormatParameterModuleId() As String
            Return "(?<moduleId>\d+)"
        End Function

        ''' <summary>
        ''' Yields "(?&lt;objectType&gt;analog-inputs|binary-inputs)". The strings must match those
        ''' returned by GetFormatParameterObjectType, or the pattern will not parse the values it
        ''' describes.
        ''' </summary>
        Private Function GetPatternFormatParameterObjectType() As String
            Dim objectTypeValues As New List(Of String)
            objectTypeValues.Add("analog-inputs")
            objectTypeValues.Add("binary-inputs")
            Return $"(?<objectType>{String.Join("|", objectTypeValues)})"
        End Function

        ''' <summary>
        ''' The list must stay identical to the strings returned by GetFormatParameterInputType.
        ''' </summary>
        Private Function GetPatternFormatParameterInputType() As String
            Dim inputTypeValues As New List(Of String)
            inputTypeValues.Add("sensor-temperature")
            inputTypeValues.Add("sensor-humidity")
            inputTypeValues.Add("sensor-co2")
            inputTypeValues.Add("sensor-motion")
            inputTypeValues.Add("sensor-illuminance")
            ' This yields
            ' "(?<inputType>sensor-temperature|sensor-humidity|sensor-co2|sensor-motion|sensor-illuminance)".
            Return $"(?<inputType>{String.Join("|", inputTypeValues)})"
        End Function

#End Region

#Region "Bindings"

#Region "BacnetSmartSenseInput"

        ''' <summary>
        ''' Create and setup the <see cref="ControlElementBinding"/> "BacnetSmartSenseInput".
        ''' </summary>
        ''' <param name="binding">The <see cref="ControlElementBinding"/> to setup.</param>
        Public Sub SetupBacnetSmartSenseInputBinding(binding As ControlElementBinding)
            'Setup the binding
            binding.InitDirection.Value = BindingSynchronizationDirection.FromAToB                  'Init from bacnet because BacnetSmartSenseInput has more value (OOS, Priority Array and Relinquish Default)
            ' Element A is the BACnet-side element and element B is the SmartSense input element,
            ' both built as absolute URIs.
            binding.ElementA.Value = GetBacnetBindingPath()
            binding.ElementB.Value = GetSmartSenseInputBindingPath()
            ' Both directions are configured the same way: value and out-of-service sync whenever
            ' the source changes.
            binding.SyncAToB.Value = GetBacnetToSmartSenseInputSynchronization()
            binding.SyncBToA.Value = GetSmartSenseInputToBacnetSynchronization()
        End Sub

        Private Function GetBacnetBindingPath() As String
            ' Looks up the "WriteBacnet" component request for this object on the IP2 platform,
            ' fills its URI from FormatParameters and makes it absolute. DirectCast throws if the
            ' device platform is not an IP2Platform.
            Return DeviceRestComponent.MakeAbsoluteUri(DeviceRestComponent.FormatParameters(DeviceRestComponent.GetComponentRequestFromObject(DirectCast(DevicePlatform, IP2Platform), Me, "WriteBacnet").Uri, FormatParameters))
        End Function

        Private Function GetSmartSenseInputBindingPath() As String
            ' Same construction as the BACnet path, but uses the "WriteSmartSenseInput" request.
            Return DeviceRestComponent.MakeAbsoluteUri(DeviceRestComponent.FormatParameters(DeviceRestComponent.GetComponentRequestFromObject(DirectCast(DevicePlatform, IP2Platform), Me, "WriteSmartSenseInput").Uri, FormatParameters))
        End Function

        ''' <summary>
        ''' Syncs value and out-of-service from BACnet to the SmartSense input with an on-change
        ''' trigger.
        ''' </summary>
        Private Function GetBacnetToSmartSenseInputSynchronization() As ControlElementSynchronization
            Dim synchronizationTrigger = New BindingSynchronizationOnChangeTrigger()

            Dim synchronization = New ControlElementSynchronization()
            synchronization.Options.Value.SyncValue.Value = True
            synchronization.Options.Value.SyncOutOfService.Value = True

            synchronization.Triggers.Value.Add(synchronizationTrigger)

            Return synchronization
        End Function

        ''' <summary>
        ''' Mirror of the BACnet-to-input synchronization, with the same options and trigger.
        ''' </summary>
        Private Function GetSmartSenseInputToBacnetSynchronization() As ControlElementSynchronization
            Dim synchronizationTrigger = New BindingSynchronizationOnChangeTrigger()

            Dim synchronization = New ControlElementSynchronization()
            synchronization.Options.Value.SyncValue.Value = True
            synchronization.Options.Value.SyncOutOfService.Value = True

            synchronization.Triggers.Value.Add(synchronizationTrigger)

            Return synchronization
        End Function

#End Region

#Region "BacnetSmartSenseInputReliability"

        ''' <summary>
        ''' Create and setup the <see cref="PropertyBinding"/> "BacnetSmartSenseInputReliability".
        ''' </summary>
        ''' <param name="binding">The <see cref="PropertyBinding"/> to setup.</param>
        Public Sub SetupBacnetSmartSenseInputReliabilityBinding(binding As PropertyBinding)
            'Setup the binding
            binding.InitDirection.Value = BindingSynchronizationDirection.FromAToB
            ' Both reliability paths are the control-element paths with a reliability segment
            ' appended.
            binding.ElementA.Value = GetBacnetReliabilityBindingPath()
            binding.ElementB.Value = GetSmartSenseInputReliabilityBindingPath()
            ' The A-to-B synchronization is Nothing, so reliability flows only from the SmartSense
            ' input to BACnet.
            binding.SyncAToB.Value = GetBacnetToSmartSenseInputReliabilitySynchronization()
            binding.SyncBToA.Value = GetSmartSenseInputToBacnetReliabilitySynchronization()
        End Sub

        Private Function GetBacnetReliabilityBindingPath() As String
            ' Trailing slashes or backslashes are trimmed so no double separator appears. Example:
            ' ".../input/" becomes ".../input/reliability".
            Dim deviceElementBindingPath = GetBacnetBindingPath().TrimEnd("/"c, "\"c)
            Return $"{deviceElementBindingPath}/reliability"
        End Function

        Private Function GetSmartSenseInputReliabilityBindingPath() As String
            Dim objectBindingPath = GetSmartSenseInputBindingPath().TrimEnd("/"c, "\"c)
            Return $"{objectBindingPath}/reliability"
        End Function

        Private Function GetBacnetToSmartSenseInputReliabilitySynchronization() As PropertySynchronization
            'We don't sync the reliability from BaCnet to SmartSense input
            Return Nothing
        End Function

        ''' <summary>
        ''' Only an on-change trigger is set. Unlike the control-element synchronizations, no
        ''' options are configured.
        ''' </summary>
        Private Function GetSmartSenseInputToBacnetReliabilitySynchronization() As PropertySynchronization
            Dim synchronizationTrigger = New BindingSynchronizationOnChangeTrigger()

            Dim synchronization = New PropertySynchronization()
            synchronization.Triggers.Value.Add(synchronizationTrigger)

            Return synchronization
        End Function

#End Region

        ''' <summary>
        ''' Asks the binding manager to set up the binding registered under the given name.
        ''' </summary>
        Private Sub RefreshBinding(name As String)
            BindingManager.SetupBinding(name)
        End Sub

        ''' <summary>
        ''' Returns False without touching the binding during deserialization or before a parent
        ''' module exists. True only means setup was requested.
        ''' </summary>
        Private Function TryRefreshBinding(name As String) As Boolean
            If (InDeserializationProcess) Then Return False

            'Get parent module
            If (GetModuleResource() Is Nothing) Then Return False

            'Setup the config for the binding.
            RefreshBinding(name)

            Return True
        End Function

#End Region

#Region "IIP2RuntimeObjectsProvider"

        ''' <summary>
        ''' Provides exactly one runtime object, of SmartSenseInput type, built from the
        ''' "WriteBacnet" request.
        ''' </summary>
        Private Function ProvideRuntimeObjects() As IP2RuntimeObjectCollection Implements IIP2RuntimeObjectsProvider.ProvideRuntimeObjects
            Return New IP2RuntimeObjectCollection(New IP2RuntimeObject() {CreateRuntimeObjectFromRequest(IP2RuntimeObjectType.SmartSenseInput, "WriteBacnet")})
        End Function

#End Region

#Region "IIP2BindingUriProvider"

        ''' <summary>
        ''' The binding URI uses the "WriteSmartSenseInput" request, the same request that element B
        ''' of the control-element binding is built from.
        ''' </summary>
        Private Function GetBindingAbsoluteUri() As String Implements IIP2BindingUriProvider.GetBindingAbsoluteUri
            Return GetComponentRequestAbsoluteUri("WriteSmartSenseInput")
        End Function

#End Region

#End Region

    End Class

End Namespace
