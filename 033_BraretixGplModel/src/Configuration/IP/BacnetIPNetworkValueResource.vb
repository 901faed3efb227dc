' Configures one BACnet/IP network value: a resource that reads or writes one property of an
' object, on either a remote device or the local device. Operation selects the mode, and Target
' names the device, object type, object instance and property. Every property change arrives in
' OnResourcePropertyChanged, which routes it to one of the Handle…Change methods. Those methods
' adjust dependent values and then call the Assign…Attributes methods, which decide whether each
' other property is editable, shown read-only or hidden. ManualChange is held True around that
' work, so the changes it makes are not routed a second time. An optional associated trend log
' resource is added, removed, renamed and kept pointing at the same source as Target, and a
' related remote device resource supplies the device name and instance whenever Save runs.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.CodeLibrary
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Mapping
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Shapes.Blocks.IP
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.Asn
Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Tools
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Gpl.Model.Configuration.Bacnet

Namespace Configuration.IP
''' <summary>
''' All editable state lives in the inherited Properties collection, which InitializeProperties
''' fills. The typed properties below only look entries up by name, so each name string must match
''' the one used when the entry was added, or the getter fails.
''' </summary>
<Serializable()>
<PresentValueCompatibleAttribute(True)>
<Description("Network Value")>
<IncludeInStatisticsAttribute(True)>
<DefaultResourceMode(ResourceMode.Application Or ResourceMode.System Or ResourceMode.Service)>
<ResourceConfigurationInfo("BacnetNetworkValue")>
<ResourceBlockInfo(GetType(BacnetIPNetworkValue))>
<ObjectXmlReader(GetType(BacnetIPNetworkValueResourceXmlReader))>
<ObjectXmlWriter(GetType(BacnetIPNetworkValueResourceXmlWriter))>
Public Class BacnetIPNetworkValueResource
    Inherits IPResource
    Implements ITrendLogResourceOwner, ITrendLogNameProvider, ICustomProjectResourceInsertion, IBacnetObjectInfoProvider, IControllerSpecificConfigurable, IControllerSpecificObjectPropertyProvider, IPresentValueHolder, ICustomAutoIncrementationProvider

    ''' <summary>
    ''' NetworkPropertiesDisplayName matches the literal category on the read-side network
    ''' properties. UpdateNetworkPropertiesCategoryName switches those properties to the "(Read)"
    ''' name when a writable remote object also shows the "(Write)" category, so the two groups can
    ''' be told apart.
    ''' </summary>
    Protected Const NetworkPropertiesDisplayName As String = "Network Properties"
    Private Const NetworkPropertiesReadDisplayName As String = "Network Properties (Read)"
    Private Const NetworkPropertiesWriteDisplayName As String = "Network Properties (Write)"

    ''' <summary>
    ''' Re-entrancy guard. While it is True, ShouldHandleChange rejects change events, so values set
    ''' by the handlers do not start another round of handling. It is not serialized, so it is False
    ''' again after loading.
    ''' </summary>
    <NonSerialized>
    Private m_ManualChange As Boolean
    ''' <summary>
    ''' Set only while the base Cancel runs. A Finally block clears it, so an exception cannot leave
    ''' it set.
    ''' </summary>
    <NonSerialized>
    Private m_Cancelling As Boolean
    ''' <summary>
    ''' Caches the answer of CheckPriorityTableFromNetwork, so the network is asked once. The cached
    ''' result is kept in m_HasPriorityTable until a change to Target or Operation resets this flag.
    ''' </summary>
    <NonSerialized>
    Private m_PriorityArrayPropertyRead As Boolean
    <NonSerialized>
    Private m_HasPriorityTable As Boolean

#Region "Properties"

