' Presents a BACnet hardware input resource as a set of editable view-model properties, and keeps
' their units, ranges, precisions, labels and operational states in line with the chosen signal
' interpretation and signal type. InitializeViewProperties binds each view property to its model
' counterpart. It also reads the input's hardware feature mask from the device template and
' attaches four change handlers. When the interpretation, the signal type or the out-of-range and
' signal-fault switches change, a Reset pass removes the derived attributes and an Assign pass
' rebuilds them from the current selection, with all changes queued through
' PropertyAttributeBatchUpdateScope. The cached feature mask decides which interpretations and
' signal types the editor offers, and it is re-read whenever the resource index changes. Helper
' routines fill the lookup table for the thermistor, setpoint-offset and multi-level cases and
' keep its labels and ranges current.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.Bacnet
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Properties.ValueType
Imports Braretix.Shared.Tools

Namespace Configuration.Bacnet.ViewModel
    ''' <summary>
    ''' Block view model for a hardware input. IEnumerationEditable lets the Default property be
    ''' edited as an enumeration in Digital and MultiLevel modes. ICovSubscribableObject is served
    ''' by two explicit accessors that look up the COV properties by name.
    ''' </summary>
    <ResourceBlockInfo(GetType(BacnetHardwareInput))>
    Public Class BacnetHardwareInputResourceViewModel
        Inherits BacnetObjectResourceViewModel
        Implements IEnumerationEditable, ICovSubscribableObject

        Public Const YMaxInit = 100
        ''' <summary>
        ''' Output span used when a setpoint-offset table is first laid out: the outer Y values
        ''' become -4 and +4.
        ''' </summary>
        Public Const SetpointTemperatureRangeInit = 4
        ''' <summary>
        ''' Fraction of the X span at which the setpoint-offset dead band starts; with a 0 to 10000
        ''' span, ComputeRangeFactor places it at 4500.
        ''' </summary>
        Public Const SetpointNegativeMaximumFactorInit = 0.45
        ''' <summary>
        ''' Fraction of the X span at which the setpoint-offset dead band ends; with a 0 to 10000
        ''' span, it lies at 5500.
        ''' </summary>
        Public Const SetpointPositiveMinimumFactorInit = 0.55
        Public Const SetpointResistanceMaxInit = 10000
        ''' <summary>
        ''' Upper bound on the number of multi-level states written into the lookup table, however
        ''' many states the resource format lists.
        ''' </summary>
        Public Const MaximumLookupTableEntries = 32

        Private m_ManualChange As Boolean
        Private m_SuspendedProperties As List(Of ObjectProperty)
        ''' <summary>
        ''' Cached result of testing the FastPulse bit of m_Features; it decides whether
        ''' FastPulseActive becomes operational in Pulse mode.
        ''' </summary>
        Private m_SupportFastPulse As Boolean
        ''' <summary>
        ''' Hardware feature bit mask for this input's index. It is read in InitializeViewProperties
        ''' and again in OnModelResourceIndexChanged, and the SupportedSignal* filters test it bit
        ''' by bit.
        ''' </summary>
        Private m_Features As HardwareInputFeatures

        Private ReadOnly Property ICovSubscribableObject_CovMinSendTime As ObjectProperty Implements ICovSubscribableObject.CovMinSendTime
            Get
                ' Returns Nothing instead of failing when the property has not been registered
                ' yet, for example before InitializeViewProperties has run.
                Return If(Properties.Contains("CovMinSendTime"), Properties("CovMinSendTime"), Nothing)
            End Get
        End Property

        Private ReadOnly Property ICovSubscribableObject_CovPeriod As ObjectProperty Implements ICovSubscribableObject.CovPeriod
            Get
                Return If(Properties.Contains("CovPeriod"), Properties("CovPeriod"), Nothing)
            End Get
        End Property

        Protected ReadOnly Property ConfigurableObjectTypes As ObjectType()
            Get
                Return {ObjectType.MultiStateInput,
                                        ObjectType.BinaryInput,
                                        Nothing}
            End Get
        End Property

        ''' <summary>
        ''' Maps the interpretation to a BACnet object type: MultiLevel gives MultiStateInput,
        ''' Digital gives BinaryInput, and every other interpretation, Pulse and Thermistor
        ''' included, gives AnalogInput.
        ''' </summary>
        Public Overrides ReadOnly Property ObjectType As ObjectType
            Get
                Dim objectTypeValue As ObjectType
                If (SignalInterpretation.Value = InputSignalInterpretation.MultiLevel) Then
                    objectTypeValue = Global.Braretix.Network.Data.Bacnet.ObjectType.MultiStateInput
                ElseIf (SignalInterpretation.Value = InputSignalInterpretation.Digital) Then
                    objectTypeValue = Global.Braretix.Network.Data.Bacnet.ObjectType.BinaryInput
                Else
                    objectTypeValue = Global.Braretix.Network.Data.Bacnet.ObjectType.AnalogInput
                End If

                Return objectTypeValue
            End Get
        End Property

        <Category("Options")>
        <DefaultValue(False)>
        <DisplayName("Reverse action")>
        <Operational(False)>
        Public ReadOnly Property ReverseAction As GenericProperty(Of Boolean)
            Get
                Return Properties("ReverseAction")
            End Get
        End Property

        <Category("Options")>
        <DefaultValue(False)>
        <DisplayName("Use filter")>
        <Operational(False)>
        Public ReadOnly Property UseFilter As GenericProperty(Of Boolean)
            Get
                Return Properties("UseFilter")
            End Get
        End Property

        <Category("Options")>
        <DefaultValue(False)>
        <DisplayName("Use override")>
        <Operational(False)>
        <ResourceDrivenUserTrigger(True, True)>
        Public ReadOnly Property UseOverride As GenericProperty(Of Boolean)
            Get
                Return Properties("UseOverride")
            End Get
        End Property

        <Category("Out Of Range Management")>
        <DefaultValue(False)>
        <DisplayName("Check out of range")>
        <Operational(False)>
        Public ReadOnly Property CheckOutOfRange As GenericProperty(Of Boolean)
            Get
                Return Properties("CheckOutOfRange")
            End Get
        End Property

        <Category("Electrical Fault Management")>
        <DefaultValue(False)>
        <DisplayName("Check signal fault")>
        <Operational(False)>
        Public ReadOnly Property CheckSignalFault As GenericProperty(Of Boolean)
            Get
                Return Properties("CheckSignalFault")
            End Get
        End Property

        <Category("Options")>
        <DefaultValue(False)>
        <DisplayName("Smooth curve")>
        <Operational(False)>
        Public ReadOnly Property UseBezierInterpolation As GenericProperty(Of Boolean)
            Get
                Return Properties("UseBezierInterpolation")
            End Get
        End Property

        ''' <summary>
        ''' Hidden from the property grid. Its entries are labelled "Signal value #n" and "Output
        ''' value #n" by UpdateLookupTableEntries, and their ranges and units are set by the
        ''' UpdateLookupTable* routines.
        ''' </summary>
        <Browsable(False)>
        <Category("Signal Configuration")>
        <Operational(False, PropertyOperationState.NonOperational)>
        Public ReadOnly Property LookupTable As GenericProperty(Of LookupTableViewModel)
            Get
                Return Properties("LookupTable")
            End Get
        End Property

        ''' <summary>
        ''' The offered choices come from OnQuerySupportedSignalTypes, which filters the enum
        ''' against the hardware feature mask.
        ''' </summary>
        <Category("Selection")>
        <DisplayName("Signal type")>
        <ValueRepresentation(ValueRepresentation.CustomEnum)>
        <CustomEnumProvider("OnQuerySupportedSignalTypes", False, True)>
        <Operational(False)>
        Public ReadOnly Property SignalType As GenericProperty(Of InputSignalType)
            Get
                Return Properties("SignalType")
            End Get
        End Property

        ''' <summary>
        ''' The offered choices come from OnQuerySupportedSignalInterpretations. A change raises
        ''' OnSignalInterpretationChanged, which rebuilds almost every derived attribute in the
        ''' class.
        ''' </summary>
        <Category("Signal")>
        <DisplayName("Interpretation")>
        <ValueRepresentation(ValueRepresentation.CustomEnum)>
        <CustomEnumProvider("OnQuerySupportedSignalInterpretations", False, True)>
        <ResourceDrivenUserTrigger(True, True)>
        Public ReadOnly Property SignalInterpretation As GenericProperty(Of InputSignalInterpretation)
            Get
                Return Properties("SignalInterpretation")
            End Get
        End Property

        ''' <summary>
        ''' Its base unit, its symmetric range of plus or minus MaximumValueForSignalType and its
        ''' precision all follow the signal type; see UpdateSignalOffsetUnitAndRange.
        ''' </summary>
        <Category("Selection")>
        <DisplayName("Signal offset")>
        <Operational(False)>
        Public ReadOnly Property SignalOffset As PropertyWithUnits(Of Single)
            Get
                Return Properties("SignalOffset")
            End Get
        End Property

        ''' <summary>
        ''' Editable only while CheckSignalFault is on; UpdateSignalLimitOperationalState makes it
        ''' visible but non-configurable otherwise.
        ''' </summary>
        <Category("Electrical Fault Management")>
        <DisplayName("Signal low limit")>
        <Operational(False)>
        Public ReadOnly Property SignalLowLimit As PropertyWithUnits(Of Single)
            Get
                Return Properties("SignalLowLimit")
            End Get
        End Property

        <Category("Electrical Fault Management")>
        <DisplayName("Signal high limit")>
        <Operational(False)>
        Public ReadOnly Property SignalHighLimit As PropertyWithUnits(Of Single)
            Get
                Return Properties("SignalHighLimit")
            End Get
        End Property

        <Category("Output Configuration")>
        <Operational(False)>
        Public ReadOnly Property Offset As PropertyWithUnits(Of Single)
            Get
                Return Properties("Offset")
            End Get
        End Property

        ''' <summary>
        ''' In Pulse mode UpdateMinimumMaximumOperationalState relabels this property "Falling
        ''' increment" and moves it to the Configuration category.
        ''' </summary>
        <Category("Out Of Range Management")>
        <DisplayName("Minimum")>
        <Operational(False)>
        Public ReadOnly Property Minimum As PropertyWithUnits(Of Single)
            Get
                Return Properties("Minimum")
            End Get
        End Property

        ''' <summary>
        ''' In Pulse mode UpdateMinimumMaximumOperationalState relabels this property "Rising
        ''' increment" and moves it to the Configuration category.
        ''' </summary>
        <Category("Out Of Range Management")>
        <DisplayName("Maximum")>
        <Operational(False)>
        Public ReadOnly Property Maximum As PropertyWithUnits(Of Single)
            Get
                Return Properties("Maximum")
            End Get
        End Property

        ''' <summary>
        ''' Shown through GetFormattedDefaultValue. In Digital and MultiLevel modes
        ''' UpdateDefaultPropertyAttribute adds an enum provider, so the value is then picked from
        ''' the enumeration states.
        ''' </summary>
        <Category("Output Configuration")>
        <DisplayName("Default value")>
        <Reportable(True, 30, "Default Value")>
        <DisplayValueProvider("GetFormattedDefaultValue")>
        <Operational(False)>
        Public ReadOnly Property [Default] As PropertyWithUnits(Of Single)
            Get
                Return Properties("Default")
            End Get
        End Property

        ''' <summary>
        ''' Boolean shown as a two-member list by OnQueryFastPulsActiveMembers. It is operational
        ''' only in Pulse mode and only when the hardware reports the FastPulse feature.
        ''' </summary>
        <Category("Configuration")>
        <DisplayName("Supply type")>
        <CustomEnumProvider("OnQueryFastPulsActiveMembers")>
        <Operational(False, PropertyOperationState.NonOperational)>
        Public ReadOnly Property FastPulseActive As GenericProperty(Of Boolean)
            Get
                Return Properties("FastPulseActive")
            End Get
        End Property

        <Category("BACnet Properties")>
        <DefaultValue(95)>
        <DisplayName("Object unit")>
        <ValueRepresentation(ValueRepresentation.CustomEnum)>
        <Operational(False)>
        Public ReadOnly Property ObjectUnit As GenericProperty(Of EngineeringUnits)
            Get
                Return Properties("ObjectUnit")
            End Get
        End Property

        <Category("BACnet Properties")>
        <DefaultValue(5)>
        <DisplayName("COV min send time")>
        <Range(0, UInt16.MaxValue)>
        <Operational(False)>
        Public ReadOnly Property CovMinSendTime As PropertyWithUnits(Of Integer)
            Get
                Return Properties("CovMinSendTime")
            End Get
        End Property

        <Category("BACnet Properties")>
        <DefaultValue(300)>
        <DisplayName("COV max send time")>
        <Range(0, UInt16.MaxValue)>
        <Operational(False)>
        Public ReadOnly Property CovPeriod As PropertyWithUnits(Of Integer)
            Get
                Return Properties("CovPeriod")
            End Get
        End Property

        <Category("BACnet Properties")>
        <DefaultValue(1)>
        <DisplayName("COV increment")>
        <Operational(False)>
        Public ReadOnly Property CovIncrement As PropertyWithUnits(Of Single)
            Get
                Return Properties("CovIncrement")
            End Get
        End Property

        ''' <summary>
        ''' The choices are the thermistors from ThermistorManager whose requirements the device
        ''' platform supports. The selected id drives AssignThermistorTableValues.
        ''' </summary>
        <Category("Selection")>
        <DisplayName("Thermistor type")>
        <DefaultValue(4)>
        <CustomEnumProvider("OnQueryThermistorTypeMembers", False, True)>
        <Operational(False)>
        Public ReadOnly Property ThermistorType As GenericProperty(Of Integer)
            Get
                Return Properties("ThermistorType")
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
        ''' Full-scale value of the selected signal type, used as the upper bound of the signal
        ''' ranges and lookup-table X values. Resistance gives 350000, 0-10 V gives 10, 0-20 mA
        ''' gives 20 and 0-5 V gives 5. Any other type gives 0, which then also becomes that upper
        ''' bound.
        ''' </summary>
        Public ReadOnly Property MaximumValueForSignalType As Double
            Get
                Dim max As Double = 0
                Select Case SignalType.Value
                    Case InputSignalType.Resistance
                        max = 350000
                    Case InputSignalType.Voltage0To10Volts
                        max = 10
                    Case InputSignalType.Current0To20Milliamps
                        max = 20
                    Case InputSignalType.Voltage0To5Volts
                        max = 5
                End Select
                Return max
            End Get
        End Property

        ''' <summary>
        ''' Base unit for the signal-side properties (signal offset, signal limits). Types without a
        ''' physical unit get EngineeringUnits.None.
        ''' </summary>
        Public ReadOnly Property UnitForSignalType As Unit
            Get
                Dim unit As Unit

                Select Case SignalType.Value
                    Case InputSignalType.Current0To20Milliamps
                        unit = UnitsManager.GetUnit(EngineeringUnits.Milliamperes)
                    Case InputSignalType.Resistance
                        unit = UnitsManager.GetUnit(EngineeringUnits.Ohms)
                    Case InputSignalType.Voltage0To10Volts, InputSignalType.Voltage0To5Volts
                        unit = UnitsManager.GetUnit(EngineeringUnits.Volts)
                    Case Else
                        unit = UnitsManager.GetUnit(EngineeringUnits.None)
                End Select

                Return unit
            End Get
        End Property

        ''' <summary>
        ''' Voltage and current signals get four decimal places; every other signal type, resistance
        ''' included, gets zero.
        ''' </summary>
        Public ReadOnly Property NumericPrecisionForSignalType As Integer
            Get
                Dim precision = 0
                Select Case SignalType.Value
                    Case InputSignalType.Voltage0To10Volts, InputSignalType.Current0To20Milliamps, InputSignalType.Voltage0To5Volts
                        precision = 4
                End Select

                Return precision
            End Get
        End Property

        ''' <summary>
        ''' Nothing when the object unit is None, so that the output-side properties given this unit
        ''' show no unit at all.
        ''' </summary>
        Public ReadOnly Property UnitFromObject As Unit
            Get
                Dim unit As Unit = Nothing
                If (ObjectUnit.Value <> EngineeringUnits.None) Then
                    unit = UnitsManager.GetUnit(ObjectUnit.Value)
                End If

                Return unit
            End Get
        End Property

        ''' <summary>
        ''' Read-only text computed by GetFormattedObjectType. It appears in reports under "Type".
        ''' </summary>
        <Browsable(False)>
        <Reportable(True, 30, "Type")>
        Public ReadOnly Property ReportableType As CustomGenericProperty(Of String)
            Get
                Return Properties("ReportableType")
            End Get
        End Property

        Public Sub New(owner As AdvancedConfigurableResource)
            MyBase.New(owner)
        End Sub

        ''' <summary>
        ''' Builds the view properties in a fixed order. The feature mask is read first, then the
        ''' model-bound properties are created, then their units are frozen, the alarm is attached
        ''' and the handlers are wired. Last, the measurement system and the derived attributes are
        ''' applied. Each property is registered under the same name string its getter uses to look
        ''' it up, so a renamed registration would break the matching getter.
        ''' </summary>
        Protected Overrides Sub InitializeViewProperties()
            MyBase.InitializeViewProperties()

            Dim bacnetInput = CType(ModelResource, BacnetHardwareInputResource)

            ' The feature mask depends on ModelResource.Index, so two inputs on the same device
            ' can offer different interpretations and signal types.
            m_Features = CType(CType(ModelResource.DevicePlatform, Platforms.Bacnet.BacnetPlatform).DeviceTemplate.GetComponent(GetType(HardwareInputComponent)), HardwareInputComponent).GetHardwareInputFeatures(ModelResource.Index)
            m_SupportFastPulse = ((m_Features And HardwareInputFeatures.FastPulse) = HardwareInputFeatures.FastPulse)

            ' Each call pairs a model property with a new view property; most property getters in
            ' this class read Properties by the name registered here.
            AddViewModelPropertyWithReference(bacnetInput.CovMinSendTime, New PropertyWithUnits(Of Integer)(Me, "CovMinSendTime", UnitsManager.GetUnit(EngineeringUnits.Seconds)))
            AddViewModelPropertyWithReference(bacnetInput.CovPeriod, New PropertyWithUnits(Of Integer)(Me, "CovPeriod", UnitsManager.GetUnit(EngineeringUnits.Seconds)))
            AddViewModelPropertyWithReference(bacnetInput.CovIncrement, New PropertyWithUnits(Of Single)(Me, "CovIncrement"))
            AddViewModelPropertyWithReference(bacnetInput.SignalInterpretation, New GenericProperty(Of InputSignalInterpretation)(Me, "SignalInterpretation"))
            AddViewModelPropertyWithReference(bacnetInput.SignalType, New GenericProperty(Of InputSignalType)(Me, "SignalType"))
            ' The lookup table has no model property reference. Its value is the view-model object
            ' that ViewModelManager holds for the model's lookup table.
            AddViewModelPropertyWithReference(Nothing, New GenericProperty(Of LookupTableViewModel)(Me, "LookupTable", ViewModelManager.GetViewModelObject(bacnetInput.LookupTable)))
            AddViewModelPropertyWithReference(bacnetInput.Offset, New PropertyWithUnits(Of Single)(Me, "Offset"))
            AddViewModelPropertyWithReference(bacnetInput.Default, New PropertyWithUnits(Of Single)(Me, "Default"))
            ' Options is indexed by position: 0 reverse action, 1 filter, 2 override, 3
            ' out-of-range check, 4 signal-fault check, 5 Bezier interpolation. Each boolean view
            ' property binds to one element.
            AddViewModelPropertyWithReference(bacnetInput.Options.Value(3), New GenericProperty(Of Boolean)(Me, "CheckOutOfRange"))
            AddViewModelPropertyWithReference(bacnetInput.Options.Value(4), New GenericProperty(Of Boolean)(Me, "CheckSignalFault"))
            AddViewModelPropertyWithReference(bacnetInput.Options.Value(0), New GenericProperty(Of Boolean)(Me, "ReverseAction"))
            AddViewModelPropertyWithReference(bacnetInput.Options.Value(1), New GenericProperty(Of Boolean)(Me, "UseFilter"))
            AddViewModelPropertyWithReference(bacnetInput.Options.Value(2), New GenericProperty(Of Boolean)(Me, "UseOverride"))
            AddViewModelPropertyWithReference(bacnetInput.Options.Value(5), New GenericProperty(Of Boolean)(Me, "UseBezierInterpolation"))
            AddViewModelPropertyWithReference(bacnetInput.FastPulseActive, New GenericProperty(Of Boolean)(Me, "FastPulseActive"))
            AddViewModelPropertyWithReference(bacnetInput.Minimum, New PropertyWithUnits(Of Single)(Me, "Minimum"))
            AddViewModelPropertyWithReference(bacnetInput.Maximum, New PropertyWithUnits(Of Single)(Me, "Maximum"))
            AddViewModelPropertyWithReference(bacnetInput.ThermistorType, New GenericProperty(Of Integer)(Me, "ThermistorType"))
            ' Signal offset and limits start in Ohms. UpdateSignal*UnitAndRange later replace the
            ' base unit with UnitForSignalType.
            AddViewModelPropertyWithReference(bacnetInput.SignalOffset, New PropertyWithUnits(Of Single)(Me, "SignalOffset", EngineeringUnits.Ohms))
            AddViewModelPropertyWithReference(bacnetInput.SignalLowLimit, New PropertyWithUnits(Of Single)(Me, "SignalLowLimit", EngineeringUnits.Ohms))
            AddViewModelPropertyWithReference(bacnetInput.SignalHighLimit, New PropertyWithUnits(Of Single)(Me, "SignalHighLimit", EngineeringUnits.Ohms))
            AddViewModelPropertyWithReference(bacnetInput.ObjectUnit, New GenericProperty(Of EngineeringUnits)(Me, "ObjectUnit"))

            ' Not bound to the model; the value is computed on each read by
            ' GetFormattedObjectType.
            AddProperty(New CustomGenericProperty(Of String)(Me, "ReportableType", AddressOf GetFormattedObjectType))

            ' Places the Alarm property directly after ObjectUnit in the property order.
            MovePropertyToIndex(Alarm, IndexOfProperty(ObjectUnit) + 1)

            ' FreezeUnits is set on each of the ten unit-bearing properties in this class.
            SignalOffset.FreezeUnits = True
            SignalLowLimit.FreezeUnits = True
            SignalHighLimit.FreezeUnits = True
            Offset.FreezeUnits = True
            Minimum.FreezeUnits = True
            Maximum.FreezeUnits = True
            [Default].FreezeUnits = True
            CovPeriod.FreezeUnits = True
            CovMinSendTime.FreezeUnits = True
            CovIncrement.FreezeUnits = True

            ' Binds the alarm view model before any unit or operational-state work, because
            ' UpdateAlarmUnitAndRange and UpdateAlarmOperationalState act only when Alarm.Value is
            ' set.
            AssignAlarmValue()

            Try
                UpdateLookupTableEntries()
            Catch ex As Exception
            End Try

            ' These four subscriptions are matched one for one by RemoveHandles, which runs on
            ' reinitialization and on dispose.
            AddHandler SignalType.ValueChanged, AddressOf OnSignalTypeChanged
            AddHandler CheckOutOfRange.ValueChanged, AddressOf OnCheckOutOfRangeValueChanged
            AddHandler CheckSignalFault.ValueChanged, AddressOf OnSignalFaultValueChanged
            AddHandler SignalInterpretation.ValueChanged, AddressOf OnSignalInterpretationChanged

            ' Applies the project's measurement system once at start-up; for temperature
            ' interpretations this sets ObjectUnit and rewrites the table.
            ChangeMeasurementSystem(ViewModelManager.Project.MeasurementSystem)
            ' Final Assign pass: operational states, output and signal units and ranges,
            ' precisions and enum providers are derived from the loaded values.
            UpdateConfigurationAttributes(ConfigurationAction.Assign)
        End Sub

        ''' <summary>
        ''' Runs on a measurement-system switch. Setpoint-offset and thermistor inputs get a
        ''' temperature object unit: Celsius under Metric; otherwise delta-Fahrenheit for setpoint
        ''' offset and absolute Fahrenheit for thermistor. Their table is then rewritten in that
        ''' system, and output units and ranges are re-derived for every interpretation.
        ''' </summary>
        Protected Overrides Sub ChangeMeasurementSystem(newSystem As MeasurementSystem)
            MyBase.ChangeMeasurementSystem(newSystem)

            If (SignalInterpretation.Value = InputSignalInterpretation.SetpointOffset) OrElse (SignalInterpretation.Value = InputSignalInterpretation.Thermistor) Then

                Dim measureValue As EngineeringUnitsFormat

                If (newSystem = MeasurementSystem.Metric) Then
                    measureValue = New EngineeringUnitsFormat(EngineeringUnits.DegreesCelsius)
                Else
                    ' Setpoint offset measures a temperature difference, hence the delta unit; a
                    ' thermistor reports an absolute temperature.
                    measureValue = If(SignalInterpretation.Value = InputSignalInterpretation.SetpointOffset,
                                      New EngineeringUnitsFormat(EngineeringUnits.DeltaDegreesFahrenheit),
                                      New EngineeringUnitsFormat(EngineeringUnits.DegreesFahrenheit))
                End If

                ObjectUnit.Value = measureValue.Units.Id

                ' The table is rebuilt after the unit change. A thermistor table is recomputed
                ' from its definition in the new system, and a setpoint-offset table gets its
                ' dead-band points recomputed from its endpoints.
                Select Case SignalInterpretation.Value
                    Case InputSignalInterpretation.SetpointOffset
                        AssignSetpointOffsetTableValues()
                    Case InputSignalInterpretation.Thermistor
                        ' Any exception from AssignThermistorTableValues, such as an unknown
                        ' thermistor id, leaves this method at this point, before
                        ' UpdateOutputUnitsAndRanges runs.
                        AssignThermistorTableValues()
                End Select
            End If

            UpdateOutputUnitsAndRanges(ConfigurationAction.Assign)
        End Sub

        ''' <summary>
        ''' Detaches the handlers before the base class rebuilds the properties, so the old property
        ''' instances no longer call into this object.
        ''' </summary>
        Protected Overrides Sub OnReinitializeViewProperties()
            RemoveHandles()
            MyBase.OnReinitializeViewProperties()
        End Sub

        Private Sub RemoveHandles()
            RemoveHandler SignalType.ValueChanged, AddressOf OnSignalTypeChanged
            RemoveHandler CheckOutOfRange.ValueChanged, AddressOf OnCheckOutOfRangeValueChanged
            RemoveHandler CheckSignalFault.ValueChanged, AddressOf OnSignalFaultValueChanged
            RemoveHandler SignalInterpretation.ValueChanged, AddressOf OnSignalInterpretationChanged
        End Sub

        Private Sub OnSignalTypeChanged(sender As Object, e As PropertyValueChangedEventArgs)
            ' The handlers act only when e.ValueChanged is True, so events raised without a change
            ' in value do nothing.
            If (e.ValueChanged) Then
                UpdateConfigurationAfterSignalTypeChanged()
            End If
        End Sub

        Private Sub OnSignalInterpretationChanged(sender As Object, e As PropertyValueChangedEventArgs)
            If (e.ValueChanged) Then
                ' The old interpretation is handed on, but the update it calls derives everything
                ' from the new value.
                UpdateConfigurationAfterSignalInterpretationChanged(e.OldValue)
            End If
        End Sub

        Private Sub OnCheckOutOfRangeValueChanged(sender As Object, e As PropertyValueChangedEventArgs)
            If (e.ValueChanged) Then
                ' Toggling the out-of-range check enables or disables Minimum and Maximum; in
                ' Pulse mode they stay enabled regardless.
                UpdateMinimumMaximumOperationalState(ConfigurationAction.Assign)
            End If
        End Sub

        Private Sub OnSignalFaultValueChanged(sender As Object, e As PropertyValueChangedEventArgs)
            If (e.ValueChanged) Then
                ' Toggling the signal-fault check enables or disables the two signal limits.
                UpdateSignalLimitOperationalState(ConfigurationAction.Assign)
            End If
        End Sub

#Region "Property Synchronization"

        ''' <summary>
        ''' Labels each entry pair with a 1-based number. With three entries the labels run "Signal
        ''' value #1" to "#3" and "Output value #1" to "#3". All label changes go into one batch.
        ''' </summary>
        Private Sub UpdateLookupTableEntries()
            Using propertyAttributeBatchUpdate = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Dim counter = 0
                For Each entryViewModel In LookupTable.Value.Entries.Value
                    counter += 1

                    propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeAddition(entryViewModel.XValue, New DisplayNameAttribute("Signal value #" & counter))
                    propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeAddition(entryViewModel.YValue, New DisplayNameAttribute("Output value #" & counter))
                Next
            End Using
        End Sub

        ''' <summary>
        ''' Strips the derived attributes when an update begins. While InUpdate holds,
        ''' ShouldHandleAttributes returns False and the change handlers skip attribute work.
        ''' </summary>
        Public Overrides Sub BeginUpdate()
            MyBase.BeginUpdate()
            UpdateConfigurationAttributes(ConfigurationAction.Reset)
        End Sub

        ''' <summary>
        ''' Re-derives every attribute once from the final values when the update ends.
        ''' </summary>
        Public Overrides Sub EndUpdate()
            MyBase.EndUpdate()
            UpdateConfigurationAttributes(ConfigurationAction.Assign)
        End Sub

        ''' <summary>
        ''' Reads the feature mask from the device template again instead of using
        ''' m_SupportFastPulse. It returns False when the template has no HardwareInputComponent.
        ''' </summary>
        Private Function IsFastPulseSupported() As Boolean
            Dim hardwareInputComponent = CType(CType(ModelResource.DevicePlatform, Platforms.Bacnet.BacnetPlatform).DeviceTemplate.GetComponent(GetType(HardwareInputComponent)), HardwareInputComponent)

            If (hardwareInputComponent Is Nothing) Then
                Return False
            End If

            Return (hardwareInputComponent.GetHardwareInputFeatures(ModelResource.Index) And HardwareInputFeatures.FastPulse) <> CType(0, HardwareInputFeatures)
        End Function

        ''' <summary>
        ''' Features are tied to the input index, so the cached mask and the fast-pulse flag must be
        ''' recomputed when the resource moves to another index.
        ''' </summary>
        Protected Overrides Sub OnModelResourceIndexChanged(sender As Object, e As ResourceIndexChangeEventArgs)
            MyBase.OnModelResourceIndexChanged(sender, e)

            m_Features = CType(CType(ModelResource.DevicePlatform, Platforms.Bacnet.BacnetPlatform).DeviceTemplate.GetComponent(GetType(HardwareInputComponent)), HardwareInputComponent).GetHardwareInputFeatures(ModelResource.Index)
            m_SupportFastPulse = ((m_Features And HardwareInputFeatures.FastPulse) = HardwareInputFeatures.FastPulse)
        End Sub

        ''' <summary>
        ''' Attribute rebuilding is suppressed while deserializing and during Begin/EndUpdate;
        ''' EndUpdate then does the full Assign pass.
        ''' </summary>
        Protected Function ShouldHandleAttributes() As Boolean
            If (InDeserializationProcess) Then
                Return False
            End If

            If (InUpdate) Then
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Reacts to changes on the model side: a new format or enumeration id re-derives the
        ''' object unit, the multi-level table and the Default enum provider, and a new object unit
        ''' re-derives the output units.
        ''' </summary>
        Protected Overrides Sub OnModelResourcePropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            MyBase.OnModelResourcePropertyChanged(sender, e)

            Select Case True
                Case e.PropertyName.Equals("ResourceFormat"), e.PropertyName.Equals("EnumID")
                    UpdateConfigurationAfterResourceFormatChanged()
                    UpdateDefaultPropertyAttribute()
                Case e.PropertyName.Equals("ObjectUnit")
                    UpdateOutputUnitsAndRanges(ConfigurationAction.Assign)
            End Select
        End Sub

        Protected Overrides Sub OnModelResourceResourcePropertyChanged(sender As Object, e As ResourcePropertyChangedEventArgs)
            MyBase.OnModelResourceResourcePropertyChanged(sender, e)

            Select Case True
                ' Responds only when the lookup table itself is the root of the event, not to
                ' events forwarded from nested entries.
                Case e.Property Is CType(ModelResource, BacnetHardwareInputResource).LookupTable AndAlso e.RootEvent IsNot Nothing AndAlso e.RootEvent.Property Is e.Property : UpdateLookupTable()
            End Select
        End Sub

        ''' <summary>
        ''' Refreshes each entry's view model from its model entry.
        ''' </summary>
        Private Sub UpdateLookupTable()
            If (ShouldAutoUpdateProperties() AndAlso ModelResource IsNot Nothing AndAlso LookupTable IsNot Nothing AndAlso LookupTable.Value IsNot Nothing) Then
                For Each lookupTableEntry In LookupTable.Value.Entries.Value
                    lookupTableEntry.UpdateViewModel()
                Next
            End If
        End Sub

        ''' <summary>
        ''' For the analog-style interpretations, the object unit is taken from the resource format
        ''' when that format is an EngineeringUnitsFormat and becomes None otherwise; the output
        ''' units then follow it. For MultiLevel, the table is rebuilt if the number of states
        ''' changed. The Default enum provider and table state are re-derived last, unless
        ''' deserializing or in an update.
        ''' </summary>
        Private Sub UpdateConfigurationAfterResourceFormatChanged()
            If (ShouldAutoUpdateProperties()) Then
                Select Case SignalInterpretation.Value
                    Case InputSignalInterpretation.Linear,
                         InputSignalInterpretation.TransTable,
                         InputSignalInterpretation.SetpointOffset,
                         InputSignalInterpretation.Thermistor

                        Dim bacnetInput = CType(ModelResource, BacnetHardwareInputResource)

                        If (bacnetInput.ResourceFormat IsNot Nothing AndAlso TypeOf bacnetInput.ResourceFormat Is EngineeringUnitsFormat) Then
                            ObjectUnit.Value = CType(bacnetInput.ResourceFormat, EngineeringUnitsFormat).Units.Id
                        Else
                            ObjectUnit.Value = EngineeringUnits.None
                        End If

                        UpdateOutputUnitsAndRanges(ConfigurationAction.Assign)
                End Select

                If (SignalInterpretation.Value = InputSignalInterpretation.MultiLevel) Then
                    AdjustMultiLevelTableEntries()
                End If
            End If

            ' Reset is not needed here: UpdateDefaultCustomEnumProvider removes the old provider
            ' itself before adding the new one.
            If (ShouldHandleAttributes()) Then
                Using propertyAttributeBatchUpdate = PropertyAttributeBatchUpdateScope.AcquireNew(Me)
                    UpdateDefaultCustomEnumProvider(ConfigurationAction.Assign)
                    UpdateLookupTableOperationalState(ConfigurationAction.Assign)
                End Using
            End If
        End Sub

        Private Sub UpdateConfigurationAfterLookupTableChanged()
            If (ShouldAutoUpdateProperties()) Then
                If (SignalInterpretation.Value = InputSignalInterpretation.SetpointOffset) Then
                    AssignSetpointOffsetTableValues()
                End If

                AssignMinimumValue()
                AssignMaximumValue()
                AssignSignalLowLimitValue()
                AssignSignalHighLimitValue()
            End If
        End Sub

        ''' <summary>
        ''' Two separate passes: the first removes the units, ranges and precisions derived from the
        ''' old signal type, and the second queues the new ones. Both are skipped while
        ''' deserializing or inside an update.
        ''' </summary>
        Private Sub UpdateConfigurationAfterSignalTypeChanged()
            If (ShouldHandleAttributes()) Then
                Using propertyAttributeBatchUpdate = PropertyAttributeBatchUpdateScope.AcquireNew(Me)
                    UpdateSignalUnitsAndRanges(ConfigurationAction.Reset)
                    UpdateSignalPrecisions(ConfigurationAction.Reset)
                End Using
            End If

            If (ShouldHandleAttributes()) Then
                Using propertyAttributeBatchUpdate = PropertyAttributeBatchUpdateScope.AcquireNew(Me)
                    UpdateSignalUnitsAndRanges(ConfigurationAction.Assign)
                    UpdateSignalPrecisions(ConfigurationAction.Assign)
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Returns True unconditionally, so every guard that calls it proceeds.
        ''' </summary>
        Protected Function ShouldAutoUpdateProperties() As Boolean
            Return True
        End Function

        ''' <summary>
        ''' The alarm is re-bound first, because the model can expose different alarm parameters for
        ''' the new interpretation. The derived attributes are then cleared in one batch and rebuilt
        ''' in a second, with signal units assigned before the output units and operational states.
        ''' </summary>
        Private Sub UpdateConfigurationAfterSignalInterpretationChanged(oldValue As Object)
            AssignAlarmValue()

            If (ShouldHandleAttributes()) Then
                Using propertyAttributeBatchUpdater = PropertyAttributeBatchUpdateScope.AcquireNew(Me)
                    UpdateOutputUnitsAndRanges(ConfigurationAction.Reset)
                    UpdateDefaultCustomEnumProvider(ConfigurationAction.Reset)
                    UpdateOperationalStates(ConfigurationAction.Reset)
                    UpdateSignalUnitsAndRanges(ConfigurationAction.Reset)
                    UpdateSignalPrecisions(ConfigurationAction.Reset)
                End Using
            End If

            If (ShouldHandleAttributes()) Then
                Using propertyAttributeBatchUpdater = PropertyAttributeBatchUpdateScope.AcquireNew(Me)
                    UpdateSignalUnitsAndRanges(ConfigurationAction.Assign)
                    UpdateSignalPrecisions(ConfigurationAction.Assign)
                    UpdateOutputUnitsAndRanges(ConfigurationAction.Assign)
                    UpdateDefaultCustomEnumProvider(ConfigurationAction.Assign)
                    UpdateOperationalStates(ConfigurationAction.Assign)
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Shared by BeginUpdate (Reset), EndUpdate and initialization (Assign); all five groups go
        ''' into one batch.
        ''' </summary>
        Private Sub UpdateConfigurationAttributes(action As ConfigurationAction)
            Using propertyAttributeBatchUpdate = PropertyAttributeBatchUpdateScope.Acquire(Me)
                UpdateOperationalStates(action)
                UpdateOutputUnitsAndRanges(action)
                UpdateSignalUnitsAndRanges(action)
                UpdateSignalPrecisions(action)
                UpdateCustomEnumProviders(action)
            End Using
        End Sub

        Private Sub AssignMinimumValue()
            If Not CheckOutOfRange.Value AndAlso (SignalInterpretation.Value <> InputSignalInterpretation.Pulse) Then
                Minimum.Value = LookupTable.Value.GetMinimumYValue
            End If
        End Sub

        Private Sub AssignMaximumValue()
            If Not CheckOutOfRange.Value AndAlso (SignalInterpretation.Value <> InputSignalInterpretation.Pulse) Then
                Maximum.Value = LookupTable.Value.GetMaximumYValue
            End If
        End Sub

        Private Sub AssignSignalLowLimitValue()
            If (Not CheckSignalFault.Value) Then
                Select Case SignalInterpretation.Value
                    Case InputSignalInterpretation.Digital,
                         InputSignalInterpretation.Pulse
                        SignalLowLimit.Value = 0

                    Case InputSignalInterpretation.Linear,
                         InputSignalInterpretation.TransTable,
                         InputSignalInterpretation.MultiLevel,
                         InputSignalInterpretation.Thermistor,
                         InputSignalInterpretation.SetpointOffset
                        SignalLowLimit.Value = LookupTable.Value.Entries.Value(0).XValue.Value / If(SignalType.Value = InputSignalType.Resistance, 2, 1)
                End Select
            ElseIf (SignalInterpretation.Value = InputSignalInterpretation.Thermistor) Then
                SignalLowLimit.Value = LookupTable.Value.Entries.Value(0).XValue.Value / 2
            End If
        End Sub

        Private Sub AssignSignalHighLimitValue()
            If (Not CheckSignalFault.Value) Then
                Select Case SignalInterpretation.Value
                    Case InputSignalInterpretation.Digital
                        SignalHighLimit.Value = MaximumValueForSignalType
                    Case InputSignalInterpretation.Pulse
                        SignalHighLimit.Value = MaximumValueForSignalType
                    Case InputSignalInterpretation.Thermistor
                        SignalHighLimit.Value = LookupTable.Value.GetMaximumXValue
                    Case InputSignalInterpretation.Linear,
                         InputSignalInterpretation.TransTable,
                         InputSignalInterpretation.MultiLevel,
                         InputSignalInterpretation.SetpointOffset
                        SignalHighLimit.Value = LookupTable.Value.GetMaximumXValue
                End Select

                If (SignalType.Value = InputSignalType.Resistance) Then
                    SignalHighLimit.Value = Math.Min(MaximumValueForSignalType, SignalHighLimit.Value * 1.5)
                End If
            ElseIf (SignalInterpretation.Value = InputSignalInterpretation.Thermistor) Then
                SignalHighLimit.Value = LookupTable.Value.GetMaximumXValue
            End If
        End Sub

        Private Sub AssignSignalTypeValue()
            Select Case SignalInterpretation.Value
                Case InputSignalInterpretation.Digital, InputSignalInterpretation.Thermistor,
                     InputSignalInterpretation.SetpointOffset
                    SignalType.Value = InputSignalType.Resistance
                Case InputSignalInterpretation.Pulse
                    If FastPulseActive.Value AndAlso IsFastPulseSupported() Then
                        SignalType.Value = InputSignalType.Voltage0To10Volts
                    Else
                        SignalType.Value = InputSignalType.Resistance
                    End If
                Case InputSignalInterpretation.MultiLevel
            End Select
        End Sub

        Private Sub AssignLookupTableValues()
            Select Case SignalInterpretation.Value
                Case InputSignalInterpretation.SetpointOffset
                    AssignSetpointOffsetTableValues()
                Case InputSignalInterpretation.Thermistor
                    AssignThermistorTableValues()
                Case InputSignalInterpretation.Digital
                    AssignDigitalTableValues()
                Case InputSignalInterpretation.Pulse
                    AssignPulseTableValues()
                Case InputSignalInterpretation.Linear
                    AssignLinearTableValues()
            End Select
        End Sub

        Private Sub ResetLinearTableValues()
            LookupTable.Value.SetXValues(0, {0, MaximumValueForSignalType})
            LookupTable.Value.SetYValues(0, {0, 100})
            LookupTable.Value.ResetValuesFromIndex(2)
        End Sub

        Private Sub AssignLinearTableValues()
            LookupTable.Value.ResetValuesFromIndex(2)
        End Sub

        ''' <summary>
        ''' Fills the table from the thermistor definition selected by ThermistorType. X values are
        ''' copied unchanged. Y values are converted from the definition's degree scale to the
        ''' project's. It throws when the id is unknown, or when the definition's degree string is
        ''' neither "C" nor "F", compared case-insensitively.
        ''' </summary>
        Private Sub AssignThermistorTableValues()
            Dim thermistor = ThermistorManager.GeThermistor(ThermistorType.Value)

            If (thermistor Is Nothing) Then
                Throw New Exception(String.Format("Thermistor type id {0} was not found in definition file.", ThermistorType.Value))
            End If

            Dim currentValueUnit As Unit
            If (String.Equals(thermistor.Degrees, "C", StringComparison.InvariantCultureIgnoreCase)) Then
                currentValueUnit = UnitsManager.GetUnit(EngineeringUnits.DegreesCelsius)
            ElseIf (String.Equals(thermistor.Degrees, "F", StringComparison.InvariantCultureIgnoreCase)) Then
                currentValueUnit = UnitsManager.GetUnit(EngineeringUnits.DegreesFahrenheit)
            Else
                Throw New NotSupportedException(String.Format("{0} is not a supported degrees value for thermistor type id {1} in definition file.", thermistor.Degrees, ThermistorType.Value))
            End If

            Dim targetUnit As Unit
            ' Without a resource manager, Celsius is used, as for a Metric project.
            If (ModelResource.ResourceManager Is Nothing OrElse ModelResource.ResourceManager.Project.MeasurementSystem = MeasurementSystem.Metric) Then
                targetUnit = UnitsManager.GetUnit(EngineeringUnits.DegreesCelsius)
            Else
                targetUnit = UnitsManager.GetUnit(EngineeringUnits.DegreesFahrenheit)
            End If

            ' Copies only as many points as both sides hold. With a 10-entry table and a 6-point
            ' definition, entries 0 to 5 are filled and entries 6 to 9 are set to zero by the next
            ' loop.
            For i = 0 To Math.Min(LookupTable.Value.Entries.Value.Count, thermistor.Entries.Count) - 1
                LookupTable.Value.Entries.Value(i).XValue.Value = thermistor.Entries(i).XValue
                LookupTable.Value.Entries.Value(i).YValue.Value = UnitsManager.ConvertValue(thermistor.Entries(i).YValue, currentValueUnit, targetUnit)
            Next

            For i = Math.Min(LookupTable.Value.Entries.Value.Count, thermistor.Entries.Count) To LookupTable.Value.Entries.Value.Count - 1
                LookupTable.Value.Entries.Value(i).XValue.Value = 0
                LookupTable.Value.Entries.Value(i).YValue.Value = 0
            Next
        End Sub

        ''' <summary>
        ''' Assign gives every Y value the object unit. For setpoint offset it also limits entry 0
        ''' to zero or below and entry 3 to zero or above, which keeps the outer points on opposite
        ''' sides of the dead band. Reset clears the unit and both ranges. Both branches access
        ''' entries 0 and 3, so the table needs at least four entries.
        ''' </summary>
        Private Sub UpdateLookupTableYValuesUnitAndRange(action As ConfigurationAction)
            Using propertyAttributeBatchUpdate = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        LookupTable.Value.SetYValuesUnit(UnitFromObject)

                        If SignalInterpretation.Value = InputSignalInterpretation.SetpointOffset Then
                            propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeAddition(LookupTable.Value.Entries.Value(0).YValue, New RangeAttribute(-Single.MaxValue, 0))
                            propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeAddition(LookupTable.Value.Entries.Value(3).YValue, New RangeAttribute(0, Single.MaxValue))
                        Else
                            propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeRemoval(LookupTable.Value.Entries.Value(0).YValue, LookupTable.Value.Entries.Value(0).YValue.GetAttribute(Of RangeAttribute))
                            propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeRemoval(LookupTable.Value.Entries.Value(3).YValue, LookupTable.Value.Entries.Value(3).YValue.GetAttribute(Of RangeAttribute))
                        End If
                    Case Else
                        LookupTable.Value.SetYValuesUnit(Nothing)
                        propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeRemoval(LookupTable.Value.Entries.Value(0).YValue, LookupTable.Value.Entries.Value(0).YValue.GetAttribute(Of RangeAttribute))
                        propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeRemoval(LookupTable.Value.Entries.Value(3).YValue, LookupTable.Value.Entries.Value(3).YValue.GetAttribute(Of RangeAttribute))
                End Select
            End Using
        End Sub

        Private Sub ResetSetpointOffsetTableValues()
            Dim x1 = ComputeRangeFactor(0, SetpointResistanceMaxInit, SetpointNegativeMaximumFactorInit)
            Dim x2 = ComputeRangeFactor(0, SetpointResistanceMaxInit, SetpointPositiveMinimumFactorInit)
            LookupTable.Value.SetXValues(0, {0, x1, x2, SetpointResistanceMaxInit})
            LookupTable.Value.SetYValues(0, {-SetpointTemperatureRangeInit, 0, 0, SetpointTemperatureRangeInit})
            LookupTable.Value.ResetValuesFromIndex(4)
        End Sub

        ''' <summary>
        ''' Keeps the two outer points and rebuilds the two inner ones as a zero-output dead band at
        ''' 45% and 55% of the X span. With entry 0 at (0, -4) and entry 3 at (10000, 4), the result
        ''' is (0, -4), (4500, 0), (5500, 0), (10000, 4).
        ''' </summary>
        Private Sub AssignSetpointOffsetTableValues()
            Dim x1 = LookupTable.Value.Entries.Value(0).XValue.Value
            Dim y1 = LookupTable.Value.Entries.Value(0).YValue.Value

            Dim x4 = LookupTable.Value.Entries.Value(3).XValue.Value
            Dim y4 = LookupTable.Value.Entries.Value(3).YValue.Value

            ' The endpoints are read before ResetValues, which is why they can be written back
            ' afterwards.
            LookupTable.Value.ResetValues()

            LookupTable.Value.Entries.Value(0).XValue.Value = x1
            LookupTable.Value.Entries.Value(0).YValue.Value = y1

            LookupTable.Value.Entries.Value(1).XValue.Value = ComputeRangeFactor(x1, x4, SetpointNegativeMaximumFactorInit)
            LookupTable.Value.Entries.Value(1).YValue.Value = 0

            LookupTable.Value.Entries.Value(2).XValue.Value = ComputeRangeFactor(x1, x4, SetpointPositiveMinimumFactorInit)
            LookupTable.Value.Entries.Value(2).YValue.Value = 0

            LookupTable.Value.Entries.Value(3).XValue.Value = x4
            LookupTable.Value.Entries.Value(3).YValue.Value = y4
        End Sub

        ''' <summary>
        ''' Returns the point at the given fraction of the way from min to max, in either direction.
        ''' For (0, 10000, 0.45) it gives 4500; for (10000, 0, 0.45) the sign is -1, so it gives
        ''' 10000 - 4500 = 5500.
        ''' </summary>
        Private Function ComputeRangeFactor(ByVal min As Double, ByVal max As Double, ByVal factor As Double) As Double
            Dim baseval = Math.Abs(max - min)
            Dim amp = Math.Sign(max - min)

            Return min + (factor * baseval * amp)
        End Function

        Private Sub AssignDigitalTableValues()
            LookupTable.Value.ResetValues()
            LookupTable.Value.Entries.Value(0).SetValues(0, 0)
            LookupTable.Value.Entries.Value(1).SetValues(MaximumValueForSignalType, 1)
        End Sub

        Private Sub AssignPulseTableValues()
            LookupTable.Value.ResetValues()
            LookupTable.Value.Entries.Value(0).SetValues(0, Minimum.Value)
            LookupTable.Value.Entries.Value(1).SetValues(MaximumValueForSignalType, Maximum.Value)
        End Sub

        ''' <summary>
        ''' Spreads the format's states evenly over the signal range, with outputs numbered from 1.
        ''' With 3 states and a 0-10 V signal the points are (0, 1), (5, 2), (10, 3); with
        ''' resistance the X values are 0, 175000 and 350000.
        ''' </summary>
        Private Sub AssignMultiLevelTableValues()
            Dim max = MaximumValueForSignalType
            Dim numStates = EnumStatesHelper.GetStatesFromFormat(ModelResource.ResourceFormat, ViewModelManager.Project).Count
            If (numStates > MaximumLookupTableEntries) Then
                numStates = MaximumLookupTableEntries
            End If

            ' With 0 or 1 state the table is cleared instead, which also avoids dividing by
            ' numStates - 1 = 0.
            If (numStates > 1) Then
                For i = 0 To numStates - 1
                    ' The / operator in Visual Basic divides as floating point, so i / (numStates
                    ' - 1) gives a fraction even though both operands are integers.
                    LookupTable.Value.Entries.Value(i).SetValues((i / (numStates - 1)) * max, i + 1)
                Next

                ' Entries past the last state are zeroed. A zero Y value then marks the end of the
                ' used entries, which AdjustMultiLevelTableEntries relies on.
                For i = numStates To LookupTable.Value.Entries.Value.Count - 1
                    LookupTable.Value.Entries.Value(i).SetValues(0, 0)
                Next
            Else
                LookupTable.Value.ResetValues()
            End If
        End Sub

        ''' <summary>
        ''' Rebuilds the multi-level table only when the number of used entries differs from the
        ''' state count of the format, capped at 32, so a table that already matches keeps its
        ''' values.
        ''' </summary>
        Private Sub AdjustMultiLevelTableEntries()
            Dim numStates = EnumStatesHelper.GetStatesFromFormat(ModelResource.ResourceFormat, ViewModelManager.Project).Count
            If (numStates > MaximumLookupTableEntries) Then
                numStates = MaximumLookupTableEntries
            End If

            Dim entryCount = 0
            ' Counts leading entries up to the first zero Y value. Outputs start at 1, so Y values
            ' 1, 2, 3, 0 count as 3 entries.
            For i = 0 To LookupTable.Value.Entries.Value.Count - 1
                If (LookupTable.Value.Entries.Value(i).YValue.Value = 0) Then
                    Exit For
                End If

                entryCount += 1
            Next

            If numStates <> entryCount Then
                AssignMultiLevelTableValues()
            End If
        End Sub

        ''' <summary>
        ''' Replaces the alarm view model with the one the model currently exposes under
        ''' "AlarmParameters", or with Nothing when there is none. The old alarm is unregistered
        ''' first, and its settings are copied into the new one before it is disposed. Nothing
        ''' happens when IsAlarmSupported is False.
        ''' </summary>
        Private Sub AssignAlarmValue()
            If IsAlarmSupported Then
                Dim alarmOldValue = Alarm.Value

                If (alarmOldValue IsNot Nothing) Then
                    alarmOldValue.Unregister(True)
                End If

                If ModelResource.Properties.Contains("AlarmParameters") Then
                    Alarm.Value = CType(ViewModelManager.GetViewModelObject(ModelResource.Properties("AlarmParameters")), BacnetAlarmViewModel)
                Else
                    Alarm.Value = Nothing
                End If

                If (alarmOldValue IsNot Nothing) Then
                    If (Alarm.Value IsNot Nothing) Then
                        alarmOldValue.CopyTo(Alarm.Value)
                    End If
                    ' The old alarm is disposed only after CopyTo, because the copy reads from it.
                    alarmOldValue.Dispose()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Output side: offset, minimum, maximum, default, COV increment, both table columns and
        ''' the analog alarm limits. All of them take their unit from ObjectUnit through
        ''' UnitFromObject.
        ''' </summary>
        Private Sub UpdateOutputUnitsAndRanges(action As ConfigurationAction)
            Using propertyAttributeBatchUpdate = PropertyAttributeBatchUpdateScope.Acquire(Me)
                UpdateOffsetUnit(action)

                UpdateMinimumUnitAndRange(action)
                UpdateMaximumUnitAndRange(action)
                UpdateDefaultUnit(action)
                UpdateLookupTableXValuesUnitAndRange(action)
                UpdateLookupTableYValuesUnitAndRange(action)
                UpdateAlarmUnitAndRange(action)
            End Using
        End Sub

        ''' <summary>
        ''' For a thermistor, the offset uses the delta unit that matches the absolute object unit
        ''' (Celsius, Fahrenheit or Kelvin). Any other object unit, and every other interpretation,
        ''' uses the object unit unchanged.
        ''' </summary>
        Private Sub UpdateOffsetUnit(action As ConfigurationAction)
            Select Case action
                Case ConfigurationAction.Assign
                    Select Case SignalInterpretation.Value
                        Case InputSignalInterpretation.Thermistor
                            Select Case ObjectUnit.Value
                                Case EngineeringUnits.DegreesCelsius
                                    Offset.SetBaseUnits(UnitsManager.GetUnit(EngineeringUnits.DeltaDegreesCelsius))
                                Case EngineeringUnits.DegreesFahrenheit
                                    Offset.SetBaseUnits(UnitsManager.GetUnit(EngineeringUnits.DeltaDegreesFahrenheit))
                                Case EngineeringUnits.DegreesKelvin
                                    Offset.SetBaseUnits(UnitsManager.GetUnit(EngineeringUnits.DeltaDegreesKelvin))
                                Case Else
                                    Offset.SetBaseUnits(UnitFromObject)
                            End Select
                        Case Else
                            Offset.SetBaseUnits(UnitFromObject)
                    End Select
                Case Else
                    Offset.SetBaseUnits(Nothing)
            End Select
        End Sub

        ''' <summary>
        ''' Assign gives Minimum the object unit. For setpoint offset it also limits Minimum to zero
        ''' or below; for other interpretations it removes that limit. Reset clears both.
        ''' </summary>
        Private Sub UpdateMinimumUnitAndRange(action As ConfigurationAction)
            Using propertyAttributeBatchUpdate = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        Minimum.SetBaseUnits(UnitFromObject)

                        If SignalInterpretation.Value = InputSignalInterpretation.SetpointOffset Then
                            propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeAddition(Minimum, New RangeAttribute(-Single.MaxValue, 0))
                        Else
                            propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeRemoval(Minimum, Minimum.GetAttribute(Of RangeAttribute))
                        End If
                    Case Else
                        Minimum.SetBaseUnits(Nothing)
                        propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeRemoval(Minimum, Minimum.GetAttribute(Of RangeAttribute))
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' Mirrors UpdateMinimumUnitAndRange, except that setpoint offset limits Maximum to zero or
        ''' above.
        ''' </summary>
        Private Sub UpdateMaximumUnitAndRange(action As ConfigurationAction)
            Using propertyAttributeBatchUpdate = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        Maximum.SetBaseUnits(UnitFromObject)
                        If SignalInterpretation.Value = InputSignalInterpretation.SetpointOffset Then
                            propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeAddition(Maximum, New RangeAttribute(0, Single.MaxValue))
                        Else
                            propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeRemoval(Maximum, Maximum.GetAttribute(Of RangeAttribute))
                        End If
                    Case Else
                        Maximum.SetBaseUnits(Nothing)
                        propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeRemoval(Maximum, Maximum.GetAttribute(Of RangeAttribute))
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' Digital and MultiLevel defaults are enumeration states, so Default and COV increment
        ''' carry no unit. Other interpretations give both the object unit.
        ''' </summary>
        Private Sub UpdateDefaultUnit(action As ConfigurationAction)
            Select Case action
                Case ConfigurationAction.Assign
                    Select Case SignalInterpretation.Value
                        Case InputSignalInterpretation.MultiLevel, InputSignalInterpretation.Digital
                            [Default].SetBaseUnits(Nothing)
                            CovIncrement.SetBaseUnits(Nothing)
                        Case Else
                            ' The increment is captured before the base unit changes and written
                            ' back afterwards, so the number the user set is kept across the unit
                            ' swap.
                            Dim incrementOldValue As String = CStr(CovIncrement.Value)

                            [Default].SetBaseUnits(UnitFromObject)
                            CovIncrement.SetBaseUnits(UnitFromObject)

                            CovIncrement.Value = CSng(incrementOldValue)
                    End Select
                Case Else
                    [Default].SetBaseUnits(Nothing)
                    CovIncrement.SetBaseUnits(Nothing)
            End Select
        End Sub

        ''' <summary>
        ''' Only analog alarms carry limits with units. Other alarm kinds, or no alarm at all, leave
        ''' nothing to update.
        ''' </summary>
        Private Sub UpdateAlarmUnitAndRange(action As ConfigurationAction)
            If (Alarm.Value IsNot Nothing) Then
                Dim analogAlarm = TryCast(Alarm.Value, BacnetAnalogAlarmViewModel)
                If (analogAlarm IsNot Nothing) Then
                    Using propertyAttributeBatchUpdate = PropertyAttributeBatchUpdateScope.Acquire(Me)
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
            End If
        End Sub

        ''' <summary>
        ''' Signal side: offset, both limits and the table X values. All of them take their unit and
        ''' range from the signal type.
        ''' </summary>
        Private Sub UpdateSignalUnitsAndRanges(action As ConfigurationAction)
            Using propertyAttributeBatchUpdate = PropertyAttributeBatchUpdateScope.Acquire(Me)
                UpdateSignalOffsetUnitAndRange(action)
                UpdateSignalLowLimitUnitAndRange(action)
                UpdateSignalHighLimitUnitAndRange(action)
                UpdateLookupTableXValuesUnitAndRange(action)
            End Using
        End Sub

        Private Sub UpdateSignalOffsetUnitAndRange(action As ConfigurationAction)
            Using propertyAttributeBatchUpdate = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        SignalOffset.SetBaseUnits(UnitForSignalType)
                        ' The offset can shift the signal either way, so its range runs from minus
                        ' to plus full scale; for 0-10 V that is -10 to 10.
                        propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeAddition(SignalOffset, New RangeAttribute(-MaximumValueForSignalType, MaximumValueForSignalType))
                    Case Else
                        SignalOffset.SetBaseUnits(Nothing)
                        propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeRemoval(SignalOffset, SignalOffset.GetAttribute(Of RangeAttribute))
                End Select
            End Using
        End Sub

        Private Sub UpdateSignalLowLimitUnitAndRange(action As ConfigurationAction)
            Using propertyAttributeBatchUpdate = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        SignalLowLimit.SetBaseUnits(UnitForSignalType)
                        ' Limits lie within 0 to full scale, for example 0 to 20 for 0-20 mA.
                        propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeAddition(SignalLowLimit, New RangeAttribute(0, MaximumValueForSignalType))
                    Case Else
                        SignalLowLimit.SetBaseUnits(Nothing)
                        propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeRemoval(SignalLowLimit, SignalLowLimit.GetAttribute(Of RangeAttribute))
                End Select
            End Using
        End Sub

        Private Sub UpdateSignalHighLimitUnitAndRange(action As ConfigurationAction)
            Using propertyAttributeBatchUpdate = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        SignalHighLimit.SetBaseUnits(UnitForSignalType)
                        propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeAddition(SignalHighLimit, New RangeAttribute(0, MaximumValueForSignalType))
                    Case Else
                        SignalHighLimit.SetBaseUnits(Nothing)
                        propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeRemoval(SignalHighLimit, SignalHighLimit.GetAttribute(Of RangeAttribute))
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' Every X value is limited to 0 to full scale. This also runs from
        ''' UpdateOutputUnitsAndRanges, so the X ranges are rebuilt on object-unit changes too.
        ''' </summary>
        Private Sub UpdateLookupTableXValuesUnitAndRange(action As ConfigurationAction)
            Using propertyAttributeBatchUpdate = PropertyAttributeBatchUpdateScope.Acquire(Me)
                For Each lookupTableEntry In LookupTable.Value.Entries.Value
                    Select Case action
                        Case ConfigurationAction.Assign
                            propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeAddition(lookupTableEntry.XValue, New RangeAttribute(0, MaximumValueForSignalType))
                        Case Else
                            propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeRemoval(lookupTableEntry.XValue, lookupTableEntry.XValue.GetAttribute(Of RangeAttribute))
                    End Select
                Next
            End Using
        End Sub

        ''' <summary>
        ''' Recomputes the visibility and editability of every configurable property for the current
        ''' interpretation. Reset marks them hidden or non-configurable, and Assign applies the
        ''' per-interpretation rules below.
        ''' </summary>
        Private Sub UpdateOperationalStates(action As ConfigurationAction)
            Using propertyAttributeBatchUpdate = PropertyAttributeBatchUpdateScope.Acquire(Me)
                UpdateObjectTypeAndInstanceOperationalState(action)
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
                UpdateSignalLimitOperationalState(action)
                UpdateOffsetOperationalState(action)
                UpdateMinimumMaximumOperationalState(action)
                UpdateDefaultOperationalState(action)
                UpdateLookupTableOperationalState(action)
                UpdateThermistorTypeOperationalState(action)
                UpdateAlarmOperationalState(action)
                UpdateCustomEnumProviders(action)
            End Using
        End Sub

        Private Sub UpdateCovMinSendTimeOperationalState(action As ConfigurationAction)
            Using propertyAttributeBatchUpdate = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        ' The COV minimum send time is operational for every interpretation whose
                        ' underlying value is non-zero; Reset makes it non-configurable.
                        propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeAddition(CovMinSendTime, New OperationalAttribute(SignalInterpretation.Value <> 0))
                    Case Else
                        propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeAddition(CovMinSendTime, New OperationalAttribute(False, PropertyOperationState.NonConfigurable))
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' The BACnet object instance and object type follow the same non-zero rule as the COV
        ''' timing properties.
        ''' </summary>
        Private Sub UpdateObjectTypeAndInstanceOperationalState(action As ConfigurationAction)
            Using propertyAttributeBatchUpdate = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeAddition(BacnetObjectInstanceProperty, New OperationalAttribute(SignalInterpretation.Value <> 0))
                        propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeAddition(BacnetObjectTypeProperty, New OperationalAttribute(SignalInterpretation.Value <> 0))
                    Case Else
                        propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeAddition(BacnetObjectInstanceProperty, New OperationalAttribute(False, PropertyOperationState.NonConfigurable))
                        propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeAddition(BacnetObjectTypeProperty, New OperationalAttribute(False, PropertyOperationState.NonConfigurable))
                End Select
            End Using
        End Sub

        Private Sub UpateCovPeriodOperationalState(action As ConfigurationAction)
            Using propertyAttributeBatchUpdate = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeAddition(CovPeriod, New OperationalAttribute(SignalInterpretation.Value <> 0))
                    Case Else
                        propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeAddition(CovPeriod, New OperationalAttribute(False, PropertyOperationState.NonConfigurable))
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' COV increment is visible for Linear, TransTable, Thermistor and SetpointOffset. On Reset
        ''' it is passed as visible but disabled, which makes it non-configurable rather than
        ''' hidden.
        ''' </summary>
        Private Sub UpateCovIncrementOperationalState(action As ConfigurationAction)
            Using propertyAttributeBatchUpdate = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Dim visible = (action = ConfigurationAction.Assign)

                If visible Then
                    Select Case SignalInterpretation.Value
                        Case InputSignalInterpretation.Linear, InputSignalInterpretation.TransTable, InputSignalInterpretation.Thermistor, InputSignalInterpretation.SetpointOffset
                            ' Keep visibility.
                        Case Else
                            visible = False
                    End Select

                    propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeAddition(CovIncrement, CreatePropertyOperationalAttirbute(True, visible))
                Else
                    propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeAddition(CovIncrement, CreatePropertyOperationalAttirbute(False, True))
                End If
            End Using
        End Sub

        ''' <summary>
        ''' Object unit is shown for the same four analog-style interpretations; Reset hides it.
        ''' </summary>
        Private Sub UpdateObjectUnitOperationalState(action As ConfigurationAction)
            Using propertyAttributeBatchUpdate = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Dim visible = (action = ConfigurationAction.Assign)

                If (visible) Then
                    visible = True

                    Select Case SignalInterpretation.Value
                        Case InputSignalInterpretation.Linear, InputSignalInterpretation.TransTable, InputSignalInterpretation.Thermistor, InputSignalInterpretation.SetpointOffset
                            ' Keep visibility.
                        Case Else
                            visible = False
                    End Select

                End If

                propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeAddition(ObjectUnit, New OperationalAttribute(visible))
            End Using
        End Sub

        ''' <summary>
        ''' Signal type is selectable for Linear, TransTable and MultiLevel. Enabled is passed as
        ''' True, so the attribute is simply visible or hidden.
        ''' </summary>
        Private Sub UpdateSignalTypeOperationalState(action As ConfigurationAction)
            Using propertyAttributeBatchUpdate = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Dim visible = (action = ConfigurationAction.Assign)

                If visible Then
                    Select Case SignalInterpretation.Value
                        Case InputSignalInterpretation.Linear, InputSignalInterpretation.TransTable, InputSignalInterpretation.MultiLevel
                            ' Keep visibility.
                        Case Else
                            visible = False
                    End Select
                End If

                propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeAddition(SignalType, CreatePropertyOperationalAttirbute(True, visible))
            End Using
        End Sub

        ''' <summary>
        ''' Reverse action applies only to Digital inputs.
        ''' </summary>
        Private Sub UpdateReverseActionOperationalState(action As ConfigurationAction)
            Using propertyAttributeBatchUpdate = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Dim visible = (action = ConfigurationAction.Assign)

                If visible Then
                    Select Case SignalInterpretation.Value
                        Case InputSignalInterpretation.Digital
                            ' Keep visibility.
                        Case Else
                            visible = False
                    End Select
                End If

                propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeAddition(ReverseAction, New OperationalAttribute(visible))
            End Using
        End Sub

        ''' <summary>
        ''' Filtering is offered for Linear, TransTable and Thermistor.
        ''' </summary>
        Private Sub UpdateUseFilterOperationalState(action As ConfigurationAction)
            Using propertyAttributeBatchUpdate = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Dim visible = (action = ConfigurationAction.Assign)

                If visible Then
                    Select Case SignalInterpretation.Value
                        Case InputSignalInterpretation.Linear, InputSignalInterpretation.TransTable, InputSignalInterpretation.Thermistor
                            ' Keep visibility.
                        Case Else
                            visible = False
                    End Select
                End If

                propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeAddition(UseFilter, New OperationalAttribute(visible))
            End Using
        End Sub

        ''' <summary>
        ''' Override is offered for TransTable and Thermistor only.
        ''' </summary>
        Private Sub UpdateUseOverrideOperationalState(action As ConfigurationAction)
            Using propertyAttributeBatchUpdate = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Dim visible = (action = ConfigurationAction.Assign)

                If visible Then
                    Select Case SignalInterpretation.Value
                        Case InputSignalInterpretation.TransTable, InputSignalInterpretation.Thermistor
                            ' Keep visibility.
                        Case Else
                            visible = False
                    End Select
                End If

                propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeAddition(UseOverride, New OperationalAttribute(visible))
            End Using
        End Sub

        ''' <summary>
        ''' The out-of-range check is offered for Linear, TransTable, Thermistor and SetpointOffset.
        ''' </summary>
        Private Sub UpdateCheckOutOfRangeOperationalState(action As ConfigurationAction)
            Using propertyAttributeBatchUpdate = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Dim visible = (action = ConfigurationAction.Assign)

                If visible Then
                    Select Case SignalInterpretation.Value
                        Case InputSignalInterpretation.Linear, InputSignalInterpretation.TransTable, InputSignalInterpretation.Thermistor, InputSignalInterpretation.SetpointOffset
                            ' Keep visibility.
                        Case Else
                            visible = False
                    End Select
                End If

                propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeAddition(CheckOutOfRange, New OperationalAttribute(visible))
            End Using
        End Sub

        ''' <summary>
        ''' The signal-fault check is offered for Linear, TransTable, MultiLevel and SetpointOffset.
        ''' </summary>
        Private Sub UpdateCheckSignalFaultOperationalState(action As ConfigurationAction)
            Using propertyAttributeBatchUpdate = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Dim visible = (action = ConfigurationAction.Assign)

                If visible Then
                    Select Case SignalInterpretation.Value
                        Case InputSignalInterpretation.Linear, InputSignalInterpretation.TransTable, InputSignalInterpretation.MultiLevel, InputSignalInterpretation.SetpointOffset
                            ' Keep visibility.
                        Case Else
                            visible = False
                    End Select
                End If

                propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeAddition(CheckSignalFault, New OperationalAttribute(visible))
            End Using
        End Sub

        ''' <summary>
        ''' Bezier smoothing is offered only for TransTable.
        ''' </summary>
        Private Sub UpdateUseBezierInterpolationOperationalState(action As ConfigurationAction)
            Using propertyAttributeBatchUpdate = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Dim visible = (action = ConfigurationAction.Assign)

                If visible Then
                    Select Case SignalInterpretation.Value
                        Case InputSignalInterpretation.TransTable
                            ' Keep visibility.
                        Case Else
                            visible = False
                    End Select
                End If

                propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeAddition(UseBezierInterpolation, New OperationalAttribute(visible))
            End Using
        End Sub

        ''' <summary>
        ''' Signal offset is offered for TransTable and Thermistor.
        ''' </summary>
        Private Sub UpdateSignalOffsetOperationalState(action As ConfigurationAction)
            Using propertyAttributeBatchUpdate = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Dim visible = (action = ConfigurationAction.Assign)

                If visible Then
                    Select Case SignalInterpretation.Value
                        Case InputSignalInterpretation.TransTable, InputSignalInterpretation.Thermistor
                            ' Keep visibility.
                        Case Else
                            visible = False
                    End Select
                End If

                propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeAddition(SignalOffset, New OperationalAttribute(visible))
            End Using
        End Sub

        ''' <summary>
        ''' Both limits are visible for the same interpretations as the signal-fault check. They are
        ''' editable only while that check is on; otherwise they stay visible but non-configurable.
        ''' </summary>
        Private Sub UpdateSignalLimitOperationalState(action As ConfigurationAction)
            Using propertyAttributeBatchUpdate = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Dim visible = (action = ConfigurationAction.Assign)

                If visible Then
                    Select Case SignalInterpretation.Value
                        Case InputSignalInterpretation.Linear, InputSignalInterpretation.TransTable, InputSignalInterpretation.MultiLevel, InputSignalInterpretation.SetpointOffset
                            ' Keep visibility.
                        Case Else
                            visible = False
                    End Select
                End If

                propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeAddition(SignalLowLimit, CreatePropertyOperationalAttirbute(CheckSignalFault.Value, visible))
                propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeAddition(SignalHighLimit, CreatePropertyOperationalAttirbute(CheckSignalFault.Value, visible))
            End Using
        End Sub

        ''' <summary>
        ''' Converts a visible/enabled pair into one attribute. Visible and enabled gives
        ''' Operational(True). Visible but disabled gives non-configurable. Hidden gives
        ''' Operational(False), whatever the value of enabled.
        ''' </summary>
        Private Function CreatePropertyOperationalAttirbute(enabled As Boolean, visible As Boolean) As Attribute
            If visible AndAlso Not enabled Then
                Return New OperationalAttribute(False, PropertyOperationState.NonConfigurable)
            Else
                Return New OperationalAttribute(visible)
            End If
        End Function

        Private Sub UpdateOffsetOperationalState(action As ConfigurationAction)
            Using propertyAttributeBatchUpdate = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Dim visible = (action = ConfigurationAction.Assign)

                If visible Then
                    Select Case SignalInterpretation.Value
                        Case InputSignalInterpretation.TransTable, InputSignalInterpretation.Thermistor
                            ' Keep visibility.
                        Case Else
                            visible = False
                    End Select
                End If

                propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeAddition(Offset, New OperationalAttribute(visible))
            End Using
        End Sub

        ''' <summary>
        ''' Pulse mode reuses Minimum and Maximum as falling and rising increments: both are enabled
        ''' and relabelled, and FastPulseActive becomes operational when the hardware supports fast
        ''' pulse. Every other case restores the out-of-range labels, gates both by CheckOutOfRange
        ''' and hides FastPulseActive.
        ''' </summary>
        Private Sub UpdateMinimumMaximumOperationalState(action As ConfigurationAction)
            Using propertyAttributeBatchUpdate = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Dim visible = (action = ConfigurationAction.Assign)
                Dim pulseForced = False

                If visible Then
                    Select Case SignalInterpretation.Value
                        Case InputSignalInterpretation.Linear, InputSignalInterpretation.TransTable, InputSignalInterpretation.Thermistor, InputSignalInterpretation.SetpointOffset
                            ' Keep visibility.
                        Case InputSignalInterpretation.Pulse
                            pulseForced = True
                        Case Else
                            visible = False
                    End Select
                End If

                ' The relabelling is done through attributes, so leaving Pulse mode needs the else
                ' branch to write the original category and names back.
                If pulseForced Then
                    propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributesAddition(Minimum, {New OperationalAttribute(True),
                                                         New CategoryAttribute("Configuration"),
                                                         New DisplayNameAttribute("Falling increment")})
                    propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributesAddition(Maximum, {New OperationalAttribute(True),
                                                         New CategoryAttribute("Configuration"),
                                                         New DisplayNameAttribute("Rising increment")})

                    propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeAddition(FastPulseActive, New OperationalAttribute(m_SupportFastPulse))
                Else
                    propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributesAddition(Minimum, {CreatePropertyOperationalAttirbute(CheckOutOfRange.Value, visible),
                                                            New CategoryAttribute("Out Of Range Management"),
                                                         New DisplayNameAttribute("Minimum")})
                    propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributesAddition(Maximum, {CreatePropertyOperationalAttirbute(CheckOutOfRange.Value, visible),
                                                            New CategoryAttribute("Out Of Range Management"),
                                                         New DisplayNameAttribute("Maximum")})

                    propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeAddition(FastPulseActive, New OperationalAttribute(False))
                End If
            End Using
        End Sub

        ''' <summary>
        ''' Default is operational for Digital, Linear, MultiLevel, Thermistor, SetpointOffset and
        ''' TransTable; Pulse and any other interpretation leave it non-operational.
        ''' </summary>
        Private Sub UpdateDefaultOperationalState(action As ConfigurationAction)
            Using propertyAttributeBatchUpdate = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        Dim supportedInterpretations As New List(Of InputSignalInterpretation)
                        supportedInterpretations.Add(InputSignalInterpretation.Digital)
                        supportedInterpretations.Add(InputSignalInterpretation.Linear)
                        supportedInterpretations.Add(InputSignalInterpretation.MultiLevel)
                        supportedInterpretations.Add(InputSignalInterpretation.Thermistor)
                        supportedInterpretations.Add(InputSignalInterpretation.SetpointOffset)
                        supportedInterpretations.Add(InputSignalInterpretation.TransTable)

                        propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeAddition([Default], New OperationalAttribute(supportedInterpretations.Contains(SignalInterpretation.Value)))
                    Case Else
                        propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeAddition([Default], New OperationalAttribute(False))
                End Select
            End Using
        End Sub

        Private Sub UpdateLookupTableOperationalState(action As ConfigurationAction)
            Using propertyAttributeBatchUpdate = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        Select Case SignalInterpretation.Value
                            Case InputSignalInterpretation.MultiLevel
                                Dim numStates = EnumStatesHelper.GetStatesFromFormat(ModelResource.ResourceFormat, ViewModelManager.Project).Count
                        End Select
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' Thermistor type is shown only for the Thermistor interpretation.
        ''' </summary>
        Private Sub UpdateThermistorTypeOperationalState(action As ConfigurationAction)
            Using propertyAttributeBatchUpdate = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Dim visible = (action = ConfigurationAction.Assign)

                If visible Then
                    Select Case SignalInterpretation.Value
                        Case InputSignalInterpretation.Thermistor
                            ' Keep visibility.
                        Case Else
                            visible = False
                    End Select
                End If

                propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeAddition(ThermistorType, New OperationalAttribute(visible))
            End Using
        End Sub

        ''' <summary>
        ''' The alarm is hidden when the interpretation's underlying value is zero, matching the
        ''' rule used for the COV and object identity properties.
        ''' </summary>
        Private Sub UpdateAlarmOperationalState(action As ConfigurationAction)
            If (Alarm.Value IsNot Nothing) Then
                Using propertyAttributeBatchUpdate = PropertyAttributeBatchUpdateScope.Acquire(Me)
                    Dim visible = (action = ConfigurationAction.Assign)

                    If (visible) Then
                        Select Case SignalInterpretation.Value
                            Case 0
                                visible = False
                        End Select
                    End If

                    propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeAddition(Alarm, New OperationalAttribute(visible))
                End Using
            End If
        End Sub

        Private Sub UpdateCustomEnumProviders(action As ConfigurationAction)
            UpdateDefaultCustomEnumProvider(action)
        End Sub

        ''' <summary>
        ''' Removes every provider on Default whose method name starts with
        ''' "OnQueryDefaultValueMembersFor", so one from a previous interpretation cannot remain. On
        ''' Assign, UpdateDefaultPropertyAttribute then adds the provider for the current
        ''' interpretation.
        ''' </summary>
        Private Sub UpdateDefaultCustomEnumProvider(action As ConfigurationAction)
            Using propertyAttributeBatchUpdate = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Dim customEnumProviderAttributes = [Default].GetAttributes(Of CustomEnumProviderAttribute)(False)
                For Each attribute In customEnumProviderAttributes
                    If attribute.MethodName.StartsWith("OnQueryDefaultValueMembersFor") Then
                        propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeRemoval([Default], attribute)
                    End If
                Next

                Select Case action
                    Case ConfigurationAction.Assign
                        UpdateDefaultPropertyAttribute()
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' Applies the signal-type precision (4 for voltage or current, 0 otherwise) to signal
        ''' offset and both limits, or removes it on Reset.
        ''' </summary>
        Private Sub UpdateSignalPrecisions(action As ConfigurationAction)
            Using propertyAttributeBatchUpdate = PropertyAttributeBatchUpdateScope.Acquire(Me)
                UpdateSignalOffsetPrecision(action)
                UpdateSignalLowLimitPrecision(action)
                UpdateSignalHighLimitPrecision(action)
            End Using
        End Sub

        Private Sub UpdateSignalOffsetPrecision(action As ConfigurationAction)
            Using propertyAttributeBatchUpdate = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeAddition(SignalOffset, New NumericPrecisionAttribute(NumericPrecisionForSignalType))
                    Case Else
                        propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeRemoval(SignalOffset, SignalOffset.GetAttribute(Of NumericPrecisionAttribute))
                End Select
            End Using
        End Sub

        Private Sub UpdateSignalLowLimitPrecision(action As ConfigurationAction)
            Using propertyAttributeBatchUpdate = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeAddition(SignalLowLimit, New NumericPrecisionAttribute(NumericPrecisionForSignalType))
                    Case Else
                        propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeRemoval(SignalLowLimit, SignalLowLimit.GetAttribute(Of NumericPrecisionAttribute))
                End Select
            End Using
        End Sub

        Private Sub UpdateSignalHighLimitPrecision(action As ConfigurationAction)
            Using propertyAttributeBatchUpdate = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case action
                    Case ConfigurationAction.Assign
                        propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeAddition(SignalHighLimit, New NumericPrecisionAttribute(NumericPrecisionForSignalType))
                    Case Else
                        propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeRemoval(SignalHighLimit, SignalHighLimit.GetAttribute(Of NumericPrecisionAttribute))
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' Reset removes derived attributes and units; Assign derives them from the current
        ''' interpretation and signal type. Handlers run Reset and then Assign.
        ''' </summary>
        Private Enum ConfigurationAction
            Reset
            Assign
        End Enum

