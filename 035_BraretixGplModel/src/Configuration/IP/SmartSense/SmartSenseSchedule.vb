' Holds the configuration of one SmartSense schedule: its mode, a nested schedule holder, the
' value unit and range, the increment and decimals, and heating and cooling setpoint holders for
' the occupied, unoccupied, bypass and standby states. Property changes pass through
' OnPropertyChanged. When ShouldHandleChange allows it, the change goes to handlers that turn the
' setpoint holders' reference management on or off and recompute operational attributes and units.
' When a setpoint holder becomes managed and references no value, an auto value is created and
' recorded with its index and CRC in a per-instance dictionary; when the holder stops being
' managed, that value is handed back for removal. The ManualChange flag is shared by the handlers,
' by deserialization completion and by ShouldHandleChange, so that changes the class makes itself
' are not handled again.
Imports System.ComponentModel
Imports System.Globalization
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Network.Data.Units
Imports System.Runtime.Serialization
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization

Namespace Configuration.IP.SmartSense
  ''' <summary>
  ''' Marked serializable; the auto-value registrations are written and read by GetObjectData and
  ''' SetObjectData, and XML output is produced by SmartSenseScheduleXmlWriter.
  ''' </summary>
  <Serializable()>
  <ObjectXmlWriter(GetType(SmartSenseScheduleXmlWriter))>
  <DisplayName("")>
  Public Class SmartSenseSchedule
    Inherits SmartSenseEntityOwnableComponent
    Implements ISmartSenseValueHolderContainer