#Region "Target Selection"

    ''' <summary>
    ''' A derived class can return False to keep the Network Properties category fixed.
    ''' UpdateNetworkPropertiesCategoryName then returns without changing anything.
    ''' </summary>
    Protected Overridable ReadOnly Property NetworkPropertiesCategoryNameUpdatable As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' AssignObjectTypeAttributes passes this value to the object type enum provider, which decides
    ''' whether the offered object types are enforced.
    ''' </summary>
    Protected Overridable ReadOnly Property RestrictObjectType As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Changing this property makes HandleOperationChange reassign almost every attribute of the
    ''' resource. The choices offered come from OnGetSupportedOperation.
    ''' </summary>
    <Category("Operation")>
    <DisplayName("Operation")>
    <DefaultValueAttribute(BacnetIPNetworkValueOperation.ReadRemoteProperty)>
    <CustomEnumProvider("OnGetSupportedOperation", False, True)>
    <[Shared].Properties.XmlElementName("ServiceType")>
    <ResourceDrivenUserTrigger(True)>
    <ValueRepresentation(ValueRepresentation.ValueOnly)>
    <Reportable(True, 90, "Operation")>
    Public ReadOnly Property Operation As GenericProperty(Of BacnetIPNetworkValueOperation)
        Get
            Return Properties("Operation")
        End Get
    End Property

    ''' <summary>
    ''' Editable only for ReadRemoteProperty together with ReceiveBroadcast. In other combinations,
    ''' AssignUseAnyDevicesAttributes disables it and forces it back to False, except while InUpdate
    ''' is set.
    ''' </summary>
    <Category("Target Selection")>
    <DisplayName("Any devices")>
    <DefaultValueAttribute(False)>
    <XmlElementPath("General")>
    <Operational(False)>
    Public Overridable ReadOnly Property UseAnyDevices As GenericProperty(Of Boolean)
        Get
            Return Properties("UseAnyDevices")
        End Get
    End Property

    ''' <summary>
    ''' InitializeProperties makes this property the owner of the reference.
    ''' OnResourcePropertyChanged compares each root event both against Target itself and against
    ''' its nested DeviceInstance, ObjectType, ObjectInstance and PropertyIdentifier.
    ''' </summary>
    <Category("Target Selection")>
    <DisplayName("Target")>
    <MergeInParent(True)>
    Public ReadOnly Property Target As GenericProperty(Of BacnetIPObjectReference)
        Get
            Return Properties("Target")
        End Get
    End Property

    ''' <summary>
    ''' HandlePropertyIDChange fills this value from the standard property definition. It becomes
    ''' read-only when that definition gives a type, and it is operational only for
    ''' WriteRemoteProperty and ReadWriteRemoteProperty.
    ''' </summary>
    <Category("Target Selection")>
    <DisplayName("Data type")>
    <DefaultValueAttribute(AsnPrimitiveType.Real)>
    <Operational(False)>
    <CustomEnumProvider("OnGetSupportedDataTypes", False, True)>
    <ValueRepresentation(ValueRepresentation.ValueOnly)>
    <Reportable(True, 60, "Data Type")>
    Public ReadOnly Property DataType As GenericProperty(Of AsnPrimitiveType)
        Get
            Return Properties("DataType")
        End Get
    End Property

    ''' <summary>
    ''' Holds a copy of the related remote device's object name, set by UpdateDeviceDisplayName. A
    ''' non-empty value is what makes IsOwnedByRemoteDevice True, and it becomes the prefix of the
    ''' default trend log name.
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property DeviceDisplayName As GenericProperty(Of String)
        Get
            Return Properties("DeviceDisplayName")
        End Get
    End Property


#End Region

#Region "Network Properties"

    ''' <summary>
    ''' Stays Poll unless the target property is PresentValue. HandlePropertyIDChange forces Poll
    ''' for any other property, and AssignReadMethodAttributes then shows the value read-only.
    ''' </summary>
    <Category("Network Properties")>
    <DisplayName("Read method")>
    <DefaultValueAttribute(1)>
    <ValueRepresentation(ValueRepresentation.ValueOnly)>
    Public Overridable ReadOnly Property ReadMethod As GenericProperty(Of BacnetIPNetworkValueReadMethod)
        Get
            Return Properties("ReadMethod")
        End Get
    End Property

    ''' <summary>
    ''' Editable under the same condition as CovSubscriptionTime: a remote COV read of PresentValue.
    ''' For other properties read by COV it is shown read-only, and in every other case it is not
    ''' operational.
    ''' </summary>
    <Category("Network Properties")>
    <DisplayName("Confirmed COV")>
    <DefaultValueAttribute(False)>
    Public Overridable ReadOnly Property ConfirmedCov As GenericProperty(Of Boolean)
        Get
            Return Properties("ConfirmedCov")
        End Get
    End Property
    ''' <summary>
    ''' Operational only when IsDefaultValueEffective holds, that is, for remote reads. The NaN
    ''' default means no default value is set.
    ''' </summary>
    <Category("Network Properties")>
    <DisplayName("Default value")>
    <DefaultValueAttribute(Single.NaN)>
    <Reportable(True, 40, "Default Value")>
    Public Overridable ReadOnly Property DefaultValue As GenericProperty(Of Single)
        Get
            Return Properties("DefaultValue")
        End Get
    End Property

    ''' <summary>
    ''' Measured in seconds: InitializeProperties creates it with EngineeringUnits.Second and
    ''' freezes the unit. The default of 21600 s is 6 hours.
    ''' </summary>
    <Category("Network Properties")>
    <DisplayName("COV Subscription time")>
    <DefaultValueAttribute(21600)>
    <Range(10.0, 86400.0)>
    Public Overridable ReadOnly Property CovSubscriptionTime As PropertyWithUnits(Of Single)
        Get
            Return Properties("CovSubscriptionTime")
        End Get
    End Property

    ''' <summary>
    ''' Measured in seconds; the default of 600 s is 10 minutes. It is operational only for remote
    ''' reads that do not poll, and for those reads it is also the reported time interval.
    ''' </summary>
    <Category("Network Properties")>
    <DisplayName("Max receive time")>
    <DefaultValueAttribute(600)>
    <Range(0.0, 86400.0)>
    Public Overridable ReadOnly Property MaxReceiveTime As PropertyWithUnits(Of Single)
        Get
            Return Properties("MaxReceiveTime")
        End Get
    End Property

    ''' <summary>
    ''' One value with three roles. AssignUpdateIntervalAttributes renames it to Poll interval,
    ''' Fallback poll interval or Write interval, depending on Direction and ReadMethod. It is not
    ''' operational when the local device is used.
    ''' </summary>
    <Category("Network Properties")>
    <DisplayName("Fallback poll interval")>
    <DefaultValueAttribute(60)>
    <Range(0.0, 86400.0)>
    Public Overridable ReadOnly Property UpdateInterval As PropertyWithUnits(Of Single)
        Get
            Return Properties("UpdateInterval")
        End Get
    End Property

    ''' <summary>
    ''' Hidden from both the editor and the XML unless the target is a writable remote object; see
    ''' AssignMinSendTimeAttributes.
    ''' </summary>
    <Category("Network Properties (Write)")>
    <DisplayName("Min send time")>
    <DefaultValueAttribute(5)>
    <Range(0.0, 86400.0)>
    <XmlVisible(False)>
    <Operational(False)>
    Public Overridable ReadOnly Property MinSendTime As PropertyWithUnits(Of Single)
        Get
            Return Properties("MinSendTime")
        End Get
    End Property

    ''' <summary>
    ''' Shown and written only for writable analog remote objects (AnalogOutput or AnalogValue); see
    ''' AssignCovIncrementAttributes.
    ''' </summary>
    <Category("Network Properties (Write)")>
    <DisplayName("COV Increment")>
    <DefaultValueAttribute(1)>
    <XmlVisible(False)>
    <Operational(False)>
    Public Overridable ReadOnly Property CovIncrement As GenericProperty(Of Single)
        Get
            Return Properties("CovIncrement")
        End Get
    End Property

#End Region

#Region "Trend Logs"

    ''' <summary>
    ''' Switching this value adds or removes the associated trend log resource through
    ''' HandleGenerateTrendLogChange. It is operational only when Direction is Read or Both.
    ''' </summary>
    <Category("Trending")>
    <DisplayName("Generate trend logs")>
    <XmlElementPath("General")>
    <DefaultValueAttribute(False)>
    <ResourceDrivenUserTrigger(True)>
    Public ReadOnly Property GenerateTrendLogProperty As GenericProperty(Of Boolean) Implements ITrendLogResourceOwner.GenerateTrendLogProperty
        Get
            Return Properties("GenerateTrendLog")
        End Get
    End Property

    Public ReadOnly Property IsUsingLocalDevice As Boolean
        Get
            ' Only the three local operations count as local. RemoteObject and every remote
            ' property operation fall to Case Else and count as remote.
            Select Case Operation.Value
                Case BacnetIPNetworkValueOperation.ReadLocalProperty,
                     BacnetIPNetworkValueOperation.WriteLocalProperty,
                     BacnetIPNetworkValueOperation.ReadWriteLocalProperty
                    Return True

                Case Else
                    Return False

            End Select
        End Get
    End Property

    Public ReadOnly Property IsUsingRemoteDevice As Boolean
        Get
            Return Not IsUsingLocalDevice
        End Get
    End Property

    Public ReadOnly Property Direction As BacnetIPNetworkValueDirection
        Get
            ' RemoteObject lands in Case Else. A writable remote object type (see
            ' IsWritableRemoteObject) gives Write Or Read, and any other type gives Read alone.
            ' For example, RemoteObject on AnalogValue yields both bits, while on AnalogInput it
            ' yields Read only.
            Select Case Operation.Value
                Case BacnetIPNetworkValueOperation.ReadRemoteProperty,
                     BacnetIPNetworkValueOperation.ReadLocalProperty
                    Return BacnetIPNetworkValueDirection.Read

                Case BacnetIPNetworkValueOperation.WriteRemoteProperty,
                     BacnetIPNetworkValueOperation.WriteLocalProperty
                    Return BacnetIPNetworkValueDirection.Write

                Case BacnetIPNetworkValueOperation.ReadWriteRemoteProperty,
                     BacnetIPNetworkValueOperation.ReadWriteLocalProperty
                    Return BacnetIPNetworkValueDirection.Both

                Case Else
                    Return If(IsWritableRemoteObject(),
                              BacnetIPNetworkValueDirection.Write Or BacnetIPNetworkValueDirection.Read,
                              BacnetIPNetworkValueDirection.Read)

            End Select
        End Get
    End Property

    ''' <summary>
    ''' Each Reportable… property is computed on demand by the delegate given in
    ''' InitializeProperties. None of them is browsable, serialized or written to XML; they exist to
    ''' feed reports.
    ''' </summary>
    <Browsable(False)>
    <SerializableProperty(False)>
    <XmlVisible(False)>
    <Reportable(True, 80, "Device Instance")>
    Public ReadOnly Property ReportableDeviceInstance As CustomGenericProperty(Of String)
        Get
            Return Properties("ReportableDeviceInstance")
        End Get
    End Property

    <Browsable(False)>
    <SerializableProperty(False)>
    <XmlVisible(False)>
    <Reportable(True, 70, "Object Instance")>
    Public ReadOnly Property ReportableObjectInstance As CustomGenericProperty(Of String)
        Get
            Return Properties("ReportableObjectInstance")
        End Get
    End Property

    <Browsable(False)>
    <SerializableProperty(False)>
    <XmlVisible(False)>
    <Reportable(True, 50, "Property")>
    Public ReadOnly Property ReportableProperty As CustomGenericProperty(Of String)
        Get
            Return Properties("ReportableProperty")
        End Get
    End Property

    <Browsable(False)>
    <SerializableProperty(False)>
    <XmlVisible(False)>
    <Reportable(True, 30, "Time Interval")>
    Public ReadOnly Property ReportableTimeInterval As CustomGenericProperty(Of String)
        Get
            Return Properties("ReportableTimeInterval")
        End Get
    End Property

    ''' <summary>
    ''' The delegate in InitializeProperties returns Nothing unless trend logging is enabled, so no
    ''' image is reported for a value without a trend log.
    ''' </summary>
    <Browsable(False)>
    <SerializableProperty(False)>
    <XmlVisible(False)>
    <Reportable(True, 500, "")>
    Public ReadOnly Property ReportableTrendLogImage As CustomGenericProperty(Of Image)
        Get
            Return Properties("ReportableTrendLogImage")
        End Get
    End Property

    Public ReadOnly Property TrendLogEnabled As Boolean Implements ITrendLogResourceOwner.TrendLogEnabled
        Get
            Return GenerateTrendLogProperty IsNot Nothing AndAlso GenerateTrendLogProperty.Value
        End Get
    End Property

    ''' <summary>
    ''' Mirrors the resource Name through reflection, so editing it renames the resource.
    ''' InitializeProperties inserts it just before ObjectDescription so that it is listed ahead of
    ''' the description.
    ''' </summary>
    <DisplayName("Object name")>
    <CategoryAttribute("General")>
    <SerializableProperty(False)>
    Public ReadOnly Property ObjectName As ReflectionMemberProperty(Of String)
        Get
            Return Properties("ObjectName")
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Both lists are filled once by the shared constructor and are never reassigned afterwards.
    ''' </summary>
    Private Shared _RemoteObjectTypes As IReadOnlyCollection(Of ObjectType)
    Private Shared _SupportedDataTypes As IReadOnlyCollection(Of AsnPrimitiveType)

    Public Shared ReadOnly Property RemoteObjectTypes As IReadOnlyCollection(Of ObjectType)
        Get
            Return _RemoteObjectTypes
        End Get
    End Property

    Public Shared ReadOnly Property SupportedDataTypes As IReadOnlyCollection(Of AsnPrimitiveType)
        Get
            Return _SupportedDataTypes
        End Get
    End Property

    Public ReadOnly Property TrendLogName As String Implements ITrendLogNameProvider.TrendLogName
        Get
            ' DeviceDisplayName is refreshed from the related remote device first, so a device
            ' renamed since the last Save yields its current name. Without a device, the name
            ' comes from the resource name alone.
            If IsOwnedByRemoteDevice Then
                UpdateDeviceDisplayName()
                Return GetDefaultTrendLogName(DeviceDisplayName.Value, Name)
            Else
                Return GetDefaultTrendLogName(Nothing, Name)
            End If
        End Get
    End Property

    <Category("General")>
    <DisplayName("Controller specific")>
    <XmlVisible(False)>
    <DefaultValue(False)>
    <Reportable(True, "Controller Specific")>
    Public ReadOnly Property ControllerSpecific As GenericProperty(Of Boolean)
        Get
            Return Properties("ControllerSpecific")
        End Get
    End Property

    ''' <summary>
    ''' ControllerSpecific exposed under the interface name.
    ''' </summary>
    Public ReadOnly Property ControllerSpecificProperty As GenericProperty(Of Boolean) Implements IControllerSpecificConfigurable.ControllerSpecificProperty
        Get
            Return ControllerSpecific
        End Get
    End Property

    Public ReadOnly Property ControllerSpecificEnabled As Boolean Implements IControllerSpecificConfigurable.ControllerSpecificEnabled
        Get
            Return ControllerSpecific.Value
        End Get
    End Property

#End Region

    Private ReadOnly Property ResourceType As String Implements IControllerSpecificObjectPropertyProvider.ResourceType
        Get
            Return MyBase.GetDeviceResourceName()
        End Get
    End Property

    Private ReadOnly Property ResourceNumber As Integer Implements IControllerSpecificObjectPropertyProvider.ResourceNumber
        Get
            ' One-based number: Index 0 gives ResourceNumber 1.
            Return MyBase.Index + 1
        End Get
    End Property

    Public ReadOnly Property IsOwnedByRemoteDevice As Boolean
        Get
            ' Depends only on DeviceDisplayName being non-empty, so it reflects the last
            ' UpdateDeviceDisplayName call rather than a fresh lookup of the relation.
            Return Not String.IsNullOrEmpty(DeviceDisplayName.Value)
        End Get
    End Property

    Protected Property ManualChange As Boolean
        Get
            Return m_ManualChange
        End Get
        Set(ByVal value As Boolean)
            m_ManualChange = value
        End Set
    End Property

    Public ReadOnly Property IsDefaultValueEffective As Boolean
        Get
            ' A default value only matters where something is read from a remote device.
            ' AssignDefaultValueAttributes makes DefaultValue operational exactly in this case.
            Return IsUsingRemoteDevice AndAlso (Direction And BacnetIPNetworkValueDirection.Read) = BacnetIPNetworkValueDirection.Read
        End Get
    End Property

#Region "Shared constructor"

    ''' <summary>
    ''' Runs once, before the type is first used, so both lists are ready for the enum providers and
    ''' for IsValidRemoteObjectType.
    ''' </summary>
    Shared Sub New()
        _SupportedDataTypes = {AsnPrimitiveType.Boolean, AsnPrimitiveType.Integer, AsnPrimitiveType.Double, AsnPrimitiveType.Real, AsnPrimitiveType.CharacterString}
        _RemoteObjectTypes = BacnetIPNetworkValue.GetSupportedObjectTypes()
    End Sub

#End Region

#Region "Constructors"

    Public Sub New(ByVal index As Integer)
        MyBase.New(index)
    End Sub

    ''' <summary>
    ''' Serialization constructor. The non-serialized flags start False, and the dynamic attributes
    ''' are rebuilt later in OnDeserializationProcessCompleted.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

