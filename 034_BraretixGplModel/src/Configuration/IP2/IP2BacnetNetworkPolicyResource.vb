' Defines a configurable BACnet network policy resource for the IP2 platform. It holds read-side
' settings (read method, confirmed COV, subscription time, max receive time, poll interval) and
' write-side settings (min send time, max send time, COV increment) as entries in the inherited
' property collection, registered by InitializeProperties. Setup, and every handled change of
' ReadMethod, re-derive the operational state and labels of the dependent read properties, with a
' ManualChange flag blocking re-entrant handling while that happens. When device requirement
' validation throws DeviceRequirementException, configuration is skipped and the error suppressed
' only if the policy is still at its defaults and has no relations. The IIP2Resource members wrap
' at most one configuration request each in a list.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP2.ChangeDetection
Imports Braretix.Gpl.Model.Configuration.IP2.Resource.Extensions
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Gpl.Model.Shapes.Blocks.IP2
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Identity
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Properties


Namespace Configuration.IP2

    '''<summary>Resource representing a configurable BACnet network policy values.</summary>
    <IP2DevicePackageRequirement("com.braretix.dcaf.bacnet")>
    <Serializable>
    <Description("Control Network Policy")>
    <DefaultResourceMode(ResourceMode.Configurable + ResourceMode.Runtime + ResourceMode.Template + ResourceMode.Equipment)>
    <ResourceConfigurationInfoAttribute("BacnetNetworkPolicy")>
    <ResourceBlockInfo(GetType(IP2BacnetNetworkValue))>
    <PlatformResourceAttribute(GetType(IP2Platform))>
    <ObjectJsonWriter(GetType(IP2NetworkPolicyResourceGfxJsonWriter))>
    <ObjectJsonReader(GetType(IP2NetworkPolicyResourceGfxJsonReader))>
    Public Class IP2BacnetNetworkPolicyResource
        Inherits IPResource
        Implements ICovSubscribableObject
        Implements IIP2Resource
        Implements IObjectPropertyContainerIdentityKeyDriven

#Region "Private Constants"

        ''' <summary>
        ''' Category names shared by the attributes below, so read-side and write-side properties
        ''' are grouped under two headings.
        ''' </summary>
        Private Const NetworkPropertiesReadDisplayName As String = "Network Properties (Read)"
        Private Const NetworkPropertiesWriteDisplayName As String = "Network Properties (Write)"

#End Region

#Region "Private Fields"

        ''' <summary>
        ''' Set only while OnResourcePropertyChanged handles a change, so property change events
        ''' raised in that window are not handled again; being NonSerialized, it starts as False
        ''' after deserialization.
        ''' </summary>
        <NonSerialized()> Private m_ManualChange As Boolean
        ''' <summary>
        ''' The initializer runs in both constructors after MyBase.New, so a deserialized instance
        ''' also gets its own handler bound to this resource.
        ''' </summary>
        <NonSerialized()> Private m_ConfigurationDataHandler As IP2ResourceConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of IP2NetworkPolicyGfxConfigurationAnalyzer)(Me)

#End Region