#Region "Fields"

    ''' <summary>
    ''' Overridden only to attach a deprecated operational state to the inherited name; the value is
    ''' the base property, and OnScheduleNameChanged still copies changes of it into the nested
    ''' schedule's name.
    ''' </summary>
    <Operational(False, PropertyOperationState.Deprecated)>
    Public Overrides ReadOnly Property Name As GenericProperty(Of String)
      Get
        Return MyBase.Name
      End Get
    End Property

    ''' <summary>
    ''' Every getter in this region casts the entry stored in Properties under a string, so each
    ''' string must match exactly the one passed to AddProperty in InitializeProperties. The mode
    ''' decides which occupancy setpoints are available and which of the min, max and increment
    ''' properties become operational; it is marked read-only and hidden, and the four-argument
    ''' constructor sets it.
    ''' </summary>
    <ReadOnlyProperty(True)>
    <Category("General")>
    <DisplayName("Mode")>
    <DefaultValue(1)>
    <Browsable(False)>
    Public ReadOnly Property ScheduleMode As GenericProperty(Of SmartSenseScheduleMode)
      Get
        Return CType(Properties("ScheduleMode"), GenericProperty(Of SmartSenseScheduleMode))
      End Get
    End Property

    ''' <summary>
    ''' The nested schedule holder; its ReferenceManagementEnabledProperty is the master switch read
    ''' by every operational-state update and by AssignOccupancySetpointValue, and a change of it
    ''' reaches this class as a change of this property whose RootEvent is that inner property.
    ''' </summary>
    <Category("General")>
    <DisplayName("")>
    <MergeInParent(True)>
    Public ReadOnly Property Schedule As GenericProperty(Of SmartSenseEntityScheduleHolder)
      Get
        Return CType(Properties("Schedule"), GenericProperty(Of SmartSenseEntityScheduleHolder))
      End Get
    End Property

    ''' <summary>
    ''' Changing the unit re-bases the minimum and maximum values through
    ''' UpdateConfigurationUnitsAndRanges; operational states are not recomputed for it.
    ''' </summary>
    <Category("Temperature")>
    <DisplayName("Value unit")>
    <Browsable(False)>
    <Operational(False, PropertyOperationState.Available)>
    <Cancellable(False)>
    <BindableProperty(False)>
    <ValueRepresentation(ValueRepresentation.Enumeration)>
    <DefaultValue(95)>
    Public ReadOnly Property ScheduleValueUnit As GenericProperty(Of EngineeringUnits)
      Get
        Return CType(Properties("ScheduleValueUnit"), GenericProperty(Of EngineeringUnits))
      End Get
    End Property

    ''' <summary>
    ''' Min and max have their units frozen in InitializeProperties, so only
    ''' UpdateConfigurationUnitsAndRanges changes their base unit; both are operational only for a
    ''' managed single-setpoint schedule.
    ''' </summary>
    <Category("Temperature")>
    <DisplayName("Minimum value")>
    <Browsable(False)>
    <Operational(False, PropertyOperationState.Available)>
    Public ReadOnly Property ScheduleValueMinValue As PropertyWithUnits(Of Single)
      Get
        Return CType(Properties("ScheduleValueMinValue"), PropertyWithUnits(Of Single))
      End Get
    End Property

    <Category("Temperature")>
    <DisplayName("Maximum value")>
    <Browsable(False)>
    <Operational(False, PropertyOperationState.Available)>
    Public ReadOnly Property ScheduleValueMaxValue As PropertyWithUnits(Of Single)
      Get
        Return CType(Properties("ScheduleValueMaxValue"), PropertyWithUnits(Of Single))
      End Get
    End Property

    ''' <summary>
    ''' Number of decimals used to scale the increment: each step is divided by 10 to this power, so
    ''' precision 1 turns step 5 into 0.5.
    ''' </summary>
    <Category("Temperature")>
    <DisplayName("Decimals")>
    <DefaultValue(1)>
    <ValueRepresentation(ValueRepresentation.Enumeration)>
    <Operational(False, PropertyOperationState.Available)>
    <Browsable(False)>
    Public ReadOnly Property ScheduleValuePrecision As GenericProperty(Of Integer)
      Get
        Return CType(Properties("ScheduleValuePrecision"), GenericProperty(Of Integer))
      End Get
    End Property

    ''' <summary>
    ''' Stores a key of _IncrementSteps, not the increment itself; the choices come from
    ''' OnQueryScheduleValueIncrements, which is named here as a string and must keep that name, and
    ''' the actual increment is computed by GetScheduleValueIncrementValue. The declared default key
    ''' 5 maps to step 5.0.
    ''' </summary>
    <Category("Temperature")>
    <DisplayName("Increment (+/-)")>
    <DefaultValue(5)>
    <ValueRepresentation(ValueRepresentation.Enumeration)>
    <Operational(False, PropertyOperationState.Available)>
    <CustomEnumProvider("OnQueryScheduleValueIncrements", False, True)>
    <Browsable(False)>
    Public ReadOnly Property ScheduleValueIncrement As GenericProperty(Of Integer)
      Get
        Return CType(Properties("ScheduleValueIncrement"), GenericProperty(Of Integer))
      End Get
    End Property

    ''' <summary>
    ''' Occupied
    ''' </summary>
    <Category("Occupancy")>
    <DisplayName("Occupied")>
    <DefaultValue(True)>
    <ValueRepresentation(ValueRepresentation.Enumeration)>
    <Operational(False, PropertyOperationState.Available)>
    <ReadOnlyProperty(True)>
    <Browsable(False)>
    Public ReadOnly Property OccupancySetpointsOccupiedEnabled As GenericProperty(Of Boolean)
      Get
        ' Each occupancy state has an enabled flag plus a heating and a cooling value holder; the
        ' flag decides whether the holders are managed (AssignOccupancySetpointValue) and whether
        ' they are operational or read-only, and it only counts when the mode makes the holder
        ' available.
        Return CType(Properties("OccupancySetpointsOccupiedEnabled"), GenericProperty(Of Boolean))
      End Get
    End Property

    ''' <summary>
    ''' Holders are merged into the parent's view; their reference management starts disabled and is
    ''' switched only by AssignOccupancySetpointValue.
    ''' </summary>
    <Category("Occupancy")>
    <DisplayName("Occupied heating setpoint")>
    <MergeInParent(True)>
    <Browsable(False)>
    Public ReadOnly Property OccupancySetpointsOccupiedHeatingSetpointValue As GenericProperty(Of SmartSenseEntityValueHolder)
      Get
        Return CType(Properties("OccupancySetpointsOccupiedHeatingSetpointValue"), GenericProperty(Of SmartSenseEntityValueHolder))
      End Get
    End Property

    <Category("Occupancy")>
    <DisplayName("Occupied cooling setpoint")>
    <MergeInParent(True)>
    <Browsable(False)>
    Public ReadOnly Property OccupancySetpointsOccupiedCoolingSetpointValue As GenericProperty(Of SmartSenseEntityValueHolder)
      Get
        Return CType(Properties("OccupancySetpointsOccupiedCoolingSetpointValue"), GenericProperty(Of SmartSenseEntityValueHolder))
      End Get
    End Property

    ''' <summary>
    ''' Unoccupied
    ''' </summary>
    <Browsable(False)>
    <Category("Occupancy")>
    <DisplayName("Unoccupied")>
    <DefaultValue(True)>
    <ValueRepresentation(ValueRepresentation.Enumeration)>
    <Operational(False, PropertyOperationState.Available)>
    <ReadOnlyProperty(True)>
    Public ReadOnly Property OccupancySetpointsUnoccupiedEnabled As GenericProperty(Of Boolean)
      Get
        Return CType(Properties("OccupancySetpointsUnoccupiedEnabled"), GenericProperty(Of Boolean))
      End Get
    End Property

    ''' <summary>
    ''' Same pattern as the occupied pair; the base name of each holder's auto value comes from
    ''' GetOccupancySetpointDefaultValueName.
    ''' </summary>
    <Browsable(False)>
    <Category("Occupancy")>
    <DisplayName("Unoccupied heating setpoint")>
    <MergeInParent(True)>
    Public ReadOnly Property OccupancySetpointsUnoccupiedHeatingSetpointValue As GenericProperty(Of SmartSenseEntityValueHolder)
      Get
        Return CType(Properties("OccupancySetpointsUnoccupiedHeatingSetpointValue"), GenericProperty(Of SmartSenseEntityValueHolder))
      End Get
    End Property

    <Browsable(False)>
    <Category("Occupancy")>
    <DisplayName("Unoccupied cooling setpoint")>
    <MergeInParent(True)>
    Public ReadOnly Property OccupancySetpointsUnoccupiedCoolingSetpointValue As GenericProperty(Of SmartSenseEntityValueHolder)
      Get
        Return CType(Properties("OccupancySetpointsUnoccupiedCoolingSetpointValue"), GenericProperty(Of SmartSenseEntityValueHolder))
      End Get
    End Property

    ''' <summary>
    ''' Bypass
    ''' </summary>
    <Browsable(False)>
    <Category("Occupancy")>
    <DisplayName("Bypass")>
    <DefaultValue(False)>
    <ValueRepresentation(ValueRepresentation.Enumeration)>
    <Operational(False, PropertyOperationState.Available)>
    Public ReadOnly Property OccupancySetpointsBypassEnabled As GenericProperty(Of Boolean)
      Get
        ' Unlike the occupied and unoccupied flags, the bypass and standby flags carry no
        ' ReadOnlyProperty attribute and are declared with a default of False.
        Return CType(Properties("OccupancySetpointsBypassEnabled"), GenericProperty(Of Boolean))
      End Get
    End Property

    <Browsable(False)>
    <Category("Occupancy")>
    <DisplayName("Bypass heating setpoint")>
    <MergeInParent(True)>
    Public ReadOnly Property OccupancySetpointsBypassHeatingSetpointValue As GenericProperty(Of SmartSenseEntityValueHolder)
      Get
        Return CType(Properties("OccupancySetpointsBypassHeatingSetpointValue"), GenericProperty(Of SmartSenseEntityValueHolder))
      End Get
    End Property

    <Browsable(False)>
    <Category("Occupancy")>
    <DisplayName("Bypass cooling setpoint")>
    <MergeInParent(True)>
    Public ReadOnly Property OccupancySetpointsBypassCoolingSetpointValue As GenericProperty(Of SmartSenseEntityValueHolder)
      Get
        Return CType(Properties("OccupancySetpointsBypassCoolingSetpointValue"), GenericProperty(Of SmartSenseEntityValueHolder))
      End Get
    End Property

    ''' <summary>
    ''' Standby
    ''' </summary>
    <Browsable(False)>
    <Category("Occupancy")>
    <DisplayName("Standby")>
    <DefaultValue(False)>
    <ValueRepresentation(ValueRepresentation.Enumeration)>
    <Operational(False, PropertyOperationState.Available)>
    Public ReadOnly Property OccupancySetpointsStandbyEnabled As GenericProperty(Of Boolean)
      Get
        Return CType(Properties("OccupancySetpointsStandbyEnabled"), GenericProperty(Of Boolean))
      End Get
    End Property

    <Browsable(False)>
    <Category("Occupancy")>
    <DisplayName("Standby heating setpoint")>
    <MergeInParent(True)>
    Public ReadOnly Property OccupancySetpointsStandbyHeatingSetpointValue As GenericProperty(Of SmartSenseEntityValueHolder)
      Get
        Return CType(Properties("OccupancySetpointsStandbyHeatingSetpointValue"), GenericProperty(Of SmartSenseEntityValueHolder))
      End Get
    End Property

    <Browsable(False)>
    <Category("Occupancy")>
    <DisplayName("Standby cooling setpoint")>
    <MergeInParent(True)>
    Public ReadOnly Property OccupancySetpointsStandbyCoolingSetpointValue As GenericProperty(Of SmartSenseEntityValueHolder)
      Get
        Return CType(Properties("OccupancySetpointsStandbyCoolingSetpointValue"), GenericProperty(Of SmartSenseEntityValueHolder))
      End Get
    End Property

    ''' <summary>
    ''' True in any of the three setpoint modes (both sides, cooling only, heating only); any other
    ''' mode, such as OccupancySchedule or SingleSetpointSchedule, gives False.
    ''' </summary>
    Public ReadOnly Property AreOccupancySetpointsAvailable As Boolean
      Get
        Return AreOccupancyCoolingSetpointsAvailable OrElse AreOccupancyHeatingSetpointsAvailable
      End Get
    End Property

    ''' <summary>
    ''' OccupancySetpointsSchedule offers both sides, so it appears in this check and in the heating
    ''' one.
    ''' </summary>
    Public ReadOnly Property AreOccupancyCoolingSetpointsAvailable As Boolean
      Get
        Return ScheduleMode.Value = SmartSenseScheduleMode.OccupancySetpointsSchedule _
               OrElse ScheduleMode.Value = SmartSenseScheduleMode.OccupancyCoolingSetpointsSchedule
      End Get
    End Property

    Public ReadOnly Property AreOccupancyHeatingSetpointsAvailable As Boolean
      Get
        Return ScheduleMode.Value = SmartSenseScheduleMode.OccupancySetpointsSchedule _
               OrElse ScheduleMode.Value = SmartSenseScheduleMode.OccupancyHeatingSetpointsSchedule
      End Get
    End Property

    ''' <summary>
    ''' Associates system value holders auto values index.
    ''' </summary>
    <NonSerialized()>
    Private m_ValueHolderAutoValueRegistrationInfos As Dictionary(Of SmartSenseEntityValueHolder, SmartSenseAutoValueRegistrationInfo) =
        New Dictionary(Of SmartSenseEntityValueHolder, SmartSenseAutoValueRegistrationInfo)
    ''' <summary>
    ''' Maps each value holder to the index and configuration CRC of the auto value created for it;
    ''' the lookups below return -1 or Nothing for a holder without an entry.
    ''' </summary>
    Protected ReadOnly Property ValueHolderAutoValueRegistrationInfos As Dictionary(Of SmartSenseEntityValueHolder, SmartSenseAutoValueRegistrationInfo)
      Get
        ' The field is NonSerialized, so it can be Nothing on a deserialized instance or when read
        ' before field initializers run (VB runs them after MyBase.New, so a call made from a base
        ' constructor sees Nothing); it is recreated here rather than failing.
        If (Me.m_ValueHolderAutoValueRegistrationInfos Is Nothing) Then
          Me.m_ValueHolderAutoValueRegistrationInfos = New Dictionary(Of SmartSenseEntityValueHolder, SmartSenseAutoValueRegistrationInfo)
        End If
        Return Me.m_ValueHolderAutoValueRegistrationInfos
      End Get
    End Property

    ''' <summary>
    ''' Re-entrancy guard: True while this class changes its own properties, so ShouldHandleChange
    ''' ignores the change events those writes raise.
    ''' </summary>
    <NonSerialized()>
    Private m_ManualChange As Boolean
    Private Property ManualChange As Boolean
      Get
        Return m_ManualChange
      End Get
      Set(value As Boolean)
        m_ManualChange = value
      End Set
    End Property

    ''' <summary>
    ''' Maps the stored increment key (0 to 14) to a step multiplier that is then scaled by the
    ''' precision; only steps 1, 5 and 10 (keys 0, 5 and 7) are offered as choices, but any key
    ''' present here is accepted by GetScheduleValueIncrementValue.
    ''' </summary>
    <NonSerialized()>
    Private Shared _IncrementSteps As Dictionary(Of Integer, Double) = New Dictionary(Of Integer, Double) From {
      {0, 1.0},
      {1, 1.25},
      {2, 2.0},
      {3, 2.5},
      {4, 3.33},
      {5, 5.0},
      {6, 6.66},
      {7, 10.0},
      {8, 12.5},
      {9, 20.0},
      {10, 25.0},
      {11, 33.33},
      {12, 50.0},
      {13, 66.66},
      {14, 100.0}
    }