#End Region

    ''' <summary>
    ''' Attributes depend on the loaded values, so they are rebuilt once loading is complete.
    ''' ManualChange keeps the change events this raises away from the handlers; otherwise, for
    ''' example, HandlePropertyIDChange would overwrite the loaded DataType and ReadMethod. The
    ''' Finally block clears the flag and calls the base method even when a step throws.
    ''' </summary>
    Protected Overrides Sub OnDeserializationProcessCompleted(ByVal context As DeserializationStreamingContext)
        Try
            ManualChange = True
            AssignConfigurationAttributes()
            UpdateNetworkPropertiesCategoryName()
            Save()
        Finally
            ManualChange = False
            MyBase.OnDeserializationProcessCompleted(context)
        End Try
    End Sub

    Public Overrides Sub Save()
        ' The device name and device instance are pulled from the related remote device before the
        ' base save, so the saved values follow that device. Without a relation, both keep their
        ' current values.
        UpdateDeviceDisplayName()
        UpdateDeviceInstance()
        MyBase.Save()
    End Sub

    Protected Overrides Sub InitializeProperties()
        MyBase.InitializeProperties()

        ' Entries are created here and then found by name through the typed properties, so an
        ' entry must exist before its getter is used. The attribute calls at the end depend on all
        ' the entries above.
        Properties.Insert(Properties.IndexOf(ObjectDescription), New ReflectionMemberProperty(Of String)(Me, "ObjectName", "Name"))

        Properties.Add(New GenericProperty(Of Boolean)(Me, "ControllerSpecific"))

        Properties.Add(New GenericProperty(Of BacnetIPNetworkValueOperation)(Me, "Operation"))
        Properties.Add(New GenericProperty(Of Boolean)(Me, "UseAnyDevices"))
        Properties.Add(New GenericProperty(Of BacnetIPObjectReference)(Me, "Target", New BacnetIPObjectReference()))
        ' The target's properties are owned under the resource (its controller-specific data names them by their path).
        Target.Value.SetOwner(Target)
        Properties.Add(New GenericProperty(Of String)(Me, "DeviceDisplayName"))
        Properties.Add(New GenericProperty(Of AsnPrimitiveType)(Me, "DataType"))

        Properties.Add(New GenericProperty(Of BacnetIPNetworkValueReadMethod)(Me, "ReadMethod"))
        Properties.Add(New GenericProperty(Of Boolean)(Me, "ConfirmedCov"))
        Properties.Add(New PropertyWithUnits(Of Single)(Me, "CovSubscriptionTime", EngineeringUnits.Second))
        Properties.Add(New PropertyWithUnits(Of Single)(Me, "MaxReceiveTime", EngineeringUnits.Second))
        Properties.Add(New PropertyWithUnits(Of Single)(Me, "MinSendTime", EngineeringUnits.Second))
        Properties.Add(New GenericProperty(Of Single)(Me, "CovIncrement"))
        Properties.Add(New PropertyWithUnits(Of Single)(Me, "UpdateInterval", EngineeringUnits.Second))
        Properties.Add(New GenericProperty(Of Single)(Me, "DefaultValue"))
        Properties.Add(New GenericProperty(Of Boolean)(Me, "GenerateTrendLog"))

        ' These delegates recompute each reportable value every time it is read, so reports follow
        ' the current target without any extra update step.
        Properties.Add(New CustomGenericProperty(Of String)(Me, "ReportableDeviceInstance", AddressOf GetFormattedDeviceInstance))
        Properties.Add(New CustomGenericProperty(Of String)(Me, "ReportableObjectInstance", AddressOf GetFormattedObjectInstance))
        Properties.Add(New CustomGenericProperty(Of String)(Me, "ReportableProperty", AddressOf GetFormattedProperty))
        Properties.Add(New CustomGenericProperty(Of String)(Me, "ReportableTimeInterval", AddressOf GetFormattedTimeInterval))
        Properties.Add(New CustomGenericProperty(Of Image)(Me, "ReportableTrendLogImage", Function()
                                                                                               If Not TrendLogEnabled Then
                                                                                                   Return Nothing
                                                                                               End If

                                                                                               Return TrendLogImage
                                                                                           End Function))

        ' The time values stay in seconds; a user cannot switch their unit.
        CovSubscriptionTime.FreezeUnits = True
        UpdateInterval.FreezeUnits = True
        MaxReceiveTime.FreezeUnits = True
        MinSendTime.FreezeUnits = True

        ObjectName.PropertyResetValue = String.Empty

        ' The controller-specific attributes start from the initial ControllerSpecific value, and
        ' OnControllerSpecificChanged refreshes them when that value changes.
        AssignOperationControllerSpecificAttribute()
        Target.Value.DeviceInstance.AddAttribute(New ControllerSpecificPropertyAttribute(ControllerSpecific.Value))
        Target.Value.ObjectInstance.AddAttribute(New ControllerSpecificPropertyAttribute(ControllerSpecific.Value))

        ' This Save fills DeviceDisplayName and the device instance from a related remote device,
        ' if there is one.
        Save()
    End Sub

#Region "Resource copy/automatic naming"

    Public Overrides Function CanCopyTo(ByVal resource As ConfigurableResource) As Boolean
        ' A value owned by a remote device can only be copied onto another owned value, and an
        ' unowned value only onto another unowned one, so device-bound settings never land on a
        ' value without a device.
        Return MyBase.CanCopyTo(resource) AndAlso IsOwnedByRemoteDevice = CType(resource, BacnetIPNetworkValueResource).IsOwnedByRemoteDevice
    End Function

    Protected Overrides Function GetAutomaticNamingExistingResources() As List(Of ResourceUsageInfo)
        ' Automatic naming compares only against network values under the same remote device. Two
        ' values without a device both return Nothing, so they count as one group.
        Return MyBase.GetAutomaticNamingExistingResources().Where(Function(resource) CType(resource, BacnetIPNetworkValueResource).GetRemoteDeviceResource() Is GetRemoteDeviceResource()).ToList()
    End Function

#End Region

#Region "On changed handling"

    Public Overrides Sub Cancel()
        Try
            m_Cancelling = True
            MyBase.Cancel()
        Finally
            m_Cancelling = False
        End Try
    End Sub

    Protected Function ShouldHandleChange(ByVal e As PropertyValueChangedEventArgs) As Boolean
        ' Rejects events while the handlers are already running, while deserializing, and when the
        ' root value did not actually change, for example when ReadMethod is set to its current
        ' value.
        If ManualChange OrElse InDeserializationProcess OrElse Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then
            ' Done to avoid infinite loops
            Return False
        End If

        Return True
    End Function

    Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)
        ' A target set whole (as a project read sets it) is owned under the resource too.
        If e.RootEvent.Property Is Target AndAlso Target.Value IsNot Nothing Then Target.Value.SetOwner(Target)
        ' The owner is set before this guard, so a wholly replaced target gets its owner even
        ' during deserialization or while ManualChange is set.
        If ShouldHandleChange(e) Then
            Try
                ManualChange = True

                ' Any priority-table answer cached by CheckPriorityTableFromNetwork belongs to the
                ' old target and must be read again.
                If e.Property Is Target OrElse
                e.Property Is Operation Then
                    ' Don't keep informations of previously accessed remote device
                    m_PriorityArrayPropertyRead = False
                End If

                ' Only the first matching branch runs. Target is tested before its nested
                ' properties, so replacing the whole reference runs HandleTargetChange, which in
                ' turn runs the handlers for all four nested parts.
                If e.RootEvent.Property Is Target Then
                    HandleTargetChange()
                ElseIf e.RootEvent.Property Is Operation Then
                    HandleOperationChange()
                ElseIf Target IsNot Nothing AndAlso e.RootEvent.Property Is Target.Value.DeviceInstance Then
                    HandleDeviceIDChange()
                ElseIf Target IsNot Nothing AndAlso e.RootEvent.Property Is Target.Value.ObjectType Then
                    HandleObjectTypeChange()
                ElseIf Target IsNot Nothing AndAlso e.RootEvent.Property Is Target.Value.ObjectInstance Then
                    HandleObjectInstanceChange()
                ElseIf Target IsNot Nothing AndAlso e.RootEvent.Property Is Target.Value.PropertyIdentifier Then
                    HandlePropertyIDChange()
                ElseIf e.RootEvent.Property Is ReadMethod Then
                    HandleReadMethodChange()
                ElseIf e.RootEvent.Property Is GenerateTrendLogProperty Then
                    HandleGenerateTrendLogChange()
                ElseIf e.RootEvent.Property Is UseAnyDevices Then
                    HandleUseAnyDevicesChange()
                ElseIf e.RootEvent.Property Is ObjectDescription Then
                    OnDescriptionChanged()
                ElseIf e.RootEvent.Property Is ControllerSpecific Then
                    OnControllerSpecificChanged()
                End If
            Finally
                ManualChange = False
            End Try
        End If

        ' The base handler runs for every event, including those skipped by ShouldHandleChange.
        MyBase.OnResourcePropertyChanged(e)
    End Sub

    Private Sub OnDescriptionChanged() Implements ITrendLogResourceOwner.OnDescriptionChanged
        ' Sync trend log description
        BacnetIPTrendLogResource.UpdateTrendLogDescription(Me)
    End Sub

    Private Sub OnControllerSpecificChanged()
        ' The controller-specific attributes on Operation, DeviceInstance and ObjectInstance all
        ' depend on ControllerSpecific, so all three are reassigned whenever it flips.
        AssignOperationAttributes()
        AssignDeviceIDAttributes()
        AssignObjectInstanceAttributes()
    End Sub

    Protected Overrides Sub OnPropertyChanged(ByVal e As Gpl.Model.PropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)

        ' The old default trend log name is rebuilt from the old value. For example, with device
        ' "AHU" and a rename from "Temp" to "Supply", any trend log whose name starts with the
        ' formatted "AHU - Temp" is renamed to TrendLogName, now built from "Supply". Setting
        ' ManualChange keeps the renaming from recursing into this method.
        If e.PropertyName = "Name" Then
            If Not ManualChange Then
                ' Change the default trend log name if the resource is renamed
                ManualChange = True
                UpdateDefaultTrendLogName(GetDefaultTrendLogName(DeviceDisplayName.Value, CStr(e.OldValue)))
                ManualChange = False
            End If
        ElseIf e.PropertyName = "DeviceDisplayName" Then
            ' Update the default trend log name if the device is renamed
            If Not ManualChange Then
                ManualChange = True
                UpdateDefaultTrendLogName(GetDefaultTrendLogName(CStr(e.OldValue), Name))
                ManualChange = False
            End If
        End If
    End Sub

    Private Sub UpdateDefaultTrendLogName(ByVal oldDefaultName As String)
        ' Without a resource manager there are no relations to follow.
        If ResourceManager Is Nothing Then
            Return
        End If
        Dim bindings As List(Of ResourceRelationship) = ResourceManager.GetRelationsAsSource(Me, GetType(BacnetIPTrendLogResource))

        For Each binding In bindings
            ' Only association relations are renamed, and only when the trend log name still
            ' starts with the old default, so a name the user has changed by hand is left alone.
            If binding.Type <> ResourceRelationshipType.Association Then
                Continue For
            End If

            Dim trendLogResource As BacnetIPTrendLogResource = CType(binding.ToResource, BacnetIPTrendLogResource)
            If trendLogResource.ObjectName.Value.StartsWith(oldDefaultName) Then
                trendLogResource.ObjectName.Value = TrendLogName
                trendLogResource.ObjectName.Save()
            End If
        Next
    End Sub