#Region "Shared Properties"

        ''' <summary>
        ''' Each typed getter looks its entry up by name and casts it, so the names must match the
        ''' NameOf values used in InitializeProperties. ObjectName is excluded from serialization
        ''' and counts toward the identity key.
        ''' </summary>
        <Category("General")>
        <DisplayName("Object name")>
        <SerializableProperty(False)>
        <IdentityKeyRelatedProperty(True)>
        Public ReadOnly Property ObjectName As ReflectionMemberProperty(Of String)
            Get
                Return CType(Properties("ObjectName"), ReflectionMemberProperty(Of String))
            End Get
        End Property

        ''' <summary>
        ''' The value here decides which of ConfirmedCov, CovSubscriptionTime, MaxReceiveTime and
        ''' PollInterval are operational or how they are labelled.
        ''' </summary>
        <Category(NetworkPropertiesReadDisplayName)>
        <DisplayName("Read method")>
        <DefaultValue(BacnetIPNetworkValueReadMethod.SubscribeCOV)>
        <ValueRepresentation(ValueRepresentation.Configured)>
        Public Overridable ReadOnly Property ReadMethod As GenericProperty(Of BacnetIPNetworkValueReadMethod)
            Get
                Return CType(properties("ReadMethod"), GenericProperty(Of BacnetIPNetworkValueReadMethod))
            End Get
        End Property

        <Category(NetworkPropertiesReadDisplayName)>
        <DisplayName("Confirmed COV")>
        <DefaultValue(False)>
        Public Overridable ReadOnly Property ConfirmedCov As GenericProperty(Of Boolean)
            Get
                Return CType(properties("ConfirmedCov"), GenericProperty(Of Boolean))
            End Get
        End Property

        ''' <summary>
        ''' In seconds, with units frozen: the default 21600 is 6 hours, and the range runs from 10
        ''' seconds to 86400 (24 hours).
        ''' </summary>
        <Category(NetworkPropertiesReadDisplayName)>
        <DisplayName("COV Subscription time")>
        <DefaultValue(21600)>
        <Range(10, 86400)>
        <NumericPrecision(0)>
        Public Overridable ReadOnly Property CovSubscriptionTime As PropertyWithUnits(Of Single)
            Get
                Return CType(properties("CovSubscriptionTime"), PropertyWithUnits(Of Single))
            End Get
        End Property

        ''' <summary>
        ''' Operational only for SubscribeCOV and SecureSessionCovSubscription; meaningless for any
        ''' other read method.
        ''' </summary>
        <Category(NetworkPropertiesReadDisplayName)>
        <DisplayName("Max receive time")>
        <DefaultValue(600)>
        <Range(0, 86400)>
        <NumericPrecision(0)>
        Public Overridable ReadOnly Property MaxReceiveTime As PropertyWithUnits(Of Single)
            Get
                Return CType(properties("MaxReceiveTime"), PropertyWithUnits(Of Single))
            End Get
        End Property

        ''' <summary>
        ''' Always operational; only its display name changes, to "Poll interval" when ReadMethod is
        ''' Poll.
        ''' </summary>
        <Category(NetworkPropertiesReadDisplayName)>
        <DisplayName("Fallback poll interval")>
        <DefaultValue(60)>
        <Range(0, 86400)>
        <NumericPrecision(0)>
        Public Overridable ReadOnly Property PollInterval As PropertyWithUnits(Of Single)
            Get
                Return CType(properties("PollInterval"), PropertyWithUnits(Of Single))
            End Get
        End Property

        ''' <summary>
        ''' Write-side values are also exposed untyped through ICovSubscribableObject, below.
        ''' </summary>
        <Category(NetworkPropertiesWriteDisplayName)>
        <DisplayName("Min send time")>
        <DefaultValue(5)>
        <Range(0, 86400)>
        <NumericPrecision(0)>
        Public Overridable ReadOnly Property CovMinSendTime As PropertyWithUnits(Of Single)
            Get
                Return CType(properties("CovMinSendTime"), PropertyWithUnits(Of Single))
            End Get
        End Property

        <Category(NetworkPropertiesWriteDisplayName)>
        <DisplayName("Max send time")>
        <DefaultValue(300)>
        <Range(0, 86400)>
        <NumericPrecision(0)>
        Public Overridable ReadOnly Property CovPeriod As PropertyWithUnits(Of Single)
            Get
                Return CType(properties("CovPeriod"), PropertyWithUnits(Of Single))
            End Get
        End Property

        ''' <summary>
        ''' Unlike the other numeric settings, this has no units and no Range attribute.
        ''' </summary>
        <Category(NetworkPropertiesWriteDisplayName)>
        <DisplayName("COV increment")>
        <DefaultValue(1)>
        Public Overridable ReadOnly Property CovIncrement As GenericProperty(Of Single)
            Get
                Return CType(properties("CovIncrement"), GenericProperty(Of Single))
            End Get
        End Property

#End Region

#Region "Properties"

        Private Property ManualChange As Boolean
            Get
                Return Me.m_ManualChange
            End Get
            Set(ByVal value As Boolean)
                Me.m_ManualChange = value
            End Set
        End Property

        ''' <summary>
        ''' Uses the runtime type name, so a derived type gets its own identity family.
        ''' </summary>
        Public ReadOnly Property IdentityFamily As String Implements IIdentityKeyDriven.IdentityFamily
            Get
                Return Me.GetType().Name
            End Get
        End Property

        Private ReadOnly Property IComponentFormatParameterProvider_FormatParameters As Dictionary(Of String, ComponentFormatParameter) Implements IComponentFormatParameterProvider.FormatParameters
            Get
                Return Me.GetComponentFormatParameters()
            End Get
        End Property

        Private ReadOnly Property IGfxConfigurableObject_Id As String Implements IGfxConfigurableObject.Id
            Get
                Return Me.GetResourceConfigurationId()
            End Get
        End Property

        ''' <summary>
        ''' Checks Contains first, so a collection without the entry yields Nothing rather than
        ''' indexing directly as the typed getter does.
        ''' </summary>
        Private ReadOnly Property ICovSubscribableObject_CovMinSendTime As ObjectProperty Implements ICovSubscribableObject.CovMinSendTime
            Get
                If properties.Contains("CovMinSendTime") Then
                    Return properties("CovMinSendTime")
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Private ReadOnly Property ICovSubscribableObject_CovPeriod As ObjectProperty Implements ICovSubscribableObject.CovPeriod
            Get
                If properties.Contains("CovPeriod") Then
                    Return properties("CovPeriod")
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public ReadOnly Property ConfigurationDataHandler As IP2ResourceConfigurationDataHandler Implements IIP2Resource.ConfigurationDataHandler
            Get
                Return Me.m_ConfigurationDataHandler
            End Get
        End Property

        ''' <summary>
        ''' A property counts as default when it has no DefaultValueAttribute or its value equals
        ''' that default; for example, a CovPeriod of 300 keeps the resource default, while 301
        ''' makes this False. The name must also equal the default display name and the description
        ''' must be empty.
        ''' </summary>
        Private ReadOnly Property IsDefault As Boolean
            Get
                For Each prop In properties
                    Dim defaultValue = CType(prop.GetAttribute(GetType(DefaultValueAttribute), True), DefaultValueAttribute)
                    If defaultValue IsNot Nothing Then
                        If defaultValue.Value <> prop.Value Then
                            Return False
                        End If
                    End If
                Next

                If Not String.Equals(Me.Name, Me.GetDefaultNameToDisplay()) Then
                    Return False
                End If

                If Not String.IsNullOrEmpty(Me.Description) Then
                    Return False
                End If
                Return True
            End Get
        End Property

        ''' <summary>
        ''' A resource that has been changed from its defaults, or has any relation, counts as
        ''' effective and is configured even when requirement validation fails.
        ''' </summary>
        Private ReadOnly Property IsEffective As Boolean
            Get
                Return Not IsDefault OrElse GetAllRelations().Count > 0
            End Get
        End Property