#End Region

#Region "Constructors"
    ''' <summary>
    ''' Uses the initial values that InitializeProperties gave the mode and the nested schedule.
    ''' </summary>
    Public Sub New(name As String)
      MyBase.New(name)
    End Sub

    ''' <summary>
    ''' FastSetValue sets the initial mode, value type and enumeration name; Clone relies on this
    ''' constructor to rebuild a schedule with the same four settings before copying the rest.
    ''' </summary>
    Public Sub New(name As String, scheduleMode As SmartSenseScheduleMode, scheduleValueType As ScheduleValueType, scheduleEnumerationName As String)
      MyBase.New(name)
      Me.ScheduleMode.FastSetValue(scheduleMode)
      Me.Schedule.Value.ScheduleValueType.FastSetValue(scheduleValueType)
      Me.Schedule.Value.ScheduleEnumerationName.FastSetValue(scheduleEnumerationName)
    End Sub

    ''' <summary>
    ''' Deserialization constructor; the auto-value registrations are restored by SetObjectData, and
    ''' attributes are recomputed in OnDeserializationProcessCompleted.
    ''' </summary>
    Protected Sub New(info As SerializationInfo, context As StreamingContext)
      MyBase.New(info, context)
    End Sub

#End Region

#Region "Serialization"

    ''' <inheritdoc/>
    Protected Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
      ' Base data first, then the registration dictionary flattened into numbered entries:
      ' AutoValueCount, then AutoValueKey, AutoValueValue and AutoValueCrc for 0 to count-1 in
      ' dictionary order, which SetObjectData reads back with the same suffixes. An empty
      ' dictionary writes only a count of 0.
      MyBase.GetObjectData(info, context)

      Dim counter = 0
      info.AddValue("AutoValueCount", ValueHolderAutoValueRegistrationInfos.Count)
      For Each kvp In ValueHolderAutoValueRegistrationInfos
        info.AddValue("AutoValueKey" & counter, kvp.Key)
        info.AddValue("AutoValueValue" & counter, kvp.Value.ValueIndex)
        info.AddValue("AutoValueCrc" & counter, kvp.Value.ValueCrc)
        counter += 1
      Next
    End Sub

    ''' <inheritdoc/>
    Protected Overrides Sub SetObjectData(info As SerializationInfo)
      MyBase.SetObjectData(info)
      ' Clearing first means a missing AutoValueCount leaves no registrations rather than stale
      ' ones.
      Me.ValueHolderAutoValueRegistrationInfos.Clear()

      Dim autoValueCount As Integer
      If SerializationTools.TryGetElementInSerializationInfo(info, "AutoValueCount", autoValueCount) Then
        ' A count of 0 skips the loop. An entry whose key cannot be read is skipped entirely,
        ' while a present key requires AutoValueValue, which is read with GetInt32 and is not
        ' optional.
        For i As Integer = 0 To (autoValueCount - 1)
          Dim key As SmartSenseEntityValueHolder = Nothing
          Dim valueIndex = -1

          ' Optional value index.
          Dim valueCrcString As String = String.Empty
          Dim valueCrc As UInteger? = Nothing

          If SerializationTools.TryGetElementInSerializationInfo(info, "AutoValueKey" & i, key) Then
            valueIndex = info.GetInt32("AutoValueValue" & i)

            ' The CRC is optional: when it is absent or empty it stays Nothing; otherwise the text
            ' is parsed into a UInteger, and UInteger.Parse throws on text that is not a number in
            ' range.
            SerializationTools.TryGetElementInSerializationInfo(info, "AutoValueCrc" & i, valueCrcString)
            If Not String.IsNullOrEmpty(valueCrcString) Then
              valueCrc = UInteger.Parse(valueCrcString)
            End If

            ' Goes through SetValueHolderAutoValueRegistrationInfos, so a duplicate key overwrites
            ' the earlier entry.
            Me.SetValueHolderAutoValueRegistrationInfos(key, valueIndex, valueCrc)
          End If
        Next i
      End If
    End Sub

#End Region

    ''' <inheritdoc/>
    Protected Overrides Sub OnDeserializationProcessCompleted(context As DeserializationStreamingContext)
      ' ManualChange is raised so that the property writes made while recomputing attributes and
      ' saving are ignored by OnPropertyChanged; the Finally clears it and calls the base even if
      ' the update or the save throws.
      Try
        Me.ManualChange = True

        Me.UpdateConfigurationAttributes()

        'Force save after deserialization
        Save()
      Finally
        Me.ManualChange = False
        MyBase.OnDeserializationProcessCompleted(context)
      End Try
    End Sub