#Region "Handle changes in configuration"

    ''' <summary>
    ''' A whole new target can change all four parts at once. The attributes of each part are
    ''' reassigned, and then each part's handler runs to copy its value into the trend log source
    ''' and to refresh the data type and read method.
    ''' </summary>
    Protected Overridable Sub HandleTargetChange()
        AssignDeviceIDAttributes()
        AssignObjectTypeAttributes()
        AssignObjectInstanceAttributes()
        AssignPropertyIDAttributes()

        HandleDeviceIDChange()
        HandleObjectTypeChange()
        HandleObjectInstanceChange()
        HandlePropertyIDChange()
    End Sub

    Protected Overridable Sub HandleOperationChange()
        ' UseLocalDevice is synchronized first, because AddTrendLogResource copies it into a new
        ' trend log. The trend log flag is cleared for write-only directions before the trend log
        ' is added or removed. HandleObjectTypeChange then cascades into HandlePropertyIDChange,
        ' and the category name is updated last.
        Target.Value.UseLocalDevice.Value = IsUsingLocalDevice

        AssignGenerateTrendLogValue()
        HandleGenerateTrendLogChange()

        AssignDeviceIDAttributes()
        AssignObjectTypeAttributes()
        AssignObjectInstanceAttributes()
        AssignPropertyIDAttributes()
        AssignDataTypeAttributes()
        AssignUpdateIntervalAttributes()
        AssignMaxReceiveTimeAttributes()
        AssignMinSendTimeAttributes()
        AssignCovIncrementAttributes()
        AssignDefaultValueAttributes()
        AssignReadMethodAttributes()
        AssignSubscriptionTimeAttributes()
        AssignGenerateTrendLogAttributes()
        AssignUseAnyDevicesAttributes()

        HandleObjectTypeChange()

        UpdateNetworkPropertiesCategoryName()
    End Sub

    Private Sub UpdateNetworkPropertiesCategoryName()
        ' For example, RemoteObject on AnalogOutput puts the read settings under "Network
        ' Properties (Read)", next to the "(Write)" MinSendTime. Any other target uses "Network
        ' Properties".
        If Not NetworkPropertiesCategoryNameUpdatable Then
            Return
        End If

        Dim category As CategoryAttribute
        If IsWritableRemoteObject() Then
            category = New CategoryAttribute(NetworkPropertiesReadDisplayName)
        Else
            category = New CategoryAttribute(NetworkPropertiesDisplayName)
        End If
        ReadMethod.AddAttribute(category)
        ConfirmedCov.AddAttribute(category)
        DefaultValue.AddAttribute(category)
        CovSubscriptionTime.AddAttribute(category)
        MaxReceiveTime.AddAttribute(category)
        UpdateInterval.AddAttribute(category)
    End Sub

    Protected Overridable Sub HandleDeviceIDChange()
        ' Each part of the target is mirrored into the source of the associated trend log, when
        ' one exists.
        Dim trendLogResource As BacnetIPTrendLogResource = GetTrendLogResource()

        If trendLogResource IsNot Nothing AndAlso Target.Value IsNot Nothing Then
            trendLogResource.Source.Value.DeviceInstance.Value = Target.Value.DeviceInstance.Value
            trendLogResource.Source.Value.DeviceInstance.Save()
        End If

        ' A Device object is addressed by the device instance, so for ObjectType Device the object
        ' instance is kept equal to it. For example, device instance 1200 sets object instance
        ' 1200.
        If Target.Value.ObjectType.Value = Braretix.Network.Data.Bacnet.ObjectType.Device Then
            Target.Value.ObjectInstance.Value = Target.Value.DeviceInstance.Value
        End If
    End Sub

    Protected Overridable Sub HandleObjectTypeChange()
        ' The trend log copy is made first, before any of the changes below can trigger further
        ' handling.
        Dim trendLogResource As BacnetIPTrendLogResource = GetTrendLogResource()

        If trendLogResource IsNot Nothing AndAlso Target.Value IsNot Nothing Then
            trendLogResource.Source.Value.ObjectType.Value = Target.Value.ObjectType.Value
            trendLogResource.Source.Value.ObjectType.Save()
        End If

        ' Force auto-update
        Target.Value.PropertyIdentifier.NotifyValueChanged(Target.Value.PropertyIdentifier, Nothing)
        ' Notifying with Nothing changes no value, but it lets the auto-update logic re-evaluate
        ' the dependent property. For the local device, the instance list also depends on the
        ' type.
        If IsUsingLocalDevice Then
            Target.Value.ObjectInstance.NotifyValueChanged(Target.Value.ObjectInstance, Nothing)
        End If

        If Target.Value.ObjectType.Value = Braretix.Network.Data.Bacnet.ObjectType.Device Then
            Target.Value.ObjectInstance.Value = Target.Value.DeviceInstance.Value
        End If

        ' A new type can change the standard property definitions, so the data type and read
        ' method are recomputed, and the instance and type choices are rebuilt.
        HandlePropertyIDChange()
        AssignObjectInstanceAttributes()
        AssignObjectTypeAttributes()
        UpdateNetworkPropertiesCategoryName()
    End Sub

    Protected Overridable Sub HandleObjectInstanceChange()
        ' Only the trend log source depends on the object instance here.
        Dim trendLogResource As BacnetIPTrendLogResource = GetTrendLogResource()

        If trendLogResource IsNot Nothing AndAlso Target.Value IsNot Nothing Then
            trendLogResource.Source.Value.ObjectInstance.Value = Target.Value.ObjectInstance.Value
            trendLogResource.Source.Value.ObjectInstance.Save()
        End If
    End Sub

    Protected Overridable Sub HandlePropertyIDChange()
        Dim propertyId As PropertyIdentifier = Target.Value.PropertyIdentifier.Value

        Dim trendLogResource As BacnetIPTrendLogResource = GetTrendLogResource()

        If trendLogResource IsNot Nothing AndAlso Target.Value IsNot Nothing Then
            trendLogResource.Source.Value.PropertyIdentifier.Value = propertyId
            trendLogResource.Source.Value.PropertyIdentifier.Save()
        End If

        ' GetDataTypeForProperty returns -1 when there is no standard object type or property
        ' definition. The overridable default (Real in this class) is then used instead.
        Dim propertyDataType As AsnPrimitiveType = GetDataTypeForProperty(propertyId)
        DataType.RemoveAttribute(Of ReadOnlyAttribute)() ' Because old versions set the property to read only
        ' If the assignment throws, the exception is swallowed and the previous data type stays.
        Try
            If propertyDataType = -1 Then
                DataType.Value = GetDefaultDataTypeForProperty(propertyId)
            Else
                DataType.Value = propertyDataType
            End If
        Catch
            ' The data type is not operable anymore
        End Try
        AssignDataTypeAttributes()

        ' Properties other than PresentValue are always polled. For PresentValue, SubscribeCOV is
        ' handed to TryAutoUpdateProperty instead of being set directly.
        If Target.Value.PropertyIdentifier.Value <> Braretix.Network.Data.Bacnet.PropertyIdentifier.PresentValue Then
            ReadMethod.Value = BacnetIPNetworkValueReadMethod.Poll
        Else
            TryAutoUpdateProperty(ReadMethod, BacnetIPNetworkValueReadMethod.SubscribeCOV)
        End If
        HandleReadMethodChange()
        AssignReadMethodAttributes()
    End Sub

    Protected Overridable Sub HandleReadMethodChange()
        ' Every attribute here depends on ReadMethod, so all of them are reassigned on each change
        ' of the read method and after each property change.
        AssignSubscriptionTimeAttributes()
        AssignConfirmedCovAttributes()
        AssignUpdateIntervalAttributes()
        AssignMaxReceiveTimeAttributes()
        AssignMinSendTimeAttributes()
        AssignCovIncrementAttributes()
        AssignUseAnyDevicesAttributes()
    End Sub

    Private Sub HandleGenerateTrendLogChange()
        ' While deserializing, trend log resources come from the loaded relations, so none are
        ' added or removed here.
        If Deserializing Then
            Return
        End If
        If GenerateTrendLogProperty.Value Then
            AddTrendLogResource()
        Else
            RemoveTrendLogResource()
        End If
    End Sub

    Protected Overridable Sub HandleUseAnyDevicesChange()
        ' This method can be called by generated code deserializer before everything is initialized
        If Target Is Nothing Then
            Return
        End If

        AssignDeviceIDAttributes()

        ' The poll interval is shown read-only while any device is accepted.
        If UseAnyDevices.Value Then
            UpdateInterval.AddAttribute(New OperationalAttribute(False, PropertyOperationState.DisplayedReadOnly))
        Else
            UpdateInterval.RemoveAttribute(Of OperationalAttribute)()
        End If
    End Sub

#End Region

    Private Sub AssignGenerateTrendLogValue()
        ' Read and Both leave the flag as it is; any other direction clears it, because only reads
        ' can be trended.
        Select Case Direction
            Case BacnetIPNetworkValueDirection.Read, BacnetIPNetworkValueDirection.Both

            Case Else
                GenerateTrendLogProperty.Value = False
        End Select
    End Sub

#Region "Assign attributes"

    ''' <summary>
    ''' Rebuilds every dynamic attribute from the current values. OnDeserializationProcessCompleted
    ''' uses it, with ManualChange held, to set up a loaded resource.
    ''' </summary>
    Protected Sub AssignConfigurationAttributes()
        AssignOperationAttributes()

        AssignDeviceIDAttributes()
        AssignObjectTypeAttributes()
        AssignObjectInstanceAttributes()
        AssignPropertyIDAttributes()
        AssignDataTypeAttributes()
        AssignReadMethodAttributes()
        AssignSubscriptionTimeAttributes()
        AssignConfirmedCovAttributes()
        AssignUpdateIntervalAttributes()
        AssignMaxReceiveTimeAttributes()
        AssignMinSendTimeAttributes()
        AssignCovIncrementAttributes()
        AssignDefaultValueAttributes()
        AssignGenerateTrendLogAttributes()
        AssignUseAnyDevicesAttributes()
    End Sub

    Private Sub AssignOperationAttributes()
        ' Operation can be edited only while no remote device is related; a related device fixes
        ' the operation.
        Operation.AddAttribute(New OperationalAttribute(GetRemoteDeviceResource() Is Nothing))

        AssignOperationControllerSpecificAttribute()
    End Sub

    Private Sub AssignOperationControllerSpecificAttribute()
        ' Marked controller-specific only when the property is displayed and ControllerSpecific is
        ' on.
        Operation.AddAttribute(New ControllerSpecificPropertyAttribute(Operation.IsOperationDisplayable AndAlso ControllerSpecific.Value))
    End Sub

    Protected Sub AssignDeviceIDAttributes()
        ' With any devices accepted, the device instance is shown read-only. Otherwise it is
        ' editable only for remote operations without a related device, because
        ' UpdateDeviceInstance copies the value from such a device.
        If UseAnyDevices.Value Then
            Target.Value.DeviceInstance.AddAttribute(New OperationalAttribute(False, PropertyOperationState.DisplayedReadOnly))
        Else
            Target.Value.DeviceInstance.AddAttribute(New OperationalAttribute(IsUsingRemoteDevice AndAlso GetRemoteDeviceResource() Is Nothing))
        End If

        Target.Value.DeviceInstance.AddAttribute(New ControllerSpecificPropertyAttribute(Target.Value.DeviceInstance.IsOperationDisplayable AndAlso ControllerSpecific.Value))
    End Sub

    Private Sub AssignObjectTypeAttributes()
        ' Choices come from the project's objects for the local device, from RemoteObjectTypes for
        ' RemoteObject, and from an empty provider name for remote property operations. Only
        ' RemoteObject also gets a ResourceDrivenUserTrigger.
        If IsUsingLocalDevice Then
            Target.Value.ObjectType.AddAttribute(New CustomEnumProviderAttribute(AddressOf OnGetProjectObjectTypes, True, True))
        Else
            Target.Value.ObjectType.RemoveAttribute(Of CustomEnumProviderAttribute)()
            If Operation.Value = BacnetIPNetworkValueOperation.RemoteObject Then
                Target.Value.ObjectType.AddAttribute(New CustomEnumProviderAttribute(AddressOf OnGetRemoteObjectTypes, RestrictObjectType, False))
            Else
                Target.Value.ObjectType.AddAttribute(New CustomEnumProviderAttribute("", False, RestrictObjectType, True))
            End If
        End If
        If Operation.Value = BacnetIPNetworkValueOperation.RemoteObject Then
            Target.Value.ObjectType.AddAttribute(New ResourceDrivenUserTriggerAttribute(True))
        Else
            Target.Value.ObjectType.RemoveAttribute(Of ResourceDrivenUserTriggerAttribute)()
        End If
    End Sub

    Private Sub AssignObjectInstanceAttributes()
        ' A local non-Device target picks its instance from the project's objects. For a Device
        ' target the instance mirrors the device instance, so it is not operational and never
        ' controller-specific.
        If IsUsingLocalDevice AndAlso Target.Value.ObjectType.Value <> Braretix.Network.Data.Bacnet.ObjectType.Device Then
            Target.Value.ObjectInstance.AddAttribute(New CustomEnumProviderAttribute(AddressOf OnGetProjectObjectInstances, True))
        Else
            Target.Value.ObjectInstance.RemoveAttribute(Of CustomEnumProviderAttribute)()
        End If

        If Target.Value.ObjectType.Value = Braretix.Network.Data.Bacnet.ObjectType.Device Then
            Target.Value.ObjectInstance.AddAttribute(New OperationalAttribute(False))
        Else
            Target.Value.ObjectInstance.RemoveAttribute(Of OperationalAttribute)()
        End If

        Target.Value.ObjectInstance.AddAttribute(New ControllerSpecificPropertyAttribute(Target.Value.ObjectType.Value <> Braretix.Network.Data.Bacnet.ObjectType.Device AndAlso ControllerSpecific.IsOperationDisplayable AndAlso ControllerSpecific.Value))
    End Sub

    Protected Overridable Sub AssignPropertyIDAttributes()
        ' Read-only for RemoteObject. Otherwise a read-only attribute that older saved data may
        ' carry is removed.
        If Operation.Value = BacnetIPNetworkValueOperation.RemoteObject Then
            Target.Value.PropertyIdentifier.AddAttribute(New ReadOnlyAttribute(True))
        Else
            Target.Value.PropertyIdentifier.RemoveAttribute(Of ReadOnlyAttribute)() ' Because old versions set the property to read only
        End If
    End Sub

    Protected Overridable Sub AssignDataTypeAttributes()
        ' For example, ReadRemoteProperty of PresentValue is not operational here.
        ' WriteRemoteProperty of a property with no standard definition is both operational and
        ' editable.
        DataType.AddAttribute(New OperationalAttribute(Operation.Value = BacnetIPNetworkValueOperation.WriteRemoteProperty OrElse Operation.Value = BacnetIPNetworkValueOperation.ReadWriteRemoteProperty))
        DataType.RemoveAttribute(Of ReadOnlyAttribute)() ' Because old versions set the property to read only
        If GetDataTypeForProperty(Target.Value.PropertyIdentifier.Value) <> -1 Then
            DataType.AddAttribute(New ReadOnlyAttribute(True))
        End If
    End Sub

    Private Sub AssignReadMethodAttributes()
        ' For remote reads, the method is editable only for PresentValue; for other properties it
        ' is shown read-only, since HandlePropertyIDChange forces Poll. Otherwise it is not
        ' operational.
        If IsUsingRemoteDevice AndAlso (Direction And BacnetIPNetworkValueDirection.Read) = BacnetIPNetworkValueDirection.Read Then
            ReadMethod.AddAttribute(New OperationalAttribute(Target.Value.PropertyIdentifier.Value = Braretix.Network.Data.Bacnet.PropertyIdentifier.PresentValue, PropertyOperationState.DisplayedReadOnly))
        Else
            ReadMethod.AddAttribute(New OperationalAttribute(False))
        End If
    End Sub

    Private Sub AssignSubscriptionTimeAttributes()
        ' Editable for a remote COV read of PresentValue, shown read-only for COV reads of other
        ' properties, and not operational otherwise.
        If Not IsUsingLocalDevice AndAlso (Direction And BacnetIPNetworkValueDirection.Read) = BacnetIPNetworkValueDirection.Read AndAlso ReadMethod.Value = BacnetIPNetworkValueReadMethod.SubscribeCOV Then
            If Target.Value.PropertyIdentifier.Value = Braretix.Network.Data.Bacnet.PropertyIdentifier.PresentValue Then
                CovSubscriptionTime.RemoveAttribute(Of OperationalAttribute)()
            Else
                CovSubscriptionTime.AddAttribute(New OperationalAttribute(False, PropertyOperationState.DisplayedReadOnly))
            End If
        Else
            CovSubscriptionTime.AddAttribute(New OperationalAttribute(False))
        End If
    End Sub

    Private Sub AssignConfirmedCovAttributes()
        ' Same conditions as AssignSubscriptionTimeAttributes, since both settings belong to a COV
        ' subscription.
        If Not IsUsingLocalDevice AndAlso (Direction And BacnetIPNetworkValueDirection.Read) = BacnetIPNetworkValueDirection.Read AndAlso ReadMethod.Value = BacnetIPNetworkValueReadMethod.SubscribeCOV Then
            If Target.Value.PropertyIdentifier.Value = Braretix.Network.Data.Bacnet.PropertyIdentifier.PresentValue Then
                ConfirmedCov.RemoveAttribute(Of OperationalAttribute)()
            Else
                ConfirmedCov.AddAttribute(New OperationalAttribute(False, PropertyOperationState.DisplayedReadOnly))
            End If
        Else
            ConfirmedCov.AddAttribute(New OperationalAttribute(False))
        End If
    End Sub

    Private Sub AssignUpdateIntervalAttributes()
        ' For example, a Read with Poll shows "Poll interval"; a Read with SubscribeCOV or
        ' ReceiveBroadcast shows "Fallback poll interval"; a write-only direction shows "Write
        ' interval". The range is 0 to 86400 s in all three cases.
        If Not IsUsingLocalDevice Then
            UpdateInterval.RemoveAttribute(Of OperationalAttribute)()
        Else
            UpdateInterval.AddAttribute(New OperationalAttribute(False))
        End If
        If (Direction And BacnetIPNetworkValueDirection.Read) = BacnetIPNetworkValueDirection.Read Then
            If ReadMethod.Value = BacnetIPNetworkValueReadMethod.Poll Then
                UpdateInterval.AddAttribute(New DisplayNameAttribute("Poll interval"))
                UpdateInterval.AddAttribute(New RangeAttribute(0.0, 86400.0))
            ElseIf ReadMethod.Value = BacnetIPNetworkValueReadMethod.SubscribeCOV OrElse ReadMethod.Value = BacnetIPNetworkValueReadMethod.ReceiveBroadcast Then
                UpdateInterval.AddAttribute(New DisplayNameAttribute("Fallback poll interval"))
                UpdateInterval.AddAttribute(New RangeAttribute(0.0, 86400.0))
            End If
        Else
            UpdateInterval.AddAttribute(New DisplayNameAttribute("Write interval"))
            UpdateInterval.AddAttribute(New RangeAttribute(0.0, 86400.0))
        End If
    End Sub

    Private Sub AssignMaxReceiveTimeAttributes()
        ' Operational for remote reads through SubscribeCOV or ReceiveBroadcast, and disabled for
        ' polling and for the local device.
        If IsUsingRemoteDevice AndAlso (Direction And BacnetIPNetworkValueDirection.Read) = BacnetIPNetworkValueDirection.Read AndAlso ReadMethod.Value <> BacnetIPNetworkValueReadMethod.Poll Then
            MaxReceiveTime.RemoveAttribute(Of OperationalAttribute)()
        Else
            MaxReceiveTime.AddAttribute(New OperationalAttribute(False))
        End If
    End Sub

    Private Sub AssignMinSendTimeAttributes()
        ' The minimum send time applies only to writable remote object types.
        If IsWritableRemoteObject() Then
            MinSendTime.RemoveAttribute(Of OperationalAttribute)()
            MinSendTime.RemoveAttribute(Of XmlVisibleAttribute)()
        Else
            MinSendTime.AddAttribute(New OperationalAttribute(False))
            MinSendTime.AddAttribute(New XmlVisibleAttribute(False))
        End If
    End Sub

    Private Sub AssignCovIncrementAttributes()
        ' The COV increment applies only to AnalogOutput and AnalogValue remote objects.
        If IsWritableAnalogRemoteObject() Then
            CovIncrement.RemoveAttribute(Of OperationalAttribute)()
            CovIncrement.RemoveAttribute(Of XmlVisibleAttribute)()
        Else
            CovIncrement.AddAttribute(New OperationalAttribute(False))
            CovIncrement.AddAttribute(New XmlVisibleAttribute(False))
        End If
    End Sub

    Protected Overridable Sub AssignUseAnyDevicesAttributes()
        ' HandleUseAnyDevicesChange is called directly because, when this runs from the handlers,
        ' ManualChange blocks the event path. Outside ReadRemoteProperty with ReceiveBroadcast,
        ' the flag is cleared unless InUpdate is set.
        If Operation.Value = BacnetIPNetworkValueOperation.ReadRemoteProperty AndAlso ReadMethod.Value = BacnetIPNetworkValueReadMethod.ReceiveBroadcast Then
            UseAnyDevices.RemoveAttribute(Of OperationalAttribute)()
            If UseAnyDevices.Value Then
                HandleUseAnyDevicesChange()
            End If
        ElseIf Not InUpdate Then
            UseAnyDevices.AddAttribute(New OperationalAttribute(False))
            If UseAnyDevices.Value Then
                UseAnyDevices.Value = False
                HandleUseAnyDevicesChange()
            End If
        End If
    End Sub

    Private Sub AssignDefaultValueAttributes()
        ' Operational exactly when IsDefaultValueEffective holds.
        DefaultValue.AddAttribute(New OperationalAttribute(IsDefaultValueEffective))
    End Sub

    Private Sub AssignGenerateTrendLogAttributes()
        ' Trend logs are allowed only when Direction is Read or Both.
        Select Case Direction
            Case BacnetIPNetworkValueDirection.Read, BacnetIPNetworkValueDirection.Both
                GenerateTrendLogProperty.AddAttribute(New OperationalAttribute(True))
            Case Else
                GenerateTrendLogProperty.AddAttribute(New OperationalAttribute(False))
        End Select
    End Sub

#End Region

#Region "Custom enum providers"

    ''' <summary>
    ''' Offers five operations; ReadWriteRemoteProperty and ReadWriteLocalProperty, which Direction
    ''' handles, are not in this list. A derived class can override the list.
    ''' </summary>
    Protected Overridable Function OnGetSupportedOperation() As List(Of PropertyEnumMember)
        Return New List(Of PropertyEnumMember) From {
            New PropertyEnumMember(BacnetIPNetworkValueOperation.ReadRemoteProperty, EnumTools.GetEnumMemberDescription(GetType(BacnetIPNetworkValueOperation), BacnetIPNetworkValueOperation.ReadRemoteProperty)),
            New PropertyEnumMember(BacnetIPNetworkValueOperation.WriteRemoteProperty, EnumTools.GetEnumMemberDescription(GetType(BacnetIPNetworkValueOperation), BacnetIPNetworkValueOperation.WriteRemoteProperty)),
            New PropertyEnumMember(BacnetIPNetworkValueOperation.ReadLocalProperty, EnumTools.GetEnumMemberDescription(GetType(BacnetIPNetworkValueOperation), BacnetIPNetworkValueOperation.ReadLocalProperty)),
            New PropertyEnumMember(BacnetIPNetworkValueOperation.WriteLocalProperty, EnumTools.GetEnumMemberDescription(GetType(BacnetIPNetworkValueOperation), BacnetIPNetworkValueOperation.WriteLocalProperty)),
            New PropertyEnumMember(BacnetIPNetworkValueOperation.RemoteObject, EnumTools.GetEnumMemberDescription(GetType(BacnetIPNetworkValueOperation), BacnetIPNetworkValueOperation.RemoteObject))
            }
    End Function

    Private Function OnGetProjectObjectTypes(ByVal prop As ObjectProperty) As List(Of PropertyEnumMember)
        Dim objectTypes As New List(Of PropertyEnumMember)
        Dim objectTypeList As New List(Of Network.Data.Bacnet.ObjectType)

        ' Each object type found in the project is listed once, and Device is added after the
        ' loop. For example, two AnalogValue objects and one BinaryInput object give AnalogValue,
        ' BinaryInput and Device, sorted by name when the attribute asks for sorting.
        For Each obj As BacnetIPObjectResource In ResourceManager.GetResources(Of BacnetIPObjectResource)(True)
            If Not objectTypeList.Contains(obj.ObjectType) Then
                objectTypeList.Add(obj.ObjectType)
                objectTypes.Add(New PropertyEnumMember(obj.ObjectType, EnumTools.GetEnumMemberDescription(GetType(Network.Data.Bacnet.ObjectType), obj.ObjectType)))
            End If
        Next

        objectTypes.Add(New PropertyEnumMember(Network.Data.Bacnet.ObjectType.Device, EnumTools.GetEnumMemberDescription(GetType(Network.Data.Bacnet.ObjectType), Network.Data.Bacnet.ObjectType.Device)))

        If prop.HasAttribute(Of CustomEnumProviderAttribute)() AndAlso prop.GetAttribute(Of CustomEnumProviderAttribute)().SortMembers Then
            objectTypes = objectTypes.OrderBy(Function(member) member.Name).ToList()
        End If
        Return objectTypes
    End Function

    Private Function OnGetProjectObjectInstances() As List(Of PropertyEnumMember)
        Dim instances As New List(Of PropertyEnumMember)

        ' A Device target offers the single entry 0, "Current Device". Any other type lists each
        ' project object of that type, using its instance id and its name.
        If Target.Value.ObjectType.Value = Braretix.Network.Data.Bacnet.ObjectType.Device Then
            instances.Add(New PropertyEnumMember(0, "Current Device"))
        Else
            For Each obj As BacnetIPObjectResource In ResourceManager.GetResources(Of BacnetIPObjectResource)(True)
                If obj.ObjectType = Target.Value.ObjectType.Value Then
                    instances.Add(New PropertyEnumMember(obj.GetObjectIdentifier().InstanceId, obj.Name))
                End If
            Next
        End If

        Return instances
    End Function

    Private Function OnGetRemoteObjectTypes() As List(Of PropertyEnumMember)
        ' Built from the shared RemoteObjectTypes, using each member's enum description as its
        ' display name.
        Return RemoteObjectTypes.Select(Function(objType) New PropertyEnumMember(objType, EnumTools.GetEnumMemberDescription(GetType(ObjectType), objType))).ToList()
    End Function

    Protected Function OnGetSupportedDataTypes() As List(Of PropertyEnumMember)
        Dim dataTypes As New List(Of PropertyEnumMember)

        ' Lists the five types fixed in the shared constructor, each with its enum description.
        For Each bacnetDataType In SupportedDataTypes
            dataTypes.Add(New PropertyEnumMember(bacnetDataType, EnumTools.GetEnumMemberDescription(GetType(Network.Data.Bacnet.Asn.AsnPrimitiveType), bacnetDataType)))
        Next

        Return dataTypes
    End Function

#End Region

    ''' <summary>
    ''' Returns -1 as a sentinel when no standard property definition exists. Callers compare
    ''' against -1 before using the result as a type.
    ''' </summary>
    Public Function GetDataTypeForProperty(ByVal propertyId As PropertyIdentifier) As AsnPrimitiveType
        Dim prop As BacnetProperty = GetStandardBacnetObjectProperty(propertyId)

        If prop Is Nothing Then
            Return -1
        Else
            Return prop.PrimitiveType
        End If
    End Function

    ''' <summary>
    ''' Overridable fallback used by HandlePropertyIDChange when the property has no known type.
    ''' </summary>
    Protected Overridable Function GetDefaultDataTypeForProperty(ByVal propertyId As PropertyIdentifier) As AsnPrimitiveType
        Return AsnPrimitiveType.Real
    End Function

    Public Function GetStandardBacnetObjectProperty(ByVal propertyId As PropertyIdentifier) As BacnetProperty
        ' Creates a temporary standard object of the matching class through reflection, with the
        ' constructor arguments Nothing and objectId, only to look up the property definition.
        ' Types that have no standard class return Nothing.
        Dim objectId As ObjectIdentifier = New ObjectIdentifier(Target.Value.ObjectType.Value, Target.Value.ObjectInstance.Value)

        Dim standardObjectType As Type = objectId.GetAssociatedStandardObjectType()
        If standardObjectType Is Nothing Then
            Return Nothing
        End If

        Return CType(Activator.CreateInstance(standardObjectType, Nothing, objectId), StandardBacnetObject).Properties.GetPropertyFromIdentifier(propertyId)
    End Function