#End Region


#Region "Overrides"

        ''' <inheritdoc />
        Public Overrides ReadOnly Property SummarizedObjectIdentification As String
            Get
                ' Index is zero-based, so Index 0 shows as "NP1".
                Return "NP" & (Me.Index + 1)
            End Get
        End Property
#End Region

        Public Sub New(index As Integer)
            MyBase.New(index)
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#Region "Overrides"

        ''' <inheritdoc />
        Protected Overrides Sub InitializeProperties()
            ' The base call must come first because ObjectDescription has to be in the collection
            ' before its position is looked up on the next line.
            MyBase.InitializeProperties()

            ' Inserting ahead of ObjectDescription places the name before the description in
            ' property order.
            properties.Insert(properties.IndexOf(ObjectDescription), New ReflectionMemberProperty(Of String)(Me, NameOf(ObjectName), "Name"))
            properties.Add(New GenericProperty(Of BacnetIPNetworkValueReadMethod)(Me, NameOf(ReadMethod)))
            properties.Add(New GenericProperty(Of Boolean)(Me, NameOf(ConfirmedCov)))
            properties.Add(New PropertyWithUnits(Of Single)(Me, NameOf(CovSubscriptionTime), EngineeringUnits.Seconds))
            properties.Add(New PropertyWithUnits(Of Single)(Me, NameOf(MaxReceiveTime), EngineeringUnits.Seconds))
            properties.Add(New PropertyWithUnits(Of Single)(Me, NameOf(PollInterval), EngineeringUnits.Seconds))
            properties.Add(New PropertyWithUnits(Of Single)(Me, NameOf(CovMinSendTime), EngineeringUnits.Seconds))
            properties.Add(New PropertyWithUnits(Of Single)(Me, NameOf(CovPeriod), EngineeringUnits.Seconds))
            properties.Add(New GenericProperty(Of Single)(Me, NameOf(CovIncrement)))

            ' Freezing units keeps all five time settings in seconds, matching their Range and
            ' DefaultValue attributes.
            CovSubscriptionTime.FreezeUnits = True
            MaxReceiveTime.FreezeUnits = True
            PollInterval.FreezeUnits = True
            CovMinSendTime.FreezeUnits = True
            CovPeriod.FreezeUnits = True
            ObjectName.PropertyResetValue = String.Empty

            ' Save runs last, after every property, unit freeze and reset value is in place.
            Save()
        End Sub

        ''' <inheritdoc />
        Public Overrides Function ShouldConfigureDevice() As Boolean
            ' With no DeviceRequirementManager, the null-conditional call is skipped and the
            ' result is True. Only DeviceRequirementException is caught; other exceptions
            ' propagate.
            Try
                Me.DevicePlatform.DeviceRequirementManager?.ValidateRequirements(Me)
            Catch ex As DeviceRequirementException
                ' A failed requirement check still configures the device when the policy is
                ' effective, and skips it when the policy is untouched.
                Return Me.IsEffective
            End Try

            Return True
        End Function

        ''' <inheritdoc />
        Protected Overrides Sub InternalConfigureDevice(platform As Braretix.Gpl.Model.Platforms.Platform)
            ' When skipped, only a debug entry is logged and the base configuration is not run.
            If Not ShouldConfigureDevice() Then
                NLog.LogManager.GetLogger("PlatformTraceSource").Debug($"{ObjectName.Value} is not configured to device because required service is not installed.")
                Return
            End If

            MyBase.InternalConfigureDevice(platform)
        End Sub

        ''' <inheritdoc />
        Protected Overrides Sub ValidateDeviceRequirements(platform As Platform)
            ' The exception filter swallows the failure only for a non-effective policy; for an
            ' effective one the filter is false and the exception propagates.
            Try
                MyBase.ValidateDeviceRequirements(platform)
            Catch ex As DeviceRequirementException When Not Me.IsEffective
            End Try
        End Sub

        ''' <inheritdoc />
        Protected Overrides Sub InternalSetupResource()
            ' Attributes are assigned after base setup so they reflect the ReadMethod value the
            ' resource was set up with.
            MyBase.InternalSetupResource()

            AssignConfigurationAttributes()
        End Sub

        ''' <summary>
        ''' Skips changes made while attributes are being reassigned, during deserialization, or
        ''' when the value did not change; for example, setting ReadMethod from Poll to Poll returns
        ''' False. Object.Equals treats two Nothing values as equal.
        ''' </summary>
        Protected Function ShouldHandleChange(e As PropertyValueChangedEventArgs) As Boolean
            If Me.ManualChange Then
                Return False
            End If

            If Me.InDeserializationProcess Then
                Return False
            End If

            If Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then
                Return False
            End If

            Return True
        End Function


        ''' <summary>
        ''' Only a ReadMethod change triggers reassignment. The Finally clears ManualChange even if
        ''' an assignment throws, and the base handler runs whether or not the change was handled
        ''' here.
        ''' </summary>
        Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)
            If ShouldHandleChange(e) Then
                Try
                    Me.ManualChange = True
                    If e.RootEvent.Property Is ReadMethod Then
                        HandleReadMethodChange()
                    End If

                Finally
                    Me.ManualChange = False
                End Try
            End If

            MyBase.OnResourcePropertyChanged(e)
        End Sub

        ''' <summary>
        ''' Runs the same four assignments as AssignConfigurationAttributes, in the same order.
        ''' </summary>
        Private Sub HandleReadMethodChange()
            AssignConfirmedCovAttributes()
            AssignCovSubscriptionTimeAttributes()
            AssignMaxReceiveTimeAttributes()
            AssignPollIntervalAttributes()
        End Sub

        Private Sub AssignConfigurationAttributes()
            AssignConfirmedCovAttributes()
            AssignCovSubscriptionTimeAttributes()
            AssignMaxReceiveTimeAttributes()
            AssignPollIntervalAttributes()
        End Sub

        ''' <summary>
        ''' Confirmed COV applies only to SubscribeCOV; under SecureSessionCovSubscription it is
        ''' meaningless, unlike MaxReceiveTime.
        ''' </summary>
        Private Sub AssignConfirmedCovAttributes()
            If ReadMethod.Value = BacnetIPNetworkValueReadMethod.SubscribeCOV Then
                ConfirmedCov.AddAttribute(New OperationalAttribute(True))
            Else
                ConfirmedCov.AddAttribute(New OperationalAttribute(False, PropertyOperationState.Meaningless))
            End If
        End Sub

        Private Sub AssignCovSubscriptionTimeAttributes()
            If ReadMethod.Value = BacnetIPNetworkValueReadMethod.SubscribeCOV Then
                CovSubscriptionTime.AddAttribute(New OperationalAttribute(True))
            Else
                CovSubscriptionTime.AddAttribute(New OperationalAttribute(False, PropertyOperationState.Meaningless))
            End If
        End Sub

        ''' <summary>
        ''' Poll gets the plain label; every other read method shows the interval as a fallback.
        ''' </summary>
        Private Sub AssignPollIntervalAttributes()
            If ReadMethod.Value = BacnetIPNetworkValueReadMethod.Poll Then
                PollInterval.AddAttribute(New DisplayNameAttribute("Poll interval"))
            Else
                PollInterval.AddAttribute(New DisplayNameAttribute("Fallback poll interval"))
            End If
        End Sub

        ''' <summary>
        ''' Both subscription-based read methods keep MaxReceiveTime operational; Poll and any other
        ''' method mark it meaningless.
        ''' </summary>
        Private Sub AssignMaxReceiveTimeAttributes()
            If ReadMethod.Value = BacnetIPNetworkValueReadMethod.SubscribeCOV OrElse ReadMethod.Value = BacnetIPNetworkValueReadMethod.SecureSessionCovSubscription Then
                MaxReceiveTime.AddAttribute(New OperationalAttribute(True))
            Else
                MaxReceiveTime.AddAttribute(New OperationalAttribute(False, PropertyOperationState.Meaningless))
            End If
        End Sub

        ''' <summary>
        ''' The identity key members all delegate to the shared resource identity extensions.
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

        ''' <summary>
        ''' Returns Nothing for a Nothing manager. Otherwise it takes the first existing policy, or
        ''' creates an inactive one at index 0 when none is found, so callers get the same instance
        ''' until another is added.
        ''' </summary>
        Public Shared Function GetOrCreateFirstNetworkPolicyResource(resourceManager As ResourceManager) As IP2BacnetNetworkPolicyResource
            If resourceManager Is Nothing Then
                Return Nothing
            End If

            Dim settingsResource = resourceManager.GetResources(Of IP2BacnetNetworkPolicyResource)(True).FirstOrDefault()
            If settingsResource Is Nothing Then
                settingsResource = CType(resourceManager.CreateInactiveResource(GetType(IP2BacnetNetworkPolicyResource), 0), IP2BacnetNetworkPolicyResource)
            End If

            Return settingsResource
        End Function

#Region "IP2 Request Management"

        ''' <summary>
        ''' Policy indexes start at 0 (see the NP numbering), so -1 lies outside every real index.
        ''' </summary>
        Public Const UnspecifiedNetworkPolicyIndex As Integer = -1