#End Region

#Region "Property Member Queues"

        ''' <summary>
        ''' Referenced by name from the CustomEnumProvider attribute on ThermistorType. It lists
        ''' only the thermistors whose requirements the device platform supports, as id and name
        ''' pairs.
        ''' </summary>
        Private Function OnQueryThermistorTypeMembers(prop As ObjectProperty) As List(Of PropertyEnumMember)
            Dim membersQueue As New List(Of PropertyEnumMember)

            For Each thermistor In ThermistorManager.Thermistors
                If (ModelResource.DevicePlatform.SupportsRequirements(thermistor.Requirements)) Then
                    membersQueue.Add(New PropertyEnumMember(thermistor.ID, thermistor.Name))
                End If
            Next

            Return membersQueue
        End Function

        ''' <summary>
        ''' Named in the provider that UpdateDefaultPropertyAttribute adds for Digital; it passes
        ''' True where the MultiLevel variant passes False.
        ''' </summary>
        Private Function OnQueryDefaultValueMembersForDigital(prop As ObjectProperty) As List(Of PropertyEnumMember)
            Return BacnetEnumerationResourceHelper.GetEnumerationResourcePropertyEnumMembers(ModelResource, True)
        End Function

        Private Function OnQueryDefaultValueMembersForMultiLevel(prop As ObjectProperty) As List(Of PropertyEnumMember)
            Return BacnetEnumerationResourceHelper.GetEnumerationResourcePropertyEnumMembers(ModelResource, False)
        End Function

#End Region

#Region "Custom Enum Providers"

        ''' <summary>
        ''' Tests the feature bit that matches each interpretation. Interpretations with no matching
        ''' case are accepted unconditionally.
        ''' </summary>
        Private Function SupportedSignalInterpretations(value As InputSignalInterpretation) As Boolean
            Select Case value
                Case InputSignalInterpretation.Digital
                    Return (m_Features And HardwareInputFeatures.Digital) > CType(0, HardwareInputFeatures)
                Case InputSignalInterpretation.MultiLevel
                    Return (m_Features And HardwareInputFeatures.MultiLevel) > CType(0, HardwareInputFeatures)
                Case InputSignalInterpretation.Pulse
                    Return (m_Features And HardwareInputFeatures.Pulse) > CType(0, HardwareInputFeatures)
                Case InputSignalInterpretation.TransTable
                    Return (m_Features And HardwareInputFeatures.TransTable) > CType(0, HardwareInputFeatures)
                Case InputSignalInterpretation.SetpointOffset
                    Return (m_Features And HardwareInputFeatures.SetpointOffset) > CType(0, HardwareInputFeatures)
                Case InputSignalInterpretation.Thermistor
                    Return (m_Features And HardwareInputFeatures.Thermistor) > CType(0, HardwareInputFeatures)
                Case InputSignalInterpretation.Linear
                    Return (m_Features And HardwareInputFeatures.Linear) > CType(0, HardwareInputFeatures)
                Case Else
                    Return True
            End Select
        End Function

        ''' <summary>
        ''' Only the voltage and current types are gated by feature bits; resistance, and any type
        ''' not listed, is offered on all hardware.
        ''' </summary>
        Private Function SupportedSignalTypes(value As InputSignalType) As Boolean
            Select Case value
                Case InputSignalType.Voltage0To5Volts
                    Return (m_Features And HardwareInputFeatures.Voltage0To5Volts) > CType(0, HardwareInputFeatures)
                Case InputSignalType.Voltage0To10Volts
                    Return (m_Features And HardwareInputFeatures.Voltage0To10Volts) > CType(0, HardwareInputFeatures)
                Case InputSignalType.Current0To20Milliamps
                    Return (m_Features And HardwareInputFeatures.Current0To20Milliamps) > CType(0, HardwareInputFeatures)
                Case Else
                    Return True
            End Select
        End Function

        Private Function OnQuerySupportedSignalInterpretations() As List(Of PropertyEnumMember)
            Dim membersQueue As New List(Of PropertyEnumMember)

            ' Walks every member of InputSignalInterpretation in enum order, keeps those the
            ' hardware supports and labels each with its enum description.
            For Each interpretationValue As InputSignalInterpretation In [Enum].GetValues(GetType(InputSignalInterpretation))
                If (SupportedSignalInterpretations(interpretationValue)) Then
                    membersQueue.Add(New PropertyEnumMember(interpretationValue, EnumTools.GetEnumMemberDescription(GetType(InputSignalInterpretation), interpretationValue)))
                End If
            Next

            Return membersQueue
        End Function

        ''' <summary>
        ''' Same filtering as for interpretations, applied to InputSignalType through
        ''' SupportedSignalTypes.
        ''' </summary>
        Private Function OnQuerySupportedSignalTypes() As List(Of PropertyEnumMember)
            Dim membersQueue As New List(Of PropertyEnumMember)

            For Each typeValue As InputSignalType In [Enum].GetValues(GetType(InputSignalType))
                If (SupportedSignalTypes(typeValue)) Then
                    membersQueue.Add(New PropertyEnumMember(typeValue, EnumTools.GetEnumMemberDescription(GetType(InputSignalType), typeValue)))
                End If
            Next

            Return membersQueue
        End Function

        ''' <summary>
        ''' Builds the list shown for FastPulseActive: member 0 is labelled "Internal" and member 1
        ''' "External".
        ''' </summary>
        Private Function OnQueryFastPulsActiveMembers(prop As ObjectProperty) As List(Of PropertyEnumMember)
            Dim membersQueue As New List(Of PropertyEnumMember)

            Dim supplyTypeNames As New List(Of String)(New String() {"Internal", "External"})

            For i As Integer = 0 To supplyTypeNames.Count - 1
                Dim supplyType = supplyTypeNames(i)
                membersQueue.Add(New PropertyEnumMember(i, supplyType))
            Next

            Return membersQueue
        End Function

        Private Function GetFormattedSignalInterpretation() As String
            Return EnumTools.GetEnumMemberDescription(SignalInterpretation.ValueType, SignalInterpretation.Value)
        End Function

        ''' <summary>
        ''' When the resource has a format, the default is rendered through it, so enumeration
        ''' states and units show as text; without a format the raw value is returned.
        ''' </summary>
        Private Function GetFormattedDefaultValue() As String
            If ModelResource.ResourceFormat IsNot Nothing Then
                Return ModelResource.ResourceFormat.GetFormattedText([Default].Value, ViewModelManager.Project)
            End If

            Return [Default].Value
        End Function

        ''' <summary>
        ''' Handlers are detached only on explicit disposal, after the base class has disposed.
        ''' </summary>
        Protected Overrides Sub Dispose(disposing As Boolean)
            MyBase.Dispose(disposing)

            If (disposing) Then
                RemoveHandles()
            End If
        End Sub

