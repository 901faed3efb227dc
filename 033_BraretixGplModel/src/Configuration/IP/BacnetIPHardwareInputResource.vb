' Models one hardware input of an IP I/O module as a configurable BACnet object resource. Its
' SignalInterpretation (Digital, MultiLevel, Linear, TransTable, Thermistor, Pulse,
' SetpointOffset, Disconnected and so on) decides the BACnet object type, the alarm kind, the
' units, the lookup table contents and which settings are editable. Changes arrive through
' OnResourcePropertyChanged and OnPropertyChanged, which dispatch to the UpdateConfigurationAfter…
' handlers. Those handlers typically strip the affected property attributes, rewrite dependent
' values when ShouldAutoUpdateProperties allows it, and then queue fresh attributes through batch
' update scopes. The m_ManualChange flag keeps values written by a handler from being dispatched
' again. ShouldHandleAttributes skips attribute work while the resource is loading or inside
' BeginUpdate/EndUpdate; those paths run UpdateConfigurationAttributes once themselves.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Info
Imports Braretix.Gpl.Info.IO.IP.Inputs
Imports Braretix.Gpl.Model.CodeLibrary
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Designer
Imports Braretix.Gpl.Model.Designer.Common.Shapes
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.IP
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Properties
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Collections
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Tools