#End Region

#Region "Resource Relationship"

    Protected Overrides Sub NotifyRelationAdded(ByVal relation As ResourceRelationship)
        ' When this resource is the source of a trend log relation, the trend log's index is
        ' aligned with this resource. When a remote device becomes the source of a relation to
        ' this resource, the operation and device attributes are locked, and the device's name and
        ' instance are copied in.
        If Me Is relation.FromResource AndAlso TypeOf relation.ToResource Is BacnetIPTrendLogResource Then
            UpdateAssociatedObjectResourceIndex(CType(relation.ToResource, BacnetIPTrendLogResource))
        ElseIf Me Is relation.ToResource AndAlso TypeOf relation.FromResource Is BacnetIPRemoteDeviceResource Then
            AssignOperationAttributes()
            AssignDeviceIDAttributes()

            UpdateDeviceDisplayName()
            UpdateDeviceInstance()
        End If

        MyBase.NotifyRelationAdded(relation)
    End Sub


#End Region

#Region "Trend Log"

    Private Sub UpdateResourcesIndex()
        ' Re-aligns every trend log related to this resource as its source.
        Dim relationList As List(Of ResourceRelationship) = ResourceManager.GetRelationsAsSource(Me, GetType(BacnetIPTrendLogResource))

        For Each relationInfo In relationList
            UpdateAssociatedObjectResourceIndex(CType(relationInfo.ToResource, BacnetIPTrendLogResource))
        Next
    End Sub

    Private Sub UpdateAssociatedObjectResourceIndex(ByVal resource As BacnetIPTrendLogResource)
        ' The trend log index is derived from this resource. When it differs, the trend log is
        ' moved, its source is copied again from Target, and it is saved.
        Dim resourceIndex As Integer = BacnetIPTrendLogResource.GenerateTrendLogResourceIndex(Me)
        If resource.Index <> resourceIndex Then
            ResourceManager.ChangeResourceIndex(resource, resourceIndex, False)

            resource.Source.Value.UseLocalDevice.Value = Target.Value.UseLocalDevice.Value
            resource.Source.Value.DeviceInstance.Value = Target.Value.DeviceInstance.Value
            resource.Source.Value.ObjectType.Value = Target.Value.ObjectType.Value
            resource.Source.Value.ObjectInstance.Value = Target.Value.ObjectInstance.Value
            resource.Source.Value.PropertyIdentifier.Value = Target.Value.PropertyIdentifier.Value

            resource.Save()
        End If
    End Sub

    Protected Overrides Sub OnIndexChanged(oldIndex As Integer, newIndex As Integer)
        MyBase.OnIndexChanged(oldIndex, newIndex)

        ' The trend log indexes follow this resource's new index.
        UpdateResourcesIndex()
    End Sub

    Public Function GetTrendLogResource() As BacnetIPTrendLogResource Implements ITrendLogResourceOwner.GetTrendLogResource

        ' Returns the trend log associated with this resource.
        Return BacnetIPTrendLogResource.GetResourceAssociatedTrendLog(Me)

    End Function

    Public Overridable Sub AddTrendLogResource() Implements ITrendLogResourceOwner.AddTrendLogResource

        ' The new trend log's source mirrors the five Target fields. The Handle…Change methods
        ' keep it in step after that.
        Dim trendLogResource As BacnetIPTrendLogResource = BacnetIPTrendLogResource.AddTrendLogToResource(Me)

        trendLogResource.Source.Value.UseLocalDevice.Value = Target.Value.UseLocalDevice.Value
        trendLogResource.Source.Value.DeviceInstance.Value = Target.Value.DeviceInstance.Value
        trendLogResource.Source.Value.ObjectType.Value = Target.Value.ObjectType.Value
        trendLogResource.Source.Value.ObjectInstance.Value = Target.Value.ObjectInstance.Value
        trendLogResource.Source.Value.PropertyIdentifier.Value = Target.Value.PropertyIdentifier.Value

        ' Make sure the trend log description is correctly set
        BacnetIPTrendLogResource.UpdateTrendLogDescription(Me)

        trendLogResource.Save()

    End Sub

    Public Overridable Sub RemoveTrendLogResource() Implements ITrendLogResourceOwner.RemoveTrendLogResource

        ' Deletes the associated trend log resource.
        BacnetIPTrendLogResource.RemoveTrendLogFromResource(Me)

    End Sub