#End Region

#Region "Enumeration Edition"

        ''' <summary>
        ''' Called after the enumeration is edited; it re-adds the Default enum provider for the
        ''' current interpretation.
        ''' </summary>
        Public Sub UpdateEnumeration() Implements IEnumerationEditable.UpdateEnumeration
            UpdateDefaultPropertyAttribute()
        End Sub

        ''' <summary>
        ''' Digital edits a two-state enumeration and MultiLevel a multi-value one; every other
        ''' interpretation edits freely.
        ''' </summary>
        Public Function EnumerationMode() As Configuration.Common.ViewModel.EnumerationMode Implements IEnumerationEditable.EnumerationMode
            Select Case SignalInterpretation.Value
                Case InputSignalInterpretation.Digital
                    Return Configuration.Common.ViewModel.EnumerationMode.Binary
                Case InputSignalInterpretation.MultiLevel
                    Return Configuration.Common.ViewModel.EnumerationMode.MultiValue
                Case Else
                    Return Configuration.Common.ViewModel.EnumerationMode.Free
            End Select
        End Function

        ''' <summary>
        ''' The Default property is the only one that holds enumeration values.
        ''' </summary>
        Public Function IsEnumerationOnProperty(prop As ObjectProperty) As Boolean Implements IEnumerationEditable.IsEnumerationOnProperty
            Return prop Is [Default]
        End Function

        ''' <summary>
        ''' Adds the enum provider for Digital or MultiLevel. Other interpretations get none, so
        ''' after UpdateDefaultCustomEnumProvider has removed the old provider, Default is edited as
        ''' a plain number.
        ''' </summary>
        Private Sub UpdateDefaultPropertyAttribute()
            Using propertyAttributeBatchUpdate = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case SignalInterpretation.Value
                    Case InputSignalInterpretation.Digital
                        propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeAddition([Default], New CustomEnumProviderAttribute("OnQueryDefaultValueMembersForDigital", False, True))
                    Case InputSignalInterpretation.MultiLevel
                        propertyAttributeBatchUpdate.BatchUpdater.QueuePropertyAttributeAddition([Default], New CustomEnumProviderAttribute("OnQueryDefaultValueMembersForMultiLevel", False, False))
                End Select
            End Using
        End Sub

#End Region

        ''' <summary>
        ''' Uses the enum member name of the interpretation, not its description, as the reported
        ''' type.
        ''' </summary>
        Private Function GetFormattedObjectType() As String
            Return SignalInterpretation.Value.ToString
        End Function
    End Class
End Namespace