Namespace Configuration.IP
    ''' <summary>
    ''' The attribute list ties this resource to the BacnetIPHardwareInput block, to a configuration
    ''' key and to dedicated XML reader and writer types. Most of its other settings key off
    ''' SignalInterpretation.
    ''' </summary>
    <Serializable,
     Description("Hardware Input"),
     IncludeInStatisticsAttribute(True),
     DefaultResourceMode(ResourceMode.All),
     ResourceConfigurationInfo("BacnetHardwareInput"),
     ResourceBlockInfo(GetType(BacnetIPHardwareInput)),
     ObjectXmlReader(GetType(BacnetIPHardwareInputResourceXmlReader)),
     ObjectXmlWriter(GetType(BacnetIPHardwareInputResourceXmlWriter))>
    Public Class BacnetIPHardwareInputResource
        Inherits BacnetIPObjectResource
        Implements ICustomProjectResourceInsertion
        Implements ICovSubscribableObject
        Implements IBacnetIPAlarmProvider

        ''' <summary>
        ''' Passed down to the Update… attribute methods. Reset strips units, ranges, precisions and
        ''' enum providers and marks properties non-operational or Forbidden. Assign recomputes them
        ''' from the current signal interpretation, signal type and object unit.
        ''' </summary>
        Protected Enum ConfigurationAction
            Reset
            Assign
        End Enum

        ''' <summary>
        ''' Seed values for freshly reset tables. YMaxInit is the output mapped to the top of the
        ''' signal range in a linear table. The Setpoint constants build the four-point
        ''' setpoint-offset curve: with 10000 and the factors 0.45 and 0.55,
        ''' ResetSetpointOffsetTableValues places the X points at 0, 4500, 5500 and 10000 with
        ''' outputs -4, 0, 0 and 4.
        ''' </summary>
        Public Const YMaxInit As Integer = 100
        Public Const SetpointTemperatureRangeInit As Integer = 4
        Public Const SetpointNegativeMaximumFactorInit As Double = 0.45
        Public Const SetpointPositiveMinimumFactorInit As Double = 0.55
        Public Const SetpointResistanceMaxInit As Integer = 10000

        ''' <summary>
        ''' UpdateLookupTableEntries sizes the table to this count. It also caps the multi-level
        ''' state count and sets how many entries are editable for TransTable and Thermistor.
        ''' </summary>
        Public Const MaximumLookupTableEntries As Integer = 32

        ''' <summary>
        ''' True while this class is itself writing properties. ShouldHandleChange then returns
        ''' False, so values written by an UpdateConfigurationAfter… handler do not re-enter the
        ''' dispatch in OnResourcePropertyChanged. Every setter clears it in a Finally block; if it
        ''' were left True, later user changes would not be dispatched.
        ''' </summary>
        <NonSerialized()>
        Private m_ManualChange As Boolean
        ''' <summary>
        ''' Holds the properties that InitializeProperties created while deserializing, with their
        ''' events suspended. OnDeserializationProcessCompleted treats a non-Nothing value as the
        ''' signal to rebuild derived state, then resumes these events and clears the list.
        ''' </summary>
        <NonSerialized()>
        Private m_SuspendedProperties As List(Of ObjectProperty)

        ''' <summary>
        ''' The explicit ICovSubscribableObject members check Contains before indexing by name and
        ''' yield Nothing when the property is absent. The public CovMinSendTime and CovPeriod
        ''' properties below index directly instead.
        ''' </summary>
        Private ReadOnly Property ICovSubscribableObject_CovMinSendTime As ObjectProperty Implements ICovSubscribableObject.CovMinSendTime
            Get
                If Me.Properties.Contains("CovMinSendTime") Then
                    Return Me.Properties("CovMinSendTime")
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Private ReadOnly Property ICovSubscribableObject_CovPeriod As ObjectProperty Implements ICovSubscribableObject.CovPeriod
            Get
                If Me.Properties.Contains("CovPeriod") Then
                    Return Me.Properties("CovPeriod")
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' The BACnet object types this resource can take. ObjectType below picks one of these
        ''' three from the signal interpretation.
        ''' </summary>
        Protected Overrides ReadOnly Property ConfigurableObjectTypes As ObjectType()
            Get
                Return New ObjectType() {Braretix.Network.Data.Bacnet.ObjectType.MultiStateInput, Braretix.Network.Data.Bacnet.ObjectType.BinaryInput, Braretix.Network.Data.Bacnet.ObjectType.AnalogInput}
            End Get
        End Property

        ''' <summary>
        ''' Derived, not stored: MultiLevel maps to MultiStateInput, Digital to BinaryInput, and
        ''' every other interpretation, including Disconnected, to AnalogInput.
        ''' AssignTrendLogObjectTypeValue copies this value into the trend log source when the
        ''' interpretation changes.
        ''' </summary>
        Public Overrides ReadOnly Property ObjectType As ObjectType
            Get
                If Me.SignalInterpretation.Value = BacnetIPInputSignalInterpretation.MultiLevel Then
                    Return Braretix.Network.Data.Bacnet.ObjectType.MultiStateInput
                ElseIf Me.SignalInterpretation.Value = BacnetIPInputSignalInterpretation.Digital Then
                    Return Braretix.Network.Data.Bacnet.ObjectType.BinaryInput
                Else
                    Return Braretix.Network.Data.Bacnet.ObjectType.AnalogInput
                End If
            End Get
        End Property

        <Category("Options"),
         DisplayName("Reverse action"),
         DefaultValue(False),
         [Shared].Properties.OperationalAttribute(False),
         [Shared].Properties.XmlElementPath("Configuration\Options")>
        Public ReadOnly Property ReverseAction As GenericProperty(Of Boolean)
            Get
                Return Me.Properties.Item("ReverseAction")
            End Get
        End Property

        <Category("Options"),
         DisplayName("Use filter"),
         DefaultValue(False),
         [Shared].Properties.OperationalAttribute(False),
         [Shared].Properties.XmlElementPath("Configuration\Options"),
         [Shared].Properties.XmlElementName("Filter")>
        Public ReadOnly Property UseFilter As GenericProperty(Of Boolean)
            Get
                Return Me.Properties.Item("UseFilter")
            End Get
        End Property

        <Category("Options"),
         DisplayName("Use override"),
         DefaultValue(False),
         [Shared].Properties.OperationalAttribute(False),
         [Shared].Properties.XmlElementPath("Configuration\Options"),
         ResourceDrivenUserTrigger(True, True)>
        Public ReadOnly Property UseOverride As GenericProperty(Of Boolean)
            Get
                Return Me.Properties.Item("UseOverride")
            End Get
        End Property

        <Category("Out Of Range Management"),
         DisplayName("Check out of range"),
         DefaultValue(False),
         [Shared].Properties.OperationalAttribute(False),
         [Shared].Properties.XmlElementPath("Configuration\Options")>
        Public ReadOnly Property CheckOutOfRange As GenericProperty(Of Boolean)
            Get
                Return Me.Properties.Item("CheckOutOfRange")
            End Get
        End Property

        <Category("Electrical Fault Management"),
         DisplayName("Check signal fault"),
         DefaultValue(False),
         [Shared].Properties.OperationalAttribute(False),
         [Shared].Properties.XmlElementPath("Configuration\Options")>
        Public ReadOnly Property CheckSignalFault As GenericProperty(Of Boolean)
            Get
                Return Me.Properties.Item("CheckSignalFault")
            End Get
        End Property

        <Category("Options"),
         DisplayName("Smooth curve"),
         DefaultValue(False),
         [Shared].Properties.OperationalAttribute(False),
         [Shared].Properties.XmlElementPath("Configuration\Options"),
         [Shared].Properties.XmlElementName("UseBezier")>
        Public ReadOnly Property UseBezierInterpolation As GenericProperty(Of Boolean)
            Get
                Return Me.Properties.Item("UseBezierInterpolation")
            End Get
        End Property

        ''' <summary>
        ''' Up to MaximumLookupTableEntries X/Y pairs that map signal values to output values. How
        ''' many entries are used and editable depends on the interpretation, as set in
        ''' UpdateLookupTableOperationalState. Replacing the whole table value and editing an entry
        ''' inside it both trigger recalculation in OnResourcePropertyChanged.
        ''' </summary>
        <Category("Signal Configuration"),
         [Shared].Properties.OperationalAttribute(False)>
        Public ReadOnly Property LookupTable As GenericProperty(Of BacnetIPLookupTable)
            Get
                Return Me.Properties.Item("LookupTable")
            End Get
        End Property

        ''' <summary>
        ''' The choices come from OnQuerySupportedSignalType, filtered to the types that the input
        ''' definition supports. A change re-derives the units, ranges and precisions of signal
        ''' values and reseeds the table for Linear, TransTable, SetpointOffset and MultiLevel.
        ''' </summary>
        <Category("Selection"),
         DisplayName("Signal type"),
         [Shared].Properties.OperationalAttribute(False),
         ValueRepresentation(ValueRepresentation.IDLiteral),
         CustomEnumProvider("OnQuerySupportedSignalType", False, True)>
        Public ReadOnly Property SignalType As GenericProperty(Of BacnetIPInputSignalType)
            Get
                Return Me.Properties.Item("SignalType")
            End Get
        End Property

        ''' <summary>
        ''' Changing this runs UpdateConfigurationAfterSignalInterpretationChanged, which replaces
        ''' the alarm, the format, the object unit, the signal type and the lookup table. The
        ''' offered choices come from OnQuerySupportedSignalInterpretations.
        ''' </summary>
        <Category("Signal"),
         DisplayName("Interpretation"),
         ValueRepresentation(ValueRepresentation.IDLiteral),
         CustomEnumProvider("OnQuerySupportedSignalInterpretations", False, True),
         ResourceDrivenUserTrigger(True, True)>
        Public ReadOnly Property SignalInterpretation As GenericProperty(Of BacnetIPInputSignalInterpretation)
            Get
                Return Me.Properties.Item("SignalInterpretation")
            End Get
        End Property

        ''' <summary>
        ''' Created with Ohms as its base unit. Once attributes are assigned, its unit, its
        ''' ±MaximumValueForSignalType range and its precision follow SignalType.
        ''' </summary>
        <Category("Selection"),
         DisplayName("Signal offset"),
         [Shared].Properties.OperationalAttribute(False)>
        Public ReadOnly Property SignalOffset As PropertyWithUnits(Of Single)
            Get
                Return Me.Properties.Item("SignalOffset")
            End Get
        End Property

        <Category("Electrical Fault Management"),
         DisplayName("Signal low limit"),
         [Shared].Properties.OperationalAttribute(False),
         [Shared].Properties.XmlElementName("SignalLoLim")>
        Public ReadOnly Property SignalLowLimit As PropertyWithUnits(Of Single)
            Get
                Return Me.Properties.Item("SignalLowLimit")
            End Get
        End Property

        <Category("Electrical Fault Management"),
         DisplayName("Signal high limit"),
         [Shared].Properties.OperationalAttribute(False),
         [Shared].Properties.XmlElementName("SignalHiLim")>
        Public ReadOnly Property SignalHighLimit As PropertyWithUnits(Of Single)
            Get
                Return Me.Properties.Item("SignalHighLimit")
            End Get
        End Property

        ''' <summary>
        ''' Output-side correction. For TransTable and Thermistor with an absolute temperature
        ''' object unit, its unit becomes the matching delta-degree unit (see UpdateOffsetUnit).
        ''' </summary>
        <Category("Output Configuration"),
         [Shared].Properties.OperationalAttribute(False)>
        Public ReadOnly Property Offset As PropertyWithUnits(Of Single)
            Get
                Return Me.Properties.Item("Offset")
            End Get
        End Property

        ''' <summary>
        ''' While CheckOutOfRange is off and the input is not Pulse, AssignMinimumValue keeps this
        ''' equal to the table's smallest Y value and the property is Forbidden. Turning the check
        ''' on, or choosing Pulse, makes it editable. Maximum behaves the same way with the largest
        ''' Y value.
        ''' </summary>
        <Category("Out Of Range Management"),
         DisplayName("Minimum"),
         [Shared].Properties.OperationalAttribute(False)>
        Public ReadOnly Property Minimum As PropertyWithUnits(Of Single)
            Get
                Return Me.Properties.Item("Minimum")
            End Get
        End Property

        <Category("Out Of Range Management"),
         DisplayName("Maximum"),
         [Shared].Properties.OperationalAttribute(False)>
        Public ReadOnly Property Maximum As PropertyWithUnits(Of Single)
            Get
                Return Me.Properties.Item("Maximum")
            End Get
        End Property

        ''' <summary>
        ''' Displayed through GetFormattedDefaultValue. For Digital and MultiLevel its editor lists
        ''' states from OnQueryDefaultValueMembersForDigital or
        ''' OnQueryDefaultValueMembersForMultiLevel, so the stored number is a state index (0 or 1)
        ''' or a state number starting at 1.
        ''' </summary>
        <Category("Output Configuration"),
         DisplayName("Default value"),
         [Shared].Properties.OperationalAttribute(False),
         ReportableAttribute(True, 30, "Default Value"),
         DisplayValueProvider("GetFormattedDefaultValue")>
        Public ReadOnly Property [Default] As PropertyWithUnits(Of Single)
            Get
                Return Me.Properties.Item("Default")
            End Get
        End Property

        ''' <summary>
        ''' Read only for Pulse. When it is set and the hardware reports the FastPulse feature,
        ''' AssignSignalTypeValue selects Voltage0To10Volts instead of Resistance.
        ''' </summary>
        <[Shared].Properties.OperationalAttribute(False, PropertyOperationState.Frozen),
         [Shared].Properties.XmlVisible(False)>
        Public ReadOnly Property FastPulseActive As GenericProperty(Of Boolean)
            Get
                Return Me.Properties.Item("FastPulseActive")
            End Get
        End Property

        ''' <summary>
        ''' A change rebuilds the EngineeringUnitsFormat for the analog interpretations and
        ''' reconverts a thermistor table. It also re-bases Offset, Minimum, Maximum, Default, the
        ''' table Y values, the analog alarm limits and CovIncrement. NoUnits leaves all of those
        ''' without a base unit.
        ''' </summary>
        <Category("BACnet Properties"),
         DisplayName("Object unit"),
         DefaultValue(95),
         ValueRepresentation(ValueRepresentation.IDLiteral),
         [Shared].Properties.XmlElementName("Units"),
         [Shared].Properties.OperationalAttribute(False)>
        Public ReadOnly Property ObjectUnit As GenericProperty(Of EngineeringUnits)
            Get
                Return Me.Properties.Item("ObjectUnit")
            End Get
        End Property

        <Category("BACnet Properties"),
         DisplayName("Broadcast mode"),
         DefaultValue(BacnetIPNetworkValueBroadcastMode.None),
         [Shared].Properties.OperationalAttribute(False),
         ValueRepresentation(ValueRepresentation.IDLiteral),
         ResourceDrivenUserTrigger(True, True)>
        Public ReadOnly Property BroadcastMode As GenericProperty(Of BacnetIPNetworkValueBroadcastMode)
            Get
                Return Me.Properties.Item("BroadcastMode")
            End Get
        End Property

        ''' <summary>
        ''' Measured in seconds. Operational for any interpretation other than Disconnected; a Reset
        ''' marks it Forbidden.
        ''' </summary>
        <Category("BACnet Properties"),
            DisplayName("COV min send time"),
            DefaultValue(5),
            [Shared].Properties.OperationalAttribute(False)>
        Public Overridable ReadOnly Property CovMinSendTime As PropertyWithUnits(Of Integer)
            Get
                Return Me.Properties.Item("CovMinSendTime")
            End Get
        End Property

        <Category("BACnet Properties"),
            DisplayName("COV max send time"),
            [Shared].Properties.XmlElementName("CovMaxSendTime"),
            DefaultValue(300),
            [Shared].Properties.OperationalAttribute(False)>
        Public Overridable ReadOnly Property CovPeriod As PropertyWithUnits(Of Integer)
            Get
                Return Me.Properties.Item("CovPeriod")
            End Get
        End Property

        ''' <summary>
        ''' Its base unit follows ObjectUnit, except for Digital and MultiLevel, where
        ''' UpdateDefaultUnit clears it. Only Linear, Thermistor, SetpointOffset and TransTable make
        ''' it editable.
        ''' </summary>
        <Category("BACnet Properties"),
         DisplayName("COV increment"),
         DefaultValue(1),
         [Shared].Properties.OperationalAttribute(False)>
        Public ReadOnly Property CovIncrement As PropertyWithUnits(Of Single)
            Get
                Return Me.Properties.Item("CovIncrement")
            End Get
        End Property

        ''' <summary>
        ''' Id of an entry known to ThermistorManager. The editor lists only thermistors whose
        ''' requirements the device platform meets, and AssignThermistorTableValues throws when the
        ''' id is not found.
        ''' </summary>
        <Category("Selection"),
         DisplayName("Thermistor type"),
         [Shared].Properties.OperationalAttribute(False),
         [Shared].Properties.XmlElementPath("General"),
         DefaultValue(4),
         CustomEnumProvider("OnQueryThermistorTypeMembers", False, True)>
        Public ReadOnly Property ThermistorType As GenericProperty(Of Integer)
            Get
                Return Me.Properties.Item("ThermistorType")
            End Get
        End Property

        ''' <summary>
        ''' Editable only for Digital. UpdateOperationalStates queues its operational attribute on
        ''' Reset as well as on Assign.
        ''' </summary>
        <Category("General"),
         DisplayName("Persist binary statistics"),
         [Shared].Properties.OperationalAttribute(False)>
        Public ReadOnly Property PersistBinaryStats As GenericProperty(Of Boolean)
            Get
                Return Me.Properties.Item("PersistBinaryStats")
            End Get
        End Property

        ''' <summary>
        ''' Nothing when the input is Disconnected. Otherwise AssignAlarmValue sets a multi-state,
        ''' binary or analog alarm. The alarm holds a back reference set through SetResource, which
        ''' OnResourcePropertyChanged moves from the old alarm to the new one.
        ''' </summary>
        <Category("Alarm"),
         MergeInParent(True),
         [Shared].Properties.XmlElementName("")>
        Public ReadOnly Property AlarmProperty As GenericProperty(Of BacnetIPAlarm) Implements IBacnetIPAlarmProvider.AlarmProperty
            Get
                Return MyBase.Properties.Item("Alarm")
            End Get
        End Property

        ''' <summary>
        ''' False when no alarm exists. The ReportableAlarmImage callback uses it to decide whether
        ''' to show an image.
        ''' </summary>
        Public ReadOnly Property AlarmEnabled As Boolean Implements IBacnetIPAlarmProvider.AlarmEnabled
            Get
                Return AlarmProperty.Value IsNot Nothing AndAlso AlarmProperty.Value.Enabled.Value
            End Get
        End Property

        ''' <summary>
        ''' Full-scale value of the selected signal type in its own unit (ohms, volts or milliamps),
        ''' and 0 for any other type. It is the top X value of seeded tables and the upper bound of
        ''' signal ranges. For example, Current0To20Milliamps gives 20, so the signal offset range
        ''' becomes -20..20.
        ''' </summary>
        Public ReadOnly Property MaximumValueForSignalType() As Double
            Get
                Dim value As Double = 0

                Select Case Me.SignalType.Value
                    Case BacnetIPInputSignalType.Resistance
                        value = 350000
                    Case BacnetIPInputSignalType.Voltage0To10Volts
                        value = 10
                    Case BacnetIPInputSignalType.Current0To20Milliamps, BacnetIPInputSignalType.Current0To20MilliampsInternal
                        value = 20
                    Case BacnetIPInputSignalType.Voltage0To5Volts
                        value = 5
                End Select

                Return value
            End Get
        End Property

        ''' <summary>
        ''' Base unit for signal-side values: the signal offset, the signal limits and the table X
        ''' values. Types not listed here get NoUnits.
        ''' </summary>
        Public ReadOnly Property UnitForSignalType() As Unit
            Get
                Dim unit As Unit
                Select Case Me.SignalType.Value
                    Case BacnetIPInputSignalType.Current0To20Milliamps, BacnetIPInputSignalType.Current0To20MilliampsInternal
                        unit = UnitsManager.GetUnit(EngineeringUnits.MilliAmperes)
                    Case BacnetIPInputSignalType.Resistance
                        unit = UnitsManager.GetUnit(EngineeringUnits.Ohms)
                    Case BacnetIPInputSignalType.Voltage0To10Volts, BacnetIPInputSignalType.Voltage0To5Volts
                        unit = UnitsManager.GetUnit(EngineeringUnits.Volts)
                    Case Else
                        unit = UnitsManager.GetUnit(EngineeringUnits.NoUnits)
                End Select
                Return unit
            End Get
        End Property

        ''' <summary>
        ''' Decimal places for signal-side values: 4 for the voltage and current types, and 0 for
        ''' Resistance and any other type.
        ''' </summary>
        Public ReadOnly Property NumericPrecisionForSignalType() As Integer
            Get
                Dim precision As Integer = 0
                Select Case Me.SignalType.Value
                    Case BacnetIPInputSignalType.Voltage0To10Volts, BacnetIPInputSignalType.Current0To20Milliamps, BacnetIPInputSignalType.Current0To20MilliampsInternal, BacnetIPInputSignalType.Voltage0To5Volts
                        precision = 4
                End Select
                Return precision
            End Get
        End Property

        ''' <summary>
        ''' Returns Nothing, rather than a NoUnits unit, when the object has no unit, so output-side
        ''' properties are left without a base unit.
        ''' </summary>
        Public ReadOnly Property UnitFromObject() As Unit
            Get
                Dim unit As Unit = Nothing
                If Me.ObjectUnit.Value <> EngineeringUnits.NoUnits Then
                    unit = UnitsManager.GetUnit(Me.ObjectUnit.Value)
                End If
                Return unit
            End Get
        End Property

        ''' <summary>
        ''' Report-only values. They are not browsable, not serialized and not written to XML, and
        ''' they are computed by callbacks registered in InitializeProperties.
        ''' </summary>
        <Browsable(False),
         [Shared].Properties.SerializableProperty(False),
         [Shared].Properties.XmlVisible(False),
         ReportableAttribute(True, 40, "Type")>
        Public ReadOnly Property ReportableType As CustomGenericProperty(Of String)
            Get
                Return Me.Properties.Item("ReportableType")
            End Get
        End Property

        <Browsable(False),
         [Shared].Properties.SerializableProperty(False),
         [Shared].Properties.XmlVisible(False),
         ReportableAttribute(True, 10, "Format")>
        Public ReadOnly Property ReportableFormat As CustomGenericProperty(Of String)
            Get
                Return Me.Properties.Item("ReportableFormat")
            End Get
        End Property

        <Browsable(False),
         [Shared].Properties.SerializableProperty(False),
         [Shared].Properties.XmlVisible(False),
         ReportableAttribute(True, 60, "")>
        Public ReadOnly Property ReportableTrendLogImage As CustomGenericProperty(Of Image)
            Get
                Return Me.Properties.Item("ReportableTrendLogImage")
            End Get
        End Property

        <Browsable(False),
         [Shared].Properties.SerializableProperty(False),
         [Shared].Properties.XmlVisible(False),
         ReportableAttribute(True, 50, "")>
        Public ReadOnly Property ReportableAlarmImage As CustomGenericProperty(Of Image)
            Get
                Return Me.Properties.Item("ReportableAlarmImage")
            End Get
        End Property

        ''' <summary>
        ''' Overridden only to add ResourceDrivenUserTrigger; the value is still the base property.
        ''' </summary>
        <ResourceDrivenUserTrigger(True, True)>
        Public Overrides ReadOnly Property GenerateTrendLogProperty As GenericProperty(Of Boolean)
            Get
                Return MyBase.GenerateTrendLogProperty
            End Get
        End Property

        ''' <summary>
        ''' Any interpretation with a non-zero value counts as configured. InsertIntoProject
        ''' overwrites an input that is configured only when overriding is requested.
        ''' </summary>
        Public Overrides ReadOnly Property IsConfigured As Boolean
            Get
                Return Me.SignalInterpretation.Value <> 0
            End Get
        End Property

        ''' <summary>
        ''' Maps each signal type to its description. It is built lazily from the enum descriptions
        ''' on first access and is NonSerialized, so a deserialized instance builds it again.
        ''' </summary>
        <NonSerialized()>
        Private m_SignalTypesInfo As Dictionary(Of BacnetIPInputSignalType, String)
        Private ReadOnly Property SignalTypesInfo As Dictionary(Of BacnetIPInputSignalType, String)
            Get
                Dim info As Dictionary(Of BacnetIPInputSignalType, String) = m_SignalTypesInfo
                If info Is Nothing Then
                    info = New Dictionary(Of BacnetIPInputSignalType, String)

                    For Each e As KeyValuePair(Of Long, String) In EnumTools.GetEnumMembersUsingDescription(GetType(BacnetIPInputSignalType))
                        info.Add(CType(e.Key, BacnetIPInputSignalType), e.Value)
                    Next
                    m_SignalTypesInfo = info
                End If
                Return info
            End Get
        End Property

        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Runs after the object graph has loaded. Only when events were suspended does it rebuild
        ''' the state that depends on loaded values: the alarm type, the alarm back reference and
        ''' the table labels. It then assigns attributes, sets the format's lookup method and saves.
        ''' The Finally block resumes the suspended events and calls the base even if a step throws.
        ''' </summary>
        Protected Overrides Sub OnDeserializationProcessCompleted(ByVal context As DeserializationStreamingContext)
            Try
                ' Keeps the writes below from being treated as user changes if any events do fire.
                Me.m_ManualChange = True

                Using UpdateScope As IDisposable = PropertyAttributeBatchUpdateScope.AcquireNew(Me)
                    ' Non-Nothing only when InitializeProperties suspended events under a
                    ' DeserializationStreamingContext.
                    If Me.m_SuspendedProperties IsNot Nothing Then
                        AssignAlarmValue()

                        ' The loaded alarm gets its back reference here, because suspended events
                        ' kept OnResourcePropertyChanged from doing it.
                        If Me.AlarmProperty.Value IsNot Nothing Then
                            Me.AlarmProperty.Value.SetResource(Me)
                        End If

                        ' A loaded table arrives without the numbered display names, so they are
                        ' added again.
                        If Me.LookupTable.Value IsNot Nothing Then
                            UpdateLookupTableEntries()
                        End If
                    End If

                    ' The handlers skip attribute work while InDeserializationProcess, so all
                    ' attributes are assigned here in one batch.
                    UpdateConfigurationAttributes(ConfigurationAction.Assign)
                End Using

                ' Depends on both the loaded format and the interpretation, so it runs after both
                ' are in place.
                AssignResourceFormatLookupMethod()

                Save()
            Finally
                Me.m_ManualChange = False

                ' Events resume only after m_ManualChange is cleared, so the first events that
                ' reach this resource are handled as user changes.
                If m_SuspendedProperties IsNot Nothing Then
                    For Each objectProperty As ObjectProperty In m_SuspendedProperties
                        objectProperty.ResumeEvents()
                    Next
                    m_SuspendedProperties = Nothing
                End If
                MyBase.OnDeserializationProcessCompleted(context)
            End Try
        End Sub

        ''' <summary>
        ''' Creates this resource's properties with their initial values and registers the
        ''' reportable callbacks. It suspends events when loading from a
        ''' DeserializationStreamingContext, sets FreezeUnits on the unit-bearing values and sizes
        ''' the lookup table.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            Dim properties As New List(Of ObjectProperty)
            properties.Add(New GenericProperty(Of Boolean)(Me, "PersistBinaryStats"))
            properties.Add(New GenericProperty(Of BacnetIPInputSignalInterpretation)(Me, "SignalInterpretation"))
            properties.Add(New GenericProperty(Of BacnetIPInputSignalType)(Me, "SignalType"))
            properties.Add(New GenericProperty(Of Boolean)(Me, "ReverseAction"))
            properties.Add(New GenericProperty(Of Boolean)(Me, "UseFilter"))
            properties.Add(New GenericProperty(Of Boolean)(Me, "UseOverride"))
            properties.Add(New GenericProperty(Of Boolean)(Me, "CheckOutOfRange"))
            properties.Add(New GenericProperty(Of Boolean)(Me, "CheckSignalFault"))
            properties.Add(New GenericProperty(Of Boolean)(Me, "UseBezierInterpolation"))
            properties.Add(New PropertyWithUnits(Of Single)(Me, "SignalOffset", EngineeringUnits.Ohms))
            properties.Add(New PropertyWithUnits(Of Single)(Me, "SignalLowLimit", EngineeringUnits.Ohms))
            properties.Add(New PropertyWithUnits(Of Single)(Me, "SignalHighLimit", EngineeringUnits.Ohms))
            properties.Add(New PropertyWithUnits(Of Single)(Me, "Offset"))
            properties.Add(New PropertyWithUnits(Of Single)(Me, "Minimum"))
            properties.Add(New PropertyWithUnits(Of Single)(Me, "Maximum"))
            properties.Add(New PropertyWithUnits(Of Single)(Me, "Default"))
            ' The table starts with a fresh BacnetIPLookupTable instance. The alarm starts as
            ' Nothing until AssignAlarmValue creates one.
            properties.Add(New GenericProperty(Of BacnetIPLookupTable)(Me, "LookupTable", New BacnetIPLookupTable))
            properties.Add(New GenericProperty(Of Boolean)(Me, "FastPulseActive"))
            properties.Add(New GenericProperty(Of BacnetIPNetworkValueBroadcastMode)(Me, "BroadcastMode"))
            properties.Add(New PropertyWithUnits(Of Integer)(Me, "CovMinSendTime", UnitsManager.GetUnit(EngineeringUnits.Seconds)))
            properties.Add(New PropertyWithUnits(Of Integer)(Me, "CovPeriod", UnitsManager.GetUnit(EngineeringUnits.Seconds)))
            properties.Add(New PropertyWithUnits(Of Single)(Me, "CovIncrement"))
            properties.Add(New GenericProperty(Of EngineeringUnits)(Me, "ObjectUnit"))
            properties.Add(New GenericProperty(Of Integer)(Me, "ThermistorType"))
            properties.Add(New GenericProperty(Of BacnetIPAlarm)(Me, "Alarm", Nothing))
            ' The reportable type is the description of the current interpretation and the
            ' reportable format comes from GetFormat. The trend-log and alarm images below are
            ' Nothing unless that feature is enabled.
            properties.Add(New CustomGenericProperty(Of String)(Me, "ReportableType", AddressOf GetFormattedSignalInterpretation))
            properties.Add(New CustomGenericProperty(Of String)(Me, "ReportableFormat", AddressOf GetFormat))
            properties.Add(New CustomGenericProperty(Of Image)(Me, "ReportableTrendLogImage",
                                                      Function()
                                                          If (Not Me.TrendLogEnabled) Then
                                                              Return Nothing
                                                          End If
                                                          Return IPResource.TrendLogImage
                                                      End Function))
            properties.Add(New CustomGenericProperty(Of Image)(Me, "ReportableAlarmImage",
                                                      Function()
                                                          If (Not Me.AlarmEnabled) Then
                                                              Return Nothing
                                                          End If
                                                          Return IPResource.AlarmImage
                                                      End Function))

            ' Only a deserialization driven by a DeserializationStreamingContext suspends events.
            ' Any other path leaves events live and m_SuspendedProperties as Nothing, which also
            ' skips the rebuild in OnDeserializationProcessCompleted.
            If Me.Deserializing Then
                If Me.StreamingContext.HasValue Then
                    If TypeOf Me.StreamingContext.Value.Context Is DeserializationStreamingContext Then
                        m_SuspendedProperties = properties
                        For Each objectProperty As ObjectProperty In m_SuspendedProperties
                            objectProperty.SuspendEvents()
                        Next
                    End If
                End If
            End If

            Me.Properties.AddRange(properties)
            Me.Properties.MoveItemToIndex(MyBase.Tags, Me.Properties.IndexOf(Me.AlarmProperty) - 1)

            ' FreezeUnits is set on every unit-bearing value of this class; their base units are
            ' assigned later through SetBaseUnits in the Update… methods.
            Me.SignalOffset.FreezeUnits = True
            Me.SignalLowLimit.FreezeUnits = True
            Me.SignalHighLimit.FreezeUnits = True
            Me.Offset.FreezeUnits = True
            Me.Minimum.FreezeUnits = True
            Me.Maximum.FreezeUnits = True
            Me.Default.FreezeUnits = True
            Me.CovPeriod.FreezeUnits = True
            Me.CovMinSendTime.FreezeUnits = True
            Me.CovIncrement.FreezeUnits = True

            ' Base trending properties are initialised only after this class's properties exist.
            ' GenerateTrendLog and Tags start non-operational until UpdateOperationalStates
            ' enables them for a connected input.
            Me.InitializeTrendingProperties()
            Me.GenerateTrendLogProperty.AddAttribute(New [Shared].Properties.OperationalAttribute(False))
            Me.Tags.AddAttribute(New [Shared].Properties.OperationalAttribute(False))

            ' Sizing and labelling the table touches its entries; m_ManualChange keeps those
            ' changes from running the lookup table handlers.
            Me.m_ManualChange = True
            Try
                UpdateLookupTableEntries()
            Finally
                Me.m_ManualChange = False
            End Try
            Save()
        End Sub

        ''' <summary>
        ''' Sets the entry count to MaximumLookupTableEntries, then labels entry n, counting from 1,
        ''' as "Signal value #n" and "Output value #n". It runs at initialization, after
        ''' deserialization and whenever the table value is replaced, so a replacement table's
        ''' entries get the labels too.
        ''' </summary>
        Private Sub UpdateLookupTableEntries()
            Me.LookupTable.Value.AdjustNumberOfEntries(Me.MaximumLookupTableEntries)

            Using BatchUpdateScope As PropertyAttributeBatchUpdateScope = [Shared].Properties.PropertyAttributeBatchUpdateScope.Acquire(Me)
                Dim lutEntryNumber As Integer = 0
                For Each entry As BacnetIPLookupTableEntry In Me.LookupTable.Value.Entries.Value
                    lutEntryNumber += 1
                    BatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(entry.XValue, New System.ComponentModel.DisplayNameAttribute("Signal value #" & lutEntryNumber))
                    BatchUpdateScope.BatchUpdater.QueuePropertyAttributeAddition(entry.YValue, New System.ComponentModel.DisplayNameAttribute("Output value #" & lutEntryNumber))
                Next
            End Using
        End Sub

        ''' <summary>
        ''' Copying is allowed only if the base allows it and IsConfigurationSupported accepts the
        ''' target.
        ''' </summary>
        Public Overrides Function CanCopyTo(ByVal resource As ConfigurableResource) As Boolean
            If Not MyBase.CanCopyTo(resource) Then
                Return False
            End If
            Return IsConfigurationSupported(resource)
        End Function

        ''' <summary>
        ''' Strips the configuration attributes at the start of a bulk update. While InUpdate,
        ''' ShouldHandleAttributes keeps the per-change handlers away from attributes, and EndUpdate
        ''' reassigns them all at once.
        ''' </summary>
        Public Overrides Sub BeginUpdate()
            MyBase.BeginUpdate()
            UpdateConfigurationAttributes(ConfigurationAction.Reset)
        End Sub

        Public Overrides Sub EndUpdate()
            MyBase.EndUpdate()
            UpdateConfigurationAttributes(ConfigurationAction.Assign)
        End Sub

        ''' <summary>
        ''' If the interpretation is not supported, the input is switched to Disconnected and saved
        ''' before the exception is thrown. The caller therefore finds the change already applied.
        ''' The message includes the input's display index.
        ''' </summary>
        Public Overrides Sub ValidateConfiguration(ByVal platform As Platforms.Platform)
            MyBase.ValidateConfiguration(platform)
            If Not IsConfigurationSupported(Me) Then
                Me.SignalInterpretation.Value = BacnetIPInputSignalInterpretation.Disconnected
                Me.SignalInterpretation.Save()
                Throw New InvalidConfigurationException(String.Format("Unable to apply the configuration on input #{0} due to the following error: {1} The signal interpretation has been changed to Disconnected.",
                                                                      Me.GetIndexToDisplay(), "signal interpretation is not supported."))
            End If
        End Sub

        ''' <summary>
        ''' Returns False on any platform that is not an IPPlatform. On an IP platform it returns
        ''' True unless an input definition exists and omits the current interpretation, so an input
        ''' with no known definition is accepted.
        ''' </summary>
        Private Function IsConfigurationSupported(ByVal resource As ConfigurableResource) As Boolean
            If Not TypeOf resource.DevicePlatform Is IPPlatform Then
                Return False
            End If

            Dim inputDefinition As BacnetIPIOHardwareInputInfo = Me.GetInputDefinition()
            If inputDefinition IsNot Nothing Then
                If Not inputDefinition.SupportedSignalInterpretations.Contains(Me.SignalInterpretation.Value) Then
                    Return False
                End If
            End If
            Return True
        End Function

        ''' <summary>
        ''' Expects DevicePlatform to be an IPPlatform, since the CType cast fails otherwise. It
        ''' reads the device template's HardwareInputComponent and tests the FastPulse flag for this
        ''' input's index; with no component there is no fast pulse.
        ''' </summary>
        Private Function IsFastPulseSupported() As Boolean
            Dim hardwareInputComponent As HardwareInputComponent = DirectCast(CType(MyBase.DevicePlatform, IPPlatform).DeviceTemplate.GetComponent(GetType(HardwareInputComponent)), HardwareInputComponent)

            If hardwareInputComponent Is Nothing Then
                Return False
            End If

            ' The features form a bit set, so the And result is non-zero only when the FastPulse
            ' bit is present.
            Return (hardwareInputComponent.GetHardwareInputFeatures(MyBase.Index) And HardwareInputFeatures.FastPulse) <> 0
        End Function

        ''' <summary>
        ''' Gate for the dispatch in OnResourcePropertyChanged. It ignores changes made by this
        ''' class (m_ManualChange) and events whose root old and new values are equal, so re-setting
        ''' a property to the same value triggers nothing.
        ''' </summary>
        Protected Function ShouldHandleChange(ByVal e As PropertyValueChangedEventArgs) As Boolean
            If Me.m_ManualChange Then
                Return False
            End If

            If Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Attribute work is skipped while loading or inside BeginUpdate/EndUpdate.
        ''' OnDeserializationProcessCompleted and EndUpdate then run UpdateConfigurationAttributes
        ''' themselves.
        ''' </summary>
        Protected Function ShouldHandleAttributes() As Boolean
            If MyBase.InDeserializationProcess Then
                Return False
            End If

            If MyBase.InUpdate Then
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' ResourceFormat changes are handled in this event rather than in
        ''' OnResourcePropertyChanged. The lookup method is refreshed on every change, but the
        ''' cascade runs only when the change did not come from this class.
        ''' </summary>
        Protected Overrides Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
            MyBase.OnPropertyChanged(e)

            If e.PropertyName = "ResourceFormat" Then
                AssignResourceFormatLookupMethod()

                If Not Me.m_ManualChange Then
                    Me.m_ManualChange = True
                    Try
                        UpdateConfigurationAfterResourceFormatChanged()
                    Finally
                        Me.m_ManualChange = False
                    End Try
                End If
            End If
        End Sub

        ''' <summary>
        ''' Works in three stages. It keeps the alarm back reference on the current alarm, reruns
        ''' the table handlers when the table object itself is replaced, and dispatches other user
        ''' changes to their UpdateConfigurationAfter… handler. The base handler runs last, after
        ''' the derived values are settled.
        ''' </summary>
        Protected Overrides Sub OnResourcePropertyChanged(ByVal e As ResourcePropertyChangedEventArgs)
            ' This check runs even during manual changes, so an alarm replaced by AssignAlarmValue
            ' is also re-linked.
            If e.RootEvent.Property Is Me.AlarmProperty Then
                If Not Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then
                    If e.RootEvent.OldValue IsNot Nothing Then
                        DirectCast(e.RootEvent.OldValue, BacnetIPAlarm).SetResource(Nothing)
                    End If

                    If e.RootEvent.NewValue IsNot Nothing Then
                        DirectCast(e.RootEvent.NewValue, BacnetIPAlarm).SetResource(Me)
                    End If
                End If
            End If

            ' Whole-table replacement: the new entries are labelled and the dependent values
            ' recomputed, whether or not m_ManualChange is set.
            If e.RootEvent.Property Is Me.LookupTable Then
                If Not Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then
                    Me.m_ManualChange = True
                    Try
                        UpdateLookupTableEntries()
                        UpdateConfigurationAfterLookupTableChanged()
                    Finally
                        Me.m_ManualChange = False
                    End Try
                End If
            End If

            ' Select Case True picks the first matching case, so each change runs at most one
            ' handler. m_ManualChange is held for the handler's duration so the values it writes
            ' do not come back through here.
            If ShouldHandleChange(e) Then
                Me.m_ManualChange = True
                Try
                    Select Case True
                        Case e.RootEvent.Property Is Me.SignalInterpretation
                            UpdateConfigurationAfterSignalInterpretationChanged(e.OldValue)
                        Case e.RootEvent.Property Is Me.CheckOutOfRange
                            UpdateConfigurationAfterCheckOutOfRangeChanged()
                        Case e.RootEvent.Property Is Me.Minimum
                            UpdateConfigurationAfterMinimumChanged()
                        Case e.RootEvent.Property Is Me.Maximum
                            UpdateConfigurationAfterMaximumChanged()
                        Case e.RootEvent.Property Is Me.CheckSignalFault
                            UpdateConfigurationAfterCheckSignalFaultChanged()
                        ' Edits inside the table bubble up with the table as e.Property but a
                        ' nested entry value as the root property. Whole-table replacement is
                        ' handled above.
                        Case e.Property Is Me.LookupTable AndAlso e.RootEvent.Property IsNot e.Property
                            UpdateConfigurationAfterLookupTableChanged()
                        Case e.RootEvent.Property Is Me.SignalType
                            UpdateConfigurationAfterSignalTypeChanged()
                        Case e.RootEvent.Property Is Me.ThermistorType
                            UpdateConfigurationAfterThermistorTypeChanged()
                        Case e.RootEvent.Property Is Me.FastPulseActive
                            UpdateConfigurationAfterFastPulseActiveChanged()
                        Case e.RootEvent.Property Is Me.ObjectUnit
                            UpdateConfigurationAfterObjectUnitChanged()
                    End Select
                Finally
                    Me.m_ManualChange = False
                End Try
            End If
            MyBase.OnResourcePropertyChanged(e)
        End Sub

        ''' <summary>
        ''' Main cascade when the interpretation changes, and the order of steps matters. The format
        ''' and object unit are set before the lookup method. Minimum, Maximum and Default are set
        ''' before the signal type, and the signal type before the table, because table seeding
        ''' reads MaximumValueForSignalType. The table is set before Minimum, Maximum and the signal
        ''' limits, which derive from it. Attributes are reassigned last from the final values.
        ''' </summary>
        Protected Overridable Sub UpdateConfigurationAfterSignalInterpretationChanged(ByVal oldValue As Object)
            AssignAlarmValue()

            ' Points an existing trend log at the new BACnet object type, then turns trend logging
            ' off if the input is now Disconnected.
            AssignTrendLogObjectTypeValue()
            AssignGenerateTrendLogValue()

            ' The previous interpretation's units, ranges, precisions and operational states are
            ' removed before any value is rewritten.
            If ShouldHandleAttributes() Then
                Using UpdateScope As IDisposable = [Shared].Properties.PropertyAttributeBatchUpdateScope.AcquireNew(Me)
                    UpdateOutputUnitsAndRanges(ConfigurationAction.Reset)
                    UpdateDefaultCustomEnumProvider(ConfigurationAction.Reset)
                    UpdateOperationalStates(ConfigurationAction.Reset)
                    UpdateSignalUnitsAndRanges(ConfigurationAction.Reset)
                    UpdateSignalPrecisions(ConfigurationAction.Reset)
                End Using
            End If

            If ShouldAutoUpdateProperties() Then
                ' Both offsets are zeroed and the option flags return to their defaults, so
                ' settings from the previous interpretation do not carry over.
                Me.SignalOffset.Value = 0
                Me.Offset.Value = 0
                Me.ReverseAction.ResetToDefault()
                Me.UseFilter.ResetToDefault()
                Me.UseOverride.ResetToDefault()
                Me.CheckOutOfRange.ResetToDefault()
                Me.CheckSignalFault.ResetToDefault()
                Me.UseBezierInterpolation.ResetToDefault()

                ' With no ResourceManager the project is treated as metric.
                Dim isMetricSystem As Boolean = Me.ResourceManager Is Nothing OrElse Me.ResourceManager.Project.MeasurementSystem = Network.Data.MeasurementSystem.Metric
                ' True when the current format is neither a BooleanFormat nor an EnumFormat.
                ' Digital and MultiLevel keep an existing state-based format and replace any other
                ' kind.
                Dim shouldResetFormat As Boolean = Not (TypeOf Me.ResourceFormat Is BooleanFormat) AndAlso Not (TypeOf Me.ResourceFormat Is EnumFormat)
                Select Case Me.SignalInterpretation.Value
                    ' For example, an EngineeringUnitsFormat left from a Thermistor setup is
                    ' replaced by a new BooleanFormat, while an existing EnumFormat is kept.
                    Case BacnetIPInputSignalInterpretation.Digital
                        Me.ObjectUnit.Value = EngineeringUnits.NoUnits
                        If Me.ResourceFormat Is Nothing OrElse shouldResetFormat Then
                            Me.ResourceFormat = New BooleanFormat
                        End If
                    ' MultiLevel drops a format that is not state-based and leaves Nothing rather
                    ' than creating one.
                    Case BacnetIPInputSignalInterpretation.MultiLevel
                        Me.ObjectUnit.Value = EngineeringUnits.NoUnits
                        If Me.ResourceFormat IsNot Nothing Then
                            If shouldResetFormat Then
                                Me.ResourceFormat = Nothing
                            End If
                        End If
                    ' Thermistor and SetpointOffset take temperature units from the project's
                    ' measurement system: absolute degrees for a thermistor, delta degrees for a
                    ' setpoint offset.
                    Case BacnetIPInputSignalInterpretation.Thermistor
                        Me.ObjectUnit.Value = If(isMetricSystem, EngineeringUnits.DegreesCelsius, EngineeringUnits.DegreesFahrenheit)
                        Me.ResourceFormat = New EngineeringUnitsFormat(UnitsManager.GetUnit(Me.ObjectUnit.Value))
                    Case BacnetIPInputSignalInterpretation.Pulse
                        Me.ObjectUnit.Value = EngineeringUnits.NoUnits
                        Me.ResourceFormat = Nothing
                    Case BacnetIPInputSignalInterpretation.SetpointOffset
                        Me.ObjectUnit.Value = If(isMetricSystem, EngineeringUnits.DeltaDegreesCelsius, EngineeringUnits.DeltaDegreesFahrenheit)
                        Me.ResourceFormat = New EngineeringUnitsFormat(UnitsManager.GetUnit(Me.ObjectUnit.Value))
                    ' Other interpretations, Linear, TransTable and Disconnected among them, get
                    ' an engineering-units format built from the current ObjectUnit.
                    Case Else
                        Me.ResourceFormat = New EngineeringUnitsFormat(UnitsManager.GetUnit(Me.ObjectUnit.Value))
                End Select
                ' The lookup method depends on both the format and the interpretation, so it is
                ' set again once both are final.
                AssignResourceFormatLookupMethod()

                ' Per-interpretation initial values. Pulse sets Minimum to 0 and Maximum to 1
                ' here, and AssignPulseTableValues later copies those into the table's Y values.
                Select Case Me.SignalInterpretation.Value
                    Case BacnetIPInputSignalInterpretation.Disconnected
                        Me.BroadcastMode.Value = BacnetIPNetworkValueBroadcastMode.None
                    Case BacnetIPInputSignalInterpretation.Thermistor
                        Me.UseFilter.Value = False
                        Me.CheckSignalFault.Value = True
                        Me.UseBezierInterpolation.Value = True
                        Me.ThermistorType.Value = 4
                    Case BacnetIPInputSignalInterpretation.Pulse
                        Me.Minimum.Value = 0
                        Me.Maximum.Value = 1
                        Me.Default.Value = 0
                    Case BacnetIPInputSignalInterpretation.Digital
                        Me.Default.Value = 0
                    Case BacnetIPInputSignalInterpretation.MultiLevel
                        Me.Default.Value = 1
                End Select
                ' Must run before the table is seeded, because the seeding methods read
                ' MaximumValueForSignalType. Interpretations that AssignSignalTypeValue does not
                ' handle keep the current signal type.
                AssignSignalTypeValue()

                ' Seeds the table. Linear starts from a fresh two-point line. TransTable keeps its
                ' table when either of the first two entries has values. SetpointOffset gets its
                ' four-point default, and the rest go through AssignLookupTableValues, which
                ' leaves MultiLevel and Disconnected tables as they are.
                Select Case Me.SignalInterpretation.Value
                    Case BacnetIPInputSignalInterpretation.Linear
                        ResetLinearTableValues()
                    Case BacnetIPInputSignalInterpretation.TransTable
                        If Not (Me.LookupTable.Value.Entries.Value(0).HasValues OrElse Me.LookupTable.Value.Entries.Value(1).HasValues) Then
                            ResetLinearTableValues()
                        End If
                    Case BacnetIPInputSignalInterpretation.SetpointOffset
                        ResetSetpointOffsetTableValues()
                    Case Else
                        AssignLookupTableValues()
                End Select

                ' These values derive from the table just seeded, so they come last.
                AssignMinimumValue()
                AssignMaximumValue()
                AssignSignalLowLimitValue()
                AssignSignalHighLimitValue()
            End If

            ' Attributes are reassigned from the final signal type, object unit and table.
            If ShouldHandleAttributes() Then
                Using UpdateScope As IDisposable = [Shared].Properties.PropertyAttributeBatchUpdateScope.AcquireNew(Me)
                    UpdateSignalUnitsAndRanges(ConfigurationAction.Assign)
                    UpdateSignalPrecisions(ConfigurationAction.Assign)
                    UpdateOutputUnitsAndRanges(ConfigurationAction.Assign)
                    UpdateDefaultCustomEnumProvider(ConfigurationAction.Assign)
                    UpdateOperationalStates(ConfigurationAction.Assign)
                End Using
            End If
        End Sub

        ''' <summary>
        ''' When the check is turned off, Minimum and Maximum snap back to the table's Y extremes;
        ''' when it is turned on, the user's values stay. In both cases their operational states and
        ''' the default range are recomputed.
        ''' </summary>
        Private Sub UpdateConfigurationAfterCheckOutOfRangeChanged()
            If ShouldHandleAttributes() Then
                UpdateDefaultRange(ConfigurationAction.Reset)
            End If

            If ShouldAutoUpdateProperties() Then
                AssignMinimumValue()
                AssignMaximumValue()
            End If

            If ShouldHandleAttributes() Then
                Using UpdateScope As IDisposable = [Shared].Properties.PropertyAttributeBatchUpdateScope.AcquireNew(Me)
                    UpdateMinimumOperationalState(ConfigurationAction.Assign)
                    UpdateMaximumOperationalState(ConfigurationAction.Assign)
                    UpdateDefaultRange(ConfigurationAction.Assign)
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Only the default range depends on Minimum; a subclass override of UpdateDefaultRange can
        ''' use the new bound.
        ''' </summary>
        Private Sub UpdateConfigurationAfterMinimumChanged()
            If ShouldHandleAttributes() Then
                UpdateDefaultRange(ConfigurationAction.Assign)
            End If
        End Sub

        Private Sub UpdateConfigurationAfterMaximumChanged()
            If ShouldHandleAttributes() Then
                UpdateDefaultRange(ConfigurationAction.Assign)
            End If
        End Sub

        ''' <summary>
        ''' When the fault check is off, the limits are rederived from the table and the signal
        ''' type. When it is on, only a Thermistor is recomputed. The limit properties then become
        ''' editable or Forbidden to match.
        ''' </summary>
        Private Sub UpdateConfigurationAfterCheckSignalFaultChanged()
            If ShouldAutoUpdateProperties() Then
                AssignSignalLowLimitValue()
                AssignSignalHighLimitValue()
            End If

            If ShouldHandleAttributes() Then
                Using UpdateScope As IDisposable = [Shared].Properties.PropertyAttributeBatchUpdateScope.AcquireNew(Me)
                    UpdateSignalLowLimitOperationalState(ConfigurationAction.Assign)
                    UpdateSignalHighLimitOperationalState(ConfigurationAction.Assign)
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Runs for whole-table replacement and for edits inside the table. For SetpointOffset an
        ''' edit recomputes the two middle points between the first and fourth entries. Minimum,
        ''' Maximum and the signal limits then follow the table as far as their flags allow.
        ''' </summary>
        Private Sub UpdateConfigurationAfterLookupTableChanged()
            If ShouldHandleAttributes() Then
                UpdateDefaultRange(ConfigurationAction.Reset)
            End If

            If ShouldAutoUpdateProperties() Then
                If Me.SignalInterpretation.Value = BacnetIPInputSignalInterpretation.SetpointOffset Then
                    AssignSetpointOffsetTableValues()
                End If

                AssignMinimumValue()
                AssignMaximumValue()
                AssignSignalLowLimitValue()
                AssignSignalHighLimitValue()
            End If

            If ShouldHandleAttributes() Then
                UpdateDefaultRange(ConfigurationAction.Assign)
            End If
        End Sub

        ''' <summary>
        ''' The signal type drives the unit, range and precision of signal values and the full scale
        ''' of seeded tables. Linear and TransTable tables are therefore reset to a fresh two-point
        ''' line and SetpointOffset to its default curve, replacing any user edits; MultiLevel is
        ''' spread again over the new range.
        ''' </summary>
        Private Sub UpdateConfigurationAfterSignalTypeChanged()
            If ShouldHandleAttributes() Then
                Using UpdateScope As IDisposable = [Shared].Properties.PropertyAttributeBatchUpdateScope.AcquireNew(Me)
                    UpdateSignalUnitsAndRanges(ConfigurationAction.Reset)
                    UpdateSignalPrecisions(ConfigurationAction.Reset)
                    UpdateDefaultRange(ConfigurationAction.Reset)
                End Using
            End If

            If ShouldAutoUpdateProperties() Then
                Select Case Me.SignalInterpretation.Value
                    Case BacnetIPInputSignalInterpretation.Linear, BacnetIPInputSignalInterpretation.TransTable
                        ResetLinearTableValues()
                    Case BacnetIPInputSignalInterpretation.SetpointOffset
                        ResetSetpointOffsetTableValues()
                    Case BacnetIPInputSignalInterpretation.MultiLevel
                        AssignMultiLevelTableValues()
                End Select

                AssignMinimumValue()
                AssignMaximumValue()

                AssignSignalLowLimitValue()
                AssignSignalHighLimitValue()
            End If

            If ShouldHandleAttributes() Then
                Using UpdateScope As IDisposable = [Shared].Properties.PropertyAttributeBatchUpdateScope.AcquireNew(Me)
                    UpdateSignalUnitsAndRanges(ConfigurationAction.Assign)
                    UpdateSignalPrecisions(ConfigurationAction.Assign)
                    UpdateDefaultRange(ConfigurationAction.Assign)
                End Using
            End If
        End Sub

        ''' <summary>
        ''' For the analog interpretations, the object unit follows an EngineeringUnitsFormat's
        ''' units or becomes NoUnits for any other format, and the output units are reassigned at
        ''' once. For MultiLevel, the table is rebuilt only if the number of states differs from the
        ''' number of filled entries.
        ''' </summary>
        Private Sub UpdateConfigurationAfterResourceFormatChanged()
            If ShouldAutoUpdateProperties() Then
                Select Case Me.SignalInterpretation.Value
                    ' For example, picking a degrees-Fahrenheit units format on a Linear input
                    ' sets ObjectUnit to DegreesFahrenheit. Because m_ManualChange is set, the
                    ' ObjectUnit handler does not also run.
                    Case BacnetIPInputSignalInterpretation.Linear, BacnetIPInputSignalInterpretation.TransTable, BacnetIPInputSignalInterpretation.Thermistor, BacnetIPInputSignalInterpretation.SetpointOffset
                        If Me.ResourceFormat IsNot Nothing AndAlso TypeOf Me.ResourceFormat Is EngineeringUnitsFormat Then
                            Me.ObjectUnit.Value = CType(Me.ResourceFormat, EngineeringUnitsFormat).Units.Id
                        Else
                            Me.ObjectUnit.Value = EngineeringUnits.NoUnits
                        End If

                        UpdateOutputUnitsAndRanges(ConfigurationAction.Assign)
                End Select

                If Me.SignalInterpretation.Value = BacnetIPInputSignalInterpretation.MultiLevel Then
                    AdjustMultiLevelTableEntries()
                End If
            End If

            If ShouldHandleAttributes() Then
                Using UpdateScope As IDisposable = [Shared].Properties.PropertyAttributeBatchUpdateScope.AcquireNew(Me)
                    UpdateDefaultCustomEnumProvider(ConfigurationAction.Assign)
                    UpdateLookupTableOperationalState(ConfigurationAction.Assign)
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Matters only for Pulse. The signal type is chosen again, then the signal-type cascade
        ''' runs explicitly, because the SignalType change itself is made under m_ManualChange and
        ''' is not dispatched.
        ''' </summary>
        Private Sub UpdateConfigurationAfterFastPulseActiveChanged()
            If ShouldAutoUpdateProperties() AndAlso Me.SignalInterpretation.Value = BacnetIPInputSignalInterpretation.Pulse Then
                AssignSignalTypeValue()
                UpdateConfigurationAfterSignalTypeChanged()
            End If
        End Sub

        ''' <summary>
        ''' Loads the newly selected thermistor's curve into the table, and Minimum and Maximum then
        ''' follow it. The signal limits keep their values.
        ''' </summary>
        Private Sub UpdateConfigurationAfterThermistorTypeChanged()
            If ShouldHandleAttributes() Then
                UpdateDefaultRange(ConfigurationAction.Reset)
            End If

            If ShouldAutoUpdateProperties() Then
                AssignThermistorTableValues()
                AssignMinimumValue()
                AssignMaximumValue()
            End If

            If ShouldHandleAttributes() Then
                UpdateDefaultRange(ConfigurationAction.Assign)
            End If
        End Sub

        ''' <summary>
        ''' Keeps the format and the table in step with a new ObjectUnit. The analog interpretations
        ''' get a matching EngineeringUnitsFormat, and a thermistor table is reconverted.
        ''' </summary>
        Private Sub UpdateConfigurationAfterObjectUnitChanged()
            If ShouldAutoUpdateProperties() Then
                Select Case Me.SignalInterpretation.Value
                    Case BacnetIPInputSignalInterpretation.Linear, BacnetIPInputSignalInterpretation.TransTable, BacnetIPInputSignalInterpretation.Thermistor, BacnetIPInputSignalInterpretation.SetpointOffset
                        Me.ResourceFormat = New EngineeringUnitsFormat(UnitsManager.GetUnit(Me.ObjectUnit.Value))
                End Select

                ' AssignThermistorTableValues chooses Celsius or Fahrenheit from the project's
                ' measurement system, not from ObjectUnit.
                If Me.SignalInterpretation.Value = BacnetIPInputSignalInterpretation.Thermistor Then
                    AssignThermistorTableValues()
                End If
            End If

            If ShouldHandleAttributes() Then
                Using UpdateScope As IDisposable = [Shared].Properties.PropertyAttributeBatchUpdateScope.AcquireNew(Me)
                    UpdateOutputUnitsAndRanges(ConfigurationAction.Assign)
                End Using
            End If
            ' Runs regardless of ShouldHandleAttributes; NoUnits clears the CovIncrement base
            ' unit.
            If Me.ObjectUnit.Value = EngineeringUnits.NoUnits Then
                Me.CovIncrement.SetBaseUnits(Nothing)
            Else
                Me.CovIncrement.SetBaseUnits(UnitsManager.GetUnit(Me.ObjectUnit.Value))
            End If
        End Sub