#Region "Initialization"

    ''' <inheritdoc/>
    Protected Overrides Sub InitializeProperties()
      ' Each property is registered here under the name its getter looks up; the getters used
      ' further down in this method only work after these AddProperty calls. Each setpoint holder
      ' is created with its own name, a numeric temperature type, and a metric and a US value
      ' template name.
      MyBase.InitializeProperties()
      Me.AddProperty(New GenericProperty(Of SmartSenseScheduleMode)(Me, "ScheduleMode"))
      Me.AddProperty(New GenericProperty(Of SmartSenseEntityScheduleHolder)(Me, "Schedule", New SmartSenseEntityScheduleHolder("Schedule", ScheduleValueType.NotDefined, String.Empty)))
      Me.AddProperty(New GenericProperty(Of EngineeringUnits)(Me, "ScheduleValueUnit"))
      Me.AddProperty(New PropertyWithUnits(Of Single)(Me, "ScheduleValueMinValue"))
      Me.AddProperty(New PropertyWithUnits(Of Single)(Me, "ScheduleValueMaxValue"))
      Me.AddProperty(New GenericProperty(Of Integer)(Me, "ScheduleValuePrecision"))
      Me.AddProperty(New GenericProperty(Of Integer)(Me, "ScheduleValueIncrement"))
      Me.AddProperty(New GenericProperty(Of Boolean)(Me, "OccupancySetpointsOccupiedEnabled"))
      Me.AddProperty(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, "OccupancySetpointsOccupiedHeatingSetpointValue", New SmartSenseEntityValueHolder("OccupiedHeatingSetpoint", SmartSenseValueType.Numeric, SmartSenseCategory.Temperature, False, "OccupancyScheduleOccupiedHeatingSetpointMetricValueTemplate", "OccupancyScheduleOccupiedHeatingSetpointUSValueTemplate")))
      Me.AddProperty(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, "OccupancySetpointsOccupiedCoolingSetpointValue", New SmartSenseEntityValueHolder("OccupiedCoolingSetpoint", SmartSenseValueType.Numeric, SmartSenseCategory.Temperature, False, "OccupancyScheduleOccupiedCoolingSetpointMetricValueTemplate", "OccupancyScheduleOccupiedCoolingSetpointUSValueTemplate")))
      Me.AddProperty(New GenericProperty(Of Boolean)(Me, "OccupancySetpointsUnoccupiedEnabled"))
      Me.AddProperty(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, "OccupancySetpointsUnoccupiedHeatingSetpointValue", New SmartSenseEntityValueHolder("UnoccupiedHeatingSetpoint", SmartSenseValueType.Numeric, SmartSenseCategory.Temperature, False, "OccupancyScheduleUnoccupiedHeatingSetpointMetricValueTemplate", "OccupancyScheduleUnoccupiedHeatingSetpointUSValueTemplate")))
      Me.AddProperty(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, "OccupancySetpointsUnoccupiedCoolingSetpointValue", New SmartSenseEntityValueHolder("UnoccupiedCoolingSetpoint", SmartSenseValueType.Numeric, SmartSenseCategory.Temperature, False, "OccupancyScheduleUnoccupiedCoolingSetpointMetricValueTemplate", "OccupancyScheduleUnoccupiedCoolingSetpointUSValueTemplate")))
      Me.AddProperty(New GenericProperty(Of Boolean)(Me, "OccupancySetpointsBypassEnabled"))
      Me.AddProperty(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, "OccupancySetpointsBypassHeatingSetpointValue", New SmartSenseEntityValueHolder("BypassHeatingSetpoint", SmartSenseValueType.Numeric, SmartSenseCategory.Temperature, False, "OccupancyScheduleBypassHeatingSetpointMetricValueTemplate", "OccupancyScheduleBypassdHeatingSetpointUSValueTemplate")))
      Me.AddProperty(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, "OccupancySetpointsBypassCoolingSetpointValue", New SmartSenseEntityValueHolder("BypassCoolingSetpoint", SmartSenseValueType.Numeric, SmartSenseCategory.Temperature, False, "OccupancyScheduleBypassCoolingSetpointMetricValueTemplate", "OccupancyScheduleBypassCoolingSetpointUSValueTemplate")))
      Me.AddProperty(New GenericProperty(Of Boolean)(Me, "OccupancySetpointsStandbyEnabled"))
      Me.AddProperty(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, "OccupancySetpointsStandbyHeatingSetpointValue", New SmartSenseEntityValueHolder("StandbyHeatingSetpoint", SmartSenseValueType.Numeric, SmartSenseCategory.Temperature, False, "OccupancyScheduleStandbyHeatingSetpointMetricValueTemplate", "OccupancyScheduleStandbyHeatingSetpointUSValueTemplate")))
      Me.AddProperty(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, "OccupancySetpointsStandbyCoolingSetpointValue", New SmartSenseEntityValueHolder("StandbyCoolingSetpoint", SmartSenseValueType.Numeric, SmartSenseCategory.Temperature, False, "OccupancyScheduleStandbyCoolingSetpointMetricValueTemplate", "OccupancyScheduleStandbyCoolingSetpointUSValueTemplate")))

      ' Do no allow any automatic changes on min and max units.
      Me.ScheduleValueMinValue.FreezeUnits = True
      Me.ScheduleValueMaxValue.FreezeUnits = True

      ' Disable reference management of child schedule and its value holders.
      Me.Schedule.Value.ReferenceManagementEnabledProperty.Value = False
      ' Because every holder starts unmanaged, AssignOccupancySetpointValue sees a False-to-True
      ' change the first time a setpoint becomes available and enabled, and that change is what
      ' creates its auto value.
      Me.OccupancySetpointsOccupiedHeatingSetpointValue.Value.ReferenceManagementEnabledProperty.Value = False
      Me.OccupancySetpointsOccupiedCoolingSetpointValue.Value.ReferenceManagementEnabledProperty.Value = False
      Me.OccupancySetpointsUnoccupiedHeatingSetpointValue.Value.ReferenceManagementEnabledProperty.Value = False
      Me.OccupancySetpointsUnoccupiedCoolingSetpointValue.Value.ReferenceManagementEnabledProperty.Value = False
      Me.OccupancySetpointsBypassHeatingSetpointValue.Value.ReferenceManagementEnabledProperty.Value = False
      Me.OccupancySetpointsBypassCoolingSetpointValue.Value.ReferenceManagementEnabledProperty.Value = False
      Me.OccupancySetpointsStandbyHeatingSetpointValue.Value.ReferenceManagementEnabledProperty.Value = False
      Me.OccupancySetpointsStandbyCoolingSetpointValue.Value.ReferenceManagementEnabledProperty.Value = False

      Save()
    End Sub

#End Region

#Region "Property changes"

    ''' <summary>
    ''' Three reasons to ignore an event, checked in order: the class is making its own change
    ''' (ManualChange); the root event's old and new values are equal (Object.Equals, so two Nothing
    ''' values count as equal); or the component is being deserialized.
    ''' </summary>
    Private Function ShouldHandleChange(e As PropertyValueChangedEventArgs) As Boolean
      If Me.ManualChange Then
        Return False
      End If

      If Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then
        Return False
      End If

      If Me.InDeserializationProcess Then
        ' Do not handle deserialization changes.
        Return False
      End If

      Return True
    End Function

    ''' <inheritdoc/>
    Protected Overrides Sub OnPropertyChanged(e As PropertyValueChangedEventArgs)

      ' ManualChange stays True for the whole dispatch, so the nested property writes made by the
      ' handlers do not re-enter it; the base handler runs in every case, after the dispatch.
      If Me.ShouldHandleChange(e) Then
        Me.ManualChange = True
        Try
          ' Select Case True takes the first case whose condition holds, so at most one handler
          ' runs per event.
          Select Case True
          'Handle changes on toplevel properties belonging in this component
            Case e.Property Is Me.Name
              OnScheduleNameChanged(e)
            Case e.Property Is Me.ScheduleMode
              OnScheduleModeChanged(e)
            ' A change inside the nested schedule arrives as a change of Schedule; only the one
            ' whose root property is its ReferenceManagementEnabledProperty is handled, and the
            ' root event is passed on.
            Case e.Property Is Me.Schedule AndAlso e.RootEvent.Property Is Me.Schedule.Value.ReferenceManagementEnabledProperty
              OnScheduleManagementEnabledChanged(e.RootEvent)
            Case e.Property Is Me.ScheduleValueUnit
              OnScheduleValueUnitChanged(e)
            ' Any of the four enabled flags goes to one handler, which picks the pair of holders
            ' for that flag.
            Case e.Property Is Me.OccupancySetpointsOccupiedEnabled, _
                 e.Property Is Me.OccupancySetpointsUnoccupiedEnabled, _
                 e.Property Is Me.OccupancySetpointsBypassEnabled, _
                 e.Property Is Me.OccupancySetpointsStandbyEnabled
              OnOccupancySetpointsEnabledPropertyChanged(e)
          End Select

        Finally
          Me.ManualChange = False
        End Try
      End If

      MyBase.OnPropertyChanged(e)
    End Sub

    Private Sub OnScheduleNameChanged(e As PropertyValueChangedEventArgs)
      ' Keeps the nested schedule's name equal to this component's name; the nested property is
      ' saved explicitly.
      Me.Schedule.Value.Name.Value = Me.Name.Value
      Me.Schedule.Value.Name.Save()
    End Sub

    Private Sub OnScheduleModeChanged(e As PropertyValueChangedEventArgs)
      ' Both steps read the new mode: holders are first managed or released, with auto values
      ' created or removed, and then UpdateConfigurationAttributes recomputes operational states
      ' and units.
      AssignOccupancySetpointsValues()
      UpdateConfigurationAttributes()
    End Sub

    Private Sub OnScheduleManagementEnabledChanged(e As PropertyValueChangedEventArgs)
      ' Turning schedule management on or off affects every holder, so all eight are reassigned
      ' and every attribute is recomputed, the same as for a mode change.
      AssignOccupancySetpointsValues()
      UpdateConfigurationAttributes()
    End Sub

    Private Sub OnScheduleValueUnitChanged(e As PropertyValueChangedEventArgs)
      ' Only units depend on the value unit, so operational states are left as they are.
      UpdateConfigurationUnitsAndRanges()
    End Sub

    Private Sub OnOccupancySetpointsEnabledPropertyChanged(e As PropertyValueChangedEventArgs)
      ' Only the pair belonging to the changed flag is reassigned and given new operational
      ' states; other holders are not touched. Example: clearing the bypass flag releases the
      ' bypass heating and cooling holders and, where the current mode offers them, marks them not
      ' operational with the Read state.
      Select Case True
        Case e.Property Is Me.OccupancySetpointsOccupiedEnabled
          AssignOccupancySetpointValue(Me.OccupancySetpointsOccupiedHeatingSetpointValue, Me.OccupancySetpointsOccupiedEnabled.Value)
          AssignOccupancySetpointValue(Me.OccupancySetpointsOccupiedCoolingSetpointValue, Me.OccupancySetpointsOccupiedEnabled.Value)
          UpdateOccupancySetpointsValuePropertyOperationalState(Me.OccupancySetpointsOccupiedHeatingSetpointValue, Me.OccupancySetpointsOccupiedEnabled.Value)
          UpdateOccupancySetpointsValuePropertyOperationalState(Me.OccupancySetpointsOccupiedCoolingSetpointValue, Me.OccupancySetpointsOccupiedEnabled.Value)

        Case e.Property Is Me.OccupancySetpointsUnoccupiedEnabled
          AssignOccupancySetpointValue(Me.OccupancySetpointsUnoccupiedHeatingSetpointValue, Me.OccupancySetpointsUnoccupiedEnabled.Value)
          AssignOccupancySetpointValue(Me.OccupancySetpointsUnoccupiedCoolingSetpointValue, Me.OccupancySetpointsUnoccupiedEnabled.Value)
          UpdateOccupancySetpointsValuePropertyOperationalState(Me.OccupancySetpointsUnoccupiedHeatingSetpointValue, Me.OccupancySetpointsUnoccupiedEnabled.Value)
          UpdateOccupancySetpointsValuePropertyOperationalState(Me.OccupancySetpointsUnoccupiedCoolingSetpointValue, Me.OccupancySetpointsUnoccupiedEnabled.Value)

        Case e.Property Is Me.OccupancySetpointsBypassEnabled
          AssignOccupancySetpointValue(Me.OccupancySetpointsBypassHeatingSetpointValue, Me.OccupancySetpointsBypassEnabled.Value)
          AssignOccupancySetpointValue(Me.OccupancySetpointsBypassCoolingSetpointValue, Me.OccupancySetpointsBypassEnabled.Value)
          UpdateOccupancySetpointsValuePropertyOperationalState(Me.OccupancySetpointsBypassHeatingSetpointValue, Me.OccupancySetpointsBypassEnabled.Value)
          UpdateOccupancySetpointsValuePropertyOperationalState(Me.OccupancySetpointsBypassCoolingSetpointValue, Me.OccupancySetpointsBypassEnabled.Value)

        Case e.Property Is Me.OccupancySetpointsStandbyEnabled
          AssignOccupancySetpointValue(Me.OccupancySetpointsStandbyHeatingSetpointValue, Me.OccupancySetpointsStandbyEnabled.Value)
          AssignOccupancySetpointValue(Me.OccupancySetpointsStandbyCoolingSetpointValue, Me.OccupancySetpointsStandbyEnabled.Value)
          UpdateOccupancySetpointsValuePropertyOperationalState(Me.OccupancySetpointsStandbyHeatingSetpointValue, Me.OccupancySetpointsStandbyEnabled.Value)
          UpdateOccupancySetpointsValuePropertyOperationalState(Me.OccupancySetpointsStandbyCoolingSetpointValue, Me.OccupancySetpointsStandbyEnabled.Value)
      End Select
    End Sub

#End Region

#Region "Operational states"

    ''' <summary>
    ''' Overridable entry point used after a mode or management change, after deserialization and
    ''' after copying; it updates operational states first, then units and ranges.
    ''' </summary>
    Protected Overridable Sub UpdateConfigurationAttributes()
      ' Update operational states.
      UpdateOperationalStates()

      ' Update units and min/max/single values.
      UpdateConfigurationUnitsAndRanges()
    End Sub

    ''' <summary>
    ''' Each enabled flag is updated before its two holders; the holders' states use the flag's
    ''' current value, not its operational state.
    ''' </summary>
    Private Sub UpdateOperationalStates()
      Me.UpdateScheduleValueMinValueOperationalState()
      Me.UpdateScheduleValueMaxValueOperationalState()
      Me.UpdateScheduleValueIncrementOperationalState()
      Me.UpdateOccupancySetpointsEnabledPropertyOperationalState(Me.OccupancySetpointsOccupiedEnabled)
      Me.UpdateOccupancySetpointsValuePropertyOperationalState(Me.OccupancySetpointsOccupiedHeatingSetpointValue, Me.OccupancySetpointsOccupiedEnabled.Value)
      Me.UpdateOccupancySetpointsValuePropertyOperationalState(Me.OccupancySetpointsOccupiedCoolingSetpointValue, Me.OccupancySetpointsOccupiedEnabled.Value)
      Me.UpdateOccupancySetpointsEnabledPropertyOperationalState(Me.OccupancySetpointsUnoccupiedEnabled)
      Me.UpdateOccupancySetpointsValuePropertyOperationalState(Me.OccupancySetpointsUnoccupiedHeatingSetpointValue, Me.OccupancySetpointsUnoccupiedEnabled.Value)
      Me.UpdateOccupancySetpointsValuePropertyOperationalState(Me.OccupancySetpointsUnoccupiedCoolingSetpointValue, Me.OccupancySetpointsUnoccupiedEnabled.Value)
      Me.UpdateOccupancySetpointsEnabledPropertyOperationalState(Me.OccupancySetpointsBypassEnabled)
      Me.UpdateOccupancySetpointsValuePropertyOperationalState(Me.OccupancySetpointsBypassHeatingSetpointValue, Me.OccupancySetpointsBypassEnabled.Value)
      Me.UpdateOccupancySetpointsValuePropertyOperationalState(Me.OccupancySetpointsBypassCoolingSetpointValue, Me.OccupancySetpointsBypassEnabled.Value)
      Me.UpdateOccupancySetpointsEnabledPropertyOperationalState(Me.OccupancySetpointsStandbyEnabled)
      Me.UpdateOccupancySetpointsValuePropertyOperationalState(Me.OccupancySetpointsStandbyHeatingSetpointValue, Me.OccupancySetpointsStandbyEnabled.Value)
      Me.UpdateOccupancySetpointsValuePropertyOperationalState(Me.OccupancySetpointsStandbyCoolingSetpointValue, Me.OccupancySetpointsStandbyEnabled.Value)
    End Sub

    ''' <summary>
    ''' Min and max are operational only when the nested schedule is managed and the mode is
    ''' SingleSetpointSchedule; in any other case they are marked not operational with the Available
    ''' state.
    ''' </summary>
    Private Sub UpdateScheduleValueMinValueOperationalState()
      If Me.Schedule.Value.ReferenceManagementEnabledProperty.Value AndAlso
         Me.ScheduleMode.Value = SmartSenseScheduleMode.SingleSetpointSchedule Then
        Me.ScheduleValueMinValue.AddAttribute(New OperationalAttribute(True))
      Else
        Me.ScheduleValueMinValue.AddAttribute(New OperationalAttribute(False, PropertyOperationState.Available))
      End If
    End Sub

    Private Sub UpdateScheduleValueMaxValueOperationalState()
      If Me.Schedule.Value.ReferenceManagementEnabledProperty.Value AndAlso
         Me.ScheduleMode.Value = SmartSenseScheduleMode.SingleSetpointSchedule Then
        Me.ScheduleValueMaxValue.AddAttribute(New OperationalAttribute(True))
      Else
        Me.ScheduleValueMaxValue.AddAttribute(New OperationalAttribute(False, PropertyOperationState.Available))
      End If
    End Sub

    ''' <summary>
    ''' The increment is operational for a managed schedule in every mode except OccupancySchedule.
    ''' </summary>
    Private Sub UpdateScheduleValueIncrementOperationalState()
      If Me.Schedule.Value.ReferenceManagementEnabledProperty.Value AndAlso
         Me.ScheduleMode.Value <> SmartSenseScheduleMode.OccupancySchedule Then
        Me.ScheduleValueIncrement.AddAttribute(New OperationalAttribute(True))
      Else
        Me.ScheduleValueIncrement.AddAttribute(New OperationalAttribute(False, PropertyOperationState.Available))
      End If
    End Sub

    ''' <summary>
    ''' Flags become operational only when the schedule is managed and the mode offers at least one
    ''' side of setpoints.
    ''' </summary>
    Private Sub UpdateOccupancySetpointsEnabledPropertyOperationalState(occupancySetpointsEnabledProperty As GenericProperty(Of Boolean))
      If Me.Schedule.Value.ReferenceManagementEnabledProperty.Value AndAlso
         Me.AreOccupancySetpointsAvailable Then
        occupancySetpointsEnabledProperty.AddAttribute(New OperationalAttribute(True))
      Else
        occupancySetpointsEnabledProperty.AddAttribute(New OperationalAttribute(False, PropertyOperationState.Available))
      End If
    End Sub

    ''' <summary>
    ''' Three outcomes: operational when the schedule is managed, the holder is available in the
    ''' mode and its flag is set; not operational with the Read state when only the flag is cleared;
    ''' not operational with the Available state otherwise. Example: in
    ''' OccupancyHeatingSetpointsSchedule with bypass enabled, the bypass cooling holder gets
    ''' Available because cooling is not offered.
    ''' </summary>
    Private Sub UpdateOccupancySetpointsValuePropertyOperationalState(occupancySetpointsValueProperty As GenericProperty(Of SmartSenseEntityValueHolder), occupancySetpointEnabled As Boolean)
      If Me.Schedule.Value.ReferenceManagementEnabledProperty.Value AndAlso
         IsOccupancySetpointAvailable(occupancySetpointsValueProperty) Then
        If occupancySetpointEnabled Then
          occupancySetpointsValueProperty.AddAttribute(New OperationalAttribute(True))
        Else
          occupancySetpointsValueProperty.AddAttribute(New OperationalAttribute(False, PropertyOperationState.Read))
        End If
      Else
        occupancySetpointsValueProperty.AddAttribute(New OperationalAttribute(False, PropertyOperationState.Available))
      End If
    End Sub

