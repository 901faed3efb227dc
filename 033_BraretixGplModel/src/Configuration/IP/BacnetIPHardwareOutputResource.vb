' Models one hardware output channel of an IP I/O module as a configurable BACnet object, and its
' signal type drives everything else: the BACnet object type, which properties are operational,
' their units and ranges, the alarm kind and the display format. Values live in the inherited
' Properties collection and are created in InitializeProperties. Attributes such as
' OperationalAttribute, RangeAttribute, ReadOnlyAttribute and CustomEnumProviderAttribute are
' stripped and re-added through UpdateConfigurationAttributes with a Reset or Assign action.
' Change notifications flow into OnResourcePropertyChanged and OnPropertyChanged, which run the
' UpdateConfigurationAfter methods under the m_ManualChange guard so that their own writes do not
' cascade. Hardware capabilities come from the module resource found through relations and from
' the module info looked up by module id and this output's Index.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.Serialization
Imports System.Security.Permissions
Imports Braretix.Gpl.Info
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Common.IP
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.Bacnet
Imports Braretix.Gpl.Model.Shapes.Blocks.IP
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Tools

Namespace Configuration.IP
    ''' <summary>
    ''' The attributes register this resource with the surrounding framework: its block type, its
    ''' XML reader and writer, its configuration name and the modes it starts with. Serializable
    ''' together with the protected serialization constructor below lets the resource be stored
    ''' through the standard .NET serialization pattern.
    ''' </summary>
    <Serializable()>
    <Description("Hardware Output")>
    <IncludeInStatisticsAttribute(True)>
    <DefaultResourceMode(ResourceMode.Enabled Or ResourceMode.Editable Or ResourceMode.Configurable Or ResourceMode.Finalizable)>
    <ResourceConfigurationInfoAttribute("BacnetHardwareOutput")>
    <ResourceBlockInfoAttribute(GetType(BacnetIPHardwareOutput))>
    <ObjectXmlReader(GetType(BacnetIPHardwareOutputResourceXmlReader))>
    <ObjectXmlWriter(GetType(BacnetIPHardwareOutputResourceXmlWriter))>
    Public Class BacnetIPHardwareOutputResource
        Inherits BacnetIPObjectResource
        Implements ICustomProjectResourceInsertion
        Implements ICovSubscribableObject
        Implements IBacnetIPAlarmProvider

#Region "Events"

#End Region