#End Region

#Region "IIP2 Interface Implementation"

        ''' <summary>
        ''' The list holds zero or one request: a Nothing from the creator gives an empty list,
        ''' never Nothing.
        ''' </summary>
        Public Function ProvideWriteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideWriteRequests
            Dim ret As New List(Of IP2ConfigurationRequest)

            Dim request = Me.CreateDeviceConfigurationWriteRequest()
            If request IsNot Nothing Then
                ret.Add(request)
            End If

            Return ret
        End Function

        ''' <summary>
        ''' Same pattern as ProvideWriteRequests, for the read request.
        ''' </summary>
        Public Function ProvideReadRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideReadRequests
            Dim ret As New List(Of IP2ConfigurationRequest)

            Dim request = Me.CreateDeviceConfigurationReadRequest()
            If request IsNot Nothing Then
                ret.Add(request)
            End If

            Return ret
        End Function

        ''' <summary>
        ''' Same pattern as ProvideWriteRequests, for the delete request.
        ''' </summary>
        Public Function ProvideDeleteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideDeleteRequests
            Dim ret As New List(Of IP2ConfigurationRequest)

            Dim request = Me.CreateDeviceConfigurationDeleteRequest()
            If request IsNot Nothing Then
                ret.Add(request)
            End If

            Return ret
        End Function

#End Region
    End Class

End Namespace