#End Region

#Region "Units and ranges"

    ''' <summary>
    ''' The same base unit is applied to both bounds whenever the unit changes or attributes are
    ''' recomputed.
    ''' </summary>
    Private Sub UpdateConfigurationUnitsAndRanges()
      Me.UpdateScheduleValueMinValueUnitAndRange()
      Me.UpdateScheduleValueMaxValueUnitAndRange()
    End Sub

    Private Sub UpdateScheduleValueMinValueUnitAndRange()
      If Me.ScheduleValueMinValue IsNot Nothing Then
        ' Without a unit the base units are cleared; otherwise UnitsManager maps the selected
        ' engineering unit to the unit used as base.
        If Me.ScheduleValueUnit?.Value Is Nothing Then
          Me.ScheduleValueMinValue.SetBaseUnits(Nothing)
        Else
          Me.ScheduleValueMinValue.SetBaseUnits(UnitsManager.GetUnit(Me.ScheduleValueUnit.Value))
        End If
      End If
    End Sub

    Private Sub UpdateScheduleValueMaxValueUnitAndRange()
      If Me.ScheduleValueMaxValue IsNot Nothing Then
        If Me.ScheduleValueUnit?.Value Is Nothing Then
          Me.ScheduleValueMaxValue.SetBaseUnits(Nothing)
        Else
          Me.ScheduleValueMaxValue.SetBaseUnits(UnitsManager.GetUnit(Me.ScheduleValueUnit.Value))
        End If
      End If
    End Sub