#Region "Updates"
#Region "Configuration Attributes"
        ''' <summary>
        ''' Applies or strips every configuration attribute group in one batch scope. It is used
        ''' after deserialization and around BeginUpdate/EndUpdate.
        ''' </summary>
        Private Sub UpdateConfigurationAttributes(ByVal action As ConfigurationAction)
            Using UpdateScope As IDisposable = [Shared].Properties.PropertyAttributeBatchUpdateScope.Acquire(Me)
                UpdateOperationalStates(action)
                UpdateOutputUnitsAndRanges(action)
                UpdateSignalUnitsAndRanges(action)
                UpdateSignalPrecisions(action)
                UpdateCustomEnumProviders(action)
            End Using
        End Sub
#End Region

#Region "Global Assignations"
        ''' <summary>
        ''' Minimum and Maximum come from the table only when out-of-range checking is off and the
        ''' input is not Pulse. For example, a Linear table with Y values 0 and 100 gives Minimum 0
        ''' and Maximum 100. Otherwise the user's values stay.
        ''' </summary>
        Private Sub AssignMinimumValue()
            If Not Me.CheckOutOfRange.Value AndAlso Me.SignalInterpretation.Value <> BacnetIPInputSignalInterpretation.Pulse Then
                Me.Minimum.Value = CSng(Me.LookupTable.Value.GetMinimumYValue())
            End If
        End Sub

        Private Sub AssignMaximumValue()
            If Not Me.CheckOutOfRange.Value AndAlso Me.SignalInterpretation.Value <> BacnetIPInputSignalInterpretation.Pulse Then
                Me.Maximum.Value = CSng(Me.LookupTable.Value.GetMaximumYValue())
            End If
        End Sub

        ''' <summary>
        ''' Without fault checking, the low limit is the table's first X value, halved for
        ''' Resistance. A first X of 4000 Ω gives 2000 Ω, and a 0–10 V table starting at 0 V gives
        ''' 0. Digital and Pulse use 0. With checking on, only a Thermistor is recomputed (first X
        ''' halved) and other inputs keep the user's limit.
        ''' </summary>
        Private Sub AssignSignalLowLimitValue()
            If Not Me.CheckSignalFault.Value Then
                Select Case Me.SignalInterpretation.Value
                    Case BacnetIPInputSignalInterpretation.Digital, BacnetIPInputSignalInterpretation.Pulse
                        Me.SignalLowLimit.Value = 0
                    Case BacnetIPInputSignalInterpretation.Linear, BacnetIPInputSignalInterpretation.TransTable, BacnetIPInputSignalInterpretation.MultiLevel,
                        BacnetIPInputSignalInterpretation.Thermistor, BacnetIPInputSignalInterpretation.SetpointOffset
                        Me.SignalLowLimit.Value = CSng(Me.LookupTable.Value.Entries.Value(0).XValue.Value / IIf(Me.SignalType.Value = BacnetIPInputSignalType.Resistance, 2, 1))
                End Select
            Else
                If Me.SignalInterpretation.Value = BacnetIPInputSignalInterpretation.Thermistor Then
                    Me.SignalLowLimit.Value = CType(Me.LookupTable.Value.Entries.Value(0).XValue.Value / 2, Single)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Without fault checking, the high limit starts at full scale for Digital and Pulse, or at
        ''' the table's largest X otherwise. For Resistance it is then widened by half and capped at
        ''' full scale. A largest X of 10000 Ω gives 15000 Ω, while Digital on Resistance stays at
        ''' 350000 because 525000 is capped. With checking on, a Thermistor gets its largest X
        ''' unscaled.
        ''' </summary>
        Private Sub AssignSignalHighLimitValue()
            If Not Me.CheckSignalFault.Value Then
                Select Case Me.SignalInterpretation.Value
                    Case BacnetIPInputSignalInterpretation.Digital
                        Me.SignalHighLimit.Value = CSng(MaximumValueForSignalType)
                    Case BacnetIPInputSignalInterpretation.Pulse
                        Me.SignalHighLimit.Value = CSng(MaximumValueForSignalType)
                    Case BacnetIPInputSignalInterpretation.Thermistor
                        Me.SignalHighLimit.Value = CSng(Me.LookupTable.Value.GetMaximumXValue())
                    Case BacnetIPInputSignalInterpretation.Linear, BacnetIPInputSignalInterpretation.TransTable, BacnetIPInputSignalInterpretation.MultiLevel,
                            BacnetIPInputSignalInterpretation.SetpointOffset
                        Me.SignalHighLimit.Value = CSng(Me.LookupTable.Value.GetMaximumXValue())
                End Select
                If Me.SignalType.Value = BacnetIPInputSignalType.Resistance Then
                    Me.SignalHighLimit.Value = CSng(Math.Min(MaximumValueForSignalType, Me.SignalHighLimit.Value * 1.5))
                End If
            Else
                If Me.SignalInterpretation.Value = BacnetIPInputSignalInterpretation.Thermistor Then
                    Me.SignalHighLimit.Value = CSng(Me.LookupTable.Value.GetMaximumXValue())
                End If
            End If
        End Sub

        ''' <summary>
        ''' Digital, Thermistor and SetpointOffset use Resistance. Pulse uses Voltage0To10Volts only
        ''' when FastPulseActive is set on supporting hardware. Other interpretations keep the
        ''' user's choice, which UpdateSignalTypeOperationalState makes editable for Linear,
        ''' MultiLevel and TransTable.
        ''' </summary>
        Private Sub AssignSignalTypeValue()
            Select Case Me.SignalInterpretation.Value
                Case BacnetIPInputSignalInterpretation.Digital,
                        BacnetIPInputSignalInterpretation.Thermistor,
                        BacnetIPInputSignalInterpretation.SetpointOffset
                    Me.SignalType.Value = BacnetIPInputSignalType.Resistance
                Case BacnetIPInputSignalInterpretation.Pulse
                    ' AndAlso checks the flag first, so the hardware is queried only when
                    ' FastPulseActive is set.
                    If Me.FastPulseActive.Value AndAlso IsFastPulseSupported() Then
                        Me.SignalType.Value = BacnetIPInputSignalType.Voltage0To10Volts
                    Else
                        Me.SignalType.Value = BacnetIPInputSignalType.Resistance
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' Seeds the table for the interpretations whose table is fully determined; MultiLevel,
        ''' TransTable and Disconnected are left untouched.
        ''' </summary>
        Private Sub AssignLookupTableValues()
            Select Case Me.SignalInterpretation.Value
                Case BacnetIPInputSignalInterpretation.SetpointOffset : AssignSetpointOffsetTableValues()
                Case BacnetIPInputSignalInterpretation.Thermistor : AssignThermistorTableValues()
                Case BacnetIPInputSignalInterpretation.Digital : AssignDigitalTableValues()
                Case BacnetIPInputSignalInterpretation.Pulse : AssignPulseTableValues()
                Case BacnetIPInputSignalInterpretation.Linear : AssignLinearTableValues()
            End Select
        End Sub

        ''' <summary>
        ''' Two-point default: signal 0 maps to 0 and full scale maps to YMaxInit, so
        ''' Voltage0To10Volts gives 0 V → 0 and 10 V → 100. Entries from index 2 on are reset.
        ''' </summary>
        Private Sub ResetLinearTableValues()
            Me.LookupTable.Value.SetXValues(0, 0, CDbl(MaximumValueForSignalType))
            Me.LookupTable.Value.SetYValues(0, 0, CDbl(YMaxInit))
            Me.LookupTable.Value.ResetValuesFromIndex(2)
        End Sub

        ''' <summary>
        ''' Keeps the first two entries as the user set them and clears the rest, since Linear uses
        ''' only two points.
        ''' </summary>
        Private Sub AssignLinearTableValues()
            Me.LookupTable.Value.ResetValuesFromIndex(2)
        End Sub

        ''' <summary>
        ''' Copies the thermistor's curve. X values are taken as they are, and Y values are
        ''' converted from the definition's degree unit to Celsius for metric projects or Fahrenheit
        ''' otherwise. Only as many points as both tables hold are copied, and the remaining entries
        ''' are zeroed.
        ''' </summary>
        Private Sub AssignThermistorTableValues()
            Dim thermistor As ThermistorInfo = ThermistorManager.GeThermistor(Me.ThermistorType.Value)
            If thermistor Is Nothing Then
                Throw New Exception(String.Format("Thermistor type id {0} was not found in definition file.", Me.ThermistorType.Value))
            End If

            Dim sourceUnit As Unit
            ' The definition's degrees field is compared case-insensitively, so "c" and "C" both
            ' select Celsius; any other text throws NotSupportedException.
            If StringComparer.InvariantCultureIgnoreCase.Equals(thermistor.Degrees, "C") Then
                sourceUnit = UnitsManager.GetUnit(EngineeringUnits.DegreesCelsius)
            ElseIf StringComparer.InvariantCultureIgnoreCase.Equals(thermistor.Degrees, "F") Then
                sourceUnit = UnitsManager.GetUnit(EngineeringUnits.DegreesFahrenheit)
            Else
                Throw New NotSupportedException(String.Format("{0} is not a supported degrees value for thermistor type id {1} in definition file.", thermistor.Degrees, Me.ThermistorType.Value))
            End If

            Dim targetUnit As Unit
            If Me.ResourceManager Is Nothing OrElse Me.ResourceManager.Project.MeasurementSystem = Network.Data.MeasurementSystem.Metric Then
                targetUnit = UnitsManager.GetUnit(EngineeringUnits.DegreesCelsius)
            Else
                targetUnit = UnitsManager.GetUnit(EngineeringUnits.DegreesFahrenheit)
            End If

            ' For example, a 20-point curve copied into 32 entries fills entries 0 to 19.
            For i As Integer = 0 To Math.Min(Me.LookupTable.Value.Entries.Value.Count, thermistor.Entries.Count) - 1
                Me.LookupTable.Value.Entries.Value(i).XValue.Value = CType(thermistor.Entries(i).XValue, Single)
                Me.LookupTable.Value.Entries.Value(i).YValue.Value = CType(Braretix.Network.Data.Units.UnitsManager.ConvertValue(thermistor.Entries(i).YValue, sourceUnit, targetUnit), Single)
            Next

            ' Entries 20 to 31 from the example above are set to 0/0.
            For i As Integer = Math.Min(Me.LookupTable.Value.Entries.Value.Count, thermistor.Entries.Count) To Me.LookupTable.Value.Entries.Value.Count - 1
                Me.LookupTable.Value.Entries.Value(i).XValue.Value = 0
                Me.LookupTable.Value.Entries.Value(i).YValue.Value = 0
            Next
        End Sub

        ''' <summary>
        ''' ComputeRangeFactor over 0..10000 gives middle X points of 4500 and 5500, with zero
        ''' output between them. Entries from index 4 on are reset.
        ''' </summary>
        Private Sub ResetSetpointOffsetTableValues()
            Dim thirdCurveValue As Double = ComputeRangeFactor(0, SetpointResistanceMaxInit, SetpointNegativeMaximumFactorInit)
            Dim fourthCurveValue As Double = ComputeRangeFactor(0, SetpointResistanceMaxInit, SetpointPositiveMinimumFactorInit)

            Me.LookupTable.Value.SetXValues(0, 0, thirdCurveValue, fourthCurveValue, SetpointResistanceMaxInit)
            Me.LookupTable.Value.SetYValues(0, -SetpointTemperatureRangeInit, 0, 0, SetpointTemperatureRangeInit)
            Me.LookupTable.Value.ResetValuesFromIndex(4)
        End Sub

        ''' <summary>
        ''' Keeps the user's end points (entries 0 and 3) and recomputes the middle points at 45%
        ''' and 55% of the way between them, with output 0. For example, ends at 2000 and 12000 give
        ''' middle X values of 6500 and 7500. The end points are kept as the same numbers, without
        ''' unit conversion.
        ''' </summary>
        Private Sub AssignSetpointOffsetTableValues()
            Dim firstXValue As Double = Me.LookupTable.Value.Entries.Value(0).XValue.Value
            Dim firstYValue As Double = Me.LookupTable.Value.Entries.Value(0).YValue.Value
            Dim lastXValue As Double = Me.LookupTable.Value.Entries.Value(3).XValue.Value
            Dim lastYValue As Double = Me.LookupTable.Value.Entries.Value(3).YValue.Value

            ' The end values are read into locals first because ResetValues clears every entry,
            ' including them.
            Me.LookupTable.Value.ResetValues()

            'First entry X & Y values
            Me.LookupTable.Value.Entries.Value(0).XValue.Value = CSng(firstXValue)
            Me.LookupTable.Value.Entries.Value(0).YValue.Value = CSng(firstYValue)

            'Second entry X & Y values
            Me.LookupTable.Value.Entries.Value(1).XValue.Value = CSng(ComputeRangeFactor(firstXValue, lastXValue, SetpointNegativeMaximumFactorInit))
            Me.LookupTable.Value.Entries.Value(1).YValue.Value = 0

            'Third entry X & Y values
            Me.LookupTable.Value.Entries.Value(2).XValue.Value = CSng(ComputeRangeFactor(firstXValue, lastXValue, SetpointPositiveMinimumFactorInit))
            Me.LookupTable.Value.Entries.Value(2).YValue.Value = 0

            'Fourth entry X & Y values
            Me.LookupTable.Value.Entries.Value(3).XValue.Value = CSng(lastXValue)
            Me.LookupTable.Value.Entries.Value(3).YValue.Value = CSng(lastYValue)
        End Sub

        ''' <summary>
        ''' Returns the point a given fraction of the way from min toward max, in either direction.
        ''' (1000, 9000, 0.45) gives 1000 + 0.45·8000 = 4600, (9000, 1000, 0.45) gives 9000 − 3600 =
        ''' 5400, and equal bounds give min.
        ''' </summary>
        Private Function ComputeRangeFactor(ByVal min As Double, ByVal max As Double, ByVal factor As Double) As Double
            Dim range As Double = Math.Abs(max - min)
            Dim dir As Integer = Math.Sign(max - min)

            Return min + factor * range * dir
        End Function

        ''' <summary>
        ''' Digital table: signal 0 maps to state 0 and full scale to state 1, for example 0 Ω and
        ''' 350000 Ω for Resistance.
        ''' </summary>
        Private Sub AssignDigitalTableValues()
            Me.LookupTable.Value.ResetValues()
            Me.LookupTable.Value.Entries.Value(0).SetValues(0, 0)
            Me.LookupTable.Value.Entries.Value(1).SetValues(CDbl(MaximumValueForSignalType), 1)
        End Sub

        ''' <summary>
        ''' The Pulse table maps 0 to Minimum and full scale to Maximum, so Minimum and Maximum must
        ''' already hold their intended values.
        ''' </summary>
        Private Sub AssignPulseTableValues()
            Me.LookupTable.Value.ResetValues()
            Me.LookupTable.Value.Entries.Value(0).SetValues(0, Me.Minimum.Value)
            Me.LookupTable.Value.Entries.Value(1).SetValues(CDbl(MaximumValueForSignalType), Me.Maximum.Value)
        End Sub

        ''' <summary>
        ''' Spreads the states evenly over the signal range, with outputs numbered from 1. At most
        ''' MaximumLookupTableEntries states are used, and with one state or none the whole table is
        ''' reset.
        ''' </summary>
        Private Sub AssignMultiLevelTableValues()
            Dim value As Double = MaximumValueForSignalType
            Dim stateCount As Integer = Math.Min(EnumStatesHelper.GetStatesFromFormat(Me.ResourceFormat, Me.Project).Count, Me.MaximumLookupTableEntries)
            If stateCount > 1 Then
                For i As Integer = 0 To stateCount - 1
                    ' Uses floating-point division: three states on 0–10 V give X values 0, 5 and
                    ' 10 with Y values 1, 2 and 3.
                    Me.LookupTable.Value.Entries.Value(i).SetValues(CDbl((i / (stateCount - 1)) * value), i + 1)
                Next

                ' Entries past the state count become 0/0, which AdjustMultiLevelTableEntries
                ' reads as the end of the used entries.
                For i As Integer = stateCount To Me.LookupTable.Value.Entries.Value.Count - 1
                    Me.LookupTable.Value.Entries.Value(i).SetValues(0, 0)
                Next
            Else
                Me.LookupTable.Value.ResetValues()
            End If
        End Sub

        ''' <summary>
        ''' Counts the leading entries with a non-zero Y; since multi-level outputs start at 1, the
        ''' first 0 marks the end. Y values 1, 2, 3, 0… count as 3. If the format now has 4 states,
        ''' the table is spread again; otherwise it is kept.
        ''' </summary>
        Private Sub AdjustMultiLevelTableEntries()
            Dim stateCount As Integer = Math.Min(EnumStatesHelper.GetStatesFromFormat(Me.ResourceFormat, Me.Project).Count, Me.MaximumLookupTableEntries)
            Dim currentEntryCount As Integer = 0
            For i As Integer = 0 To Me.LookupTable.Value.Entries.Value.Count - 1
                If Me.LookupTable.Value.Entries.Value(i).YValue.Value = 0 Then
                    Exit For
                End If

                currentEntryCount += 1
            Next

            If stateCount <> currentEntryCount Then
                AssignMultiLevelTableValues()
            End If
        End Sub

        Private Sub AssignGenerateTrendLogValue()
            If Me.SignalInterpretation.Value = BacnetIPInputSignalInterpretation.Disconnected Then
                Me.GenerateTrendLogProperty.Value = False
            End If
        End Sub

        ''' <summary>
        ''' Keeps an existing trend log pointing at this object under the BACnet type that matches
        ''' the current interpretation. Nothing happens when no trend log exists.
        ''' </summary>
        Private Sub AssignTrendLogObjectTypeValue()
            Dim trendLogResource As BacnetIPTrendLogResource = GetTrendLogResource()

            If trendLogResource Is Nothing Then Return

            ChangeTrendLogResourceIndex(GetTrendLogResource())
            trendLogResource.Source.Value.ObjectType.Value = Me.ObjectType
            trendLogResource.Source.Value.ObjectType.Save()
        End Sub

        ''' <summary>
        ''' Matches the alarm kind to the object type: none for Disconnected, multi-state for
        ''' MultiLevel, binary for Digital and analog for the rest. An existing alarm of the right
        ''' kind is kept.
        ''' </summary>
        Private Sub AssignAlarmValue()
            Dim oldAlarm As BacnetIPAlarm = Me.AlarmProperty.Value

            Select Case Me.SignalInterpretation.Value
                Case BacnetIPInputSignalInterpretation.Disconnected
                    Me.AlarmProperty.Value = Nothing
                Case BacnetIPInputSignalInterpretation.MultiLevel
                    If Not (TypeOf Me.AlarmProperty.Value Is BacnetIPMultiStateAlarm) Then
                        Me.AlarmProperty.Value = New BacnetIPMultiStateAlarm
                    End If
                Case BacnetIPInputSignalInterpretation.Digital
                    If Not (TypeOf Me.AlarmProperty.Value Is BacnetIPBInaryAlarm) Then
                        Me.AlarmProperty.Value = New BacnetIPBInaryAlarm
                    End If
                Case Else
                    If Not (TypeOf Me.AlarmProperty.Value Is BacnetIPAnalogAlarm) Then
                        Me.AlarmProperty.Value = New BacnetIPAnalogAlarm
                    End If
            End Select

            ' When a new alarm replaced an old one, the old alarm's settings are copied into it
            ' through CopyTo; the back reference is moved by OnResourcePropertyChanged.
            If oldAlarm IsNot Nothing AndAlso Me.AlarmProperty.Value IsNot Nothing AndAlso Me.AlarmProperty.Value IsNot oldAlarm Then
                oldAlarm.CopyTo(Me.AlarmProperty.Value)
            End If
        End Sub