#Region "Fields"
        ''' <summary>
        ''' Re-entrancy guard. It is set while a configuration routine or deserialization is
        ''' running, so ShouldHandleChange returns False and writes made by those routines (for
        ''' example ObjectUnit set during a signal type change) do not start nested update handlers.
        ''' </summary>
        <NonSerialized()>
        Private m_ManualChange As Boolean
        ''' <summary>
        ''' Holds the properties created during deserialization whose events were suspended in
        ''' InitializeProperties. Being non-null also tells OnDeserializationProcessCompleted to
        ''' rebuild the alarm link; the list is cleared once the events are resumed.
        ''' </summary>
        <NonSerialized()>
        Private m_SuspendedProperties As List(Of ObjectProperty)
        ''' <summary>
        ''' Set by SetupInitialSupportedSignalType and consumed by the next Save or Cancel, which
        ''' then refresh the resource-driven users. While it is set, HasChanged reports True even if
        ''' no property value differs.
        ''' </summary>
        <NonSerialized()>
        Private m_ForceUpdateResourceDrivenUsers As Boolean = False
#End Region

#Region "Properties"
        ''' <summary>
        ''' Explicit interface version that looks the property up by key and returns Nothing instead
        ''' of failing when the collection does not yet hold it, for example before
        ''' InitializeProperties has run.
        ''' </summary>
        Private ReadOnly Property ICovSubscribableObject_CovMinSendTime As ObjectProperty Implements ICovSubscribableObject.CovMinSendTime
            Get
                If Properties.Contains("CovMinSendTime") Then
                    Return Properties("CovMinSendTime")
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' Same lookup pattern as CovMinSendTime above: it returns Nothing when "CovPeriod" is
        ''' absent rather than letting the indexer fail.
        ''' </summary>
        Private ReadOnly Property ICovSubscribableObject_CovPeriod As ObjectProperty Implements ICovSubscribableObject.CovPeriod
            Get
                If Properties.Contains("CovPeriod") Then
                    Return Properties("CovPeriod")
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' Lists the two BACnet object types this resource may present; the one actually used is
        ''' chosen by the ObjectType property from the signal type.
        ''' </summary>
        Protected Overrides ReadOnly Property ConfigurableObjectTypes() As ObjectType()
            Get
                Return New ObjectType() {ObjectType.BinaryOutput, ObjectType.AnalogOutput}
            End Get
        End Property

        ''' <summary>
        ''' Derives the BACnet object type from the signal type alone. For example, Digital or
        ''' Floating gives BinaryOutput, while Analog0To10Volts, PulseWidthModulation and also
        ''' Unassigned fall to the Else branch and give AnalogOutput.
        ''' </summary>
        Public Overrides ReadOnly Property ObjectType As ObjectType
            Get
                Dim objectTypeOfSignalType As ObjectType
                If (SignalType.Value = BacnetIPOutputSignalType.Digital OrElse SignalType.Value = BacnetIPOutputSignalType.Floating) Then
                    objectTypeOfSignalType = ObjectType.BinaryOutput
                Else
                    objectTypeOfSignalType = ObjectType.AnalogOutput
                End If
                Return objectTypeOfSignalType
            End Get
        End Property

        ''' <summary>
        ''' The CustomEnumProvider names OnQuerySupportedSignalTypes as a string, and
        ''' UpdateSignalTypeCustomEnumProvider removes and re-adds it by that same name, so renaming
        ''' the method requires changing both places. A change of this value triggers the
        ''' resource-driven users and runs UpdateConfigurationAfterSignalTypeChanged.
        ''' </summary>
        <Category("Selection")>
        <DisplayName("Signal type")>
        <DefaultValue(BacnetIPOutputSignalType.Unassigned)>
        <CustomEnumProvider("OnQuerySupportedSignalTypes", False, True)>
        <ValueRepresentation(Braretix.Shared.Properties.ValueRepresentation.AsNumeric)>
        <ResourceDrivenUserTrigger(True, True)>
        Public ReadOnly Property SignalType As GenericProperty(Of BacnetIPOutputSignalType)
            Get
                Return Properties("SignalType")
            End Get
        End Property

        ''' <summary>
        ''' Its units and its RangeAttribute are replaced by UpdateUnitsAndRanges for each signal
        ''' type, and its value is reset by UpdateConfigurationAfterSignalTypeChanged. For example,
        ''' Analog0To20Milliamps sets it to 0 with a 0 to 20 milliampere range.
        ''' </summary>
        <Category("Configuration")>
        <Operational(False)>
        Public ReadOnly Property Minimum As PropertyWithUnits(Of Single)
            Get
                Return Properties("Minimum")
            End Get
        End Property

        ''' <summary>
        ''' Handled together with Minimum. For example, PulseWidthModulation sets it to 100 and
        ''' gives it percent units with a range of 0 to 100.
        ''' </summary>
        <Category("Configuration")>
        <Operational(False)>
        Public ReadOnly Property Maximum As PropertyWithUnits(Of Single)
            Get
                Return Properties("Maximum")
            End Get
        End Property

        <Category("Configuration")>
        <Operational(False)>
        <DisplayName("Warm up time")>
        <Range(0, UInt16.MaxValue)>
        Public ReadOnly Property WarmUpTime As PropertyWithUnits(Of Single)
            Get
                Return Properties("WarmUpTime")
            End Get
        End Property

        <Category("Configuration")>
        <Operational(False)>
        <DisplayName("Cool down time")>
        <Range(0, UInt16.MaxValue)>
        Public ReadOnly Property CoolDownTime As PropertyWithUnits(Of Single)
            Get
                Return Properties("CoolDownTime")
            End Get
        End Property

        <Category("Configuration")>
        <Operational(False)>
        <DefaultValue(0)>
        <DisplayName("Minimum on time")>
        Public Overridable ReadOnly Property MinimumOnTime As PropertyWithUnits(Of Integer)
            Get
                Return Properties("MinimumOnTime")
            End Get
        End Property

        <Category("Configuration")>
        <Operational(False)>
        <DefaultValue(0)>
        <DisplayName("Minimum off time")>
        Public Overridable ReadOnly Property MinimumOffTime As PropertyWithUnits(Of Integer)
            Get
                Return Properties("MinimumOffTime")
            End Get
        End Property

        ''' <summary>
        ''' The default of 10 matches the base value that UpdateConfigurationAfterSignalTypeChanged
        ''' writes when the signal type becomes PulseWidthModulation. The property is stored in XML
        ''' under the element name PWMPeriod and is operational only for that signal type.
        ''' </summary>
        <Category("Configuration")>
        <Operational(False)>
        <DefaultValue(10)>
        <DisplayName("Period")>
        <[Shared].Properties.XmlElementName("PWMPeriod")>
        <Range(2, 65)>
        Public ReadOnly Property PwmPeriod As PropertyWithUnits(Of Single)
            Get
                Return Properties("PwmPeriod")
            End Get
        End Property

        ''' <summary>
        ''' Written to XML as RelinquishDefault, and displayed through GetFormattedDefaultValue so
        ''' the value is shown in the resource format. For Digital outputs,
        ''' UpdateDefaultCustomEnumProvider gives it a two-state choice built by
        ''' OnQueryDefaultValueMembers.
        ''' </summary>
        <Category("Configuration")>
        <Operational(False)>
        <DisplayName("Default value")>
        <[Shared].Properties.XmlElementName("RelinquishDefault")>
        <Reportable(True, 30, "Default Value")>
        <DisplayValueProvider("GetFormattedDefaultValue")>
        Public ReadOnly Property [Default] As PropertyWithUnits(Of Single)
            Get
                Return Properties("Default")
            End Get
        End Property

        ''' <summary>
        ''' For analog and PWM signal types this unit is kept in step with ResourceFormat in both
        ''' directions, through UpdateConfigurationAfterObjectUnitChanged and
        ''' UpdateConfigurationAfterResourceFormatChanged. It also sets the base units of
        ''' CovIncrement.
        ''' </summary>
        <Category("BACnet Properties")>
        <DisplayName("Object unit")>
        <DefaultValue(EngineeringUnits.NoUnits)>
        <ValueRepresentation(Braretix.Shared.Properties.ValueRepresentation.AsNumeric)>
        <[Shared].Properties.XmlElementName("Units")>
        <Operational(False)>
        Public ReadOnly Property ObjectUnit As GenericProperty(Of EngineeringUnits)
            Get
                Return Properties("ObjectUnit")
            End Get
        End Property

        <Category("BACnet Properties")>
        <DisplayName("COV min send time")>
        <DefaultValue(5)>
        <Operational(False)>
        Public Overridable ReadOnly Property CovMinSendTime As PropertyWithUnits(Of Integer)
            Get
                Return Properties("CovMinSendTime")
            End Get
        End Property

        ''' <summary>
        ''' Shown to users as the COV max send time and stored in XML as CovMaxSendTime, while the
        ''' property key stays "CovPeriod", which is the key the ICovSubscribableObject view looks
        ''' up.
        ''' </summary>
        <Category("BACnet Properties")>
        <DisplayName("COV max send time")>
        <[Shared].Properties.XmlElementName("CovMaxSendTime")>
        <DefaultValue(300)>
        <Operational(False)>
        Public Overridable ReadOnly Property CovPeriod As PropertyWithUnits(Of Integer)
            Get
                Return Properties("CovPeriod")
            End Get
        End Property

        ''' <summary>
        ''' Its base units are reset in UpdateUnitsAndRanges and follow ObjectUnit in
        ''' UpdateConfigurationAfterObjectUnitChanged. It is operational only for the analog and PWM
        ''' signal types.
        ''' </summary>
        <Category("BACnet Properties")>
        <DisplayName("COV increment")>
        <DefaultValue(5)>
        <Operational(False)>
        Public ReadOnly Property CovIncrement As PropertyWithUnits(Of Single)
            Get
                Return Properties("CovIncrement")
            End Get
        End Property

        <Category("BACnet Properties")>
        <DisplayName("Broadcast mode")>
        <DefaultValue(BacnetIPNetworkValueBroadcastMode.None)>
        <Operational(False)>
        <ValueRepresentation(Braretix.Shared.Properties.ValueRepresentation.AsNumeric)>
        <ResourceDrivenUserTrigger(True, True)>
        Public ReadOnly Property BroadcastMode As GenericProperty(Of BacnetIPNetworkValueBroadcastMode)
            Get
                Return Properties("BroadcastMode")
            End Get
        End Property

        <Category("Options")>
        <DisplayName("Reverse action")>
        <Operational(False)>
        Public ReadOnly Property ReverseAction As GenericProperty(Of Boolean)
            Get
                Return Properties("ReverseAction")
            End Get
        End Property

        ''' <summary>
        ''' Stored in XML as DuoTriac and created with a default of True. UpdateBooleanTexts labels
        ''' its two states "12 VDC" and "24 VAC" and decides from the module's duo mode whether the
        ''' choice is disabled or read-only.
        ''' </summary>
        <Category("Options")>
        <DisplayName("Output mode")>
        <[Shared].Properties.XmlElementName("DuoTriac")>
        <XmlVisible(False)>
        <Operational(False)>
        Public ReadOnly Property DuoUseTriac As GenericProperty(Of Boolean)
            Get
                Return Properties("DuoUseTriac")
            End Get
        End Property

        <Category("General")>
        <DisplayName("Persist binary statistics")>
        <Operational(False)>
        Public ReadOnly Property PersistBinaryStats As GenericProperty(Of Boolean)
            Get
                Return Properties("PersistBinaryStats")
            End Get
        End Property

        ''' <summary>
        ''' The value lives under the key "Alarm", not under the property name, and it is merged
        ''' into the parent with an empty XML element name. InitializeProperties relies on this
        ''' entry to position the Tags property just before it.
        ''' </summary>
        <Category("Alarm")>
        <MergeInParent(True)>
        <[Shared].Properties.XmlElementName("")>
        Public ReadOnly Property AlarmProperty As GenericProperty(Of BacnetIPAlarm) Implements IBacnetIPAlarmProvider.AlarmProperty
            Get
                Return Properties("Alarm")
            End Get
        End Property

        ''' <summary>
        ''' False both when no alarm object exists (Unassigned signal type) and when the alarm
        ''' exists but its Enabled flag is off.
        ''' </summary>
        ReadOnly Property AlarmEnabled As Boolean Implements IBacnetIPAlarmProvider.AlarmEnabled
            Get
                Return AlarmProperty.Value IsNot Nothing AndAlso AlarmProperty.Value.Enabled.Value
            End Get
        End Property

        ''' <summary>
        ''' This entry and the three report properties below are computed on each read from the
        ''' delegates given in InitializeProperties. They are excluded from serialization and from
        ''' the XML, and exist only to feed report columns in the given order.
        ''' </summary>
        <Browsable(False)>
        <SerializableProperty(False)>
        <Reportable(True, 40, "Type")>
        <XmlVisible(False)>
        Public ReadOnly Property ReportableType As CustomGenericProperty(Of String)
            Get
                Return Properties("ReportableType")
            End Get
        End Property

        <Browsable(False)>
        <SerializableProperty(False)>
        <Reportable(True, 10, "Format")>
        <XmlVisible(False)>
        Public ReadOnly Property ReportableFormat As CustomGenericProperty(Of String)
            Get
                Return Properties("ReportableFormat")
            End Get
        End Property

        <Browsable(False)>
        <SerializableProperty(False)>
        <Reportable(True, 60)>
        <XmlVisible(False)>
        Public ReadOnly Property ReportableTrendLogImage As CustomGenericProperty(Of Image)
            Get
                Return Properties("ReportableTrendLogImage")
            End Get
        End Property

        <Browsable(False)>
        <SerializableProperty(False)>
        <Reportable(True, 50)>
        <XmlVisible(False)>
        Public ReadOnly Property ReportableAlarmImage As CustomGenericProperty(Of Image)
            Get
                Return Properties("ReportableAlarmImage")
            End Get
        End Property
        ''' <summary>
        ''' Overridden only to attach the ResourceDrivenUserTrigger attribute, so that toggling
        ''' trend log generation refreshes resource-driven users. The value itself still comes from
        ''' the base class.
        ''' </summary>
        <ResourceDrivenUserTrigger(True, True)>
        Public Overrides ReadOnly Property GenerateTrendLogProperty As GenericProperty(Of Boolean)
            Get
                Return MyBase.GenerateTrendLogProperty
            End Get
        End Property
        ''' <summary>
        ''' An output counts as configured as soon as any signal type other than Unassigned is
        ''' chosen. InsertIntoProject uses this to avoid overwriting configured outputs unless an
        ''' override is requested.
        ''' </summary>
        Public Overrides ReadOnly Property IsConfigured As Boolean
            Get
                Return SignalType.Value <> BacnetIPOutputSignalType.Unassigned
            End Get
        End Property

#End Region