#End Region


#Region "Reportable properties"

    Private Function GetDefaultTrendLogName(ByVal deviceName As String, ByVal resourceName As String) As String
        ' For example, device "AHU" with resource "Temp" formats "AHU - Temp". An empty or missing
        ' device name formats "Temp" alone.
        Return BacnetIPTrendLogResource.GetFormattedTrendLogName(If(String.IsNullOrEmpty(deviceName), resourceName, deviceName & " - " & resourceName))
    End Function

    Private Function GetFormattedDeviceInstance() As String
        ' The reportable values below are read from Target at the moment the report asks for them.
        Return Target.Value.DeviceInstance.Value.ToString()
    End Function

    Private Function GetFormattedObjectInstance() As String
        Return (New ObjectIdentifier(Target.Value.ObjectType.Value, Target.Value.ObjectInstance.Value)).ToString()
    End Function

    Private Function GetFormattedProperty() As String
        Return EnumTools.GetEnumMemberDescription(Target.Value.PropertyIdentifier.ValueType, Target.Value.PropertyIdentifier.Value)
    End Function

    Private Function GetFormattedTimeInterval() As String
        ' Remote reads through broadcast or COV report the max receive time; every other case
        ' reports the update interval.
        If (Direction And BacnetIPNetworkValueDirection.Read) = BacnetIPNetworkValueDirection.Read Then
            If ReadMethod.Value = BacnetIPNetworkValueReadMethod.ReceiveBroadcast OrElse ReadMethod.Value = BacnetIPNetworkValueReadMethod.SubscribeCOV Then
                Return MaxReceiveTime.FormattedValue
            End If
        End If
        Return UpdateInterval.FormattedValue
    End Function