#End Region

#Region "Units & Ranges Updates"
        ''' <summary>
        ''' Output-side units and ranges: Offset, Minimum, Maximum, Default, CovIncrement, the table
        ''' Y values and the analog alarm limits.
        ''' </summary>
        Private Sub UpdateOutputUnitsAndRanges(ByVal action As ConfigurationAction)
            Using UpdateScope As IDisposable = [Shared].Properties.PropertyAttributeBatchUpdateScope.Acquire(Me)
                UpdateOffsetUnit(action)
                UpdateMinimumUnitAndRange(action)
                UpdateMaximumUnitAndRange(action)
                UpdateDefaultUnitAndRange(action)
                UpdateLookupTableYValuesUnitAndRange(action)
                UpdateAlarmUnitAndRange(action)
            End Using
        End Sub

        ''' <summary>
        ''' An offset is a temperature difference, so an absolute degree unit becomes its delta
        ''' unit: DegreesFahrenheit becomes DeltaDegreesFahrenheit. This applies only to TransTable
        ''' and Thermistor; other interpretations take the object unit directly.
        ''' </summary>
        Private Sub UpdateOffsetUnit(ByVal action As ConfigurationAction)
            Select Case action
                Case ConfigurationAction.Assign
                    Select Case Me.SignalInterpretation.Value
                        Case BacnetIPInputSignalInterpretation.TransTable, BacnetIPInputSignalInterpretation.Thermistor
                            If Me.ObjectUnit.Value = EngineeringUnits.DegreesCelsius Then
                                Me.Offset.SetBaseUnits(UnitsManager.GetUnit(EngineeringUnits.DeltaDegreesCelsius))
                            ElseIf Me.ObjectUnit.Value = EngineeringUnits.DegreesFahrenheit Then
                                Me.Offset.SetBaseUnits(UnitsManager.GetUnit(EngineeringUnits.DeltaDegreesFahrenheit))
                            ElseIf Me.ObjectUnit.Value = EngineeringUnits.DegreesKelvin Then
                                Me.Offset.SetBaseUnits(UnitsManager.GetUnit(EngineeringUnits.DeltaDegreesKelvin))
                            Else
                                Me.Offset.SetBaseUnits(UnitFromObject)
                            End If
                        Case Else
                            Me.Offset.SetBaseUnits(UnitFromObject)
                    End Select
                Case Else
                    Me.Offset.SetBaseUnits(Nothing)
            End Select
        End Sub

        ''' <summary>
        ''' On Assign, SetpointOffset limits Minimum to at most 0, and UpdateMaximumUnitAndRange
        ''' limits Maximum to at least 0. Every other interpretation has its range attribute
        ''' removed.
        ''' </summary>
        Private Sub UpdateMinimumUnitAndRange(ByVal action As ConfigurationAction)
            Using UpdateScope As PropertyAttributeBatchUpdateScope = [Shared].Properties.PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        Me.Minimum.SetBaseUnits(UnitFromObject)

                        If Me.SignalInterpretation.Value = BacnetIPInputSignalInterpretation.SetpointOffset Then
                            UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.Minimum, New RangeAttribute(Single.MinValue, 0))
                        Else
                            UpdateScope.BatchUpdater.QueuePropertyAttributeRemoval(Me.Minimum, Me.Minimum.GetAttribute(Of RangeAttribute))
                        End If
                    Case Else
                        Me.Minimum.SetBaseUnits(Nothing)
                        UpdateScope.BatchUpdater.QueuePropertyAttributeRemoval(Me.Minimum, Me.Minimum.GetAttribute(Of RangeAttribute))
                End Select
            End Using
        End Sub

        Private Sub UpdateMaximumUnitAndRange(ByVal action As ConfigurationAction)
            Using UpdateScope As PropertyAttributeBatchUpdateScope = [Shared].Properties.PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        Me.Maximum.SetBaseUnits(UnitFromObject)

                        If Me.SignalInterpretation.Value = BacnetIPInputSignalInterpretation.SetpointOffset Then
                            UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.Maximum, New RangeAttribute(0, Single.MaxValue))
                        Else
                            UpdateScope.BatchUpdater.QueuePropertyAttributeRemoval(Me.Maximum, Me.Maximum.GetAttribute(Of RangeAttribute))
                        End If
                    Case Else
                        Me.Maximum.SetBaseUnits(Nothing)
                        UpdateScope.BatchUpdater.QueuePropertyAttributeRemoval(Me.Maximum, Me.Maximum.GetAttribute(Of RangeAttribute))
                End Select
            End Using
        End Sub

        Private Sub UpdateDefaultUnitAndRange(ByVal action As ConfigurationAction)
            UpdateDefaultUnit(action)
            UpdateDefaultRange(action)
        End Sub

        ''' <summary>
        ''' Digital and MultiLevel defaults are state numbers, so Default and CovIncrement carry no
        ''' unit; otherwise both take the object unit.
        ''' </summary>
        Private Sub UpdateDefaultUnit(ByVal action As ConfigurationAction)
            Select Case action
                Case ConfigurationAction.Assign
                    Select Case Me.SignalInterpretation.Value
                        Case BacnetIPInputSignalInterpretation.Digital, BacnetIPInputSignalInterpretation.MultiLevel
                            Me.Default.SetBaseUnits(Nothing)
                            Me.CovIncrement.SetBaseUnits(Nothing)
                        Case Else
                            Me.Default.SetBaseUnits(UnitFromObject)
                            Me.CovIncrement.SetBaseUnits(UnitFromObject)
                    End Select
                Case Else
                    Me.Default.SetBaseUnits(Nothing)
                    Me.CovIncrement.SetBaseUnits(Nothing)
            End Select
        End Sub

        ''' <summary>
        ''' Hook for range rules on Default. It is empty here, so its many calls take effect only in
        ''' an overriding subclass.
        ''' </summary>
        Protected Overridable Sub UpdateDefaultRange(ByVal action As ConfigurationAction)
        End Sub

        ''' <summary>
        ''' The table's Y values take the object unit on Assign. For SetpointOffset, the first
        ''' entry's output is limited to at most 0 and the fourth entry's to at least 0, matching
        ''' the -4/0/0/+4 default.
        ''' </summary>
        Private Sub UpdateLookupTableYValuesUnitAndRange(ByVal action As ConfigurationAction)
            Using UpdateScope As PropertyAttributeBatchUpdateScope = [Shared].Properties.PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        Me.LookupTable.Value.SetYValuesUnit(UnitFromObject)

                        If Me.SignalInterpretation.Value = BacnetIPInputSignalInterpretation.SetpointOffset Then
                            UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.LookupTable.Value.Entries.Value(0).YValue, New RangeAttribute(Single.MinValue, 0))
                            UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.LookupTable.Value.Entries.Value(3).YValue, New RangeAttribute(0, Single.MaxValue))
                        Else
                            UpdateScope.BatchUpdater.QueuePropertyAttributeRemoval(Me.LookupTable.Value.Entries.Value(0).YValue, Me.LookupTable.Value.Entries.Value(0).YValue.GetAttribute(Of RangeAttribute))
                            UpdateScope.BatchUpdater.QueuePropertyAttributeRemoval(Me.LookupTable.Value.Entries.Value(3).YValue, Me.LookupTable.Value.Entries.Value(3).YValue.GetAttribute(Of RangeAttribute))
                        End If

                    Case Else
                        Me.LookupTable.Value.SetYValuesUnit(Nothing)
                        UpdateScope.BatchUpdater.QueuePropertyAttributeRemoval(Me.LookupTable.Value.Entries.Value(0).YValue, Me.LookupTable.Value.Entries.Value(0).YValue.GetAttribute(Of RangeAttribute))
                        UpdateScope.BatchUpdater.QueuePropertyAttributeRemoval(Me.LookupTable.Value.Entries.Value(3).YValue, Me.LookupTable.Value.Entries.Value(3).YValue.GetAttribute(Of RangeAttribute))
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' Only analog alarms have high and low limits and a dead band in the output unit;
        ''' multi-state and binary alarms are left alone.
        ''' </summary>
        Private Sub UpdateAlarmUnitAndRange(ByVal action As ConfigurationAction)
            Dim analogAlarm As BacnetIPAnalogAlarm = TryCast(Me.AlarmProperty.Value, BacnetIPAnalogAlarm)

            If analogAlarm IsNot Nothing Then
                Using UpdateScope As IDisposable = [Shared].Properties.PropertyAttributeBatchUpdateScope.Acquire(Me)
                    Select Case action
                        Case ConfigurationAction.Assign
                            analogAlarm.HighLimit.SetBaseUnits(UnitFromObject)
                            analogAlarm.LowLimit.SetBaseUnits(UnitFromObject)
                            analogAlarm.DeadBand.SetBaseUnits(UnitFromObject)
                        Case Else
                            analogAlarm.HighLimit.SetBaseUnits(Nothing)
                            analogAlarm.LowLimit.SetBaseUnits(Nothing)
                            analogAlarm.DeadBand.SetBaseUnits(Nothing)
                    End Select
                End Using
            End If
        End Sub

        ''' <summary>
        ''' The signal-side units and ranges of the signal offset, the limits and the table X values
        ''' all follow SignalType.
        ''' </summary>
        Private Sub UpdateSignalUnitsAndRanges(ByVal action As ConfigurationAction)
            Using UpdateScope As IDisposable = [Shared].Properties.PropertyAttributeBatchUpdateScope.Acquire(Me)
                UpdateSignalOffsetUnitAndRange(action)
                UpdateSignalLowLimitUnitAndRange(action)
                UpdateSignalHighLimitUnitAndRange(action)
                UpdateLookupTableXValuesUnitAndRange(action)
            End Using
        End Sub

        Private Sub UpdateSignalOffsetUnitAndRange(ByVal action As ConfigurationAction)
            Using UpdateScope As PropertyAttributeBatchUpdateScope = [Shared].Properties.PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        Me.SignalOffset.SetBaseUnits(Me.UnitForSignalType)
                        ' The offset may shift either way by up to full scale: ±10 V for
                        ' Voltage0To10Volts, or ±350000 Ω for Resistance.
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.SignalOffset, New RangeAttribute(-Me.MaximumValueForSignalType, Me.MaximumValueForSignalType))

                    Case Else
                        Me.SignalOffset.SetBaseUnits(Nothing)
                        UpdateScope.BatchUpdater.QueuePropertyAttributeRemoval(Me.SignalOffset, Me.SignalOffset.GetAttribute(Of RangeAttribute))
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' Both signal limits range from 0 to the full scale of the signal type, as the high-limit
        ''' method below also sets.
        ''' </summary>
        Private Sub UpdateSignalLowLimitUnitAndRange(ByVal action As ConfigurationAction)
            Using UpdateScope As PropertyAttributeBatchUpdateScope = [Shared].Properties.PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        Me.SignalLowLimit.SetBaseUnits(Me.UnitForSignalType)
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.SignalLowLimit, New RangeAttribute(0, Me.MaximumValueForSignalType))
                    Case Else
                        Me.SignalLowLimit.SetBaseUnits(Nothing)
                        UpdateScope.BatchUpdater.QueuePropertyAttributeRemoval(Me.SignalLowLimit, Me.SignalLowLimit.GetAttribute(Of RangeAttribute))
                End Select
            End Using
        End Sub

        Private Sub UpdateSignalHighLimitUnitAndRange(ByVal action As ConfigurationAction)
            Using UpdateScope As PropertyAttributeBatchUpdateScope = [Shared].Properties.PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        Me.SignalHighLimit.SetBaseUnits(Me.UnitForSignalType)
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.SignalHighLimit, New RangeAttribute(0, Me.MaximumValueForSignalType))
                    Case Else
                        Me.SignalHighLimit.SetBaseUnits(Nothing)
                        UpdateScope.BatchUpdater.QueuePropertyAttributeRemoval(Me.SignalHighLimit, Me.SignalHighLimit.GetAttribute(Of RangeAttribute))
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' Every table entry's X value, used or not, gets the signal unit and a 0..full-scale
        ''' range.
        ''' </summary>
        Private Sub UpdateLookupTableXValuesUnitAndRange(ByVal action As ConfigurationAction)
            Using UpdateScope As PropertyAttributeBatchUpdateScope = [Shared].Properties.PropertyAttributeBatchUpdateScope.Acquire(Me)
                For Each entry As BacnetIPLookupTableEntry In Me.LookupTable.Value.Entries.Value
                    Select Case action
                        Case ConfigurationAction.Assign
                            entry.XValue.SetBaseUnits(Me.UnitForSignalType)
                            UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(entry.XValue, New RangeAttribute(0, Me.MaximumValueForSignalType))
                        Case Else
                            entry.XValue.SetBaseUnits(Nothing)
                            UpdateScope.BatchUpdater.QueuePropertyAttributeRemoval(entry.XValue, entry.XValue.GetAttribute(Of RangeAttribute))
                    End Select
                Next
            End Using
        End Sub
#End Region

#Region "Property Attributes"
        ''' <summary>
        ''' Queues operational-state attributes for each configurable property in one scope. On
        ''' Reset most become non-operational, and the BACnet-facing ones become Forbidden. On
        ''' Assign each follows the interpretation list in its own method.
        ''' </summary>
        Private Sub UpdateOperationalStates(ByVal action As ConfigurationAction)
            Using UpdateScope As PropertyAttributeBatchUpdateScope = [Shared].Properties.PropertyAttributeBatchUpdateScope.Acquire(Me)
                UpdateObjectTypeAndInstanceOperationalState(action)
                UpdateBroadcastModeOperationalState(action)
                UpdateCovMinSendTimeOperationalState(action)
                UpateCovPeriodOperationalState(action)
                UpateCovIncrementOperationalState(action)
                UpdateObjectUnitOperationalState(action)
                UpdateSignalTypeOperationalState(action)
                UpdateReverseActionOperationalState(action)
                UpdateUseFilterOperationalState(action)
                UpdateUseOverrideOperationalState(action)
                UpdateCheckOutOfRangeOperationalState(action)
                UpdateCheckSignalFaultOperationalState(action)
                UpdateUseBezierInterpolationOperationalState(action)
                UpdateSignalOffsetOperationalState(action)
                UpdateSignalLowLimitOperationalState(action)
                UpdateSignalHighLimitOperationalState(action)
                UpdateOffsetOperationalState(action)
                UpdateMinimumOperationalState(action)
                UpdateMaximumOperationalState(action)
                UpdateDefaultOperationalState(action)
                UpdateLookupTableOperationalState(action)
                UpdateThermistorTypeOperationalState(action)
                UpdateAlarmOperationalState(action)
                UpdateGenerateTrendLogOperationalState(action)
                UpdateTagsOperationalState(action)

                ' Sits outside any Select on action, so it is queued on Reset too:
                ' PersistBinaryStats is operational only for Digital.
                UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.PersistBinaryStats, New [Shared].Properties.OperationalAttribute(Me.SignalInterpretation.Value = BacnetIPInputSignalInterpretation.Digital))
            End Using
        End Sub

        ''' <summary>
        ''' BroadcastMode, the object type and instance, the COV timings, the alarm, the trend log
        ''' and the tags are operational for any interpretation other than Disconnected. Reset marks
        ''' the BACnet-facing ones Forbidden rather than merely non-operational.
        ''' </summary>
        Private Sub UpdateBroadcastModeOperationalState(ByVal action As ConfigurationAction)
            Using UpdateScope As PropertyAttributeBatchUpdateScope = [Shared].Properties.PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.BroadcastMode, New [Shared].Properties.OperationalAttribute(Me.SignalInterpretation.Value <> BacnetIPInputSignalInterpretation.Disconnected))
                    Case Else
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.BroadcastMode, New [Shared].Properties.OperationalAttribute(False, PropertyOperationState.Forbidden))
                End Select
            End Using
        End Sub

        Private Sub UpdateObjectTypeAndInstanceOperationalState(ByVal action As ConfigurationAction)
            Using UpdateScope As PropertyAttributeBatchUpdateScope = [Shared].Properties.PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.BacnetObjectTypeProperty, New [Shared].Properties.OperationalAttribute(Me.SignalInterpretation.Value <> BacnetIPInputSignalInterpretation.Disconnected))
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.BacnetObjectInstanceProperty, New [Shared].Properties.OperationalAttribute(Me.SignalInterpretation.Value <> BacnetIPInputSignalInterpretation.Disconnected))
                    Case Else
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.BacnetObjectTypeProperty, New [Shared].Properties.OperationalAttribute(False, PropertyOperationState.Forbidden))
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.BacnetObjectInstanceProperty, New [Shared].Properties.OperationalAttribute(False, PropertyOperationState.Forbidden))
                End Select
            End Using
        End Sub

        Private Sub UpdateCovMinSendTimeOperationalState(ByVal action As ConfigurationAction)
            Using UpdateScope As PropertyAttributeBatchUpdateScope = [Shared].Properties.PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.CovMinSendTime, New [Shared].Properties.OperationalAttribute(Me.SignalInterpretation.Value <> BacnetIPInputSignalInterpretation.Disconnected))
                    Case Else
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.CovMinSendTime, New [Shared].Properties.OperationalAttribute(False, PropertyOperationState.Forbidden))
                End Select
            End Using
        End Sub

        Private Sub UpateCovPeriodOperationalState(ByVal action As ConfigurationAction)
            Using UpdateScope As PropertyAttributeBatchUpdateScope = [Shared].Properties.PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.CovPeriod, New [Shared].Properties.OperationalAttribute(Me.SignalInterpretation.Value <> BacnetIPInputSignalInterpretation.Disconnected))
                    Case Else
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.CovPeriod, New [Shared].Properties.OperationalAttribute(False, PropertyOperationState.Forbidden))
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' The COV increment applies only to Linear, Thermistor, SetpointOffset and TransTable.
        ''' </summary>
        Private Sub UpateCovIncrementOperationalState(ByVal action As ConfigurationAction)
            Using UpdateScope As PropertyAttributeBatchUpdateScope = [Shared].Properties.PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        Dim supportedInterpretations As List(Of BacnetIPInputSignalInterpretation) = New List(Of BacnetIPInputSignalInterpretation)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.Linear)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.Thermistor)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.SetpointOffset)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.TransTable)
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.CovIncrement, New [Shared].Properties.OperationalAttribute(supportedInterpretations.Contains(Me.SignalInterpretation.Value)))
                    Case Else
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.CovIncrement, New [Shared].Properties.OperationalAttribute(False, PropertyOperationState.Forbidden))
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' The object unit is editable for the same four interpretations. Digital, MultiLevel and
        ''' Pulse get NoUnits in the interpretation cascade and cannot change it.
        ''' </summary>
        Private Sub UpdateObjectUnitOperationalState(ByVal action As ConfigurationAction)
            Using UpdateScope As PropertyAttributeBatchUpdateScope = [Shared].Properties.PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        Dim supportedInterpretations As List(Of BacnetIPInputSignalInterpretation) = New List(Of BacnetIPInputSignalInterpretation)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.Linear)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.Thermistor)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.SetpointOffset)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.TransTable)
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.ObjectUnit, New [Shared].Properties.OperationalAttribute(supportedInterpretations.Contains(Me.SignalInterpretation.Value)))
                    Case Else
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.ObjectUnit, New [Shared].Properties.OperationalAttribute(False))
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' Only Linear, MultiLevel and TransTable let the user pick a signal type;
        ''' AssignSignalTypeValue sets it for the others.
        ''' </summary>
        Private Sub UpdateSignalTypeOperationalState(ByVal action As ConfigurationAction)
            Using UpdateScope As PropertyAttributeBatchUpdateScope = [Shared].Properties.PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        Dim supportedInterpretations As List(Of BacnetIPInputSignalInterpretation) = New List(Of BacnetIPInputSignalInterpretation)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.Linear)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.MultiLevel)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.TransTable)
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.SignalType, New [Shared].Properties.OperationalAttribute(supportedInterpretations.Contains(Me.SignalInterpretation.Value)))
                    Case Else
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.SignalType, New [Shared].Properties.OperationalAttribute(False))
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' Reverse action is offered only for Digital.
        ''' </summary>
        Private Sub UpdateReverseActionOperationalState(ByVal action As ConfigurationAction)
            Using UpdateScope As PropertyAttributeBatchUpdateScope = [Shared].Properties.PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        Dim supportedInterpretations As List(Of BacnetIPInputSignalInterpretation) = New List(Of BacnetIPInputSignalInterpretation)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.Digital)
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.ReverseAction, New [Shared].Properties.OperationalAttribute(supportedInterpretations.Contains(Me.SignalInterpretation.Value)))
                    Case Else
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.ReverseAction, New [Shared].Properties.OperationalAttribute(False))
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' Filtering is offered for Linear, Thermistor and TransTable, and override only for
        ''' Thermistor and TransTable below.
        ''' </summary>
        Private Sub UpdateUseFilterOperationalState(ByVal action As ConfigurationAction)
            Using UpdateScope As PropertyAttributeBatchUpdateScope = [Shared].Properties.PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        Dim supportedInterpretations As List(Of BacnetIPInputSignalInterpretation) = New List(Of BacnetIPInputSignalInterpretation)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.Linear)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.Thermistor)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.TransTable)
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.UseFilter, New [Shared].Properties.OperationalAttribute(supportedInterpretations.Contains(Me.SignalInterpretation.Value)))
                    Case Else
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.UseFilter, New [Shared].Properties.OperationalAttribute(False))
                End Select
            End Using
        End Sub

        Private Sub UpdateUseOverrideOperationalState(ByVal action As ConfigurationAction)
            Using UpdateScope As PropertyAttributeBatchUpdateScope = [Shared].Properties.PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        Dim supportedInterpretations As List(Of BacnetIPInputSignalInterpretation) = New List(Of BacnetIPInputSignalInterpretation)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.Thermistor)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.TransTable)
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.UseOverride, New [Shared].Properties.OperationalAttribute(supportedInterpretations.Contains(Me.SignalInterpretation.Value)))
                    Case Else
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.UseOverride, New [Shared].Properties.OperationalAttribute(False))
                End Select
            End Using
        End Sub

        Private Sub UpdateCheckOutOfRangeOperationalState(ByVal action As ConfigurationAction)
            Using UpdateScope As PropertyAttributeBatchUpdateScope = [Shared].Properties.PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        Dim supportedInterpretations As List(Of BacnetIPInputSignalInterpretation) = New List(Of BacnetIPInputSignalInterpretation)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.Linear)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.Thermistor)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.SetpointOffset)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.TransTable)
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.CheckOutOfRange, New [Shared].Properties.OperationalAttribute(supportedInterpretations.Contains(Me.SignalInterpretation.Value)))
                    Case Else
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.CheckOutOfRange, New [Shared].Properties.OperationalAttribute(False))
                End Select
            End Using
        End Sub

        Private Sub UpdateCheckSignalFaultOperationalState(ByVal action As ConfigurationAction)
            Using UpdateScope As PropertyAttributeBatchUpdateScope = [Shared].Properties.PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        Dim supportedInterpretations As List(Of BacnetIPInputSignalInterpretation) = New List(Of BacnetIPInputSignalInterpretation)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.Linear)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.MultiLevel)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.SetpointOffset)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.TransTable)
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.CheckSignalFault, New [Shared].Properties.OperationalAttribute(supportedInterpretations.Contains(Me.SignalInterpretation.Value)))
                    Case Else
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.CheckSignalFault, New [Shared].Properties.OperationalAttribute(False))
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' Bezier smoothing is offered only for TransTable, although the Thermistor branch of the
        ''' interpretation cascade sets it to True.
        ''' </summary>
        Private Sub UpdateUseBezierInterpolationOperationalState(ByVal action As ConfigurationAction)
            Using UpdateScope As PropertyAttributeBatchUpdateScope = [Shared].Properties.PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        Dim supportedInterpretations As List(Of BacnetIPInputSignalInterpretation) = New List(Of BacnetIPInputSignalInterpretation)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.TransTable)
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.UseBezierInterpolation, New [Shared].Properties.OperationalAttribute(supportedInterpretations.Contains(Me.SignalInterpretation.Value)))
                    Case Else
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.UseBezierInterpolation, New [Shared].Properties.OperationalAttribute(False))
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' The signal offset, like the output Offset further down, is editable only for TransTable
        ''' and Thermistor.
        ''' </summary>
        Private Sub UpdateSignalOffsetOperationalState(ByVal action As ConfigurationAction)
            Using UpdateScope As PropertyAttributeBatchUpdateScope = [Shared].Properties.PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        Dim supportedInterpretations As List(Of BacnetIPInputSignalInterpretation) = New List(Of BacnetIPInputSignalInterpretation)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.TransTable)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.Thermistor)
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.SignalOffset, New [Shared].Properties.OperationalAttribute(supportedInterpretations.Contains(Me.SignalInterpretation.Value)))
                    Case Else
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.SignalOffset, New [Shared].Properties.OperationalAttribute(False))
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' Signal limits have three states. They are non-operational for interpretations outside
        ''' the list, Forbidden while CheckSignalFault is off (the values are then derived), and
        ''' editable while it is on. Thermistor is not listed, so its limits stay non-operational
        ''' even though its values are derived.
        ''' </summary>
        Private Sub UpdateSignalLowLimitOperationalState(ByVal action As ConfigurationAction)
            Using UpdateScope As PropertyAttributeBatchUpdateScope = [Shared].Properties.PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        Dim supportedInterpretations As List(Of BacnetIPInputSignalInterpretation) = New List(Of BacnetIPInputSignalInterpretation)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.Linear)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.MultiLevel)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.SetpointOffset)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.TransTable)
                        If supportedInterpretations.Contains(Me.SignalInterpretation.Value) Then
                            If Me.CheckSignalFault.Value Then
                                UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.SignalLowLimit, New [Shared].Properties.OperationalAttribute(True))
                            Else
                                UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.SignalLowLimit, New [Shared].Properties.OperationalAttribute(False, PropertyOperationState.Forbidden))
                            End If
                        Else
                            UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.SignalLowLimit, New [Shared].Properties.OperationalAttribute(False))
                        End If
                    Case Else
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.SignalLowLimit, New [Shared].Properties.OperationalAttribute(False))
                End Select
            End Using
        End Sub

        Private Sub UpdateSignalHighLimitOperationalState(ByVal action As ConfigurationAction)
            Using UpdateScope As PropertyAttributeBatchUpdateScope = [Shared].Properties.PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        Dim supportedInterpretations As List(Of BacnetIPInputSignalInterpretation) = New List(Of BacnetIPInputSignalInterpretation)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.Linear)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.MultiLevel)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.SetpointOffset)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.TransTable)
                        If supportedInterpretations.Contains(Me.SignalInterpretation.Value) Then
                            If Me.CheckSignalFault.Value Then
                                UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.SignalHighLimit, New [Shared].Properties.OperationalAttribute(True))
                            Else
                                UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.SignalHighLimit, New [Shared].Properties.OperationalAttribute(False, PropertyOperationState.Forbidden))
                            End If
                        Else
                            UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.SignalHighLimit, New [Shared].Properties.OperationalAttribute(False))
                        End If
                    Case Else
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.SignalHighLimit, New [Shared].Properties.OperationalAttribute(False))
                End Select
            End Using
        End Sub

        Private Sub UpdateOffsetOperationalState(ByVal action As ConfigurationAction)
            Using UpdateScope As PropertyAttributeBatchUpdateScope = [Shared].Properties.PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        Dim supportedInterpretations As List(Of BacnetIPInputSignalInterpretation) = New List(Of BacnetIPInputSignalInterpretation)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.TransTable)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.Thermistor)
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.Offset, New [Shared].Properties.OperationalAttribute(supportedInterpretations.Contains(Me.SignalInterpretation.Value)))
                    Case Else
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.Offset, New [Shared].Properties.OperationalAttribute(False))
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' Pulse exposes Minimum for editing because its table is built from it. For the other
        ''' listed interpretations Minimum is editable only with CheckOutOfRange on, and Forbidden
        ''' while it follows the table. Maximum follows the same rules.
        ''' </summary>
        Private Sub UpdateMinimumOperationalState(ByVal action As ConfigurationAction)
            Using UpdateScope As PropertyAttributeBatchUpdateScope = [Shared].Properties.PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        Dim supportedInterpretations As List(Of BacnetIPInputSignalInterpretation) = New List(Of BacnetIPInputSignalInterpretation)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.Linear)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.Pulse)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.Thermistor)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.SetpointOffset)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.TransTable)
                        If supportedInterpretations.Contains(Me.SignalInterpretation.Value) Then
                            If Me.SignalInterpretation.Value = BacnetIPInputSignalInterpretation.Pulse Then
                                UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.Minimum, New [Shared].Properties.OperationalAttribute(True))
                            ElseIf Me.CheckOutOfRange.Value Then
                                UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.Minimum, New [Shared].Properties.OperationalAttribute(True))
                            Else
                                UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.Minimum, New [Shared].Properties.OperationalAttribute(False, PropertyOperationState.Forbidden))
                            End If
                        Else
                            UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.Minimum, New [Shared].Properties.OperationalAttribute(False))
                        End If
                    Case Else
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.Minimum, New [Shared].Properties.OperationalAttribute(False))
                End Select
            End Using
        End Sub

        Private Sub UpdateMaximumOperationalState(ByVal action As ConfigurationAction)
            Using UpdateScope As PropertyAttributeBatchUpdateScope = [Shared].Properties.PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        Dim supportedInterpretations As List(Of BacnetIPInputSignalInterpretation) = New List(Of BacnetIPInputSignalInterpretation)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.Linear)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.Pulse)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.Thermistor)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.SetpointOffset)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.TransTable)
                        If supportedInterpretations.Contains(Me.SignalInterpretation.Value) Then
                            If Me.SignalInterpretation.Value = BacnetIPInputSignalInterpretation.Pulse Then
                                UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.Maximum, New [Shared].Properties.OperationalAttribute(True))
                            ElseIf Me.CheckOutOfRange.Value Then
                                UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.Maximum, New [Shared].Properties.OperationalAttribute(True))
                            Else
                                UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.Maximum, New [Shared].Properties.OperationalAttribute(False, PropertyOperationState.Forbidden))
                            End If
                        Else
                            UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.Maximum, New [Shared].Properties.OperationalAttribute(False))
                        End If
                    Case Else
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.Maximum, New [Shared].Properties.OperationalAttribute(False))
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' Pulse and Disconnected are not in the list, so their Default is not editable.
        ''' </summary>
        Private Sub UpdateDefaultOperationalState(ByVal action As ConfigurationAction)
            Using UpdateScope As PropertyAttributeBatchUpdateScope = [Shared].Properties.PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        Dim supportedInterpretations As List(Of BacnetIPInputSignalInterpretation) = New List(Of BacnetIPInputSignalInterpretation)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.Digital)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.Linear)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.MultiLevel)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.Thermistor)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.SetpointOffset)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.TransTable)
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.Default, New [Shared].Properties.OperationalAttribute(supportedInterpretations.Contains(Me.SignalInterpretation.Value)))
                    Case Else
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.Default, New [Shared].Properties.OperationalAttribute(False))
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' Entries whose index is below the count for the interpretation are editable. The count is
        ''' 2 for Digital, Linear and Pulse, 4 for SetpointOffset, the format's state count for
        ''' MultiLevel, 32 for TransTable and Thermistor, and 0 otherwise. For example, MultiLevel
        ''' with 5 states opens entries 0 to 4.
        ''' </summary>
        Private Sub UpdateLookupTableOperationalState(ByVal action As ConfigurationAction)
            Using UpdateScope As PropertyAttributeBatchUpdateScope = [Shared].Properties.PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        Dim entryCount As Integer = 0

                        Select Case Me.SignalInterpretation.Value
                            Case BacnetIPInputSignalInterpretation.Digital, BacnetIPInputSignalInterpretation.Linear, BacnetIPInputSignalInterpretation.Pulse
                                entryCount = 2
                            Case BacnetIPInputSignalInterpretation.SetpointOffset
                                entryCount = 4
                            Case BacnetIPInputSignalInterpretation.MultiLevel
                                entryCount = EnumStatesHelper.GetStatesFromFormat(Me.ResourceFormat, Me.Project).Count
                            Case BacnetIPInputSignalInterpretation.TransTable, BacnetIPInputSignalInterpretation.Thermistor
                                entryCount = BacnetIPHardwareInputResource.MaximumLookupTableEntries
                        End Select

                        Dim index As Integer = 0
                        For Each entry As BacnetIPLookupTableEntry In Me.LookupTable.Value.Entries.Value
                            UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(entry.XValue, New [Shared].Properties.OperationalAttribute(index < entryCount))
                            UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(entry.YValue, New [Shared].Properties.OperationalAttribute(index < entryCount))
                            index += 1
                        Next
                        ' The Digital table as a whole is Frozen even though its two entries are
                        ' operational. For the others, a count of 0 makes the table
                        ' non-operational.
                        Select Case Me.SignalInterpretation.Value
                            Case BacnetIPInputSignalInterpretation.Digital
                                UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.LookupTable, New [Shared].Properties.OperationalAttribute(False, PropertyOperationState.Frozen))
                            Case Else
                                UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.LookupTable, New [Shared].Properties.OperationalAttribute(entryCount <> 0))
                        End Select
                    Case Else
                        For Each entry As BacnetIPLookupTableEntry In Me.LookupTable.Value.Entries.Value
                            UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(entry.XValue, New [Shared].Properties.OperationalAttribute(False))
                            UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(entry.YValue, New [Shared].Properties.OperationalAttribute(False))
                        Next
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.LookupTable, New [Shared].Properties.OperationalAttribute(False))
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' The thermistor type is editable only for Thermistor.
        ''' </summary>
        Private Sub UpdateThermistorTypeOperationalState(ByVal action As ConfigurationAction)
            Using UpdateScope As PropertyAttributeBatchUpdateScope = [Shared].Properties.PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        Dim supportedInterpretations As List(Of BacnetIPInputSignalInterpretation) = New List(Of BacnetIPInputSignalInterpretation)
                        supportedInterpretations.Add(BacnetIPInputSignalInterpretation.Thermistor)
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.ThermistorType, New [Shared].Properties.OperationalAttribute(supportedInterpretations.Contains(Me.SignalInterpretation.Value)))
                    Case Else
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.ThermistorType, New [Shared].Properties.OperationalAttribute(False))
                End Select
            End Using
        End Sub

        Private Sub UpdateAlarmOperationalState(ByVal action As ConfigurationAction)
            Using UpdateScope As PropertyAttributeBatchUpdateScope = [Shared].Properties.PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.AlarmProperty, New [Shared].Properties.OperationalAttribute(Me.SignalInterpretation.Value <> BacnetIPInputSignalInterpretation.Disconnected))
                    Case Else
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.AlarmProperty, New [Shared].Properties.OperationalAttribute(False))
                End Select
            End Using
        End Sub

        Private Sub UpdateGenerateTrendLogOperationalState(ByVal action As ConfigurationAction)
            Using UpdateScope As PropertyAttributeBatchUpdateScope = [Shared].Properties.PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.GenerateTrendLogProperty, New [Shared].Properties.OperationalAttribute(Me.SignalInterpretation.Value <> BacnetIPInputSignalInterpretation.Disconnected))
                    Case Else
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.GenerateTrendLogProperty, New [Shared].Properties.OperationalAttribute(False))
                End Select
            End Using
        End Sub

        Private Sub UpdateTagsOperationalState(ByVal action As ConfigurationAction)
            Using UpdateScope As PropertyAttributeBatchUpdateScope = [Shared].Properties.PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.Tags, New [Shared].Properties.OperationalAttribute(Me.SignalInterpretation.Value <> BacnetIPInputSignalInterpretation.Disconnected))
                    Case Else
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.Tags, New [Shared].Properties.OperationalAttribute(False))
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' Only the Default property has an interpretation-dependent enum provider.
        ''' </summary>
        Private Sub UpdateCustomEnumProviders(ByVal action As ConfigurationAction)
            Using UpdateScope As IDisposable = [Shared].Properties.PropertyAttributeBatchUpdateScope.Acquire(Me)
                UpdateDefaultCustomEnumProvider(action)
            End Using
        End Sub

        ''' <summary>
        ''' First removes any provider this method added before, recognised by the
        ''' OnQueryDefaultValueMembersFor prefix. On Assign it then adds one for Digital or
        ''' MultiLevel, so any other interpretation leaves Default as a plain number. The method
        ''' names given must match the query functions further down.
        ''' </summary>
        Private Sub UpdateDefaultCustomEnumProvider(ByVal action As ConfigurationAction)
            Using UpdateScope As PropertyAttributeBatchUpdateScope = [Shared].Properties.PropertyAttributeBatchUpdateScope.Acquire(Me)
                ' The attribute list is read before the removals are queued, so the loop does not
                ' change the collection it walks.
                Dim attributes As List(Of CustomEnumProviderAttribute) = Me.Default.GetAttributes(Of CustomEnumProviderAttribute)(False)
                For Each attribute As CustomEnumProviderAttribute In attributes
                    If attribute.MethodName.StartsWith("OnQueryDefaultValueMembersFor") Then
                        UpdateScope.BatchUpdater.QueuePropertyAttributeRemoval(Me.Default, attribute)
                    End If
                Next
                Select Case action
                    Case ConfigurationAction.Assign
                        Select Case Me.SignalInterpretation.Value
                            Case BacnetIPInputSignalInterpretation.Digital
                                UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.Default, New CustomEnumProviderAttribute("OnQueryDefaultValueMembersForDigital", False, True))
                            Case BacnetIPInputSignalInterpretation.MultiLevel
                                UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.Default, New CustomEnumProviderAttribute("OnQueryDefaultValueMembersForMultiLevel", False, False))
                        End Select
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' Signal-side precision of 4 decimals for the voltage and current types and 0 otherwise,
        ''' applied to the signal offset, the limits and every table X value.
        ''' </summary>
        Private Sub UpdateSignalPrecisions(ByVal action As ConfigurationAction)
            Using UpdateScope As IDisposable = [Shared].Properties.PropertyAttributeBatchUpdateScope.Acquire(Me)
                UpdateSignalOffsetPrecision(action)
                UpdateSignalLowLimitPrecision(action)
                UpdateSignalHighLimitPrecision(action)
                UpdateLookupTableXValuesPrecision(action)
            End Using
        End Sub

        Private Sub UpdateSignalOffsetPrecision(ByVal action As ConfigurationAction)
            Using UpdateScope As PropertyAttributeBatchUpdateScope = [Shared].Properties.PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.SignalOffset, New NumericPrecisionAttribute(Me.NumericPrecisionForSignalType))
                    Case Else
                        UpdateScope.BatchUpdater.QueuePropertyAttributeRemoval(Me.SignalOffset, Me.SignalOffset.GetAttribute(Of NumericPrecisionAttribute))
                End Select
            End Using
        End Sub

        Private Sub UpdateSignalLowLimitPrecision(ByVal action As ConfigurationAction)
            Using UpdateScope As PropertyAttributeBatchUpdateScope = [Shared].Properties.PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.SignalLowLimit, New NumericPrecisionAttribute(Me.NumericPrecisionForSignalType))
                    Case Else
                        UpdateScope.BatchUpdater.QueuePropertyAttributeRemoval(Me.SignalLowLimit, Me.SignalLowLimit.GetAttribute(Of NumericPrecisionAttribute))
                End Select
            End Using
        End Sub

        Private Sub UpdateSignalHighLimitPrecision(ByVal action As ConfigurationAction)
            Using UpdateScope As PropertyAttributeBatchUpdateScope = [Shared].Properties.PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(Me.SignalHighLimit, New NumericPrecisionAttribute(Me.NumericPrecisionForSignalType))
                    Case Else
                        UpdateScope.BatchUpdater.QueuePropertyAttributeRemoval(Me.SignalHighLimit, Me.SignalHighLimit.GetAttribute(Of NumericPrecisionAttribute))
                End Select
            End Using
        End Sub

        Private Sub UpdateLookupTableXValuesPrecision(ByVal action As ConfigurationAction)
            Using UpdateScope As PropertyAttributeBatchUpdateScope = [Shared].Properties.PropertyAttributeBatchUpdateScope.Acquire(Me)
                For Each entry As BacnetIPLookupTableEntry In Me.LookupTable.Value.Entries.Value
                    Select Case action
                        Case ConfigurationAction.Assign
                            UpdateScope.BatchUpdater.QueuePropertyAttributeAddition(entry.XValue, New NumericPrecisionAttribute(Me.NumericPrecisionForSignalType))
                        Case Else
                            UpdateScope.BatchUpdater.QueuePropertyAttributeRemoval(entry.XValue, entry.XValue.GetAttribute(Of NumericPrecisionAttribute))
                    End Select
                Next
            End Using
        End Sub
#End Region
#End Region

        ''' <summary>
        ''' Sets how a state format maps stored values to states. MultiLevel uses member numbers,
        ''' matching the outputs 1, 2, 3… of its table, and Digital with an EnumFormat uses the
        ''' member index (0/1). Everything else uses the member value, including a BooleanFormat
        ''' under Digital. Formats of other types are left alone.
        ''' </summary>
        Private Sub AssignResourceFormatLookupMethod()
            Select Case True
                Case TypeOf Me.ResourceFormat Is BooleanFormat
                    Dim lookupMethod As EnumLookupMethod = EnumLookupMethod.ByMemberValue
                    If Me.SignalInterpretation.Value = BacnetIPInputSignalInterpretation.MultiLevel Then
                        lookupMethod = EnumLookupMethod.ByMemberNumber
                    End If

                    CType(Me.ResourceFormat, BooleanFormat).LookupMethod = lookupMethod
                Case TypeOf Me.ResourceFormat Is EnumFormat
                    Dim lookupMethod As EnumLookupMethod = EnumLookupMethod.ByMemberValue
                    If Me.SignalInterpretation.Value = BacnetIPInputSignalInterpretation.MultiLevel Then
                        lookupMethod = EnumLookupMethod.ByMemberNumber
                    End If

                    If Me.SignalInterpretation.Value = BacnetIPInputSignalInterpretation.Digital Then
                        lookupMethod = EnumLookupMethod.ByMemberIndex
                    End If

                    CType(Me.ResourceFormat, EnumFormat).LookupMethod = lookupMethod
            End Select
        End Sub

#Region "Property Attribute Events"
        ''' <summary>
        ''' Editor choices for ThermistorType: each known thermistor whose requirements the device
        ''' platform supports, as id/name pairs.
        ''' </summary>
        Protected Function OnQueryThermistorTypeMembers(ByVal prop As ObjectProperty) As List(Of PropertyEnumMember)
            Dim members As List(Of PropertyEnumMember) = New List(Of PropertyEnumMember)
            For Each thermistor As ThermistorInfo In ThermistorManager.Thermistors
                If Me.DevicePlatform.SupportsRequirements(thermistor.Requirements) Then
                    members.Add(New PropertyEnumMember(thermistor.ID, thermistor.Name))
                End If
            Next

            Return members
        End Function

        ''' <summary>
        ''' Returns at most two members, with values 0 and 1, labelled from the format's states,
        ''' with "Inactive"/"Active" passed as the default names. If fewer states come back, fewer
        ''' members are returned.
        ''' </summary>
        Protected Function OnQueryDefaultValueMembersForDigital(ByVal prop As ObjectProperty) As List(Of PropertyEnumMember)
            Dim members As List(Of PropertyEnumMember) = New List(Of PropertyEnumMember)
            Dim states As List(Of String) = EnumStatesHelper.GetStatesFromFormat(Me.ResourceFormat, Me.Project,
                                                                            New String() {"Inactive", "Active"})
            For i As Integer = 0 To 1
                If i >= states.Count Then
                    Exit For
                End If
                Dim state As String = states(i)
                members.Add(New PropertyEnumMember(i, state))
            Next
            Return members
        End Function

        ''' <summary>
        ''' One member per state, numbered from 1 to match the Y outputs of
        ''' AssignMultiLevelTableValues.
        ''' </summary>
        Protected Function OnQueryDefaultValueMembersForMultiLevel(ByVal prop As ObjectProperty) As List(Of PropertyEnumMember)
            Dim members As List(Of PropertyEnumMember) = New List(Of PropertyEnumMember)
            Dim value As Integer = 1
            For Each state As String In EnumStatesHelper.GetStatesFromFormat(Me.ResourceFormat, Me.Project)
                members.Add(New PropertyEnumMember(value, state))
                value += 1
            Next
            Return members
        End Function

        ''' <summary>
        ''' Offers the interpretations that the input definition supports, or every enum value when
        ''' no definition is found.
        ''' </summary>
        Protected Function OnQuerySupportedSignalInterpretations() As List(Of PropertyEnumMember)
            Dim members As List(Of PropertyEnumMember) = New List(Of PropertyEnumMember)
            Dim inputDefinition As BacnetIPIOHardwareInputInfo = Me.GetInputDefinition()
            If inputDefinition IsNot Nothing Then
                For Each signalInterpretation As BacnetIPInputSignalInterpretation In inputDefinition.SupportedSignalInterpretations
                    members.Add(New PropertyEnumMember(signalInterpretation, EnumTools.GetEnumMemberDescription(GetType(BacnetIPInputSignalInterpretation), signalInterpretation)))
                Next
            Else
                For Each signalInterpretation As BacnetIPInputSignalInterpretation In [Enum].GetValues(GetType(BacnetIPInputSignalInterpretation))
                    members.Add(New PropertyEnumMember(signalInterpretation, EnumTools.GetEnumMemberDescription(GetType(BacnetIPInputSignalInterpretation), signalInterpretation)))
                Next
            End If
            Return members
        End Function

        ''' <summary>
        ''' Offers the signal types listed in the definition, with descriptions from the cached
        ''' SignalTypesInfo; without a definition, every type is offered.
        ''' </summary>
        Protected Function OnQuerySupportedSignalType() As List(Of PropertyEnumMember)
            Dim members As List(Of PropertyEnumMember) = New List(Of PropertyEnumMember)
            Dim inputDefinition As BacnetIPIOHardwareInputInfo = Me.GetInputDefinition()

            For Each e As KeyValuePair(Of BacnetIPInputSignalType, String) In GetSignalTypesInfo(If(inputDefinition IsNot Nothing, inputDefinition.SupportedSignalTypes, Nothing))
                members.Add(New PropertyEnumMember(e.Key, e.Value))
            Next
            Return members
        End Function

        ''' <summary>
        ''' Filters the cached description map; passing Nothing means no filter.
        ''' </summary>
        Private Function GetSignalTypesInfo(ByVal signalTypes As IEnumerable(Of BacnetIPInputSignalType)) As Dictionary(Of BacnetIPInputSignalType, String)
            Dim signalTypesInfo As Dictionary(Of BacnetIPInputSignalType, String) = New Dictionary(Of BacnetIPInputSignalType, String)
            For Each e As KeyValuePair(Of BacnetIPInputSignalType, String) In Me.SignalTypesInfo
                If signalTypes Is Nothing OrElse signalTypes.Contains(e.Key) Then
                    signalTypesInfo.Add(e.Key, e.Value)
                End If
            Next
            Return signalTypesInfo
        End Function

#End Region

        ''' <summary>
        ''' Outside deserialization, an interpretation that the input definition does not support
        ''' falls back to Disconnected. Without a definition the value stays.
        ''' </summary>
        Public Sub SetupInitialSupportedSignalInterpretation()
            If Not MyBase.Deserializing Then
                Dim inputDefinition As BacnetIPIOHardwareInputInfo = Me.GetInputDefinition()
                If inputDefinition IsNot Nothing AndAlso Not inputDefinition.SupportedSignalInterpretations.Contains(Me.SignalInterpretation.Value) Then
                    Me.SignalInterpretation.Value = BacnetIPInputSignalInterpretation.Disconnected
                End If
            End If
        End Sub

        ''' <summary>
        ''' Finds this input's IO module through the first relation whose source is a
        ''' BacnetIPIOModuleResource, then asks the module manager for the input info at this index.
        ''' With no module relation moduleId stays 0, and the ?. operator yields Nothing when no
        ''' module has the id.
        ''' </summary>
        Private Function GetInputDefinition() As BacnetIPIOHardwareInputInfo
            Dim moduleId As Integer
            Dim moduleResource As BacnetIPIOModuleResource

            For Each relation As ResourceRelationship In MyBase.GetRelationsAsTarget()
                moduleResource = TryCast(relation.FromResource, BacnetIPIOModuleResource)
                If moduleResource IsNot Nothing Then
                    moduleId = moduleResource.ModuleId.Value
                    Exit For
                End If
            Next

            Return BacnetIPIOModuleManager.GetModuleFromId(moduleId)?.GetInputInfoFromIndex(MyBase.Index)
        End Function

        ''' <summary>
        ''' Switching the measurement system re-derives temperature settings. Thermistor moves
        ''' between DegreesCelsius and DegreesFahrenheit and reloads its converted curve.
        ''' SetpointOffset moves between the delta units and recomputes its middle points, keeping
        ''' the end values as the same numbers. Other interpretations change only through the base
        ''' call.
        ''' </summary>
        Public Overrides Sub ChangeMeasurementSystem(ByVal newSystem As Network.Data.MeasurementSystem)
            Select Case Me.SignalInterpretation.Value
                Case BacnetIPInputSignalInterpretation.Thermistor
                    Me.ObjectUnit.Value = If(newSystem = Braretix.Network.Data.MeasurementSystem.Metric, EngineeringUnits.DegreesCelsius, EngineeringUnits.DegreesFahrenheit)
                    Me.ResourceFormat = New EngineeringUnitsFormat(UnitsManager.GetUnit(Me.ObjectUnit.Value))
                    AssignThermistorTableValues()
                Case BacnetIPInputSignalInterpretation.SetpointOffset
                    Me.ObjectUnit.Value = If(newSystem = Braretix.Network.Data.MeasurementSystem.Metric, EngineeringUnits.DeltaDegreesCelsius, EngineeringUnits.DeltaDegreesFahrenheit)
                    Me.ResourceFormat = New EngineeringUnitsFormat(UnitsManager.GetUnit(Me.ObjectUnit.Value))
                    AssignSetpointOffsetTableValues()
            End Select
            MyBase.ChangeMeasurementSystem(newSystem)
        End Sub

        ''' <summary>
        ''' Returns the module resource whose relation targets this input, or Nothing when there is
        ''' none.
        ''' </summary>
        Public Function GetModuleResource() As BacnetIPIOModuleResource
            Dim relationResource As ResourceRelationship = MyBase.GetRelationsAsTarget(GetType(BacnetIPIOModuleResource)).FirstOrDefault()
            If relationResource IsNot Nothing Then
                Return CType(relationResource.FromResource, BacnetIPIOModuleResource)
            Else
                Return Nothing
            End If
        End Function

        Public Function GetModuleNameToDisplay() As String
            Dim moduleResource As BacnetIPIOModuleResource = Me.GetModuleResource()
            If moduleResource IsNot Nothing Then
                Return moduleResource.Name
            End If
            Return String.Empty
        End Function

        ''' <summary>
        ''' One-based module number for display, or 0 when the input has no module.
        ''' </summary>
        Public Function GetModuleNumber() As Integer
            Dim moduleResource As BacnetIPIOModuleResource = Me.GetModuleResource()
            If moduleResource IsNot Nothing Then
                Return moduleResource.Index + 1
            End If
            Return 0
        End Function

#Region "ReportableProperty callbacks"
        Private Function GetFormattedSignalInterpretation() As String
            Return EnumTools.GetEnumMemberDescription(Me.SignalInterpretation.ValueType, Me.SignalInterpretation.Value)
        End Function

        ''' <summary>
        ''' Without a format, the Single is turned into a string by VB's implicit conversion.
        ''' </summary>
        Protected Function GetFormattedDefaultValue() As String
            If Me.ResourceFormat IsNot Nothing Then
                Return Me.ResourceFormat.GetFormattedText(Me.Default.Value, Me.Project)
            Else
                Return Me.Default.Value
            End If
        End Function

        ''' <summary>
        ''' Formats through this resource's IPresentValueHolder implementation; returns an empty
        ''' string when there is no port format.
        ''' </summary>
        Private Function GetFormat() As String
            Dim portFormat As PortFormat = CType(Me, IPresentValueHolder).GetFormat()
            If portFormat IsNot Nothing Then
                Return portFormat.ToString(MyBase.Project)
            End If
            Return String.Empty
        End Function