#End Region

#Region "Occupancy setpoints values and default values"

    ''' <summary>
    ''' Reapplies the managed rule to all eight holders, each paired with the enabled flag of its
    ''' own state.
    ''' </summary>
    Private Sub AssignOccupancySetpointsValues()
      AssignOccupancySetpointValue(Me.OccupancySetpointsOccupiedHeatingSetpointValue, Me.OccupancySetpointsOccupiedEnabled.Value)
      AssignOccupancySetpointValue(Me.OccupancySetpointsOccupiedCoolingSetpointValue, Me.OccupancySetpointsOccupiedEnabled.Value)
      AssignOccupancySetpointValue(Me.OccupancySetpointsUnoccupiedHeatingSetpointValue, Me.OccupancySetpointsUnoccupiedEnabled.Value)
      AssignOccupancySetpointValue(Me.OccupancySetpointsUnoccupiedCoolingSetpointValue, Me.OccupancySetpointsUnoccupiedEnabled.Value)
      AssignOccupancySetpointValue(Me.OccupancySetpointsBypassHeatingSetpointValue, Me.OccupancySetpointsBypassEnabled.Value)
      AssignOccupancySetpointValue(Me.OccupancySetpointsBypassCoolingSetpointValue, Me.OccupancySetpointsBypassEnabled.Value)
      AssignOccupancySetpointValue(Me.OccupancySetpointsStandbyHeatingSetpointValue, Me.OccupancySetpointsStandbyEnabled.Value)
      AssignOccupancySetpointValue(Me.OccupancySetpointsStandbyCoolingSetpointValue, Me.OccupancySetpointsStandbyEnabled.Value)
    End Sub

    Private Sub AssignOccupancySetpointValue(occupancySetpointsValueProperty As GenericProperty(Of SmartSenseEntityValueHolder), occupancySetpointEnabled As Boolean)
      ' The holder's previous managed state and its registered auto-value index are captured
      ' before anything changes, so the code below can tell whether this call toggled it.
      Dim valueHolder = occupancySetpointsValueProperty.Value
      Dim valueReferenceManagementEnabled = valueHolder.ReferenceManagementEnabledProperty.Value
      Dim valueRegistrationInfosIndex = Me.GetValueHolderAutoValueRegistrationInfosIndex(valueHolder)

      ' A holder is managed only when all three conditions hold: the nested schedule is managed,
      ' the holder is available in the current mode, and the flag of its state is set.
      If Me.Schedule.Value.ReferenceManagementEnabledProperty.Value AndAlso
         IsOccupancySetpointAvailable(occupancySetpointsValueProperty) AndAlso
         occupancySetpointEnabled Then
        valueHolder.ReferenceManagementEnabledProperty.Value = True
      Else
        valueHolder.ReferenceManagementEnabledProperty.Value = False
      End If

      ' Nothing more happens unless the managed state actually flipped, so calling this again with
      ' the same inputs creates or removes nothing.
      If valueReferenceManagementEnabled <> valueHolder.ReferenceManagementEnabledProperty.Value Then
        Select Case valueHolder.ReferenceManagementEnabledProperty.Value
          Case True
            ' A newly managed holder gets an auto value only if it references none (-1); an
            ' existing reference is kept as it is and is not registered.
            If valueHolder.ReferenceIndexProperty.Value = -1 Then
              ' Create auto value.
              Me.CreateAndRegisterAutoValue(GetOccupancySetpointDefaultValueName(occupancySetpointsValueProperty), valueHolder)
            End If

          Case False
            ' The value is released only if the holder still references the index recorded when
            ' its auto value was created, so a value the holder was pointed to later is left
            ' alone. Example: registered index 4 with the holder still at 4 leads to a removal
            ' attempt; if the holder is at 7 instead, nothing is removed and the registration
            ' stays.
            If valueHolder.ReferenceIndexProperty.Value <> -1 AndAlso
               valueHolder.ReferenceIndexProperty.Value = valueRegistrationInfosIndex AndAlso
               Me.TryRemoveAndUnregisterAutoValue(valueHolder.ReferenceIndexProperty.Value, valueHolder) Then
              ' Reached only when TryRemoveAndUnregisterAutoValue returned True; on a False result
              ' the registration has already been dropped there, while the holder keeps its
              ' reference.
              valueHolder.ReferenceIndexProperty.Value = -1
              occupancySetpointsValueProperty.Save()
            End If
        End Select
      End If
    End Sub

    ''' <summary>
    ''' Base name of a new auto value for each holder; CreateAndRegisterAutoValue makes it unique
    ''' through the value manager. A property other than the eight holders gets the generic name.
    ''' </summary>
    Private Function GetOccupancySetpointDefaultValueName(occupancySetpointProperty As GenericProperty(Of SmartSenseEntityValueHolder)) As String
      Select Case True
        Case occupancySetpointProperty Is Me.OccupancySetpointsOccupiedHeatingSetpointValue
          Return "Occupied Heating Setpoint"

        Case occupancySetpointProperty Is Me.OccupancySetpointsOccupiedCoolingSetpointValue
          Return "Occupied Cooling Setpoint"

        Case occupancySetpointProperty Is Me.OccupancySetpointsUnoccupiedHeatingSetpointValue
          Return "Unoccupied Heating Setpoint"

        Case occupancySetpointProperty Is Me.OccupancySetpointsUnoccupiedCoolingSetpointValue
          Return "Unoccupied Cooling Setpoint"

        Case occupancySetpointProperty Is Me.OccupancySetpointsBypassHeatingSetpointValue
          Return "Bypass Heating Setpoint"

        Case occupancySetpointProperty Is Me.OccupancySetpointsBypassCoolingSetpointValue
          Return "Bypass Cooling Setpoint"

        Case occupancySetpointProperty Is Me.OccupancySetpointsStandbyHeatingSetpointValue
          Return "Standby Heating Setpoint"

        Case occupancySetpointProperty Is Me.OccupancySetpointsStandbyCoolingSetpointValue
          Return "Standby Cooling Setpoint"

        Case Else
          Return "New Value"
      End Select
    End Function

    ''' <summary>
    ''' A holder is available when the mode offers its side. Example: in
    ''' OccupancyCoolingSetpointsSchedule the occupied cooling holder is available and the occupied
    ''' heating holder is not; a property that is none of the eight holders is never available.
    ''' </summary>
    Public Function IsOccupancySetpointAvailable(occupancySetpointProperty As GenericProperty(Of SmartSenseEntityValueHolder)) As Boolean
      Return (AreOccupancyCoolingSetpointsAvailable AndAlso IsOccupancyCoolingSetpoint(occupancySetpointProperty)) OrElse
             (AreOccupancyHeatingSetpointsAvailable AndAlso IsOccupancyHeatingSetpoint(occupancySetpointProperty))
    End Function

    ''' <summary>
    ''' Compared by reference against this instance's own properties, so a holder property of
    ''' another schedule never matches.
    ''' </summary>
    Public Function IsOccupancyCoolingSetpoint(occupancySetpointProperty As GenericProperty(Of SmartSenseEntityValueHolder)) As Boolean
      Return occupancySetpointProperty Is Me.OccupancySetpointsOccupiedCoolingSetpointValue OrElse
             occupancySetpointProperty Is Me.OccupancySetpointsUnoccupiedCoolingSetpointValue OrElse
             occupancySetpointProperty Is Me.OccupancySetpointsBypassCoolingSetpointValue OrElse
             occupancySetpointProperty Is Me.OccupancySetpointsStandbyCoolingSetpointValue
    End Function

    Public Function IsOccupancyHeatingSetpoint(occupancySetpointProperty As GenericProperty(Of SmartSenseEntityValueHolder)) As Boolean
      Return occupancySetpointProperty Is Me.OccupancySetpointsOccupiedHeatingSetpointValue OrElse
             occupancySetpointProperty Is Me.OccupancySetpointsUnoccupiedHeatingSetpointValue OrElse
             occupancySetpointProperty Is Me.OccupancySetpointsBypassHeatingSetpointValue OrElse
             occupancySetpointProperty Is Me.OccupancySetpointsStandbyHeatingSetpointValue
    End Function

#End Region

#Region "Dependencies"

    ''' <summary>
    ''' Returns -1 both for Nothing and for an unregistered holder, the same value
    ''' ReferenceIndexProperty holds when it references no value.
    ''' </summary>
    Protected Function GetValueHolderAutoValueRegistrationInfosIndex(valueHolder As SmartSenseEntityValueHolder) As Integer
      If valueHolder Is Nothing Then
        Return -1
      Else
        If Me.ValueHolderAutoValueRegistrationInfos.ContainsKey(valueHolder) Then
          Return Me.ValueHolderAutoValueRegistrationInfos(valueHolder).ValueIndex
        Else
          Return -1
        End If
      End If
    End Function

    ''' <summary>
    ''' Nothing for a Nothing or unregistered holder; a registered holder can also carry a Nothing
    ''' CRC, for example one restored without an AutoValueCrc entry.
    ''' </summary>
    Protected Function GetValueHolderAutoValueRegistrationInfosCrc(valueHolder As SmartSenseEntityValueHolder) As UInteger?
      If valueHolder Is Nothing Then
        Return Nothing
      Else
        If Me.ValueHolderAutoValueRegistrationInfos.ContainsKey(valueHolder) Then
          Return Me.ValueHolderAutoValueRegistrationInfos(valueHolder).ValueCrc
        Else
          Return Nothing
        End If
      End If
    End Function

    ''' <summary>
    ''' Indexer assignment adds or replaces, so registering the same holder twice keeps only the
    ''' latest index and CRC; a Nothing holder is ignored.
    ''' </summary>
    Protected Sub SetValueHolderAutoValueRegistrationInfos(valueHolder As SmartSenseEntityValueHolder,
                                                           valueIndex As Integer,
                                                           valueCrc As UInteger?)
      If valueHolder Is Nothing Then
        Return
      End If

      Me.ValueHolderAutoValueRegistrationInfos(valueHolder) = New SmartSenseAutoValueRegistrationInfo(valueIndex, valueCrc)
    End Sub

    ''' <summary>
    ''' Dictionary.Remove returns False for an absent key without throwing, so unregistering an
    ''' unknown holder is harmless.
    ''' </summary>
    Protected Sub RemoveValueHolderAutoValueRegistrationInfosIndex(valueHolder As SmartSenseEntityValueHolder)
      If valueHolder Is Nothing Then
        Return
      End If

      Me.ValueHolderAutoValueRegistrationInfos.Remove(valueHolder)
    End Sub

    ''' <summary>
    ''' The value is named uniquely and saved, then the holder is pointed at its index and saved,
    ''' and only then are the index and CRC recorded, so the CRC is computed after the name is set.
    ''' If the holder creates no value, it keeps its -1 reference and nothing is registered.
    ''' </summary>
    Protected Sub CreateAndRegisterAutoValue(valueName As String, valueHolder As SmartSenseValueHolder)
      Dim autoValue = valueHolder.CreateValue()
      If autoValue Is Nothing Then
        Return
      End If

      autoValue.Name.Value = valueHolder.ValueManager.GetUniqueValueName(valueName)
      autoValue.Save()

      valueHolder.ReferenceIndexProperty.Value = autoValue.Index
      valueHolder.Save()

      Me.RegisterAutoValue(valueHolder, autoValue)
    End Sub

    Protected Sub RegisterAutoValue(valueHolder As SmartSenseEntityValueHolder,
                                    value As SmartSenseValue)
      ' A Nothing value still records an entry, with index -1 and no CRC.
      If value Is Nothing Then
        Me.SetValueHolderAutoValueRegistrationInfos(valueHolder, -1, Nothing)
        Return
      End If

      Me.SetValueHolderAutoValueRegistrationInfos(valueHolder, value.Index, value.ComputeConfigurationCrc())
    End Sub

    Protected Function TryRemoveAndUnregisterAutoValue(valueIndex As Integer, valueHolder As SmartSenseValueHolder) As Boolean
      If valueHolder Is Nothing Then
        Return False
      End If

      ' The CRC is read before unregistering because unregistering drops it. Removal is then left
      ' to the value manager's TryRemoveAutoValueIfUnused with that index and CRC; a holder
      ' without a value manager returns False, after already being unregistered.
      Dim crc = Me.GetValueHolderAutoValueRegistrationInfosCrc(valueHolder)
      Me.UnRegisterAutoValue(valueHolder)

      If valueHolder.ValueManager Is Nothing Then
        Return False
      End If

      Return valueHolder.ValueManager.TryRemoveAutoValueIfUnused(valueIndex, crc)
    End Function

    Protected Sub UnRegisterAutoValue(valueHolder As SmartSenseEntityValueHolder)
      Me.RemoveValueHolderAutoValueRegistrationInfosIndex(valueHolder)
    End Sub