#End Region

#Region "Get target resource for relation copy"

    Protected Overrides Function GetTargetResourceForRelationCopy(ByVal sourceRelation As ResourceRelationship, ByVal targetOwnerResource As ResourceUsageInfo) As ConfigurableResource
        ' When a trend log relation is copied, the target owner's own trend log is used rather
        ' than a new one.
        If TypeOf sourceRelation.ToResource Is BacnetIPTrendLogResource AndAlso TypeOf targetOwnerResource Is ITrendLogResourceOwner Then
            Return CType(targetOwnerResource, ITrendLogResourceOwner).GetTrendLogResource()
        Else
            Return MyBase.GetTargetResourceForRelationCopy(sourceRelation, targetOwnerResource)
        End If
    End Function

#End Region

#Region "Remote Objects"

    Public Shared Function IsValidRemoteObjectType(ByVal objType As Network.Data.Bacnet.ObjectType) As Boolean
        ' A type is valid only when it is in the shared RemoteObjectTypes list.
        Return RemoteObjectTypes.Contains(objType)
    End Function


    Public Function GetRemoteObject(ByVal deviceInstance As Integer, ByVal objectInstance As Integer, ByVal objectType As Network.Data.Bacnet.ObjectType) As BacnetIPNetworkValueResource
        ' Searches all network values for a RemoteObject with the same device instance, object
        ' instance and type. It returns the first match, or Nothing when there is none.
        Return ResourceManager.GetResources(Of BacnetIPNetworkValueResource)(True).Where(
            Function(res) res.Operation.Value = BacnetIPNetworkValueOperation.RemoteObject AndAlso
                res.Target.Value.DeviceInstance.Value = deviceInstance AndAlso
                res.Target.Value.ObjectInstance.Value = objectInstance AndAlso
                res.Target.Value.ObjectType.Value = objectType
        ).FirstOrDefault()
    End Function

    Public Function GetRemoteDeviceResource() As BacnetIPRemoteDeviceResource
        ' Takes the first relation in which a remote device is the source and this resource the
        ' target, or returns Nothing when no such relation exists.
        Dim deviceRelation As ResourceRelationship = GetAllRelations().FirstOrDefault(Function(rel) rel.ToResource Is Me AndAlso TypeOf rel.FromResource Is BacnetIPRemoteDeviceResource)
        If deviceRelation IsNot Nothing Then
            Return CType(deviceRelation.FromResource, BacnetIPRemoteDeviceResource)
        End If
        Return Nothing
    End Function

    Private Sub UpdateDeviceDisplayName()
        Dim dev As BacnetIPRemoteDeviceResource = GetRemoteDeviceResource()

        If dev IsNot Nothing Then
            ' Leaves the name as it is when no device is related.
            DeviceDisplayName.Value = dev.ObjectName.Value
        End If
    End Sub

    Private Sub UpdateDeviceInstance()
        Dim dev As BacnetIPRemoteDeviceResource = GetRemoteDeviceResource()

        If dev IsNot Nothing Then
            ' Leaves the instance as it is when no device is related.
            Target.Value.DeviceInstance.Value = dev.DeviceInstance.Value
        End If
    End Sub

    Private Function IsWritableRemoteObject() As Boolean
        ' True only for RemoteObject targets of the six output or value types: AnalogOutput,
        ' AnalogValue, BinaryOutput, BinaryValue, MultiStateOutput and MultiStateValue.
        Return Operation.Value = BacnetIPNetworkValueOperation.RemoteObject AndAlso
                (Target.Value.ObjectType.Value = Braretix.Network.Data.Bacnet.ObjectType.AnalogOutput OrElse Target.Value.ObjectType.Value = Braretix.Network.Data.Bacnet.ObjectType.AnalogValue OrElse
                Target.Value.ObjectType.Value = Braretix.Network.Data.Bacnet.ObjectType.BinaryOutput OrElse Target.Value.ObjectType.Value = Braretix.Network.Data.Bacnet.ObjectType.BinaryValue OrElse Target.Value.ObjectType.Value = Braretix.Network.Data.Bacnet.ObjectType.MultiStateOutput OrElse Target.Value.ObjectType.Value = Braretix.Network.Data.Bacnet.ObjectType.MultiStateValue)
    End Function

    Private Function IsWritableAnalogRemoteObject() As Boolean
        ' The analog subset of IsWritableRemoteObject, used to decide whether CovIncrement
        ' applies.
        Return Operation.Value = BacnetIPNetworkValueOperation.RemoteObject AndAlso
                (Target.Value.ObjectType.Value = Braretix.Network.Data.Bacnet.ObjectType.AnalogOutput OrElse Target.Value.ObjectType.Value = Braretix.Network.Data.Bacnet.ObjectType.AnalogValue)
    End Function