#End Region

        ''' <summary>
        ''' Places this resource's configuration onto an input of the project. The copy happens only
        ''' when overriding or when the target is unconfigured, after the target's incoming bindings
        ''' are disposed. The result carries the target and whether it was overwritten; a failed
        ''' module creation gives an empty result.
        ''' </summary>
        Public Function InsertIntoProject(ByVal placeHolderInsertHelper As CodeSnippetPlaceHolderInsertHelper, ByVal prj As Project, ByVal preferredIndex As Integer, ByVal overrideConfiguration As Boolean) As CustomProjectResourceInsertionResult Implements ICustomProjectResourceInsertion.InsertIntoProject
            Dim existingInput As BacnetIPHardwareInputResource = Nothing
            Dim overrideDone As Boolean = False

            ' A preferredIndex of -1 means a new IO module is created with its default module id
            ' and saved before any input is looked up.
            If preferredIndex = -1 Then
                Dim ioModule As BacnetIPIOModuleResource = DirectCast(prj.ResourceManager.CreateNextResource(GetType(BacnetIPIOModuleResource), Nothing, String.Empty, True), BacnetIPIOModuleResource)
                If ioModule Is Nothing Then
                    Return New CustomProjectResourceInsertionResult()
                End If

                ioModule.ModuleId.Value = BacnetIPIOModuleResource.GetDefaultIOModuleId(ioModule)
                ioModule.Save()

                ' Without auto-increment, the target is the input whose index equals this
                ' resource's index; otherwise, or if none matches, it is the new module's first
                ' input.
                If Not placeHolderInsertHelper.AutoIncrementNumbers Then
                    existingInput = prj.ResourceManager.GetResources(Of BacnetIPHardwareInputResource)(True).Where(Function(input) input.Index = Me.Index).FirstOrDefault()
                End If

                'in case of auto-increment OR no input was found using index
                If existingInput Is Nothing Then
                    existingInput = ioModule.GetInputResources()(0)
                End If
            Else
                existingInput = prj.ResourceManager.GetResources(Of BacnetIPHardwareInputResource)(True).Where(Function(input) input.Index = preferredIndex).FirstOrDefault()
            End If

            If existingInput IsNot Nothing Then
                ' An input that is already configured is left untouched unless
                ' overrideConfiguration is set.
                If overrideConfiguration OrElse Not existingInput.IsConfigured Then
                    ObjectPropertyBindingHelper.DisposeContainerIncommingBindings(existingInput, True)

                    Me.CopyTo(existingInput)
                    overrideDone = True
                End If
            End If

            Return New CustomProjectResourceInsertionResult(existingInput, overrideDone)
        End Function

        ''' <summary>
        ''' Moving the configuration to another input is refused with an exception naming both
        ''' resources when the destination does not support this interpretation. A destination
        ''' without a definition is refused as well, because SupportsSignalInterpretation returns
        ''' False then.
        ''' </summary>
        Public Overrides Sub ChangeResourceIndexValidation(ByVal resource As ResourceUsageInfo)
            MyBase.ChangeResourceIndexValidation(resource)
            If Not DirectCast(resource, BacnetIPHardwareInputResource).SupportsSignalInterpretation(Me.SignalInterpretation.Value) Then
                Dim signalInterpretationDescription As String = EnumTools.GetEnumMemberDescription(GetType(BacnetIPInputSignalInterpretation), Me.SignalInterpretation.Value)
                Throw New Exception(String.Format("The Resource '{0}' is configured for '{1}', '{2}' does not support this configuration.", Me.GetDefaultNameToDisplay(), signalInterpretationDescription, resource.GetDefaultNameToDisplay()))
            End If
        End Sub

        ''' <summary>
        ''' Unlike IsConfigurationSupported, this returns False when no input definition is found.
        ''' </summary>
        Public Function SupportsSignalInterpretation(ByVal signalType As BacnetIPInputSignalInterpretation) As Boolean
            Dim inputDefinition As BacnetIPIOHardwareInputInfo = Me.GetInputDefinition()
            If inputDefinition IsNot Nothing Then
                Return inputDefinition.SupportedSignalInterpretations.Contains(signalType)
            End If
            Return False
        End Function

        ''' <summary>
        ''' Returns the input to Disconnected with an empty description, then saves.
        ''' </summary>
        Public Overrides Sub ResetConfiguration()
            MyBase.ResetConfiguration()
            Me.SignalInterpretation.Value = BacnetIPInputSignalInterpretation.Disconnected
            Me.Description = String.Empty
            Me.Save()
        End Sub

        ''' <summary>
        ''' No condition is checked, so any hardware input reports that it can be swapped.
        ''' </summary>
        Public Overrides Function CanBeSwapped() As Boolean
            Return True
        End Function

    End Class
End Namespace