#End Region

#Region "Specific business logic"

    ''' <summary>
    ''' Null-conditional access returns Nothing, instead of throwing, when the Schedule property is
    ''' Nothing.
    ''' </summary>
    Public Function GetScheduleHolder() As SmartSenseScheduleHolder
      Return Me.Schedule?.Value
    End Function

    ''' <summary>
    ''' A missing holder yields no resource rather than an exception.
    ''' </summary>
    Public Function GetScheduleResource() As BacnetIPScheduleResource
      Return Me.GetScheduleHolder()?.GetScheduleResource()
    End Function

    Public Function GetOccupancyEnumFilter() As UInteger
      Return GetOccupancyEnumFilter(Me)
    End Function

    ''' <summary>
    ''' Which occupancy states pass the filter depends on the mode: the three setpoint modes use the
    ''' four enabled flags, OccupancySchedule lets all four through, and any other mode lets none
    ''' through. Example: a setpoint mode with occupied and bypass enabled gives 1 Or 4 = 5,
    ''' OccupancySchedule gives 15, and SingleSetpointSchedule gives 0.
    ''' </summary>
    Public Shared Function GetOccupancyEnumFilter(schedule As SmartSenseSchedule) As UInteger
      Dim occupiedEnabled As Boolean
      Dim unoccupiedEnabled As Boolean
      Dim bypassEnabled As Boolean
      Dim standbyEnabled As Boolean
      Select Case schedule.ScheduleMode.Value
        Case SmartSenseScheduleMode.OccupancySetpointsSchedule,
             SmartSenseScheduleMode.OccupancyCoolingSetpointsSchedule,
             SmartSenseScheduleMode.OccupancyHeatingSetpointsSchedule
          occupiedEnabled = schedule.OccupancySetpointsOccupiedEnabled.Value
          unoccupiedEnabled = schedule.OccupancySetpointsUnoccupiedEnabled.Value
          bypassEnabled = schedule.OccupancySetpointsBypassEnabled.Value
          standbyEnabled = schedule.OccupancySetpointsStandbyEnabled.Value

        Case SmartSenseScheduleMode.OccupancySchedule
          occupiedEnabled = True
          unoccupiedEnabled = True
          bypassEnabled = True
          standbyEnabled = True

        Case Else
          occupiedEnabled = False
          unoccupiedEnabled = False
          bypassEnabled = False
          standbyEnabled = False
      End Select
      Return GetOccupancyEnumFilter(occupiedEnabled, unoccupiedEnabled, bypassEnabled, standbyEnabled)
    End Function

    ''' <summary>
    ''' One bit per state (occupied 1, unoccupied 2, bypass 4, standby 8), combined with Or into a
    ''' value from 0 to 15.
    ''' </summary>
    Public Shared Function GetOccupancyEnumFilter(occupiedEnabled As Boolean, unoccupiedEnabled As Boolean, bypassEnabled As Boolean, standbyEnabled As Boolean) As UInteger
      Dim value As UInteger
      value = CUInt(If(occupiedEnabled, 1, 0) Or If(unoccupiedEnabled, 2, 0) Or If(bypassEnabled, 4, 0) Or If(standbyEnabled, 8, 0))
      Return value
    End Function

    ''' <summary>
    ''' Builds the choice list for ScheduleValueIncrement: only steps 1, 5 and 10 are kept, each
    ''' keyed by its _IncrementSteps key and labelled with the step scaled by the current precision,
    ''' formatted with the current culture. Example: precision 1 yields keys 0, 5 and 7 labelled
    ''' 0.1, 0.5 and 1; precision 0 yields 1, 5 and 10.
    ''' </summary>
    Protected Function OnQueryScheduleValueIncrements() As List(Of PropertyEnumMember)
      Dim increments = New List(Of PropertyEnumMember)

      For Each kvp In SmartSenseSchedule._IncrementSteps
        If kvp.Value = 1 OrElse
           kvp.Value = 5 OrElse
           kvp.Value = 10 Then
          Dim value As Double = ((1 / Math.Pow(10, Me.ScheduleValuePrecision.Value)) * kvp.Value)
          increments.Add(New PropertyEnumMember(kvp.Key, Convert.ToString(value)))
        Else
          Continue For
        End If
      Next

      Return increments
    End Function

    Public Function GetScheduleValueIncrementValue() As Single
      Dim incrementStep As Double
      If SmartSenseSchedule._IncrementSteps.TryGetValue(Me.ScheduleValueIncrement.Value, incrementStep) Then
        ' The step is used as it is, so fractional steps such as 1.25 or 2.5 keep their fraction.
        ' The steps offered as choices (1, 5 and 10) are whole.
        ' For example, key 7 with precision 2 gives 10 / 100 = 0.1.
        Dim value As Double = ((1 / Math.Pow(10, Me.ScheduleValuePrecision.Value)) * incrementStep)
        Return CSng(value)
      End If
      ' A stored key missing from _IncrementSteps gives an increment of 0, and
      ' GetScheduleValueIncrementDecimalsValue then reports 0 decimals.
      Return 0
    End Function

    ''' <summary>
    ''' Counts the digits after the point in the invariant-culture text of the increment, so the
    ''' current culture's decimal separator cannot affect it. Example: key 1 (1.25) with precision 2
    ''' gives 0.0125, which is four decimals; key 7 with precision 0 gives 10, with no point, so
    ''' zero decimals.
    ''' </summary>
    Public Function GetScheduleValueIncrementDecimalsValue() As Integer
      Dim valueString As String = Me.GetScheduleValueIncrementValue.ToString(CultureInfo.InvariantCulture)

      ' Obtains the number of decimals from the increment value taking into consideration the current type and value precision.
      If valueString.Contains(".") Then
        Return valueString.Split("."c)(1).Length
      Else
        Return 0
      End If
    End Function

#End Region

#Region "ISmartSenseValueHolderContainer implementation"

    ''' <summary>
    ''' Direct holders come from this component's property tree; indirect ones are added only on
    ''' request, and there are none unless a subclass overrides GetIndirectValueHolders.
    ''' </summary>
    Public Function GetValueHolders(includeIndirect As Boolean) As List(Of SmartSenseValueHolder) Implements ISmartSenseValueHolderContainer.GetValueHolders
      Dim valueHolders = GetDirectValueHolders()

      If includeIndirect Then
        valueHolders.AddRange(Me.GetIndirectValueHolders())
      End If

      Return valueHolders
    End Function

    Protected Overridable Function GetDirectValueHolders() As List(Of SmartSenseValueHolder)
      ' The True argument is passed straight to ObjectPropertyContainerHelper.GetContainersOfType;
      ' ToList gives a new list that GetValueHolders may extend.
      Return ObjectPropertyContainerHelper.GetContainersOfType(Of SmartSenseValueHolder)(Me, True).ToList()
    End Function

    Protected Overridable Function GetIndirectValueHolders() As List(Of SmartSenseValueHolder)
      Return New List(Of SmartSenseValueHolder)
    End Function

#End Region

#Region "Cloning / Copying"

    ''' <inheritdoc/>
    Public Overrides Function Clone() As Braretix.Shared.Properties.Component
      ' The new instance starts from the four constructor settings, and CopyTo then copies the
      ' remaining state onto it.
      Dim component As Braretix.Shared.Properties.Component = New SmartSenseSchedule(Me.Name.Value, Me.ScheduleMode.Value, Me.Schedule.Value.ScheduleValueType.Value, Me.Schedule.Value.ScheduleEnumerationName.Value)
      CopyTo(component)
      Return component
    End Function

    ''' <inheritdoc/>
    Protected Overrides Sub EndCopyFrom(source As Braretix.Shared.Properties.Component)
      ' After the base copy finishes, operational attributes and units are recomputed from the
      ' copied mode, flags and unit, so they agree with the copied values.
      MyBase.EndCopyFrom(source)

      Me.UpdateConfigurationAttributes()
    End Sub

#End Region

  End Class
End Namespace