#Region "Methods & Functions"
        Public Sub New(index As Integer)
            MyBase.New(index)
        End Sub
        ''' <summary>
        ''' Deserialization constructor. InitializeProperties then sees Deserializing and suspends
        ''' property events until OnDeserializationProcessCompleted.
        ''' </summary>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Runs once the object graph is loaded. With m_ManualChange set, it relinks the alarm to
        ''' this resource, rebuilds the signal-type-dependent attributes and the enum lookup method,
        ''' and saves. The Finally block always resumes the suspended property events and only then
        ''' calls the base, so the base sees a fully wired resource even if a step failed.
        ''' </summary>
        Protected Overrides Sub OnDeserializationProcessCompleted(context As DeserializationStreamingContext)
            Try
                m_ManualChange = True

                ' Setup Links
                If m_SuspendedProperties IsNot Nothing Then
                    ' The alarm links are only rebuilt when events were suspended, which is the
                    ' case only when InitializeProperties ran under a
                    ' DeserializationStreamingContext.
                    AssignAlarmValue()
                    If AlarmProperty.Value IsNot Nothing Then
                        ' The alarm holds a back reference to its owning resource, and that
                        ' reference is not restored by deserialization itself;
                        ' OnResourcePropertyChanged keeps it current afterwards.
                        AlarmProperty.Value.SetResource(Me)
                    End If
                End If

                ' Attributes such as operational state, ranges and enum providers depend on the
                ' loaded signal type, so they are applied only after all values are present.
                UpdateConfigurationAttributes(ConfigurationAction.Assign)
                AssignResourceFormatLookupMethod()
                Save()
            Finally
                m_ManualChange = False

                If m_SuspendedProperties IsNot Nothing Then
                    ' Events are resumed only after Save, so listeners do not receive the
                    ' intermediate changes made while the loaded state is being set up.
                    For Each item As ObjectProperty In m_SuspendedProperties
                        item.ResumeEvents()
                    Next
                    m_SuspendedProperties = Nothing
                End If

                MyBase.OnDeserializationProcessCompleted(context)
            End Try
        End Sub

        ''' <summary>
        ''' Creates every property of this resource in a local list first, so that during
        ''' deserialization their events can be suspended before the list is added to the shared
        ''' Properties collection. It then fixes the property order, freezes units, and marks Tags
        ''' and trend log generation as non-operational until UpdateConfigurationAttributes assigns
        ''' real states.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()

            MyBase.InitializeProperties()

            Dim propertyList As New List(Of ObjectProperty)

            propertyList.Add(New GenericProperty(Of Boolean)(Me, "PersistBinaryStats", False))
            propertyList.Add(New GenericProperty(Of BacnetIPNetworkValueBroadcastMode)(Me, "BroadcastMode"))
            ' The COV timing values are integers in seconds. The Single-valued properties below
            ' take their units either from UnitsManager or directly from an EngineeringUnits
            ' value.
            propertyList.Add(New PropertyWithUnits(Of Integer)(Me, "CovMinSendTime", UnitsManager.GetUnit(EngineeringUnits.Seconds)))
            propertyList.Add(New PropertyWithUnits(Of Integer)(Me, "CovPeriod", UnitsManager.GetUnit(EngineeringUnits.Seconds)))
            propertyList.Add(New PropertyWithUnits(Of Single)(Me, "CovIncrement"))
            propertyList.Add(New GenericProperty(Of EngineeringUnits)(Me, "ObjectUnit"))

            propertyList.Add(New GenericProperty(Of BacnetIPOutputSignalType)(Me, "SignalType"))

            propertyList.Add(New PropertyWithUnits(Of Single)(Me, "Minimum"))
            propertyList.Add(New PropertyWithUnits(Of Single)(Me, "Maximum"))
            propertyList.Add(New PropertyWithUnits(Of Single)(Me, "Default"))
            propertyList.Add(New PropertyWithUnits(Of Single)(Me, "PwmPeriod", EngineeringUnits.Seconds))
            propertyList.Add(New PropertyWithUnits(Of Single)(Me, "CoolDownTime", EngineeringUnits.Seconds))
            propertyList.Add(New PropertyWithUnits(Of Single)(Me, "WarmUpTime", EngineeringUnits.Seconds))
            propertyList.Add(New PropertyWithUnits(Of Integer)(Me, "MinimumOnTime", UnitsManager.GetUnit(EngineeringUnits.Seconds)))
            propertyList.Add(New PropertyWithUnits(Of Integer)(Me, "MinimumOffTime", UnitsManager.GetUnit(EngineeringUnits.Seconds)))

            propertyList.Add(New GenericProperty(Of Boolean)(Me, "ReverseAction"))
            propertyList.Add(New GenericProperty(Of Boolean)(Me, "DuoUseTriac", True))

            ' Starts with no alarm. AssignAlarmValue creates a digital or an analog alarm once the
            ' signal type is known.
            propertyList.Add(New GenericProperty(Of BacnetIPAlarm)(Me, "Alarm", Nothing))

            ' These delegates are evaluated on read, so the report always reflects the current
            ' signal type, format, trend log state and alarm state.
            propertyList.Add(New CustomGenericProperty(Of String)(Me, "ReportableType", AddressOf GetFormattedSignalType))
            propertyList.Add(New CustomGenericProperty(Of String)(Me, "ReportableFormat", AddressOf GetFormat))
            propertyList.Add(New CustomGenericProperty(Of Image)(Me, "ReportableTrendLogImage", Function() If(TrendLogEnabled, TrendLogImage, Nothing)))
            propertyList.Add(New CustomGenericProperty(Of Image)(Me, "ReportableAlarmImage", Function() If(AlarmEnabled, AlarmImage, Nothing)))

            ' Suspension happens only when the streaming context actually carries a
            ' DeserializationStreamingContext, because only then does
            ' OnDeserializationProcessCompleted run to resume the events.
            If Deserializing Then
                Dim deserializationStreamingContext As DeserializationStreamingContext = TryCast(StreamingContext.Value.Context, DeserializationStreamingContext)
                If deserializationStreamingContext IsNot Nothing Then
                    m_SuspendedProperties = propertyList

                    For Each item As ObjectProperty In m_SuspendedProperties
                        item.SuspendEvents()
                    Next
                End If
            End If

            ' The list is added after suspension, so the collection never holds live-event
            ' properties that will be bulk-set during load.
            Properties.AddRange(propertyList)

            'Ensure that the alarm property is always added after the tag property as these properties are serialized together as one alarm configuration.
            Properties.MoveItemToIndex(Tags, Properties.IndexOf(AlarmProperty) - 1)

            ' Freezing is applied to every unit-bearing property this class creates, after they
            ' are in the collection, since the named accessors index into Properties.
            Minimum.FreezeUnits = True
            Maximum.FreezeUnits = True
            WarmUpTime.FreezeUnits = True
            CoolDownTime.FreezeUnits = True
            MinimumOnTime.FreezeUnits = True
            MinimumOffTime.FreezeUnits = True
            PwmPeriod.FreezeUnits = True
            [Default].FreezeUnits = True
            CovPeriod.FreezeUnits = True
            CovMinSendTime.FreezeUnits = True
            CovIncrement.FreezeUnits = True

            ' Trending properties are set up after this class's own properties exist; the
            ' GenerateTrendLog attribute added next depends on that property being present.
            InitializeTrendingProperties()

            ' Trend log generation and Tags start non-operational. UpdateOperationalStates later
            ' makes them operational once a signal type other than Unassigned is assigned.
            GenerateTrendLogProperty.AddAttribute(New OperationalAttribute(False))

            Tags.AddAttribute(New OperationalAttribute(False))

            ' Commits the freshly created defaults so that HasChanged starts from a clean state.
            Save()
        End Sub

        ''' <summary>
        ''' After the base commit, a pending forced refresh from SetupInitialSupportedSignalType is
        ''' applied. The flag is cleared before the refresh runs, so a re-entrant Save does not
        ''' repeat it.
        ''' </summary>
        Public Overrides Sub Save()
            MyBase.Save()

            If m_ForceUpdateResourceDrivenUsers Then
                m_ForceUpdateResourceDrivenUsers = False
                UpdateResourceDrivenUsers()
            End If
        End Sub

        ''' <summary>
        ''' Cancel also consumes the pending flag, so the resource-driven users are refreshed even
        ''' when the edit is abandoned.
        ''' </summary>
        Public Overrides Sub Cancel()
            MyBase.Cancel()

            If m_ForceUpdateResourceDrivenUsers Then
                m_ForceUpdateResourceDrivenUsers = False
                UpdateResourceDrivenUsers()
            End If
        End Sub

        Public Overrides Function HasChanged() As Boolean
            Return MyBase.HasChanged() OrElse m_ForceUpdateResourceDrivenUsers
        End Function

        ''' <summary>
        ''' Copying requires the base checks to pass and then IsConfigurationSupported to hold for
        ''' the target.
        ''' </summary>
        Public Overrides Function CanCopyTo(resource As ConfigurableResource) As Boolean

            If Not MyBase.CanCopyTo(resource) Then

                Return False
            End If

            Return IsConfigurationSupported(resource)
        End Function

        ''' <summary>
        ''' Batch edits start by stripping all signal-type-dependent attributes. While InUpdate is
        ''' set, ShouldSetupAttributes returns False, so individual signal type changes inside the
        ''' batch leave the attributes alone until EndUpdate.
        ''' </summary>
        Public Overrides Sub BeginUpdate()

            MyBase.BeginUpdate()

            UpdateConfigurationAttributes(ConfigurationAction.Reset)
        End Sub

        ''' <summary>
        ''' Re-applies the attributes once for the final signal type of the batch and makes sure the
        ''' alarm object matches it.
        ''' </summary>
        Public Overrides Sub EndUpdate()

            MyBase.EndUpdate()

            UpdateConfigurationAttributes(ConfigurationAction.Assign)

            AssignAlarmValue()
        End Sub

        ''' <summary>
        ''' Adds an output-specific check after the base validation. The message names the floating
        ''' pair when one owns this output, otherwise it names the plain output by its display
        ''' index.
        ''' </summary>
        Public Overrides Sub ValidateConfiguration(platform As Platforms.Platform)
            MyBase.ValidateConfiguration(platform)

            If IsConfigurationSupported(Me) = False Then
                Dim userInitiatedMessage As String
                If SignalType.Value = BacnetIPOutputSignalType.Floating Then
                    ' Example: for output #3 owned by floating output #1, the text starts "Unable
                    ' to apply the configuration on floating output #1".
                    Dim resourceName As String = "output #" & GetIndexToDisplay()
                    If GetFloatingResource() IsNot Nothing Then
                        resourceName = "floating output #" & GetFloatingResource().GetIndexToDisplay()
                    End If
                    userInitiatedMessage = String.Format("Unable to apply the configuration on {0} due to the following error: {1}", resourceName, "selected output cannot be used inside a floating pair.")
                Else
                    userInitiatedMessage = String.Format("Unable to apply the configuration on output #{0} due to the following error: signal type is not supported.", GetIndexToDisplay())
                End If

                Throw New InvalidConfigurationException(userInitiatedMessage)
            End If
        End Sub

        ''' <summary>
        ''' A resource is rejected outright when its device platform is not an IP platform. After
        ''' that, the current signal type must appear in the output definition returned by
        ''' GetOutputDefinition; when no definition is found, any signal type is accepted.
        ''' </summary>
        Private Function IsConfigurationSupported(resource As ConfigurableResource) As Boolean

            If TypeOf resource.DevicePlatform IsNot Platforms.IP.IPPlatform Then

                Return False
            End If

            'Validate if there is no issue by changing the current output with the target output.
            Dim currentOutput As BacnetIPIOHardwareOutputInfo = GetOutputDefinition()
            If currentOutput IsNot Nothing AndAlso Not currentOutput.SupportedSignalTypes.Contains(SignalType.Value) Then

                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Unlike IsConfigurationSupported, an unknown output definition means no signal type is
        ''' supported here, so the method returns False.
        ''' </summary>
        Public Function SupportsSignalType(signalType As BacnetIPOutputSignalType) As Boolean
            Dim currentOutput As BacnetIPIOHardwareOutputInfo = GetOutputDefinition()
            If currentOutput Is Nothing Then

                Return False
            End If

            Return currentOutput.SupportedSignalTypes.Contains(signalType)
        End Function

        Public Overrides Function HasPriorityTable() As Boolean

            Return True
        End Function

        ''' <summary>
        ''' When a floating output resource takes single ownership of this output and the hardware
        ''' supports Floating, the signal type is forced to Floating. The read-only marker and the
        ''' enum provider are removed first, so that the write is not blocked or filtered, and then
        ''' the read-only state is re-assigned, which now locks the value.
        ''' </summary>
        Protected Overrides Sub NotifyRelationAdded(relation As ResourceRelationship)

            MyBase.NotifyRelationAdded(relation)

            If SupportsSignalType(BacnetIPOutputSignalType.Floating) AndAlso TypeOf relation.FromResource Is BacnetIPFloatingOutputResource AndAlso relation.Type = ResourceRelationshipType.SingleOwnership Then
                UpdateSignalTypeReadOnlyState(ConfigurationAction.Reset)
                UpdateSignalTypeCustomEnumProvider(ConfigurationAction.Reset)
                SignalType.Value = BacnetIPOutputSignalType.Floating
                UpdateSignalTypeReadOnlyState(ConfigurationAction.Assign)
            End If
        End Sub

        ''' <summary>
        ''' Losing single ownership by a floating output resource sends the signal type back to
        ''' Unassigned. The enum provider is restored, and when the floating resource has already
        ''' left the project the change is committed immediately with SignalType.Save.
        ''' </summary>
        Protected Overrides Sub NotifyRelationRemoved(relation As ResourceRelationship)
            MyBase.NotifyRelationRemoved(relation)

            If TypeOf relation.FromResource Is BacnetIPFloatingOutputResource AndAlso relation.Type = ResourceRelationshipType.SingleOwnership Then
                UpdateSignalTypeReadOnlyState(ConfigurationAction.Reset)
                UpdateSignalTypeCustomEnumProvider(ConfigurationAction.Reset)
                SignalType.Value = BacnetIPOutputSignalType.Unassigned
                UpdateSignalTypeCustomEnumProvider(ConfigurationAction.Assign)
                If Not relation.FromResource.IsInsideProject Then
                    SignalType.Save()
                End If
            End If
        End Sub

        ''' <summary>
        ''' ResourceFormat is not a managed ObjectProperty, so its changes arrive here. The lookup
        ''' method is always refreshed, but the follow-up (unit sync and propagation to the output
        ''' block) is skipped when the change comes from one of this class's own update routines.
        ''' </summary>
        Protected Overrides Sub OnPropertyChanged(e As PropertyChangedEventArgs)

            MyBase.OnPropertyChanged(e)

            If e.PropertyName = NameOf(ResourceFormat) Then
                AssignResourceFormatLookupMethod()

                If m_ManualChange Then

                    Return
                End If

                m_ManualChange = True
                Try
                    UpdateConfigurationAfterResourceFormatChanged()
                Finally
                    m_ManualChange = False
                End Try
            End If
        End Sub

        ''' <summary>
        ''' A change is handled only when no update routine is already running and the root event
        ''' carries a real value change. Setting a property to its current value does nothing.
        ''' </summary>
        Protected Function ShouldHandleChange(e As PropertyValueChangedEventArgs) As Boolean

            If m_ManualChange Then
                Return False
            End If

            If Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Attribute setup is deferred during deserialization, where
        ''' OnDeserializationProcessCompleted does it, and during a BeginUpdate/EndUpdate batch,
        ''' where EndUpdate does it.
        ''' </summary>
        Protected Function ShouldSetupAttributes() As Boolean

            If InDeserializationProcess Then

                Return False
            End If

            If InUpdate Then

                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' The alarm back reference is moved on every real alarm replacement, before the
        ''' m_ManualChange check, so that it also happens when AssignAlarmValue swaps the alarm
        ''' inside a guarded routine.
        ''' </summary>
        Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)

            If e.RootEvent.Property Is AlarmProperty AndAlso Not Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then
                If e.RootEvent.OldValue IsNot Nothing Then
                    TryCast(e.RootEvent.OldValue, BacnetIPAlarm).SetResource(Nothing)
                End If
                If e.RootEvent.NewValue IsNot Nothing Then
                    TryCast(e.RootEvent.NewValue, BacnetIPAlarm).SetResource(Me)
                End If
            End If

            If ShouldHandleChange(e) Then
                m_ManualChange = True
                Try
                    ' Select Case True runs only the first branch whose condition holds, so
                    ' exactly one update routine runs per change, or none for other properties.
                    Select Case True
                        Case e.Property Is SignalType
                            UpdateConfigurationAfterSignalTypeChanged()
                        Case e.Property Is ObjectUnit
                            UpdateConfigurationAfterObjectUnitChanged()
                    End Select
                Finally
                    m_ManualChange = False
                End Try
            End If

            ' The base handler runs last, after this resource has updated its dependent values.
            MyBase.OnResourcePropertyChanged(e)
        End Sub

        ''' <summary>
        ''' Ordering matters here. The alarm and trend log follow the new signal type first;
        ''' attributes are then reset so that stale ranges cannot reject the new defaults, the
        ''' defaults are written, and attributes are re-assigned for the new type. Example: moving
        ''' from Analog0To10Volts to Analog0To20Milliamps removes the 0 to 10 range, sets Maximum to
        ''' 20, then adds a 0 to 20 milliampere range.
        ''' </summary>
        Protected Overridable Sub UpdateConfigurationAfterSignalTypeChanged()
            AssignAlarmValue()
            AssignTrendLogObjectTypeValue()
            AssignGenerateTrendLogValue()

            If ShouldSetupAttributes() Then
                UpdateConfigurationAttributes(ConfigurationAction.Reset)
            End If

            If ShouldAutoUpdateProperties() Then
                ' The duo mode is read before the Select, so that DuoUseTriac becomes True only
                ' when the output's definition reports Select24V.
                Dim duoMode As BacnetIPDigitalOutputDuoMode = GetDuoMode()
                Select Case SignalType.Value
                    Case BacnetIPOutputSignalType.Unassigned
                        BroadcastMode.Value = BacnetIPNetworkValueBroadcastMode.None
                        ObjectUnit.Value = EngineeringUnits.NoUnits
                        ' Clearing the format when the output becomes unassigned means
                        ' GetFormattedDefaultValue falls back to the raw value.
                        ResourceFormat = Nothing
                    Case BacnetIPOutputSignalType.Analog0To20Milliamps
                        Minimum.Value = 0
                        Maximum.Value = 20
                        ObjectUnit.Value = EngineeringUnits.Percent
                        ResourceFormat = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.Percent))
                    Case BacnetIPOutputSignalType.Analog0To10Volts
                        Minimum.Value = 0
                        Maximum.Value = 10
                        ObjectUnit.Value = EngineeringUnits.Percent
                        ResourceFormat = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.Percent))
                    Case BacnetIPOutputSignalType.PulseWidthModulation
                        Minimum.Value = 0
                        Maximum.Value = 100
                        ' BaseValue is used instead of Value, so the 10 is taken in the property's
                        ' base units of seconds, as given when it was created.
                        PwmPeriod.BaseValue = 10
                        ObjectUnit.Value = EngineeringUnits.Percent
                        DuoUseTriac.Value = (duoMode = BacnetIPDigitalOutputDuoMode.Select24V)
                        ResourceFormat = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.Percent))
                    Case BacnetIPOutputSignalType.Digital
                        [Default].Value = 0
                        Minimum.Value = 0
                        Maximum.Value = 10
                        MinimumOnTime.Value = 0
                        MinimumOffTime.Value = 0
                        ObjectUnit.Value = EngineeringUnits.NoUnits
                        DuoUseTriac.Value = (duoMode = BacnetIPDigitalOutputDuoMode.Select24V)
                        ' An existing BooleanFormat is kept, so custom state texts survive
                        ' switching between Digital and Floating.
                        If ResourceFormat Is Nothing OrElse TypeOf ResourceFormat IsNot BooleanFormat Then
                            ResourceFormat = New BooleanFormat()
                        End If
                    Case BacnetIPOutputSignalType.Floating
                        MinimumOnTime.Value = 0
                        MinimumOffTime.Value = 0
                        ObjectUnit.Value = EngineeringUnits.NoUnits
                        DuoUseTriac.Value = (duoMode = BacnetIPDigitalOutputDuoMode.Select24V)
                        If ResourceFormat Is Nothing OrElse TypeOf ResourceFormat IsNot BooleanFormat Then
                            ResourceFormat = New BooleanFormat()
                        End If
                    Case Else

                End Select
                ' The format may have just been replaced, and the enum lookup method depends on
                ' both format and signal type.
                AssignResourceFormatLookupMethod()
            End If

            If ShouldSetupAttributes() Then
                UpdateConfigurationAttributes(ConfigurationAction.Assign)
            End If
        End Sub

        ''' <summary>
        ''' For analog and PWM signal types the display format follows the chosen unit; for the
        ''' others the format is left as is. CovIncrement's base units follow ObjectUnit in every
        ''' case, and NoUnits clears them.
        ''' </summary>
        Private Sub UpdateConfigurationAfterObjectUnitChanged()
            If ShouldAutoUpdateProperties() Then
                Select Case SignalType.Value
                    Case BacnetIPOutputSignalType.Unassigned, BacnetIPOutputSignalType.Digital, BacnetIPOutputSignalType.Floating

                    Case BacnetIPOutputSignalType.Analog0To20Milliamps,
                        BacnetIPOutputSignalType.Analog0To10Volts,
                        BacnetIPOutputSignalType.PulseWidthModulation
                        ResourceFormat = New EngineeringUnitsFormat(UnitsManager.GetUnit(ObjectUnit.Value))
                End Select
            End If

            If ObjectUnit.Value = EngineeringUnits.NoUnits Then
                CovIncrement.SetBaseUnits(Nothing)
            Else
                CovIncrement.SetBaseUnits(UnitsManager.GetUnit(ObjectUnit.Value))
            End If
        End Sub

        ''' <summary>
        ''' This is the reverse direction of ObjectUnit: an EngineeringUnitsFormat supplies the unit
        ''' id, and any other format gives NoUnits. Example: a percent format on an Analog0To10Volts
        ''' output sets ObjectUnit to Percent. The format is then cloned onto the first
        ''' BacnetHardwareOutput user only, and the Default enum provider is rebuilt because digital
        ''' state names come from the format.
        ''' </summary>
        Private Sub UpdateConfigurationAfterResourceFormatChanged()

            If ShouldAutoUpdateProperties() Then
                Select Case SignalType.Value
                    Case BacnetIPOutputSignalType.Unassigned, BacnetIPOutputSignalType.Digital, BacnetIPOutputSignalType.Floating

                    Case BacnetIPOutputSignalType.Analog0To20Milliamps,
                        BacnetIPOutputSignalType.Analog0To10Volts,
                        BacnetIPOutputSignalType.PulseWidthModulation
                        If TypeOf ResourceFormat Is EngineeringUnitsFormat Then
                            ObjectUnit.Value = CType(ResourceFormat, EngineeringUnitsFormat).Units.Id
                        Else
                            ObjectUnit.Value = EngineeringUnits.NoUnits
                        End If
                End Select
            End If

            For Each user As ResourceUserInfo In ResourceUsers
                If TypeOf user.User Is BacnetHardwareOutput Then
                    If ResourceFormat IsNot Nothing Then
                        ' A clone is handed over, so later edits to this resource's format do not
                        ' change the block's format object directly.
                        CType(user.User, BacnetHardwareOutput).EffectiveOutput.Format = ResourceFormat.Clone()
                    End If
                    Exit For
                End If
            Next

            If ShouldSetupAttributes() Then
                UpdateDefaultCustomEnumProvider(ConfigurationAction.Assign)
            End If
        End Sub

        ''' <summary>
        ''' When a trend log resource exists for this output, its index is realigned and its source
        ''' object type is set to the current BinaryOutput or AnalogOutput value and committed.
        ''' </summary>
        Private Sub AssignTrendLogObjectTypeValue()
            Dim trendLogResource As BacnetIPTrendLogResource = GetTrendLogResource()

            If trendLogResource Is Nothing Then

                Return
            End If

            ChangeTrendLogResourceIndex(GetTrendLogResource)

            trendLogResource.Source.Value.ObjectType.Value = ObjectType
            trendLogResource.Source.Value.ObjectType.Save()
        End Sub

        ''' <summary>
        ''' Keeps the alarm object's class in line with the signal type and carries the old settings
        ''' over. When DevicePlatform is Nothing, the null-conditional comparison yields Nothing,
        ''' which the If treats as not true, so the method proceeds; it returns early only when a
        ''' platform explicitly reports this resource type as unsupported.
        ''' </summary>
        Private Sub AssignAlarmValue()

            If DevicePlatform?.IsResourceSupported(Me.GetType()) = False Then

                Return
            End If

            Dim alarm As BacnetIPAlarm = AlarmProperty.Value

            Select Case SignalType.Value
                Case BacnetIPOutputSignalType.Unassigned
                    AlarmProperty.Value = Nothing
                Case BacnetIPOutputSignalType.Digital, BacnetIPOutputSignalType.Floating
                    ' The exact-type test replaces any derived alarm type, such as an analog alarm
                    ' left from an analog signal type, with a plain BacnetIPAlarm.
                    If AlarmProperty.Value Is Nothing OrElse AlarmProperty.Value.GetType IsNot GetType(BacnetIPAlarm) Then
                        AlarmProperty.Value = New BacnetIPAlarm
                    End If
                Case Else
                    If TypeOf AlarmProperty.Value IsNot BacnetIPAnalogAlarm Then
                        AlarmProperty.Value = New BacnetIPAnalogAlarm
                    End If
            End Select

            ' The previous alarm's settings are copied into the replacement only when the object
            ' actually changed, so switching between two digital types keeps the same alarm
            ' untouched.
            If alarm IsNot Nothing AndAlso AlarmProperty.Value IsNot Nothing AndAlso AlarmProperty.Value IsNot alarm Then
                alarm.CopyTo(AlarmProperty.Value)
            End If
        End Sub
        ''' <summary>
        ''' Uses the same platform check as AssignAlarmValue. Trend log generation is turned off
        ''' only for Unassigned; other signal types leave the user's choice unchanged.
        ''' </summary>
        Private Sub AssignGenerateTrendLogValue()

            If DevicePlatform?.IsResourceSupported(Me.GetType()) = False Then

                Return
            End If

            If SignalType.Value = BacnetIPOutputSignalType.Unassigned Then
                GenerateTrendLogProperty.Value = False
                Return
            End If
        End Sub

        ''' <summary>
        ''' Only enum formats are affected. Digital outputs look states up by member index, and
        ''' every other signal type resets the lookup method to the enum's default value.
        ''' </summary>
        Private Sub AssignResourceFormatLookupMethod()
            If TypeOf ResourceFormat Is EnumFormat Then
                Dim lookupMethod As EnumLookupMethod = Nothing
                If SignalType.Value = BacnetIPOutputSignalType.Digital Then
                    lookupMethod = EnumLookupMethod.ByMemberIndex
                End If
                CType(ResourceFormat, EnumFormat).LookupMethod = lookupMethod
            End If
        End Sub

        Private Sub UpdateReadOnlyStates(action As ConfigurationAction)
            UpdateSignalTypeReadOnlyState(action)
        End Sub

        ''' <summary>
        ''' Reset removes the read-only marker. Assign always adds one, set to True only when the
        ''' signal type is Floating and a floating output resource holds single ownership of this
        ''' output, so a floating pair's members cannot be changed individually.
        ''' </summary>
        Private Sub UpdateSignalTypeReadOnlyState(action As ConfigurationAction)
            Select Case action
                Case ConfigurationAction.Reset
                    SignalType.RemoveAttribute(Of ReadOnlyAttribute)()
                Case ConfigurationAction.Assign
                    Dim readOnlyAttributeValue As Boolean = False
                    If SignalType.Value = BacnetIPOutputSignalType.Floating Then
                        Dim relations As List(Of ResourceRelationship) = GetRelationsAsTarget()
                        For Each relation As ResourceRelationship In relations
                            If relation.Type = ResourceRelationshipType.SingleOwnership AndAlso TypeOf relation.FromResource Is BacnetIPFloatingOutputResource Then
                                readOnlyAttributeValue = True
                                Exit For
                            End If
                        Next
                    End If

                    SignalType.AddAttribute(New ReadOnlyAttribute(readOnlyAttributeValue))
            End Select
        End Sub

        ''' <summary>
        ''' Each attribute is computed as "Assign and the signal type qualifies", so Reset marks
        ''' every listed property non-operational. Example: Digital on a module with HOA and at
        ''' least one other signal type makes Minimum, Maximum, MinimumOnTime, MinimumOffTime,
        ''' Default and ReverseAction operational, but not PwmPeriod or WarmUpTime.
        ''' </summary>
        Private Sub UpdateOperationalStates(action As ConfigurationAction)

            ' Minimum and Maximum are offered to digital and floating outputs only when the module
            ' supports HOA and the output is not limited to Digital alone.
            Dim canSelectHOA As Boolean = SupportsHOA() AndAlso SupportsNotOnlyType(BacnetIPOutputSignalType.Digital)

            UpdateObjectTypeAndInstanceOperationalState(action)

            Tags.AddAttribute(New OperationalAttribute(action = ConfigurationAction.Assign AndAlso SignalType.Value <> BacnetIPOutputSignalType.Unassigned))

            PersistBinaryStats.AddAttribute(New OperationalAttribute(action = ConfigurationAction.Assign AndAlso SignalType.Value = BacnetIPOutputSignalType.Digital))
            BroadcastMode.AddAttribute(New OperationalAttribute(action = ConfigurationAction.Assign AndAlso SignalType.Value <> BacnetIPOutputSignalType.Unassigned))

            CovMinSendTime.AddAttribute(New OperationalAttribute(action = ConfigurationAction.Assign AndAlso SignalType.Value <> BacnetIPOutputSignalType.Unassigned))
            CovPeriod.AddAttribute(New OperationalAttribute(action = ConfigurationAction.Assign AndAlso SignalType.Value <> BacnetIPOutputSignalType.Unassigned))

            CovIncrement.AddAttribute(New OperationalAttribute(action = ConfigurationAction.Assign AndAlso {BacnetIPOutputSignalType.PulseWidthModulation, BacnetIPOutputSignalType.Analog0To10Volts, BacnetIPOutputSignalType.Analog0To20Milliamps}.Contains(SignalType.Value)))

            ObjectUnit.AddAttribute(New OperationalAttribute(action = ConfigurationAction.Assign AndAlso {BacnetIPOutputSignalType.PulseWidthModulation}.Contains(SignalType.Value)))
            Minimum.AddAttribute(New OperationalAttribute(action = ConfigurationAction.Assign AndAlso ({BacnetIPOutputSignalType.PulseWidthModulation, BacnetIPOutputSignalType.Analog0To10Volts, BacnetIPOutputSignalType.Analog0To20Milliamps}.Contains(SignalType.Value) OrElse ({BacnetIPOutputSignalType.Digital, BacnetIPOutputSignalType.Floating}.Contains(SignalType.Value) AndAlso canSelectHOA))))
            Maximum.AddAttribute(New OperationalAttribute(action = ConfigurationAction.Assign AndAlso ({BacnetIPOutputSignalType.PulseWidthModulation, BacnetIPOutputSignalType.Analog0To10Volts, BacnetIPOutputSignalType.Analog0To20Milliamps}.Contains(SignalType.Value) OrElse ({BacnetIPOutputSignalType.Digital, BacnetIPOutputSignalType.Floating}.Contains(SignalType.Value) AndAlso canSelectHOA))))
            WarmUpTime.AddAttribute(New OperationalAttribute(action = ConfigurationAction.Assign AndAlso {BacnetIPOutputSignalType.PulseWidthModulation}.Contains(SignalType.Value)))
            CoolDownTime.AddAttribute(New OperationalAttribute(action = ConfigurationAction.Assign AndAlso {BacnetIPOutputSignalType.PulseWidthModulation}.Contains(SignalType.Value)))
            MinimumOnTime.AddAttribute(New OperationalAttribute(action = ConfigurationAction.Assign AndAlso {BacnetIPOutputSignalType.Digital}.Contains(SignalType.Value)))
            MinimumOffTime.AddAttribute(New OperationalAttribute(action = ConfigurationAction.Assign AndAlso {BacnetIPOutputSignalType.Digital}.Contains(SignalType.Value)))
            PwmPeriod.AddAttribute(New OperationalAttribute(action = ConfigurationAction.Assign AndAlso {BacnetIPOutputSignalType.PulseWidthModulation}.Contains(SignalType.Value)))
            ' The relinquish default applies to every assigned signal type except Floating.
            [Default].AddAttribute(New OperationalAttribute(action = ConfigurationAction.Assign AndAlso Not {BacnetIPOutputSignalType.Unassigned, BacnetIPOutputSignalType.Floating}.Contains(SignalType.Value)))

            ReverseAction.AddAttribute(New OperationalAttribute(action = ConfigurationAction.Assign AndAlso {BacnetIPOutputSignalType.PulseWidthModulation, BacnetIPOutputSignalType.Digital, BacnetIPOutputSignalType.Analog0To10Volts, BacnetIPOutputSignalType.Analog0To20Milliamps}.Contains(SignalType.Value)))
            GenerateTrendLogProperty.AddAttribute(New OperationalAttribute(action = ConfigurationAction.Assign AndAlso SignalType.Value <> BacnetIPOutputSignalType.Unassigned))

            ' The output mode choice appears only for PWM, Digital and Floating, and only when the
            ' hardware reports a duo mode other than NotSelectable.
            DuoUseTriac.AddAttribute(New OperationalAttribute(action = ConfigurationAction.Assign AndAlso {BacnetIPOutputSignalType.PulseWidthModulation, BacnetIPOutputSignalType.Digital, BacnetIPOutputSignalType.Floating}.Contains(SignalType.Value) AndAlso GetDuoMode() <> BacnetIPDigitalOutputDuoMode.NotSelectable))
        End Sub
        ''' <summary>
        ''' Assign ties the BACnet object type and instance to whether a signal type is chosen,
        ''' while Reset marks both non-operational with the Calculated state.
        ''' </summary>
        Private Sub UpdateObjectTypeAndInstanceOperationalState(action As ConfigurationAction)
            Select Case action
                Case ConfigurationAction.Assign
                    BacnetObjectTypeProperty.AddAttribute(New OperationalAttribute(SignalType.Value <> BacnetIPOutputSignalType.Unassigned))
                    BacnetObjectInstanceProperty.AddAttribute(New OperationalAttribute(SignalType.Value <> BacnetIPOutputSignalType.Unassigned))
                Case Else
                    BacnetObjectTypeProperty.AddAttribute(New OperationalAttribute(False, PropertyOperationState.Calculated))
                    BacnetObjectInstanceProperty.AddAttribute(New OperationalAttribute(False, PropertyOperationState.Calculated))
            End Select
        End Sub

        ''' <summary>
        ''' PWM outputs use the definition's PWM duo mode, and every other signal type uses the
        ''' digital duo mode. Without an output definition the choice is NotSelectable.
        ''' </summary>
        Public Function GetDuoMode() As BacnetIPDigitalOutputDuoMode
            Dim moduleDefinition As BacnetIPIOHardwareOutputInfo = GetOutputDefinition()
            Select Case SignalType.Value
                Case BacnetIPOutputSignalType.PulseWidthModulation
                    Return If(moduleDefinition Is Nothing, BacnetIPDigitalOutputDuoMode.NotSelectable, moduleDefinition.PulseWidthModulationOutputDuoMode)
                Case Else
                    Return If(moduleDefinition Is Nothing, BacnetIPDigitalOutputDuoMode.NotSelectable, moduleDefinition.DigitalOutputDuoMode)
            End Select
        End Function

        ''' <summary>
        ''' Returns True when no module or module info can be found, so outputs without hardware
        ''' data keep the HOA-related options.
        ''' </summary>
        Public Function SupportsHOA() As Boolean
            Dim moduleResource As BacnetIPIOModuleResource = GetModuleResource()
            Dim info As BacnetIPIOModuleInfo = If(moduleResource IsNot Nothing, BacnetIPIOModuleManager.GetModuleFromId(moduleResource.ModuleId.Value), Nothing)
            Return info Is Nothing OrElse info.SupportsHOA
        End Function

        ''' <summary>
        ''' Tells whether the output offers some real signal type other than the given one. Example:
        ''' supported {Unassigned, Digital} with value Digital returns False. Any list of more than
        ''' two entries, or an unknown output, returns True without inspecting the items.
        ''' </summary>
        Public Function SupportsNotOnlyType(value As BacnetIPOutputSignalType) As Boolean
            Dim moduleResource As BacnetIPIOModuleResource = GetModuleResource()
            Dim info As BacnetIPIOModuleInfo = If(moduleResource IsNot Nothing, BacnetIPIOModuleManager.GetModuleFromId(moduleResource.ModuleId.Value), Nothing)
            Dim output As BacnetIPIOHardwareOutputInfo = If(info IsNot Nothing, info.GetOutputInfoFromIndex(Index), Nothing)
            If output Is Nothing Then
                Return True
            End If
            If output.SupportedSignalTypes.Count > 2 Then
                Return True
            End If
            Dim notOnlyType As Boolean = False
            For Each item In output.SupportedSignalTypes
                If item <> BacnetIPOutputSignalType.Unassigned AndAlso item <> value Then
                    notOnlyType = True
                    Exit For
                End If
            Next
            Return notOnlyType
        End Function

        ''' <summary>
        ''' Always starts by clearing units and ranges on Minimum, Maximum and Default and the units
        ''' of CovIncrement, so Reset leaves them unconstrained. Assign then applies the units and
        ''' range of the current signal type.
        ''' </summary>
        Private Sub UpdateUnitsAndRanges(action As ConfigurationAction)

            Dim rangeProperties As New List(Of PropertyWithUnits(Of Single)) From {
                Minimum,
                Maximum,
                [Default]
            }

            Dim moduleResource As BacnetIPIOModuleResource = GetModuleResource()
            Dim moduleInfo As BacnetIPIOModuleInfo = If(moduleResource IsNot Nothing, BacnetIPIOModuleManager.GetModuleFromId(moduleResource.ModuleId.Value), Nothing)
            Dim duoMode As BacnetIPDigitalOutputDuoMode = GetDuoMode()

            rangeProperties.ForEach(Sub(prop As PropertyWithUnits(Of Single))
                                        prop.SetBaseUnits(Nothing)
                                    End Sub)

            rangeProperties.ForEach(Sub(prop As PropertyWithUnits(Of Single))
                                        prop.RemoveAttribute(Of RangeAttribute)()
                                    End Sub)

            CovIncrement.SetBaseUnits(Nothing)

            If action = ConfigurationAction.Assign Then
                Select Case SignalType.Value
                    Case BacnetIPOutputSignalType.Unassigned
                        'Nothing to do
                    Case BacnetIPOutputSignalType.Floating
                        ' Floating gets a 0 to 12 range without units, and only when the module
                        ' supports HOA or is unknown.
                        If moduleInfo Is Nothing OrElse moduleInfo.SupportsHOA Then
                            rangeProperties.ForEach(Sub(prop As PropertyWithUnits(Of Single))
                                                        prop.AddAttribute(New RangeAttribute(0, 12))
                                                    End Sub)
                        End If
                    Case BacnetIPOutputSignalType.Digital
                        If moduleInfo Is Nothing OrElse moduleInfo.SupportsHOA Then
                            CovIncrement.SetBaseUnits(UnitsManager.GetUnit(EngineeringUnits.Volts))
                            rangeProperties.ForEach(Sub(prop As PropertyWithUnits(Of Single))
                                                        prop.SetBaseUnits(UnitsManager.GetUnit(EngineeringUnits.Volts))
                                                    End Sub)
                            rangeProperties.ForEach(Sub(prop As PropertyWithUnits(Of Single))
                                                        prop.AddAttribute(New RangeAttribute(0, 12))
                                                    End Sub)
                        End If
                    Case BacnetIPOutputSignalType.PulseWidthModulation
                        CovIncrement.SetBaseUnits(UnitsManager.GetUnit(EngineeringUnits.Percent))
                        rangeProperties.ForEach(Sub(prop As PropertyWithUnits(Of Single))
                                                    prop.SetBaseUnits(UnitsManager.GetUnit(EngineeringUnits.Percent))
                                                End Sub)
                        rangeProperties.ForEach(Sub(prop As PropertyWithUnits(Of Single))
                                                    prop.AddAttribute(New RangeAttribute(0, 100))
                                                End Sub)
                    Case BacnetIPOutputSignalType.Analog0To10Volts
                        ' For analog voltage and current outputs, Default is taken out of the
                        ' shared list because it is expressed as 0 to 100 percent rather than in
                        ' the electrical unit. Example: Analog0To10Volts gives Minimum and Maximum
                        ' volts with a range of 0 to 10, and Default percent with a range of 0 to
                        ' 100.
                        rangeProperties.Remove([Default])
                        rangeProperties.ForEach(Sub(prop As PropertyWithUnits(Of Single))
                                                    prop.SetBaseUnits(UnitsManager.GetUnit(EngineeringUnits.Volts))
                                                End Sub)
                        rangeProperties.ForEach(Sub(prop As PropertyWithUnits(Of Single))
                                                    prop.AddAttribute(New RangeAttribute(0, 10))
                                                End Sub)
                        CovIncrement.SetBaseUnits(UnitsManager.GetUnit(EngineeringUnits.Percent))
                        [Default].SetBaseUnits(UnitsManager.GetUnit(EngineeringUnits.Percent))
                        [Default].AddAttribute(New RangeAttribute(0, 100))
                    Case BacnetIPOutputSignalType.Analog0To20Milliamps
                        rangeProperties.Remove([Default])
                        rangeProperties.ForEach(Sub(prop As PropertyWithUnits(Of Single))
                                                    prop.SetBaseUnits(UnitsManager.GetUnit(EngineeringUnits.Milliamperes))
                                                End Sub)
                        rangeProperties.ForEach(Sub(prop As PropertyWithUnits(Of Single))
                                                    prop.AddAttribute(New RangeAttribute(0, 20))
                                                End Sub)

                        CovIncrement.SetBaseUnits(UnitsManager.GetUnit(EngineeringUnits.Percent))
                        [Default].SetBaseUnits(UnitsManager.GetUnit(EngineeringUnits.Percent))
                        [Default].AddAttribute(New RangeAttribute(0, 100))
                End Select
            End If
        End Sub

        Private Sub UpdateCustomEnumProviders(action As ConfigurationAction)
            UpdateDefaultCustomEnumProvider(action)
            UpdateSignalTypeCustomEnumProvider(action)
        End Sub

        ''' <summary>
        ''' Removes only the provider that points at OnQueryDefaultValueMembers, leaving other enum
        ''' providers on Default in place. Assign re-adds it for Digital only.
        ''' </summary>
        Private Sub UpdateDefaultCustomEnumProvider(action As ConfigurationAction)

            Dim attributes As List(Of CustomEnumProviderAttribute) = [Default].GetAttributes(Of CustomEnumProviderAttribute)(False)
            For Each item As CustomEnumProviderAttribute In attributes
                If item.MethodName.Equals(NameOf(OnQueryDefaultValueMembers)) Then
                    [Default].RemoveAttribute(item)
                End If
            Next

            If action = ConfigurationAction.Assign Then
                Select Case SignalType.Value
                    Case BacnetIPOutputSignalType.Digital
                        [Default].AddAttribute(New CustomEnumProviderAttribute(NameOf(OnQueryDefaultValueMembers), False, True))
                End Select
            End If

        End Sub

        ''' <summary>
        ''' The provider for SignalType is removed by name and re-added on Assign, so
        ''' NotifyRelationAdded and NotifyRelationRemoved can lift the filter while they write a
        ''' value.
        ''' </summary>
        Private Sub UpdateSignalTypeCustomEnumProvider(action As ConfigurationAction)

            Dim attributes As List(Of CustomEnumProviderAttribute) = SignalType.GetAttributes(Of CustomEnumProviderAttribute)(False)
            For Each item As CustomEnumProviderAttribute In attributes
                If item.MethodName.Equals(NameOf(OnQuerySupportedSignalTypes)) Then
                    SignalType.RemoveAttribute(item)
                End If
            Next

            If action = ConfigurationAction.Assign Then
                SignalType.AddAttribute(New CustomEnumProviderAttribute(NameOf(OnQuerySupportedSignalTypes), False, True))
            End If

        End Sub

        ''' <summary>
        ''' Reset removes the labels. Assign derives their flags from the duo mode: Select12VOr24V
        ''' gives disabled and read-only, Select24V gives read-only only, and any other mode gives
        ''' neither.
        ''' </summary>
        Private Sub UpdateBooleanTexts(action As ConfigurationAction)
            Select Case action
                Case ConfigurationAction.Reset
                    DuoUseTriac.RemoveAttribute(Of BooleanTextsAttribute)()
                Case ConfigurationAction.Assign
                    Dim duoMode As BacnetIPDigitalOutputDuoMode = GetDuoMode()
                    Dim disabled As Boolean = duoMode = BacnetIPDigitalOutputDuoMode.Select12VOr24V
                    Dim [readOnly] As Boolean = duoMode = BacnetIPDigitalOutputDuoMode.Select12VOr24V OrElse duoMode = BacnetIPDigitalOutputDuoMode.Select24V
                    DuoUseTriac.AddAttribute(New BooleanTextsAttribute("12 VDC", "24 VAC", disabled, [readOnly]))
            End Select
        End Sub

        ''' <summary>
        ''' Single entry point for all signal-type-dependent attributes; every part takes the same
        ''' Reset or Assign action. It is called at deserialization end, around batch updates and
        ''' around signal type changes.
        ''' </summary>
        Private Sub UpdateConfigurationAttributes(action As ConfigurationAction)

            UpdateReadOnlyStates(action)

            UpdateOperationalStates(action)

            UpdateUnitsAndRanges(action)

            UpdateCustomEnumProviders(action)

            UpdateBooleanTexts(action)
        End Sub

        ''' <summary>
        ''' Builds the Default choices for Digital outputs from the state texts of the current
        ''' format, passing "Inactive" and "Active" to the helper. At most two members are returned,
        ''' with values 0 and 1; if the helper returns one state, only value 0 is offered.
        ''' </summary>
        Protected Function OnQueryDefaultValueMembers(prop As ObjectProperty) As List(Of PropertyEnumMember)

            Dim states As New List(Of PropertyEnumMember)

            Dim stateList As List(Of String) = EnumStatesHelper.GetStatesFromFormat(ResourceFormat, Project, "Inactive", "Active")

            For stateIndex As Integer = 0 To 2 - 1
                If stateIndex >= stateList.Count Then

                    Exit For
                End If
                Dim value As String = stateList(stateIndex)
                states.Add(New PropertyEnumMember(stateIndex, value))
            Next stateIndex

            Return states

        End Function

        ''' <summary>
        ''' Starts from the output definition's supported types, or every enum value when there is
        ''' no definition. Floating is then handled specially. Example: a list of {Unassigned,
        ''' Digital, Floating} becomes {Unassigned, Digital} without an owning floating resource,
        ''' and just {Floating} with one.
        ''' </summary>
        Protected Function OnQuerySupportedSignalTypes() As List(Of PropertyEnumMember)
            Dim enumMembers As New List(Of PropertyEnumMember)

            Dim moduleDefinition As BacnetIPIOHardwareOutputInfo = GetOutputDefinition()
            If moduleDefinition IsNot Nothing Then
                'Add the supported signal types specified by the IO settings or default ones that should always be supported for all outputs
                For Each supportedType As BacnetIPOutputSignalType In moduleDefinition.SupportedSignalTypes
                    enumMembers.Add(New PropertyEnumMember(supportedType, EnumTools.GetEnumMemberDescription(GetType(BacnetIPOutputSignalType), supportedType)))
                Next
            Else
                'Add all signal types in case we do not have any hardware configuration in a IP platform (Generic IP Device)
                For Each value As BacnetIPOutputSignalType In GetType(BacnetIPOutputSignalType).GetEnumValues
                    enumMembers.Add(New PropertyEnumMember(value, EnumTools.GetEnumMemberDescription(GetType(BacnetIPOutputSignalType), value)))
                Next
            End If

            If enumMembers.Any(Function(item) item.NumericValue = BacnetIPOutputSignalType.Floating) Then
                'Is there a Floating output resource
                If GetFloatingResource() IsNot Nothing Then
                    'Yes, this should be the only possible choice (and so avoid the limitation of having one and only one floating pair)
                    enumMembers.Clear()
                    enumMembers.Add(New PropertyEnumMember(BacnetIPOutputSignalType.Floating, EnumTools.GetEnumMemberDescription(GetType(BacnetIPOutputSignalType), BacnetIPOutputSignalType.Floating)))
                Else
                    'No, do not allow to select floating as the limitation of having one and only one floating pair
                    enumMembers.Remove(enumMembers.First(Function(item) item.NumericValue = BacnetIPOutputSignalType.Floating))
                End If
            End If

            Return enumMembers
        End Function

        ''' <summary>
        ''' Called for new resources only; during deserialization it returns at once. A signal type
        ''' the hardware does not list falls back to Unassigned, and the next Save or Cancel is
        ''' forced to refresh resource-driven users.
        ''' </summary>
        Public Sub SetupInitialSupportedSignalType()
            If Deserializing Then
                Return
            End If

            Dim moduleDefinition As BacnetIPIOHardwareOutputInfo = GetOutputDefinition()
            If moduleDefinition IsNot Nothing Then
                If Not moduleDefinition.SupportedSignalTypes.Contains(SignalType.Value) Then
                    SignalType.Value = BacnetIPOutputSignalType.Unassigned
                End If
            End If

            m_ForceUpdateResourceDrivenUsers = True
        End Sub

        ''' <summary>
        ''' The definition is found in two steps: the owning module resource's ModuleId selects the
        ''' module info, and this output's Index selects the output within it. If the module
        ''' resource or the module info is missing, the result is Nothing.
        ''' </summary>
        Public Function GetOutputDefinition() As BacnetIPIOHardwareOutputInfo
            Dim moduleResource As BacnetIPIOModuleResource = GetModuleResource()
            If moduleResource IsNot Nothing Then
                Dim moduleInfo As BacnetIPIOModuleInfo = BacnetIPIOModuleManager.GetModuleFromId(moduleResource.ModuleId.Value)
                If moduleInfo IsNot Nothing Then

                    Return moduleInfo.GetOutputInfoFromIndex(Index)
                End If
            End If

            Return Nothing
        End Function
        ''' <summary>
        ''' Returns the source of the first relation in which a floating output resource targets
        ''' this output, or Nothing.
        ''' </summary>
        Public Function GetFloatingResource() As BacnetIPFloatingOutputResource

            Dim relation As ResourceRelationship = GetRelationsAsTarget(GetType(BacnetIPFloatingOutputResource)).FirstOrDefault
            If relation IsNot Nothing Then

                Return relation.FromResource
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Returns the source of the first relation in which a module resource targets this output.
        ''' Most hardware lookups in this class depend on it.
        ''' </summary>
        Public Function GetModuleResource() As BacnetIPIOModuleResource

            Dim relation As ResourceRelationship = GetRelationsAsTarget(GetType(BacnetIPIOModuleResource)).FirstOrDefault
            If relation IsNot Nothing Then

                Return relation.FromResource
            End If

            Return Nothing
        End Function

        Public Function GetModuleNameToDisplay() As String
            Dim moduleResource As BacnetIPIOModuleResource = GetModuleResource()
            If moduleResource IsNot Nothing Then

                Return moduleResource.Name
            End If

            Return String.Empty
        End Function

        ''' <summary>
        ''' Module numbers are one-based for display: a module at Index 0 is module 1. Zero means no
        ''' module is linked.
        ''' </summary>
        Public Function GetModuleNumber() As Integer
            Dim moduleResource As BacnetIPIOModuleResource = GetModuleResource()
            If moduleResource IsNot Nothing Then

                Return moduleResource.Index + 1
            End If

            Return 0
        End Function

        Private Function GetFormattedSignalType() As String
            Return EnumTools.GetEnumMemberDescription(SignalType.ValueType, SignalType.Value)
        End Function

        ''' <summary>
        ''' With no format, the Single value is returned and converted implicitly to a String.
        ''' </summary>
        Protected Function GetFormattedDefaultValue() As String
            If ResourceFormat IsNot Nothing Then
                Return ResourceFormat.GetFormattedText([Default].Value, Project)
            Else
                Return [Default].Value
            End If
        End Function

        ''' <summary>
        ''' Calls GetFormat through the IPresentValueHolder interface, which selects the interface
        ''' implementation rather than this private method.
        ''' </summary>
        Private Function GetFormat() As String
            Dim format As PortFormat = CType(Me, IPresentValueHolder).GetFormat()
            If format IsNot Nothing Then

                Return format.ToString(Project)
            Else

                Return String.Empty
            End If
        End Function

        ''' <summary>
        ''' Applies this resource's configuration to an output in the target project. With
        ''' preferredIndex -1, a new module with its default module id is created, and the output
        ''' with the same Index is reused when numbers are not auto-incremented; otherwise the
        ''' module's first output is used. With an index, the first output at or above it that is
        ''' not Floating is used.
        ''' </summary>
        Public Function InsertIntoProject(placeHolderInsertHelper As CodeLibrary.CodeSnippetPlaceHolderInsertHelper, prj As Project, preferredIndex As Integer, overrideConfiguration As Boolean) As CustomProjectResourceInsertionResult Implements ICustomProjectResourceInsertion.InsertIntoProject
            Dim output As BacnetIPHardwareOutputResource = Nothing
            If preferredIndex = -1 Then
                Dim moduleResource As BacnetIPIOModuleResource
                moduleResource = prj.ResourceManager.CreateNextResource(GetType(BacnetIPIOModuleResource))
                If moduleResource Is Nothing Then
                    ' Returns an empty result when no module can be created, so callers get no
                    ' output and no success flag.
                    Return New CustomProjectResourceInsertionResult
                End If
                moduleResource.ModuleId.Value = BacnetIPIOModuleResource.GetDefaultIOModuleId(moduleResource)
                moduleResource.Save()

                If Not placeHolderInsertHelper.AutoIncrementNumbers Then
                    output = prj.ResourceManager.GetResources(Of BacnetIPHardwareOutputResource)(True).Where(Function(input As BacnetIPHardwareOutputResource) input.Index = Index).FirstOrDefault
                End If

                If output Is Nothing Then
                    output = moduleResource.GetOutputResources()(0)
                End If
            Else
                output = prj.ResourceManager.GetResources(Of BacnetIPHardwareOutputResource)(True).Where(Function(item) item.Index >= preferredIndex AndAlso Not item.SignalType.Value = BacnetIPOutputSignalType.Floating).FirstOrDefault()
            End If

            Dim applyConfigurationSucceeded As Boolean = False

            If output IsNot Nothing Then
                ' A configured target is overwritten only when overrideConfiguration is set. Its
                ' incoming bindings are disposed before the copy, and the result carries the
                ' output even when nothing was copied.
                If overrideConfiguration OrElse Not output.IsConfigured Then
                    ObjectPropertyBindingHelper.DisposeContainerIncommingBindings(output, True)
                    CopyTo(output)
                    applyConfigurationSucceeded = True
                End If
            End If

            Return New CustomProjectResourceInsertionResult(output, applyConfigurationSucceeded)
        End Function

        ''' <summary>
        ''' Floating outputs always count as active regardless of the stored flag, which the setter
        ''' still writes through to the base.
        ''' </summary>
        Public Overrides Property Active As Boolean
            Get
                Return MyBase.Active OrElse SignalType.Value = BacnetIPOutputSignalType.Floating
            End Get
            Set(value As Boolean)
                MyBase.Active = value
            End Set
        End Property

        ''' <summary>
        ''' Moving this configuration to another output index requires the target output to support
        ''' the current signal type; otherwise a message naming both resources and the signal type
        ''' is thrown.
        ''' </summary>
        Public Overrides Sub ChangeResourceIndexValidation(resource As ResourceUsageInfo)
            MyBase.ChangeResourceIndexValidation(resource)
            If Not CType(resource, BacnetIPHardwareOutputResource).SupportsSignalType(SignalType.Value) Then
                Dim currentSignalType = EnumTools.GetEnumMemberDescription(GetType(BacnetIPOutputSignalType), SignalType.Value)
                Dim errorMessage = String.Format("The Resource '{0}' is configured for '{1}', '{2}' does not support this configuration.", GetDefaultNameToDisplay(), currentSignalType, resource.GetDefaultNameToDisplay())
                Throw New Exception(errorMessage)
            End If
        End Sub

        ''' <summary>
        ''' Resetting clears the signal type and description and commits. The signal type change
        ''' also runs UpdateConfigurationAfterSignalTypeChanged, which clears the alarm and the
        ''' format.
        ''' </summary>
        Public Overrides Sub ResetConfiguration()
            MyBase.ResetConfiguration()
            SignalType.Value = BacnetIPOutputSignalType.Unassigned
            Description = String.Empty
            Save()
        End Sub

        Public Overrides Function CanBeSwapped() As Boolean
            Return True
        End Function
#End Region

#Region "Nested Type"
        ''' <summary>
        ''' Reset removes signal-type-dependent attributes, and Assign rebuilds them for the current
        ''' signal type.
        ''' </summary>
        Private Enum ConfigurationAction
            Reset
            Assign
        End Enum

#End Region

#Region "Events handlers"

#End Region

    End Class
End Namespace