#End Region

#Region "ICustomAutoIncrementationProvider Support"

    Public Function ProvideAutoIncrementHelper(project As Braretix.Gpl.Model.Project) As CodeLibrary.AutoIncrementHelper Implements Braretix.Gpl.Model.CodeLibrary.ICustomAutoIncrementationProvider.ProvideAutoIncrementHelper
        ' Gives the code library a helper that is bound to this resource and to the given project.
        Return New BacnetIPNetworkValueAutoIncrementHelper(Me, project)
    End Function


#End Region


#Region "ICustomProjectResourceInsertion Members"

    Public Overridable Function InsertIntoProject(placeHolderInsertHelper As Gpl.Model.CodeLibrary.CodeSnippetPlaceHolderInsertHelper, prj As Gpl.Model.Project, preferredIndex As Integer, overrideConfiguration As Boolean) As CustomProjectResourceInsertionResult Implements Gpl.Model.Configuration.ICustomProjectResourceInsertion.InsertIntoProject
        ' Insertion into a project is delegated to a helper built from the placeholder helper and
        ' the project.
        Dim insertHelper As New BacnetIPNetworkValueResourceInsertHelper(placeHolderInsertHelper, prj)

        Return insertHelper.InsertNetworkValue(Me, preferredIndex, overrideConfiguration)


    End Function


#End Region

#Region "IBacnetObjectInfoProvider Members"

    Private Function GetObjectIdentifier() As Network.Data.Bacnet.ObjectIdentifier Implements Configuration.Bacnet.IBacnetObjectInfoProvider.GetObjectIdentifier
        ' Formed from the target's object type and instance.
        Return New ObjectIdentifier(Target.Value.ObjectType.Value, Target.Value.ObjectInstance.Value)
    End Function

    Private Sub ConfigureDevice(targetPlatform As Platform) Implements Configuration.Bacnet.IBacnetObjectInfoProvider.ConfigureDevice
        ' Only a local target has a project object to configure; remote targets and unmatched
        ' identifiers do nothing.
        If Not IsUsingLocalDevice Then
            Return
        End If

        Dim localObject As AdvancedConfigurableResource = GetLocalObjectResource()
        If localObject Is Nothing Then
            Return
        End If

        localObject.ConfigureDevice(targetPlatform)
    End Sub

    Private ReadOnly Property IsRemote As Boolean Implements Configuration.Bacnet.IBacnetObjectInfoProvider.IsRemote
        Get
            Return IsUsingRemoteDevice
        End Get
    End Property

    Private ReadOnly Property IBacnetObjectInfoProvider_DeviceInstance As Integer Implements Configuration.Bacnet.IBacnetObjectInfoProvider.DeviceInstance
        Get
            Return Target.Value.DeviceInstance.Value
        End Get
    End Property

    Private ReadOnly Property IBacnetObjectInfoProvider_ObjectType As ObjectType Implements Configuration.Bacnet.IBacnetObjectInfoProvider.ObjectType
        Get
            Return Target.Value.ObjectType.Value
        End Get
    End Property

    Private ReadOnly Property IBacnetObjectInfoProvider_ObjectInstance As Integer Implements Configuration.Bacnet.IBacnetObjectInfoProvider.ObjectInstance
        Get
            Return Target.Value.ObjectInstance.Value
        End Get
    End Property

    Private ReadOnly Property DisplayName As String Implements Configuration.Bacnet.IBacnetObjectInfoProvider.DisplayName
        Get
            ' For example, "Fan - AnalogValue 3", which uses the enum name of the object type.
            Return String.Format("{0} - {1} {2}", GetDefaultNameToDisplay(), Target.Value.ObjectType.Value.ToString(), Target.Value.ObjectInstance.Value)
        End Get
    End Property

    Private Function HasPriorityTable(method As BacnetObjectPriorityTableCheckMethod) As Boolean Implements IBacnetObjectInfoProvider.HasPriorityTable
        ' A local target that matches a project object uses that object's own answer. Otherwise
        ' the type decides: outputs have a priority table, inputs do not, and value types depend
        ' on the check method.
        If IsUsingLocalDevice Then
            Dim obj As BacnetIPObjectResource = GetLocalObjectResource()
            If obj IsNot Nothing Then
                Return obj.HasPriorityTable()
            End If
        End If

        Select Case Target.Value.ObjectType.Value
            Case Network.Data.Bacnet.ObjectType.AnalogOutput, Network.Data.Bacnet.ObjectType.BinaryOutput, Network.Data.Bacnet.ObjectType.MultiStateOutput
                Return True

            Case Network.Data.Bacnet.ObjectType.AnalogInput, Network.Data.Bacnet.ObjectType.BinaryInput, Network.Data.Bacnet.ObjectType.MultiStateInput
                Return False

            Case Network.Data.Bacnet.ObjectType.AnalogValue, Network.Data.Bacnet.ObjectType.BinaryValue, Network.Data.Bacnet.ObjectType.MultiStateValue
                ' CheckObjectType accepts value types by type alone; any other method reads the
                ' PriorityArray from the network.
                If method = BacnetObjectPriorityTableCheckMethod.CheckObjectType Then
                    Return True
                End If
                Return CheckPriorityTableFromNetwork()

            Case Else
                Return False

        End Select
    End Function

    Private Function CheckPriorityTableFromNetwork() As Boolean
        ' The cached answer is reused until Target or Operation changes.
        If m_PriorityArrayPropertyRead Then
            Return m_HasPriorityTable
        End If

        Dim result As Boolean = False
        Try
            ' Any exception is swallowed and leaves the result False. That result is cached as
            ' well, so a failed read is not retried until Target or Operation changes.
            Dim values As Dictionary(Of Network.Data.Bacnet.PropertyIdentifier, Object) = BacnetIPObjectPropertyHelper.ReadObjectProperties(Me, {Network.Data.Bacnet.PropertyIdentifier.PriorityArray})
            If values IsNot Nothing AndAlso values.ContainsKey(PropertyIdentifier.PriorityArray) Then
                result = TypeOf values(PropertyIdentifier.PriorityArray) Is Network.Data.Bacnet.PriorityArray
            End If
        Catch ex As Exception
        End Try
        m_PriorityArrayPropertyRead = True
        m_HasPriorityTable = result
        Return m_HasPriorityTable
    End Function

    Private Function HasPropertyIdentifier(propertyId As PropertyIdentifier) As Boolean Implements IBacnetObjectInfoProvider.HasPropertyIdentifier
        ' True when the target type has a standard definition for the property.
        Return GetStandardBacnetObjectProperty(propertyId) IsNot Nothing
    End Function

    Private Function GetDevicePlatform() As Platform Implements IBacnetObjectInfoProvider.GetDevicePlatform
        Return DevicePlatform
    End Function

    Private Function GetLocalObjectResource() As BacnetIPObjectResource
        Dim result As BacnetIPObjectResource = Nothing

        ' Remote targets never match a project object.
        If Not IsUsingLocalDevice Then
            Return result
        End If

        Dim refId As ObjectIdentifier = CType(Me, IBacnetObjectInfoProvider).GetObjectIdentifier()
        Dim objects As List(Of BacnetIPObjectResource) = ResourceManager.GetResources(Of BacnetIPObjectResource)(True)
        ' A linear search for the first project object with the same type and instance.
        For Each resource In objects
            If refId = resource.GetObjectIdentifier() Then
                Return resource
            End If
        Next

        Return result
    End Function

    Private Function IsOperableConfiguration() As Boolean Implements IBacnetObjectInfoProvider.IsOperableConfiguration
        ' Only a RemoteObject configuration of PresentValue can be operated. A local target that
        ' matches a project object also requires that object to be configured.
        If Target.Value.PropertyIdentifier.Value <> PropertyIdentifier.PresentValue OrElse
           Operation.Value <> BacnetIPNetworkValueOperation.RemoteObject Then
            Return False
        End If

        If IsUsingLocalDevice Then
            Dim obj As BacnetIPObjectResource = GetLocalObjectResource()
            If obj IsNot Nothing Then
                Return obj.IsConfigured
            End If
        End If

        Return True
    End Function

#End Region

#Region "IPresentValueHolder Support"

    Protected Overridable Function IPresentValueHolder_GetValue() As Object Implements IPresentValueHolder.GetValue
        ' The buffer has 11 bytes, indexes 0 to 10. Byte 0 holds the request code, the resource
        ' Index is written from offset 1, and byte 6 is set to 0. The reply replaces the buffer,
        ' and a Single is read from offset 7 of it.
        Dim bufUpdate(10) As Byte
        bufUpdate(0) = 45 ' SetNetworkValue

        BinaryConverter.PutBytes(Me.Index, bufUpdate, 1)

        bufUpdate(6) = 0 ' RequestType

        bufUpdate = DevicePlatform.Device.GetService(Of IBacnetService).SendPrivateData(6, bufUpdate)

        Return BinaryConverter.ToSingle(bufUpdate, 7)
    End Function

    Protected Overridable Function IPresentValueHolder_GetFormattedValue() As String Implements IPresentValueHolder.GetFormattedValue
        ' Uses the resource format when one is set, and otherwise the plain converted value.
        Dim presentValue As Single = IPresentValueHolder_GetValue()
        If ResourceFormat IsNot Nothing Then
            Return ResourceFormat.GetFormattedText(presentValue, Project)
        Else
            Return presentValue
        End If
    End Function

    Protected Overridable Function IPresentValueHolder_GetFormat() As Gpl.Model.Shapes.Blocks.PortFormat Implements IPresentValueHolder.GetFormat
        ' The same format that GetFormattedValue applies.
        Return ResourceFormat
    End Function

#End Region

#Region "IControllerSpecificObjectPropertyProvider Members"

    Public Function GetControllerSpecificProperties() As List(Of ObjectProperty) Implements IControllerSpecificObjectPropertyProvider.GetControllerSpecificProperties

        ' Delegates to the shared helper, which collects this container's controller-specific
        ' properties.
        Return ObjectPropertyControllerSpecificHelper.GetContainerControllerSpecificProperties(Me, True)

    End Function

#End Region

End Class
End Namespace
