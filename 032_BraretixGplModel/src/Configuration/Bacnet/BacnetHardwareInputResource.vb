' Models one hardware input slot of a BACnet device as a configurable resource whose named
' properties (signal interpretation, signal type, lookup table, engineering limits, COV and alarm
' settings) are kept consistent with each other. A change to the signal interpretation, signal
' type, options, lookup table, enumeration, thermistor type or fast-pulse flag reaches
' OnResourcePropertyChanged. Under the m_ManualChange guard it rebuilds the lookup table and
' derives minimum, maximum, signal type and signal limits from it. GetConfigurationData reruns the
' same derivation before the base class produces the device data. The interpretation also chooses
' the exposed BACnet object type, and InternalSave and OnPropertyChanged keep ResourceFormat,
' EnumID and ObjectUnit mirroring each other. Device template features reject interpretations an
' input index cannot support, and extended I/O modules shift the instance numbers and display
' indexes of the highest input indexes.
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools
Imports System.ComponentModel
Imports System.Math

Namespace Configuration.Bacnet
    ''' <summary>
    ''' Serializable resource whose configuration lives in the inherited Properties collection; its
    ''' only own field is the non-serialized m_ManualChange guard, so nothing besides the registered
    ''' properties is persisted.
    ''' </summary>
    <Serializable()>
    <Description("Hardware Input")>
    <IncludeInStatistics(True)>
    <DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed)>
    <ResourceConfigurationInfo("HardwareInput")>
    Public Class BacnetHardwareInputResource
        Inherits BacnetObjectResource
        Implements IEnumerationResource
        Implements IBacnetAlarmParametersProvider

        ''' <summary>
        ''' Definition of an invalid enum id
        ''' </summary>
        Public Const InvalidEnumID As Integer = 65535

#Region " Initialization Constants "
        Public Const YMaxInit As Integer = 100
        ''' <summary>
        ''' Half-range of the seed setpoint offset table: UpdateConfigurationAfterSignalTypeChanged
        ''' writes -4 and +4 as its outer Y values.
        ''' </summary>
        Public Const SetpointTemperatureRangeInit As Integer = 4
        ''' <summary>
        ''' Fractions of the X span at which AssignSetpointOffsetTable places the two zero-output
        ''' breakpoints; 0.45 and 0.55 leave a flat band over the middle tenth of the span.
        ''' </summary>
        Public Const SetpointNegativeMaximumFactorInit As Double = 0.45
        Public Const SetpointPositiveMinimumFactorInit As Double = 0.55
        ''' <summary>
        ''' X value of the last point of a freshly seeded setpoint offset table.
        ''' </summary>
        Public Const SetpointResistanceMaxInit As Integer = 10000
        ''' <summary>
        ''' Capacity given to the LookupTable property, and also the cap on how many enumeration
        ''' states AssignMultiLevelTable can map.
        ''' </summary>
        Public Const MaximumTranstableEntries As Integer = 32
#End Region

#Region "Constant"

        Public Const NumberOfStatesSupportingAlarm As Integer = 32

#End Region

#Region " Field Declaration "

        ''' <summary>
        ''' Reentrancy guard: while True, property writes made by this class's own recalculations
        ''' skip the dispatch in OnResourcePropertyChanged, so derived values do not trigger further
        ''' derivations. It is marked NonSerialized, so it always starts False after loading.
        ''' </summary>
        <NonSerialized()>
        Private m_ManualChange As Boolean

#End Region

#Region " Properties "

        ' Core tab : signal interpretation
        Public ReadOnly Property SignalType() As EnumerationProperty(Of InputSignalType)
            Get
                ' Each accessor in this region fetches by name a property registered in
                ' InitializeProperties and casts it, so the string here must match the registered
                ' name exactly.
                Return CType(Properties("SignalType"), EnumerationProperty(Of InputSignalType))
            End Get
        End Property
        ' Core tab
        Public ReadOnly Property SignalInterpretation() As EnumerationProperty(Of InputSignalInterpretation)
            Get
                Return CType(Properties("SignalInterpretation"), EnumerationProperty(Of InputSignalInterpretation))
            End Get
        End Property

        ' inputs > options tab
        Public ReadOnly Property Options() As BitFieldProperty
            Get
                ' Six bits named in InitializeProperties: 0 ReverseAction, 1 Filter, 2
                ' UseOverride, 3 CheckOutOfRange, 4 CheckSignalFault, 5 Reserved; the Assign
                ' methods test bits 3 and 4 by position, not by name.
                Return CType(Properties("Options"), BitFieldProperty)
            End Get
        End Property

        ' Hidden in inputs > core tabs
        Public ReadOnly Property SignalOffset() As ScalarWithUnitsProperty
            Get
                ' Reset to 0 by UpdateConfigurationAfterSignalInterpretationChanged each time the
                ' interpretation changes, together with Offset.
                Return CType(Properties("SignalOffset"), ScalarWithUnitsProperty)
            End Get
        End Property

#Region " Engineering tab"
        ' Inputs > Engineering tabs
        Public ReadOnly Property Offset() As ScalarWithUnitsProperty
            Get
                Return CType(Properties("Offset"), ScalarWithUnitsProperty)
            End Get
        End Property

        Public ReadOnly Property SignalLowLimit() As ScalarWithUnitsProperty
            Get
                ' Recomputed by AssignSignalLowLimitValue from the lookup table whenever
                ' CheckSignalFault (bit 4) is off, so user edits do not survive a recalculation in
                ' that case.
                Return CType(Properties("SignalLowLimit"), ScalarWithUnitsProperty)
            End Get
        End Property
        Public ReadOnly Property SignalHighLimit() As ScalarWithUnitsProperty
            Get
                ' Recomputed by AssignSignalHighLimitValue; with CheckSignalFault off it follows
                ' the table's largest X value or the signal type's full scale.
                Return CType(Properties("SignalHighLimit"), ScalarWithUnitsProperty)
            End Get
        End Property
        ' Inputs > Engineering tab
        Public ReadOnly Property Minimum() As ScalarWithUnitsProperty
            Get
                ' Overwritten with the lookup table's smallest Y value unless CheckOutOfRange (bit
                ' 3) is set or the interpretation is Pulse.
                Return CType(Properties("Minimum"), ScalarWithUnitsProperty)
            End Get
        End Property
        ' Inputs > Engineering tab
        Public ReadOnly Property Maximum() As ScalarWithUnitsProperty
            Get
                Return CType(Properties("Maximum"), ScalarWithUnitsProperty)
            End Get
        End Property
        ' Inputs > Engineering tab
        Public ReadOnly Property [Default]() As ScalarWithUnitsProperty
            Get
                ' Exposed to IEnumerationResource as DefaultValueProperty; set to 0 for Pulse and
                ' Digital and to 1 for MultiLevel whenever the interpretation changes.
                Return CType(Properties("Default"), ScalarWithUnitsProperty)
            End Get
        End Property

        Public ReadOnly Property LookupTable() As LookupTableProperty
            Get
                ' X values are in signal units (they are compared with MaximumValueForSignalType)
                ' and Y values in engineering units (thermistor temperatures land there); unused
                ' trailing entries are kept at 0, 0.
                Return CType(Properties("LookupTable"), LookupTableProperty)
            End Get
        End Property

#End Region

        Public Overrides ReadOnly Property ObjectName() As StringProperty
            Get
                Return CType(Properties("ObjectName"), StringProperty)
            End Get
        End Property

        Public ReadOnly Property ObjectUnit() As ScalarProperty
            Get
                ' Holds an EngineeringUnits value as an 8-bit unsigned number, which is why
                ' OnPropertyChanged only copies unit ids up to 255 into it.
                Return CType(Properties("ObjectUnit"), ScalarProperty)
            End Get
        End Property
        Public ReadOnly Property CovPeriod() As ScalarWithUnitsProperty
            Get
                ' Seconds, 16-bit; InitializeProperties sets it to 300.
                Return CType(Properties("CovPeriod"), ScalarWithUnitsProperty)
            End Get
        End Property

        Public ReadOnly Property CovMinSendTime() As ScalarWithUnitsProperty
            Get
                ' Seconds, 16-bit; InitializeProperties sets it to 5.
                Return CType(Properties("CovMinSendTime"), ScalarWithUnitsProperty)
            End Get
        End Property
        Public ReadOnly Property CovIncrement() As ScalarWithUnitsProperty
            Get
                ' Its base unit follows ObjectUnit through UpdateCovIncrementUnit, and its units
                ' are frozen at creation so only the value is edited.
                Return CType(Properties("CovIncrement"), ScalarWithUnitsProperty)
            End Get
        End Property

        Public Overrides ReadOnly Property ObjectType() As ScalarProperty
            Get
                Return CType(Properties("ObjectType"), ScalarProperty)
            End Get
        End Property
        Public ReadOnly Property EnumID() As ScalarProperty
            Get
                ' Key of a state-text enumeration stored as a 16-bit number; InvalidEnumID (65535,
                ' the top of that range) means no enumeration is linked.
                Return CType(Properties("EnumID"), ScalarProperty)
            End Get
        End Property

        ''' <summary>
        ''' Hidden in bacnet template
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property Visible() As BooleanProperty
            Get
                ' Kept out of the binary stream; recomputed on every interpretation change as not
                ' Disconnected and Active.
                Return CType(Properties("Visible"), BooleanProperty)
            End Get
        End Property
        ''' <summary>
        ''' Hidden in bacnet template
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property ThermistorType() As ScalarProperty
            Get
                ' Id looked up in ThermistorManager by AssignThermistorTable; excluded from the
                ' binary stream and set to 4 by default and on switching to Thermistor.
                Return CType(Properties("ThermistorType"), ScalarProperty)
            End Get
        End Property

        Public Property Enumeration() As CustomEnumerations.Enumeration Implements IEnumerationResource.Enumeration
            Get
                Dim enumResult As CustomEnumerations.Enumeration = Nothing

                ' Resolves the key through a StateTextResource obtained from
                ' CreateInactiveResource at index 0, passing the numeric id as a string; returns
                ' Nothing while EnumID is missing or holds InvalidEnumID.
                If EnumID IsNot Nothing AndAlso Not EnumID.Value = InvalidEnumID Then
                    Dim ctrl As StateTextResource = CType(Project.ResourceManager.CreateInactiveResource(GetType(StateTextResource), 0), StateTextResource)
                    enumResult = ctrl.GetEnumerationFromKey(CStr(EnumID.Value))
                End If
                Return enumResult
            End Get
            Set(ByVal value As CustomEnumerations.Enumeration)
                ' A Nothing value is ignored, so assigning Nothing leaves the current EnumID in
                ' place; clearing is done elsewhere by writing InvalidEnumID directly.
                If value IsNot Nothing Then
                    EnumID.Value = CDbl(value.Key)
                End If
            End Set
        End Property

        Public ReadOnly Property IsEnumActive As Boolean Implements IEnumerationResource.IsEnumActive
            Get
                ' True only when the input is MultiLevel and the enumeration resolves; a Digital
                ' input with a linked enumeration still reports False.
                Return SignalInterpretation.Value = InputSignalInterpretation.MultiLevel AndAlso Enumeration IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Gets the maximum value that supports the current signal type.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property MaximumValueForSignalType() As Double
            Get
                Dim maxValue As Double = 0

                ' Full-scale signal value used as the top X of generated tables and as the high
                ' limit for Digital and Pulse; any signal type not listed here returns 0.
                Select Case SignalType.Value
                    Case InputSignalType.Resistance
                        maxValue = 350000.0
                    Case InputSignalType.Voltage0To10Volts
                        maxValue = 10.0
                    Case InputSignalType.Current0To20Milliamps
                        maxValue = 20.0
                    Case InputSignalType.Voltage0To5Volts
                        maxValue = 5.0
                End Select

                Return maxValue
            End Get
        End Property
        ''' <summary>
        ''' Gets the unit for the current SignalType
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property UnitForSignalType() As Unit
            Get
                Dim sUnit As Unit
                ' Both voltage ranges share Volts; unlisted signal types fall back to the NoUnits
                ' unit, never Nothing.
                Select Case SignalType.Value
                    Case InputSignalType.Current0To20Milliamps
                        sUnit = UnitsManager.GetUnit(EngineeringUnits.Milliamperes)
                    Case InputSignalType.Resistance
                        sUnit = UnitsManager.GetUnit(EngineeringUnits.Ohms)
                    Case InputSignalType.Voltage0To10Volts, InputSignalType.Voltage0To5Volts
                        sUnit = UnitsManager.GetUnit(EngineeringUnits.Volts)
                    Case Else
                        sUnit = UnitsManager.GetUnit(EngineeringUnits.NoUnits)
                End Select
                Return sUnit
            End Get
        End Property
        ''' <summary>
        ''' Gets the unit from the object by looking at ObjectUnit.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property UnitFromObject() As Unit
            Get
                Dim sUnit As Unit = Nothing
                ' Returns Nothing, not the NoUnits unit, when ObjectUnit holds NoUnits, so callers
                ' must test for Nothing.
                If ObjectUnit.Value <> CType(EngineeringUnits.NoUnits, Double) Then
                    sUnit = UnitsManager.GetUnit(CType(ObjectUnit.Value, EngineeringUnits))
                End If
                Return sUnit
            End Get
        End Property


        Public ReadOnly Property FastPulseActive() As BooleanProperty
            Get
                ' Only acts for Pulse inputs, and only when the hardware input also reports the
                ' FastPulse feature; together they select the 0-10 V signal type instead of
                ' Resistance.
                Return CType(Properties("FastPulseActive"), BooleanProperty)
            End Get
        End Property

        ''' <summary>
        ''' Contains Alarm Parameters for objects
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property AlarmParameters As BacnetAlarmParametersProperty Implements IBacnetAlarmParametersProvider.AlarmParameters
            Get
                ' Low and high limits are 32-bit reals for most interpretations but 32-bit
                ' unsigned integers for MultiLevel;
                ' UpdateConfigurationAfterSignalInterpretationChanged, CopyTo and
                ' DeserializeProperty switch that type.
                Return CType(Properties("AlarmParameters"), BacnetAlarmParametersProperty)
            End Get
        End Property

        Public ReadOnly Property FaultValueNames As StringProperty
            Get
                ' Display text built from LowLimit and the enumeration for MultiLevel inputs; "No
                ' values" is the placeholder, and it is never sent to the device.
                Return CType(Properties("FaultValueNames"), StringProperty)
            End Get
        End Property

        Public ReadOnly Property AlarmValueNames As StringProperty
            Get
                ' Counterpart of FaultValueNames built from HighLimit; also excluded from the
                ' binary stream.
                Return CType(Properties("AlarmValueNames"), StringProperty)
            End Get
        End Property

        ''' <summary>
        ''' Contains alarm enable flag
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property AlarmEnable As BooleanProperty Implements IBacnetAlarmParametersProvider.AlarmEnable
            Get
                ' Not streamed itself; when False, WriteDataPropertyToStream sends the alarm
                ' parameters with a replaced notification class instead of the real one.
                Return CType(Properties("AlarmEnable"), BooleanProperty)
            End Get
        End Property
        ''' <summary>
        ''' Plain Boolean view of AlarmEnable for IBacnetAlarmParametersProvider callers.
        ''' </summary>
        Private ReadOnly Property AlarmEnableValue As Boolean Implements IBacnetAlarmParametersProvider.AlarmEnableValue
            Get
                Return AlarmEnable.Value
            End Get
        End Property

#End Region

        Public ReadOnly Property EnumerationProperty As ResourceProperty Implements IEnumerationResource.EnumerationProperty
            Get
                ' The enumeration is identified by EnumID, so that property is what
                ' enumeration-aware callers watch or edit.
                Return EnumID
            End Get
        End Property

        Public ReadOnly Property DefaultValueProperty As ResourceProperty Implements IEnumerationResource.DefaultValueProperty
            Get
                Return [Default]
            End Get
        End Property

        Private ReadOnly Property AlarmType As BacnetAlarmType Implements IBacnetAlarmParametersProvider.AlarmType
            Get
                ' Converts the current BacnetObjectType to BacnetAlarmType by plain CType, so the
                ' alarm type follows the signal interpretation through GetObjectType.
                Return CType(GetObjectType(), BacnetAlarmType)
            End Get
        End Property

#Region " Creation; Property Initialization "

        ''' <summary>
        ''' Index is the zero-based hardware input slot; GetObjectInstanceId and
        ''' GetRelativeIndexAndOffset add 1 for the user-facing numbers.
        ''' </summary>
        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub

        ''' <summary>
        ''' Serialization constructor; DeserializeProperty and OnAfterDeserialization below adjust
        ''' the restored values.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region "Implementent Abstract Function"
        Protected Overrides Sub InitializeProperties()
            ' Registers every property under the names the accessors look up; the Options bits and
            ' defaults below must come after the Add calls because they go through those
            ' accessors.
            Properties.Add(New EnumerationProperty(Of InputSignalType)(Me, "SignalType", 1))
            Properties.Add(New EnumerationProperty(Of InputSignalInterpretation)(Me, "SignalInterpretation", 1))

            ' Six bits, matching the six names assigned further down.
            Properties.Add(New BitFieldProperty(Me, "Options", 6))
            Properties.Add(New ScalarWithUnitsProperty(Me, "SignalOffset", ScalarPropertyType.Real32Bits))

            Properties.Add(New ScalarWithUnitsProperty(Me, "SignalLowLimit", ScalarPropertyType.Real32Bits))
            Properties.Add(New ScalarWithUnitsProperty(Me, "SignalHighLimit", ScalarPropertyType.Real32Bits))
            Properties.Add(New ScalarWithUnitsProperty(Me, "Offset", ScalarPropertyType.Real32Bits))
            Properties.Add(New ScalarWithUnitsProperty(Me, "Minimum", ScalarPropertyType.Real32Bits))
            Properties.Add(New ScalarWithUnitsProperty(Me, "Maximum", ScalarPropertyType.Real32Bits))
            Properties.Add(New ScalarWithUnitsProperty(Me, "Default", ScalarPropertyType.Real32Bits))

            ' MaximumTranstableEntries rows, with X and Y both stored as 32-bit reals.
            Properties.Add(New LookupTableProperty(Me, "LookupTable", MaximumTranstableEntries, ScalarPropertyType.Real32Bits, ScalarPropertyType.Real32Bits))
            Properties.Add(New BooleanProperty(Me, "FastPulseActive"))

            Properties.Add(New StringProperty(Me, "ObjectName", 32))
            Properties.Add(New ScalarProperty(Me, "ObjectUnit", ScalarPropertyType.UnsignedInteger8Bits))

            Properties.Add(New ScalarWithUnitsProperty(Me, "CovPeriod", ScalarPropertyType.UnsignedInteger16Bits, UnitsManager.GetUnit(EngineeringUnits.Seconds)))
            Properties.Add(New ScalarWithUnitsProperty(Me, "CovMinSendTime", ScalarPropertyType.UnsignedInteger16Bits, UnitsManager.GetUnit(EngineeringUnits.Seconds)))
            Properties.Add(New ScalarWithUnitsProperty(Me, "CovIncrement", ScalarPropertyType.Real32Bits))

            Properties.Add(New ScalarProperty(Me, "ObjectType", ScalarPropertyType.UnsignedInteger8Bits))

            ' 16-bit storage, so InvalidEnumID is the largest value it can hold.
            Properties.Add(New ScalarProperty(Me, "EnumID", ScalarPropertyType.UnsignedInteger16Bits))

            Properties.Add(New BacnetAlarmParametersProperty(Me, "AlarmParameters"))

            Properties.Add(New StringProperty(Me, "FaultValueNames"))
            Properties.Add(New StringProperty(Me, "AlarmValueNames"))

            Properties.Add(New BooleanProperty(Me, "AlarmEnable"))

            Properties.Add(New BooleanProperty(Me, "Visible"))
            Properties.Add(New ScalarProperty(Me, "ThermistorType", ScalarPropertyType.UnsignedInteger8Bits))

            ' Bit positions matter: AssignMinimumValue and AssignMaximumValue read bit 3, the
            ' signal limit methods read bit 4, and the thermistor defaults write bits 1, 4 and 5.
            Options.Bits(0).ChangeName("ReverseAction")
            Options.Bits(1).ChangeName("Filter")
            Options.Bits(2).ChangeName("UseOverride")
            Options.Bits(3).ChangeName("CheckOutOfRange")
            Options.Bits(4).ChangeName("CheckSignalFault")
            Options.Bits(5).ChangeName("Reserved")

            ' Set Default Values
            ObjectUnit.Value = EngineeringUnits.NoUnits
            CovMinSendTime.Value = 5
            ' Five minutes expressed in seconds, the property's unit.
            CovPeriod.Value = 5 * 60
            CovIncrement.Value = 1
            CovIncrement.FreezeUnits = True
            ' The values marked this way stay part of the resource and its serialization but are
            ' left out of the binary data written for the device.
            Visible.IncludeInBinaryStream = False
            Visible.Value = False

            ThermistorType.IncludeInBinaryStream = False
            ThermistorType.Value = 4

            ' A new input starts with no enumeration, matching the Disconnected-like state of a
            ' fresh resource.
            EnumID.Value = InvalidEnumID

            Options.ResourceDrivenUserTrigger = True
            SignalInterpretation.ResourceDrivenUserTrigger = True

            FastPulseActive.IncludeInBinaryStream = False

            AlarmEnable.IncludeInBinaryStream = False

            ' Uses the same requirement name that ValidateConfiguration checks on the platform
            ' before validating the alarm notification class.
            AlarmParameters.Requirements.Add("Alarms")

            AlarmValueNames.Value = "No values"
            AlarmValueNames.IncludeInBinaryStream = False

            FaultValueNames.Value = "No values"
            FaultValueNames.IncludeInBinaryStream = False

            ' Commits the defaults as the resource's saved state, so a freshly built input starts
            ' from these values.
            Save()
        End Sub

        ''' <summary>
        ''' Returns whether the resource can be copied on the specified resource.
        ''' </summary>
        Public Overrides Function CanCopyTo(resource As ConfigurableResource) As Boolean
            ' Base checks run first; only then is the target slot's hardware asked whether it
            ' supports this input's current signal interpretation.
            If Not MyBase.CanCopyTo(resource) Then
                Return False
            End If

            Return IsConfigurationSupported(resource)
        End Function
        ''' <summary>
        ''' Copy the resource configuration to another one of the same type.
        ''' </summary>
        Public Overrides Sub CopyTo(resource As ConfigurableResource)
            ' The multi state supports two 32-bit unsigned integers alarm
            ' When copy to multi state hardware input, change the previous 16-bit unsigned integers to 32-bit ones;
            If TypeOf resource Is BacnetHardwareInputResource AndAlso SignalInterpretation.Value = InputSignalInterpretation.MultiLevel Then
                ' Done before MyBase.CopyTo, so the target's limits are already 32-bit unsigned
                ' when the base copy writes the multistate alarm values into them.
                CType(resource, BacnetHardwareInputResource).AlarmParameters.LowLimit.Type = ScalarPropertyType.UnsignedInteger32Bits
                CType(resource, BacnetHardwareInputResource).AlarmParameters.HighLimit.Type = ScalarPropertyType.UnsignedInteger32Bits
            End If
            MyBase.CopyTo(resource)
        End Sub

        Public Overrides Sub ValidateConfiguration(platform As Platform)
            MyBase.ValidateConfiguration(platform)

            ' NotificationClassInstance is one-based while resource indexes are zero-based, so
            ' instance 3 is looked up as notification class resource index 2; the check only
            ' applies when the platform supports alarms and alarms are enabled.
            If platform.SupportsRequirement("Alarms") AndAlso AlarmEnable.Value AndAlso ResourceManager.GetResourceInfo(GetType(BacnetNotificationClassResource), CType(AlarmParameters.NotificationClassInstance.Value - 1, Integer)) Is Nothing Then
                Throw New InvalidConfigurationException($"Unable to apply the configuration on input #{GetIndexToDisplay()} due to the following error: The alarm parameters are referring an invalid notification class.")
            End If

            ' Uses this input's own platform and index.
            If Not IsConfigurationSupported(Me) Then
                ' The interpretation is changed to Disconnected before throwing, so the reset
                ' persists even though validation fails and the message reports it.
                SignalInterpretation.Value = InputSignalInterpretation.Disconnected
                Throw New InvalidConfigurationException($"Unable to apply the configuration on input #{GetIndexToDisplay()} due to the following error: {"signal interpretation is not supported."} The signal interpretation has been changed to Disconnected.")
            End If
        End Sub

        ''' <summary>
        ''' Combines this input's SignalInterpretation with the platform and index of the resource
        ''' passed in, so CopyTo and ChangeResourceIndexValidation can ask whether another slot
        ''' could host the current configuration.
        ''' </summary>
        Private Function IsConfigurationSupported(resource As ConfigurableResource) As Boolean
            Dim platform = TryCast(resource.DevicePlatform, BacnetPlatform)

            ' Non-BACnet platforms, and templates without a HardwareInputComponent, never support
            ' any interpretation, not even Disconnected.
            If platform Is Nothing Then
                Return False
            End If

            Dim hardwareInputComponent As HardwareInputComponent = TryCast(platform.DeviceTemplate.GetComponent(GetType(HardwareInputComponent)), HardwareInputComponent)
            If hardwareInputComponent Is Nothing Then
                Return False
            End If

            ' Feature flags are per index, so two inputs on the same device can accept different
            ' interpretations.
            Dim features = hardwareInputComponent.GetHardwareInputFeatures(resource.Index)

            Select Case SignalInterpretation.Value
                Case InputSignalInterpretation.Disconnected
                    ' Disconnected needs no hardware feature and is accepted on every slot that
                    ' passed the checks above.
                    Return True
                Case InputSignalInterpretation.Digital
                    Return (features And HardwareInputFeatures.Digital) <> Nothing
                Case InputSignalInterpretation.MultiLevel
                    Return (features And HardwareInputFeatures.MultiLevel) <> Nothing
                Case InputSignalInterpretation.Pulse
                    Return (features And HardwareInputFeatures.Pulse) <> Nothing
                Case InputSignalInterpretation.TransTable
                    Return (features And HardwareInputFeatures.TransTable) <> Nothing
                Case InputSignalInterpretation.SetpointOffset
                    Return (features And HardwareInputFeatures.SetpointOffset) <> Nothing
                Case InputSignalInterpretation.Thermistor
                    Return (features And HardwareInputFeatures.Thermistor) <> Nothing
                Case InputSignalInterpretation.Linear
                    Return (features And HardwareInputFeatures.Linear) <> Nothing
            End Select

            ' Any interpretation value not listed above is treated as unsupported.
            Return False
        End Function
        ''' <summary>
        ''' Reads the FastPulse feature for this input's own index; returns False when the template
        ''' has no HardwareInputComponent.
        ''' </summary>
        Private Function IsFastPulseSupported() As Boolean
            Dim hardwareInputComponent As HardwareInputComponent = TryCast(CType(DevicePlatform, BacnetPlatform).DeviceTemplate.GetComponent(GetType(HardwareInputComponent)), HardwareInputComponent)

            If hardwareInputComponent Is Nothing Then
                Return False
            End If

            Dim features = hardwareInputComponent.GetHardwareInputFeatures(Index)

            Return (features And HardwareInputFeatures.FastPulse) <> Nothing
        End Function

        Public Overrides Function GetConfigurationData() As IResourceConfigurationData
            ' Sets the guard so the many property writes below do not re-enter
            ' OnResourcePropertyChanged's recalculation; Finally restores it even if a step
            ' throws.
            m_ManualChange = True
            Try
                ' Base the low limit, high limit and the signal type on the lookup table definition.
                AssignLookupTableValue()
                ' Minimum and maximum read the Y values of the table just rebuilt, and the signal
                ' limits come after AssignSignalTypeValue because they read SignalType for the
                ' resistance halving and the full-scale value.
                AssignMinimumValue()
                AssignMaximumValue()
                AssignSignalTypeValue()
                AssignSignalLowLimitValue()
                AssignSignalHighLimitValue()
            Finally
                m_ManualChange = False
            End Try

            ' Only after every derived value is refreshed does the base class build the
            ' configuration data from the properties.
            Return MyBase.GetConfigurationData()
        End Function

#End Region

#Region "Config Match"
        Private Sub AssignMinimumValue()
            ' With CheckOutOfRange off, the engineering minimum is whatever the lowest Y in the
            ' table is; Pulse keeps its user-set Minimum because the pulse table takes its Y
            ' values from Minimum and Maximum instead.
            If Not Options.Value(3).Value AndAlso SignalInterpretation.Value <> InputSignalInterpretation.Pulse Then
                Minimum.Value = LookupTable.Value.GetMinimumYValue()
            End If
        End Sub

        Private Sub AssignMaximumValue()
            ' Same rule as AssignMinimumValue, using the largest Y value of the table.
            If Not Options.Value(3).Value AndAlso SignalInterpretation.Value <> InputSignalInterpretation.Pulse Then
                Maximum.Value = LookupTable.Value.GetMaximumYValue()
            End If
        End Sub

        Private Sub AssignSignalLowLimitValue()
            ' With CheckSignalFault off the limit is derived from the interpretation; Disconnected
            ' matches no case and keeps its value.
            If Not Options.Value(4).Value Then
                Select Case SignalInterpretation.Value
                    Case InputSignalInterpretation.Digital, InputSignalInterpretation.Pulse
                        SignalLowLimit.Value = 0.0
                    Case InputSignalInterpretation.Linear, InputSignalInterpretation.TransTable, InputSignalInterpretation.MultiLevel,
                        InputSignalInterpretation.Thermistor, InputSignalInterpretation.SetpointOffset
                        ' The first table X is halved only for Resistance: a first entry of 2000
                        ' ohms gives a low limit of 1000, while a 0-10 V table starting at 0 gives
                        ' 0.
                        SignalLowLimit.Value = LookupTable.Value.Entries(0).XValue.Value / IIf(SignalType.Value = InputSignalType.Resistance, 2, 1)
                End Select
            Else
                ' With CheckSignalFault on, only Thermistor still gets a derived low limit, always
                ' the halved first X, regardless of signal type.
                If SignalInterpretation.Value = InputSignalInterpretation.Thermistor Then
                    SignalLowLimit.Value = LookupTable.Value.Entries(0).XValue.Value / 2
                End If
            End If
        End Sub

        Private Sub AssignSignalHighLimitValue()
            ' Mirrors AssignSignalLowLimitValue, but uses the largest X in the table rather than
            ' the first entry.
            If Not Options.Value(4).Value Then
                Select Case SignalInterpretation.Value
                    Case InputSignalInterpretation.Digital, InputSignalInterpretation.Pulse
                        ' Digital and Pulse inputs can swing over the full range, so the limit is
                        ' the signal type's full scale, for example 350000 for Resistance.
                        SignalHighLimit.Value = MaximumValueForSignalType
                    Case InputSignalInterpretation.Thermistor
                        SignalHighLimit.Value = LookupTable.Value.GetMaximumXValue()
                    Case InputSignalInterpretation.Linear, InputSignalInterpretation.TransTable, InputSignalInterpretation.MultiLevel,
                    InputSignalInterpretation.SetpointOffset
                        SignalHighLimit.Value = LookupTable.Value.GetMaximumXValue()
                End Select

                ' Increase the maximum value
                If SignalType.Value = InputSignalType.Resistance Then
                    ' Resistance limits get 50% headroom capped at full scale: a table topping out
                    ' at 100000 ohms gives 150000, one at 300000 gives 450000 and is cut to
                    ' 350000.
                    SignalHighLimit.Value = Math.Min(MaximumValueForSignalType, SignalHighLimit.Value * 1.5)
                End If
            Else
                ' With CheckSignalFault on, Thermistor still tracks the table's largest X, and no
                ' resistance headroom is added.
                If SignalInterpretation.Value = InputSignalInterpretation.Thermistor Then
                    SignalHighLimit.Value = LookupTable.Value.GetMaximumXValue()
                End If
            End If
        End Sub

        Private Sub AssignSignalTypeValue()
            ' Digital, Thermistor and SetpointOffset are always read as Resistance; Linear,
            ' TransTable and MultiLevel keep whatever signal type the user chose.
            Select Case SignalInterpretation.Value
                Case InputSignalInterpretation.Digital, InputSignalInterpretation.Thermistor, InputSignalInterpretation.SetpointOffset
                    SignalType.Value = InputSignalType.Resistance
                Case InputSignalInterpretation.Pulse
                    ' Fast pulse needs both the user flag and the hardware feature; otherwise
                    ' pulses fall back to Resistance.
                    If FastPulseActive.Value AndAlso IsFastPulseSupported() Then
                        SignalType.Value = InputSignalType.Voltage0To10Volts
                    Else
                        SignalType.Value = InputSignalType.Resistance
                    End If
                Case InputSignalInterpretation.MultiLevel

            End Select
        End Sub
        Private Sub AssignLookupTableValue()
            ' Rebuilds the table for interpretations whose table is computed; Linear only clears
            ' rows from index 2 on, and TransTable and MultiLevel tables are left exactly as they
            ' are.
            Select Case SignalInterpretation.Value
                Case InputSignalInterpretation.SetpointOffset
                    AssignSetpointOffsetTable()
                Case InputSignalInterpretation.Thermistor
                    AssignThermistorTable()
                Case InputSignalInterpretation.Digital
                    AssignDigitalTable()
                Case InputSignalInterpretation.Pulse
                    AssignPulseTable()
                Case InputSignalInterpretation.Linear
                    ClearLookupTableFromIndex(2)
                Case InputSignalInterpretation.TransTable, InputSignalInterpretation.MultiLevel

            End Select
        End Sub

        Private Sub ClearLookupTableFromIndex(ByVal startIndex As Integer)
            ' A start index at or beyond the table size runs no iterations, so calling it on a
            ' short table is harmless.
            For index As Integer = startIndex To Me.LookupTable.Value.Entries.Count - 1
                Me.LookupTable.Value.Entries(index).SetValues(xValue:=0, yValue:=0)
            Next
        End Sub

        Private Sub AssignThermistorTable()
            ' ThermistorType is stored as a Double and converted to an Integer id before the
            ' lookup.
            Dim thermistor As ThermistorInfo = ThermistorManager.GeThermistor(CType(ThermistorType.Value, Integer))
            ' Checks if the thermistor is found.

            If thermistor Is Nothing Then
                ' A missing definition is only an error while the input is a Thermistor; when
                ' called for another interpretation the table is left untouched.
                If SignalInterpretation.Value = InputSignalInterpretation.Thermistor Then
                    Throw New Exception($"Thermistor type id {ThermistorType.Value} was not found in definition file.")
                End If
            Else
                Dim unit As Unit
                ' The definition's degree letter is compared case-insensitively; anything other
                ' than C or F throws rather than guessing a unit.
                If String.Equals(thermistor.Degrees, "C", StringComparison.InvariantCultureIgnoreCase) Then
                    unit = UnitsManager.GetUnit(EngineeringUnits.DegreesCelsius)
                ElseIf String.Equals(thermistor.Degrees, "F", StringComparison.InvariantCultureIgnoreCase) Then
                    unit = UnitsManager.GetUnit(EngineeringUnits.DegreesFahrenheit)
                Else
                    Throw New NotSupportedException($"{thermistor.Degrees} is not a supported degrees value for thermistor type id {ThermistorType.Value} in definition file.")
                End If

                Dim targetUnit As Unit
                ' Without a ResourceManager the project is treated as metric, the same fallback
                ' OnResourcePropertyChanged uses for ObjectUnit.
                If ResourceManager Is Nothing OrElse ResourceManager.Project.MeasurementSystem = MeasurementSystem.Metric Then
                    targetUnit = UnitsManager.GetUnit(EngineeringUnits.DegreesCelsius)
                Else
                    targetUnit = UnitsManager.GetUnit(EngineeringUnits.DegreesFahrenheit)
                End If

                ' Definitions longer than the table are truncated to its capacity; shorter ones
                ' leave the tail to the zeroing loop below.
                Dim entryCount As Integer = Min(LookupTable.Value.Entries.Count, thermistor.Entries.Count)

                ' Sets the real data.
                For index As Integer = 0 To entryCount - 1
                    LookupTable.Value.Entries(index).XValue.Value = thermistor.Entries(index).XValue
                    ' X (resistance) is copied unchanged while Y is converted into the project's
                    ' temperature unit, so a 25 degrees C point becomes 77 on an imperial project.
                    LookupTable.Value.Entries(index).YValue.Value = UnitsManager.ConvertValue(thermistor.Entries(index).YValue, unit, targetUnit)
                Next

                ' Sets the remaining points to 0.
                entryCount = Min(LookupTable.Value.Entries.Count, thermistor.Entries.Count)
                ' Rows past the copied definition are zeroed, the same idle marker
                ' ClearLookupTableFromIndex uses.
                For index As Integer = entryCount To LookupTable.Value.Entries.Count - 1
                    LookupTable.Value.Entries(index).XValue.Value = 0
                    LookupTable.Value.Entries(index).YValue.Value = 0
                Next
            End If
        End Sub

        Private Sub AssignSetpointOffsetTable()
            ' Only rows 0 and 3 are read; they are the outer points of the four-point setpoint
            ' curve and survive the reset below.
            Dim minX As Double = LookupTable.Value.Entries(0).XValue.Value
            Dim maxX As Double = LookupTable.Value.Entries(3).XValue.Value
            Dim minY As Double = LookupTable.Value.Entries(0).YValue.Value
            Dim maxY As Double = LookupTable.Value.Entries(3).YValue.Value
            Dim deltaX As Double = Abs(maxX - minX)
            ' Sign keeps the middle points between the ends even when X decreases; if both ends
            ' share one X, coef is 0 and both middle points collapse onto minX.
            Dim coef As Integer = Sign(maxX - minX)

            ' Reset to default values the lookup table
            LookupTable.Value.ResetValues()

            ' Assign values of min and max entry.
            LookupTable.Value.Entries(0).XValue.Value = minX
            LookupTable.Value.Entries(0).YValue.Value = minY
            ' With ends at X 0 and 10000, rows 1 and 2 land at 4500 and 5500 with Y 0; with ends
            ' 10000 and 0 they land at 5500 and 4500.
            LookupTable.Value.Entries(1).XValue.Value = minX + SetpointNegativeMaximumFactorInit * deltaX * coef
            LookupTable.Value.Entries(2).XValue.Value = minX + SetpointPositiveMinimumFactorInit * deltaX * coef
            LookupTable.Value.Entries(1).YValue.Value = 0
            LookupTable.Value.Entries(2).YValue.Value = 0
            LookupTable.Value.Entries(3).XValue.Value = maxX
            LookupTable.Value.Entries(3).YValue.Value = maxY
        End Sub

        Private Sub AssignDigitalTable()
            ' Reset to default values the lookup table
            LookupTable.Value.ResetValues()
            ' Two-point step from (0, 0) to (full scale, 1); for Resistance the second point is
            ' (350000, 1).
            LookupTable.Value.Entries(0).SetValues(xValue:=0, yValue:=0)
            LookupTable.Value.Entries(1).SetValues(xValue:=MaximumValueForSignalType, yValue:=1)
        End Sub

        Private Sub AssignPulseTable()
            ' Reset to default values the lookup table
            LookupTable.Value.ResetValues()

            ' Pulse Y values come from the user-set Minimum and Maximum, which an interpretation
            ' change presets to 0 and 1.
            LookupTable.Value.Entries(0).SetValues(xValue:=0, yValue:=Minimum.Value)
            LookupTable.Value.Entries(1).SetValues(xValue:=MaximumValueForSignalType, yValue:=Maximum.Value)
        End Sub

        Private Sub AssignMultiLevelTable()
            ' Nothing happens until EnumID resolves to an enumeration; the existing table then
            ' stays as it is.
            If Enumeration IsNot Nothing Then
                Dim maxX As Double = MaximumValueForSignalType

                ' Honor the multilevel maximum on the BACnet table.
                Dim numberOfState = Enumeration.Members.Count
                ' States beyond the table capacity are dropped, so at most 32 states are mapped.
                If numberOfState > MaximumTranstableEntries Then
                    numberOfState = MaximumTranstableEntries
                End If

                ' The spacing divides by numberOfState - 1, so one state (or none) resets the
                ' table instead of dividing by zero.
                If numberOfState > 1 Then
                    For index As Integer = 0 To numberOfState - 1
                        ' States are spread evenly over the signal range with Y numbered from 1:
                        ' five states on 0-10 V give X 0, 2.5, 5, 7.5, 10 and Y 1 to 5.
                        LookupTable.Value.Entries(index).SetValues(xValue:=index / (numberOfState - 1) * maxX, yValue:=index + 1)
                    Next

                    ' Set the remaining entries in the transtable to 0
                    For index As Integer = numberOfState To LookupTable.Value.Entries.Count - 1
                        LookupTable.Value.Entries(index).SetValues(xValue:=0, yValue:=0)
                    Next
                Else
                    ' Reset to default values the lookup table
                    LookupTable.Value.ResetValues()
                End If
            End If
        End Sub


        ''' <summary>
        ''' Fault names are built from the enumeration and the low limit read as an unsigned 32-bit
        ''' value.
        ''' </summary>
        Private Sub AssignFaultNames()
            ' If alarm low limit changes, reassign it to fault names
            FaultValueNames.Value = BacnetFaultAndAlarmStatesHelper.FormatEnumStateNames(Enumeration, CUInt(AlarmParameters.LowLimit.Value))
        End Sub
        ''' <summary>
        ''' Same as AssignFaultNames for the high limit.
        ''' </summary>
        Private Sub AssignAlarmNames()
            ' If alarm high limit changes, reassign it to alarm names
            AlarmValueNames.Value = BacnetFaultAndAlarmStatesHelper.FormatEnumStateNames(Enumeration, CUInt(AlarmParameters.HighLimit.Value))
        End Sub
        ''' <summary>
        ''' Called after the enumeration changes, so both texts are rebuilt for the new states.
        ''' </summary>
        Private Sub AssignFaultAndAlarmNames()
            AssignFaultNames()
            AssignAlarmNames()
        End Sub

        ''' <summary>
        ''' Passes the enumeration and the current 32-bit low limit to the helper and stores the
        ''' result back as the new low limit.
        ''' </summary>
        Private Sub AssignFaultStates()
            ' If alarm low limit changes, reassign it to fault values
            Dim oldValue As UInt32 = CType(AlarmParameters.LowLimit.Value, UInt32)
            AlarmParameters.LowLimit.Value = BacnetFaultAndAlarmStatesHelper.CleanupUnapplicableEnumStates(Enumeration, oldValue)
        End Sub
        Private Sub AssignAlarmStates()
            ' If alarm high limit changes, reassign it to alarm values
            Dim oldValue As UInt32 = CType(AlarmParameters.HighLimit.Value, UInt32)
            AlarmParameters.HighLimit.Value = BacnetFaultAndAlarmStatesHelper.CleanupUnapplicableEnumStates(Enumeration, oldValue)
        End Sub
        ''' <summary>
        ''' Run before AssignFaultAndAlarmNames in the EnumID handler, so the names are built from
        ''' the cleaned limits.
        ''' </summary>
        Private Sub AssignFaultAndAlarmStates()
            AssignFaultStates()
            AssignAlarmStates()
        End Sub

#End Region

        ''' <summary>
        ''' Disconnected maps to Hidden, MultiLevel to MultiState, Digital to Binary, and every
        ''' other interpretation (Linear, TransTable, Pulse, Thermistor, SetpointOffset) to Analog.
        ''' </summary>
        Public Overrides Function GetObjectType() As BacnetObjectType
            Dim objectType As BacnetObjectType
            If SignalInterpretation.Value = InputSignalInterpretation.Disconnected Then
                ' We hide the point when it's disconnected
                objectType = BacnetObjectType.Hidden
            ElseIf SignalInterpretation.Value = InputSignalInterpretation.MultiLevel Then
                objectType = BacnetObjectType.MultiState
            ElseIf SignalInterpretation.Value = InputSignalInterpretation.Digital Then
                objectType = BacnetObjectType.Binary
            Else
                objectType = BacnetObjectType.Analog
            End If


            Return objectType
        End Function

        Public Overrides Function GetObjectIdentifier() As ObjectIdentifier
            ' Hidden falls into Case Else, so a disconnected input still reports an analog input
            ' identifier.
            Select Case GetObjectType()
                Case BacnetObjectType.Binary
                    Return New ObjectIdentifier(Global.Braretix.Network.Data.Bacnet.ObjectType.BinaryInput, GetObjectInstanceId())
                Case BacnetObjectType.MultiState
                    Return New ObjectIdentifier(Global.Braretix.Network.Data.Bacnet.ObjectType.MultiStateInput, GetObjectInstanceId())
                Case Else
                    Return New ObjectIdentifier(Global.Braretix.Network.Data.Bacnet.ObjectType.AnalogInput, GetObjectInstanceId())
            End Select
        End Function

        ''' <summary>
        ''' Without extended I/O the instance number is Index + 1; the highest MaximumQuantity *
        ''' NumberOfInputs indexes belong to extended modules and are numbered from each module's
        ''' Offset instead.
        ''' </summary>
        Private Function GetObjectInstanceId() As Integer
            If DevicePlatform IsNot Nothing AndAlso DirectCast(DevicePlatform, BacnetPlatform).SupportsExtendedIO Then
                Dim ioComponent As ExtendedIOComponent = CType(DirectCast(DevicePlatform, BacnetPlatform).DeviceTemplate.GetComponent(GetType(ExtendedIOComponent)), ExtendedIOComponent)
                Dim max As Integer = DevicePlatform.GetMaximumNumberOfResource(Me.GetType())

                ' With max 24, two modules of 8 inputs: indexes 8-15 belong to module 0 and 16-23
                ' to module 1; index 10 gives extendedIndex 2*8 - 14 + 1 = 3 (Offset + 3), index
                ' 20 gives 1*8 - 4 + 1 = 5 on module 1.
                If Index >= max - ioComponent.MaximumQuantity * ioComponent.NumberOfInputs Then
                    For count As Integer = 1 To ioComponent.MaximumQuantity
                        If Index < max - (ioComponent.MaximumQuantity - count) * ioComponent.NumberOfInputs Then
                            Dim extendedIndex As Integer = (ioComponent.MaximumQuantity - count + 1) * ioComponent.NumberOfInputs - (max - Index) + 1
                            Return ioComponent.GetExtendedIOModule(count - 1).Offset + extendedIndex
                        End If
                    Next
                End If
            End If

            ' Main-device inputs, and platforms without extended I/O, use one-based numbering.
            Return Index + 1
        End Function

        ''' <summary>
        ''' Gets whether the device supports overrides priorities.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function HasPriorityTable() As Boolean
            ' Hardware inputs never expose an override priority table.
            Return False
        End Function

#Region "Resource Property Changed "
        Protected Overrides Sub OnResourcePropertyChanged(ByVal e As ResourcePropertyChangedEventArgs)
            ' Recalculation is skipped during a base-class update (InUpdate) or while this class
            ' is already changing properties; the base handler at the end still runs in every
            ' case.
            If Not m_ManualChange AndAlso Not (InUpdate) Then
                m_ManualChange = True
                Try
                    ' Select Case True takes only the first matching branch, so one event triggers
                    ' at most one recalculation.
                    Select Case True
                        Case e.Property Is SignalInterpretation

                            ' An enumeration link only makes sense for MultiLevel and Digital, so
                            ' moving to any other interpretation drops it; the same rule is
                            ' applied after deserialization.
                            If Not EnumID.Value = InvalidEnumID AndAlso e.NewValue <> InputSignalInterpretation.MultiLevel AndAlso e.NewValue <> InputSignalInterpretation.Digital Then
                                EnumID.Value = InvalidEnumID
                            End If

                            Select Case SignalInterpretation.Value
                                Case InputSignalInterpretation.Digital
                                    ObjectUnit.Value = EngineeringUnits.NoUnits
                                    ' Digital inputs show as on/off; InternalSave later replaces
                                    ' this with a BooleanFormat carrying the enumeration's texts
                                    ' when one exists.
                                    ResourceFormat = New BooleanFormat()
                                Case InputSignalInterpretation.Thermistor
                                    ' Thermistor tables are converted into the project's
                                    ' temperature unit, so the object unit must match it.
                                    If ResourceManager Is Nothing OrElse ResourceManager.Project.MeasurementSystem = MeasurementSystem.Metric Then
                                        ObjectUnit.Value = EngineeringUnits.DegreesCelsius
                                    Else
                                        ObjectUnit.Value = EngineeringUnits.DegreesFahrenheit
                                    End If

                                Case Else
                                    ObjectUnit.Value = EngineeringUnits.NoUnits
                                    ResourceFormat = Nothing
                            End Select

                            ' The old value is passed so that leaving MultiLevel can restore the
                            ' real-typed alarm limits.
                            UpdateConfigurationAfterSignalInterpretationChanged(e.OldValue)

                            ' Disconnected inputs, and inactive ones, are hidden.
                            Visible.Value = Not SignalInterpretation.Value = InputSignalInterpretation.Disconnected AndAlso Active
                        ' An edit to the options or the table refreshes every derived limit, but
                        ' never rewrites user-entered tables except for SetpointOffset.
                        Case e.Property Is Options, e.Property Is LookupTable
                            UpdateConfigurationAfterLookupTableChanged()
                        Case e.Property Is SignalType
                            UpdateConfigurationAfterSignalTypeChanged()
                        ' Only a MultiLevel input rebuilds its table from the enumeration; the
                        ' state limits are cleaned first and the names built afterwards.
                        Case e.Property Is EnumID AndAlso SignalInterpretation.Value = InputSignalInterpretation.MultiLevel
                            AssignMultiLevelTable()
                            ' Assigned faults and alarm state should match the states in current enum
                            AssignFaultAndAlarmStates()
                            AssignFaultAndAlarmNames()
                        ' The limit lives inside AlarmParameters, so the nested property is
                        ' matched through RootEvent rather than e.Property.
                        Case AlarmParameters IsNot Nothing AndAlso e.RootEvent.Property Is AlarmParameters.LowLimit AndAlso SignalInterpretation.Value = InputSignalInterpretation.MultiLevel
                            AssignFaultNames()
                            ' Alarm parameters of multilevel input only supports UInt32 now, no need to assign alarm states.
                        Case AlarmParameters IsNot Nothing AndAlso e.RootEvent.Property Is AlarmParameters.HighLimit AndAlso SignalInterpretation.Value = InputSignalInterpretation.MultiLevel
                            AssignAlarmNames()
                        ' A new thermistor type reloads the table and min and max, but leaves the
                        ' signal limits for GetConfigurationData to refresh.
                        Case e.Property Is ThermistorType
                            AssignThermistorTable()
                            AssignMinimumValue()
                            AssignMaximumValue()
                        ' Keeps the COV increment's unit and the display format in step with the
                        ' object unit; NoUnits leaves ResourceFormat unchanged here.
                        Case e.Property Is ObjectUnit
                            UpdateCovIncrementUnit()
                            If ObjectUnit.Value <> CType(EngineeringUnits.NoUnits, Double) Then
                                ResourceFormat = New EngineeringUnitsFormat(UnitsManager.GetUnit(CType(ObjectUnit.Value, EngineeringUnits)))
                            End If
                        ' Switches between 0-10 V and Resistance as the flag or hardware support
                        ' dictates, only while the input is Pulse.
                        Case e.Property Is FastPulseActive AndAlso SignalInterpretation.Value = InputSignalInterpretation.Pulse
                            SignalType.Value = CType(IIf(FastPulseActive.Value AndAlso IsFastPulseSupported(), InputSignalType.Voltage0To10Volts, InputSignalType.Resistance), InputSignalType)
                    End Select
                Finally
                    m_ManualChange = False
                End Try
            End If
            ' Called outside the guard, so base listeners see every change, including those made
            ' by the recalculations above.
            MyBase.OnResourcePropertyChanged(e)
        End Sub

        ''' <summary>
        ''' Clearing the base units for NoUnits makes the increment unitless; the explicit
        ''' notification lets listeners refresh even though the numeric value did not change.
        ''' </summary>
        Private Sub UpdateCovIncrementUnit()
            If ObjectUnit.Value = CType(EngineeringUnits.NoUnits, Double) Then
                CovIncrement.SetBaseUnits(Nothing)
            Else
                CovIncrement.SetBaseUnits(UnitsManager.GetUnit(CType(ObjectUnit.Value, EngineeringUnits)))
            End If
            CovIncrement.NotifyValueChanged(CovIncrement, Nothing)
        End Sub

        Private Sub UpdateConfigurationAfterSignalInterpretationChanged(ByVal oldValue As Object)
            ' Offsets and options never carry over between interpretations.
            SignalOffset.Value = 0
            Offset.Value = 0
            ' Set the options to default values
            Options.Reset()
            ' Leaving MultiLevel returns the limits to real numbers and clears their values and
            ' names, since integer state values mean nothing to other interpretations.
            If oldValue = InputSignalInterpretation.MultiLevel Then
                AlarmParameters.LowLimit.Value = 0
                AlarmParameters.HighLimit.Value = 0
                AlarmParameters.LowLimit.Type = ScalarPropertyType.Real32Bits
                AlarmParameters.HighLimit.Type = ScalarPropertyType.Real32Bits

                FaultValueNames.Value = "No values"
                AlarmValueNames.Value = "No values"
            End If

            Select Case SignalInterpretation.Value
                ' Thermistor defaults: filter off, signal fault checking on, bit 5 set, and
                ' thermistor type 4.
                Case InputSignalInterpretation.Thermistor
                    ' Set default thermistor type
                    Options.Value(1).Value = False
                    Options.Value(4).Value = True
                    Options.Value(5).Value = True
                    ThermistorType.Value = 4
                ' A new pulse input counts from 0 to 1, and these values feed the pulse table
                ' built by AssignLookupTableValue below.
                Case InputSignalInterpretation.Pulse
                    Minimum.Value = 0
                    Maximum.Value = 1
                    [Default].Value = 0
                Case InputSignalInterpretation.Digital
                    [Default].Value = 0
                ' MultiLevel limits become unsigned 32-bit and start empty; the default state is
                ' 1, the first Y value AssignMultiLevelTable uses.
                Case InputSignalInterpretation.MultiLevel
                    AlarmParameters.LowLimit.Value = 0
                    AlarmParameters.HighLimit.Value = 0
                    AlarmParameters.LowLimit.Type = ScalarPropertyType.UnsignedInteger32Bits
                    AlarmParameters.HighLimit.Type = ScalarPropertyType.UnsignedInteger32Bits

                    FaultValueNames.Value = "No values"
                    AlarmValueNames.Value = "No values"
                    [Default].Value = 1
            End Select

            ' Signal type goes first because the generated tables and limits read
            ' MaximumValueForSignalType.
            AssignSignalTypeValue()
            AssignLookupTableValue()
            ' False keeps an existing TransTable intact when switching into TransTable; only a
            ' real signal type change resets it.
            UpdateConfigurationAfterSignalTypeChanged(False)
            AssignMinimumValue()
            AssignMaximumValue()
        End Sub

        ''' <summary>
        ''' Of the computed tables, only SetpointOffset is re-normalized after an edit, so its
        ''' middle points follow any change to the outer points.
        ''' </summary>
        Private Sub UpdateConfigurationAfterLookupTableChanged()
            ' Update signal interpretation.
            If SignalInterpretation.Value = InputSignalInterpretation.SetpointOffset Then
                AssignLookupTableValue()
            End If
            AssignMinimumValue()
            AssignMaximumValue()
            AssignSignalTypeValue()
            AssignSignalLowLimitValue()
            AssignSignalHighLimitValue()
        End Sub
        ''' <summary>
        ''' Entry point for a genuine SignalType change, which also resets a TransTable.
        ''' </summary>
        Private Sub UpdateConfigurationAfterSignalTypeChanged()
            UpdateConfigurationAfterSignalTypeChanged(True)
        End Sub
        ''' <summary>
        ''' Linear tables are always reset to a straight line; TransTable is reset only when
        ''' signalTypeChanged is True; SetpointOffset is reseeded; MultiLevel is rebuilt from its
        ''' enumeration; every case then refreshes min, max and both signal limits.
        ''' </summary>
        Private Sub UpdateConfigurationAfterSignalTypeChanged(ByVal signalTypeChanged As Boolean)
            ' Update transtable 
            If SignalInterpretation.Value = InputSignalInterpretation.Linear OrElse (signalTypeChanged AndAlso SignalInterpretation.Value = InputSignalInterpretation.TransTable) Then
                ' Reset transtable to linear values
                LookupTable.Value.SetXValues(0, {0, MaximumValueForSignalType})
                ' The line runs from (0, 0) to (full scale, 100), for example (10, 100) on 0-10 V,
                ' and rows from index 2 on are zeroed.
                LookupTable.Value.SetYValues(0, {0, 100})
                ClearLookupTableFromIndex(2)
            ElseIf SignalInterpretation.Value = InputSignalInterpretation.SetpointOffset Then
                ' Seeds X 0, 0, 0, 10000 and Y -4, 0, 0, 4; AssignSetpointOffsetTable then moves
                ' rows 1 and 2 to X 4500 and 5500.
                LookupTable.Value.SetXValues(0, {0, 0, 0, SetpointResistanceMaxInit})
                LookupTable.Value.SetYValues(0, {-SetpointTemperatureRangeInit, 0, 0, SetpointTemperatureRangeInit})

                ClearLookupTableFromIndex(4)
                AssignSetpointOffsetTable()
            ElseIf SignalInterpretation.Value = InputSignalInterpretation.MultiLevel Then
                ' Does nothing until an enumeration is linked.
                AssignMultiLevelTable()
            End If

            AssignMinimumValue()
            AssignMaximumValue()
            AssignSignalLowLimitValue()
            AssignSignalHighLimitValue()
        End Sub
#End Region

#Region "Property Changed"

        ''' <summary>
        ''' Property changing handler
        ''' </summary>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Protected Overrides Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
            ' Base handling runs first, so ResourceFormat already holds the new value when it is
            ' mapped below.
            MyBase.OnPropertyChanged(e)

            Select Case e.PropertyName
                Case "ResourceFormat"
                    ' HasChanged() is captured before EnumID or ObjectUnit are touched; the device
                    ' push at the end only happens when the resource reported no change at this
                    ' point.
                    Dim zeroBasedState As Boolean = HasChanged()
                    ' Update the IO format
                    Select Case SignalInterpretation.Value
                        Case InputSignalInterpretation.Digital
                            ' Any non-boolean format on a Digital input breaks the enumeration
                            ' link; a boolean format makes sure the binary-object enumerations
                            ' exist.
                            If TypeOf ResourceFormat IsNot BooleanFormat Then
                                EnumID.Value = InvalidEnumID
                            Else
                                ' Creates the Bacnet Enumerations if there are none
                                Dim control As StateTextResource = CType(ResourceManager.CreateInactiveResource(GetType(StateTextResource), 0), StateTextResource)
                                control.CreateEnumsForBinaryObjects()
                            End If

                        Case InputSignalInterpretation.MultiLevel
                            If TypeOf ResourceFormat Is EnumFormat Then
                                Dim enumFormat As EnumFormat = CType(ResourceFormat, EnumFormat)
                                ' Only formats whose ManagerKey is "ST" carry a key that is copied
                                ' into EnumID.
                                If enumFormat.ManagerKey = "ST" Then
                                    EnumID.Value = CType(enumFormat.EnumerationKey, Double)
                                End If
                            End If
                        Case Else

                            If TypeOf e.NewValue Is EngineeringUnitsFormat Then
                                Dim unitFormat As EngineeringUnitsFormat = CType(e.NewValue, EngineeringUnitsFormat)
                                ' ObjectUnit is 8-bit, so unit ids above 255 are not copied and
                                ' the previous object unit stays.
                                If CInt(unitFormat.Units.Id) <= 255 Then
                                    ObjectUnit.Value = CType(unitFormat.Units.Id, Double)
                                End If
                            End If
                    End Select
                    ' Both changed properties are saved right after the device configuration is
                    ' started, so the same change is not pushed again.
                    If Not zeroBasedState Then
                        If EnumID.HasChanged OrElse ObjectUnit.HasChanged Then
                            If DevicePlatform IsNot Nothing Then
                                ConfigureDeviceAsync(DevicePlatform)
                                EnumID.Save()
                                ObjectUnit.Save()
                            End If
                        End If
                    End If
            End Select
        End Sub

        Protected Overrides Sub OnFirstUserAdded(user As ResourceUserInfo)
            ' A disconnected input does not run the base first-user handling.
            If SignalInterpretation.Value <> InputSignalInterpretation.Disconnected Then
                MyBase.OnFirstUserAdded(user)
            End If
        End Sub
#End Region

        ''' <summary>
        ''' Rebuilds ResourceFormat from the saved properties, the reverse of the mapping in
        ''' OnPropertyChanged.
        ''' </summary>
        Protected Overrides Sub InternalSave()
            MyBase.InternalSave()

            ' Set resource format based on type
            Select Case SignalInterpretation.Value
                Case InputSignalInterpretation.Disconnected
                    ResourceFormat = Nothing
                Case InputSignalInterpretation.Digital
                    Dim currentEnumeration As CustomEnumerations.Enumeration = Me.Enumeration
                    If currentEnumeration IsNot Nothing AndAlso currentEnumeration.Members.Count >= 2 Then
                        ' Member 1's text is passed first and member 0's second; fewer than two
                        ' members gives no boolean texts.
                        ResourceFormat = New BooleanFormat(Enumeration.Members(1).TextValue, Enumeration.Members(0).TextValue)
                    ElseIf TypeOf ResourceFormat Is BooleanFormat Then
                        ResourceFormat = Nothing
                    End If
                Case InputSignalInterpretation.MultiLevel
                    ' A linked enumeration becomes an "ST" EnumFormat keyed by EnumID as text, the
                    ' form OnPropertyChanged reads back.
                    If EnumID IsNot Nothing AndAlso EnumID.Value <> InvalidEnumID Then
                        ResourceFormat = New EnumFormat("ST", CStr(EnumID.Value))
                    ElseIf TypeOf ResourceFormat Is EnumFormat Then
                        ResourceFormat = Nothing
                    End If
                Case Else
                    ' Analog-type interpretations show their engineering unit unless it is
                    ' NoUnits; leftover boolean or enum formats are cleared.
                    If ObjectUnit.Value = CType(EngineeringUnits.NoUnits, Double) OrElse TypeOf ResourceFormat Is BooleanFormat OrElse
                        TypeOf ResourceFormat Is EnumFormat Then
                        ResourceFormat = Nothing
                    Else
                        ResourceFormat = New EngineeringUnitsFormat(UnitsManager.GetUnit(CInt(ObjectUnit.Value)))
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' Gets the name of the placement for the current index
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetSourceNameToDisplay() As String
            ' Returns an empty string when the platform has no extended I/O, otherwise the main
            ' device name or the owning module's name.
            Dim value As String = String.Empty

            If DevicePlatform IsNot Nothing AndAlso DirectCast(DevicePlatform, BacnetPlatform).SupportsExtendedIO Then
                Dim ioComponent As ExtendedIOComponent = CType(DirectCast(DevicePlatform, BacnetPlatform).DeviceTemplate.GetComponent(GetType(ExtendedIOComponent)), ExtendedIOComponent)
                Dim max As Integer = DevicePlatform.GetMaximumNumberOfResource(Me.GetType())

                ' With max 24 and two modules of 8 inputs, indexes 0-7 name the main device, 8-15
                ' module 0 and 16-23 module 1.
                If Index < max - ioComponent.MaximumQuantity * ioComponent.NumberOfInputs Then
                    value = ioComponent.MainDeviceName
                Else
                    For count As Integer = 1 To ioComponent.MaximumQuantity
                        If Index < max - (ioComponent.MaximumQuantity - count) * ioComponent.NumberOfInputs Then
                            value = ioComponent.GetExtendedIOModule(count - 1).Name
                            Exit For
                        End If
                    Next
                End If
            End If

            Return value
        End Function

        ''' <summary>
        ''' Gets the default name to display for this object
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function GetDefaultNameToDisplay() As String
            ' Uses the same number users see as the input's index, so extended inputs are named by
            ' their module-relative number plus Offset.
            Return String.Format("{0} {1}", ResourceManager.GetResourceDisplayName(Me.GetType()), GetRelativeIndexAndOffset())
        End Function

        Public Overrides Function GetIndexToDisplay() As Integer
            Return GetRelativeIndexAndOffset()
        End Function

        ''' <summary>
        ''' Non-BACnet platforms get the raw zero-based Index; BACnet inputs get a one-based number,
        ''' shifted by the module Offset for extended inputs.
        ''' </summary>
        Public Function GetRelativeIndexAndOffset() As Integer
            If (Not TypeOf DevicePlatform Is BacnetPlatform) Then
                Return Index
            ElseIf DevicePlatform IsNot Nothing AndAlso DirectCast(DevicePlatform, BacnetPlatform).SupportsExtendedIO Then
                Dim ioComponent As ExtendedIOComponent = CType(DirectCast(DevicePlatform, BacnetPlatform).DeviceTemplate.GetComponent(GetType(ExtendedIOComponent)), ExtendedIOComponent)
                Dim max As Integer = DevicePlatform.GetMaximumNumberOfResource(Me.GetType())

                If Index >= max - ioComponent.MaximumQuantity * ioComponent.NumberOfInputs Then
                    For count As Integer = 1 To ioComponent.MaximumQuantity
                        If Index >= max - count * ioComponent.NumberOfInputs Then
                            ' Counts modules from the top: max 24, two modules of 8, index 20
                            ' matches count 1 and gives 8 - 4 + 1 = 5 plus module 1's Offset;
                            ' index 10 matches count 2 and gives 16 - 14 + 1 = 3 plus module 0's
                            ' Offset, agreeing with GetObjectInstanceId.
                            Return count * ioComponent.NumberOfInputs - (max - Index) + 1 + ioComponent.GetExtendedIOModule(ioComponent.MaximumQuantity - count).Offset
                        End If
                    Next
                End If
            End If
            Return Index + 1
        End Function

        Protected Overrides Sub InternalSetupResource()
            MyBase.InternalSetupResource()

            ' Only a new resource gets the default name; loaded ones keep their stored name, and
            ' Save fixes the default as the saved value.
            If IsNew Then
                ' we initialize the name according to the platform
                ObjectName.Value = String.Format("{0} {1}", ResourceManager.GetResourceDisplayName(Me.GetType()), GetRelativeIndexAndOffset())
                ObjectName.Save()
            End If
        End Sub

        ''' <summary>
        ''' Also reapplies CovIncrement's base unit from the restored ObjectUnit, which otherwise
        ''' only happens when ObjectUnit changes.
        ''' </summary>
        Protected Overrides Sub OnAfterDeserialization(ByVal info As SerializationInfo)
            MyBase.OnAfterDeserialization(info)
            'Fix old project has been saved with invalid enum id
            'enum id should only be valid with enum input signal interpretation and binary input signal interpretation
            If EnumID IsNot Nothing AndAlso
                Not EnumID.Value = InvalidEnumID AndAlso
                Not SignalInterpretation.Value = InputSignalInterpretation.MultiLevel AndAlso
                Not SignalInterpretation.Value = InputSignalInterpretation.Digital Then

                EnumID.Value = InvalidEnumID
            End If

            UpdateCovIncrementUnit()
        End Sub

        ''' <summary>
        ''' Hook called as each property is restored; the limit types are widened right after
        ''' SignalInterpretation itself is restored as MultiLevel.
        ''' </summary>
        Protected Overrides Sub DeserializeProperty(ByVal prop As ObjectProperty, ByVal info As SerializationInfo)
            MyBase.DeserializeProperty(prop, info)
            If prop Is SignalInterpretation AndAlso SignalInterpretation.Value = InputSignalInterpretation.MultiLevel Then
                ' The Multistate support two 32-bit unsigned integers alarm
                ' When deserializing the previous hardware input, change the previous 16-bit unsigned integers to 32-bit ones;
                AlarmParameters.LowLimit.Type = ScalarPropertyType.UnsignedInteger32Bits
                AlarmParameters.HighLimit.Type = ScalarPropertyType.UnsignedInteger32Bits
            End If
        End Sub

        Protected Overrides Sub WriteDataPropertyToStream(ByVal stream As System.IO.MemoryStream, ByVal prop As ResourceProperty)
            Dim propToWrite As ResourceProperty = prop

            ' If alarm is not enabled, writes all alarm parameters except the notification class
            If (prop Is AlarmParameters) AndAlso (Not AlarmEnable.Value) Then
                ' The default properties of BacnetAlarmParametersProperty shall not change
                ' Here uses a copy of BacnetAlarmParametersProperty to change the notification class
                propToWrite = New BacnetAlarmParametersProperty(Me, "AlarmParametersCopy")
                ' Copies the data of BacnetAlarmParametersProperty to AlarmParametersCopy
                propToWrite.SetBinaryData(prop.GetBinaryData(Endianness.LittleEndian), Endianness.LittleEndian, True, False)
                ' Changes the notification class to 255
                CType(propToWrite, BacnetAlarmParametersProperty).NotificationClassInstance.Value = 255
            End If
            ' The real AlarmParameters property is never modified, so the user's notification
            ' class stays in memory; only propToWrite reaches the base writer.
            MyBase.WriteDataPropertyToStream(stream, propToWrite)

        End Sub

        ''' <summary>
        ''' Change the measurement system of a resource
        ''' </summary>
        ''' <param name="newSystem"></param>
        ''' <remarks></remarks>
        Public Overrides Sub ChangeMeasurementSystem(ByVal newSystem As MeasurementSystem)
            ' Only temperature-based interpretations follow the measurement system; others keep
            ' their units.
            If SignalInterpretation.Value = InputSignalInterpretation.SetpointOffset OrElse SignalInterpretation.Value = InputSignalInterpretation.Thermistor Then
                Dim unitFormat As EngineeringUnitsFormat
                If newSystem = MeasurementSystem.Metric Then
                    unitFormat = New EngineeringUnitsFormat(EngineeringUnits.DegreesCelsius)
                Else
                    ' Imperial SetpointOffset uses delta degrees because the value is an offset,
                    ' while Thermistor uses absolute degrees; metric uses Celsius for both.
                    unitFormat = CType(IIf(SignalInterpretation.Value = InputSignalInterpretation.SetpointOffset, New EngineeringUnitsFormat(EngineeringUnits.DeltaDegreesFahrenheit), New EngineeringUnitsFormat(EngineeringUnits.DegreesFahrenheit)), EngineeringUnitsFormat)
                End If
                ResourceFormat = unitFormat
                ' The object unit mirrors the new format and is saved at once, so it does not
                ' count as a pending change.
                ObjectUnit.Value = CType(unitFormat.Units.Id, Double)
                ObjectUnit.Save()
            End If
            MyBase.ChangeMeasurementSystem(newSystem)
        End Sub

        ''' <summary>
        ''' Adds validation on index change - the signal interpretation must be supported
        ''' </summary>
        ''' <param name="resource"></param>
        Public Overrides Sub ChangeResourceIndexValidation(resource As ResourceUsageInfo)
            MyBase.ChangeResourceIndexValidation(resource)

            ' The target must be another hardware input; the cast throws for any other resource
            ' type.
            Dim hardwareInput = CType(resource, BacnetHardwareInputResource)
            ' The check combines this input's interpretation with the target slot's features, and
            ' the message names both resources.
            If Not IsConfigurationSupported(hardwareInput) Then
                Dim signalInterpretationDescription = EnumTools.GetEnumMemberDescription(GetType(InputSignalInterpretation), SignalInterpretation.Value)
                Throw New Exception($"The Resource '{GetDefaultNameToDisplay()}' is configured for '{signalInterpretationDescription}', '{resource.GetDefaultNameToDisplay()}' does not support this configuration.")
            End If
        End Sub

        ''' <summary>
        ''' Resets all the configuration of this resource
        ''' </summary>
        Public Overrides Sub ResetConfiguration()
            MyBase.ResetConfiguration()

            ' Setting Disconnected runs the interpretation-change recalculation (outside
            ' InUpdate), resetting options, offsets and visibility before Save commits the result.
            SignalInterpretation.Value = InputSignalInterpretation.Disconnected
            Description = String.Empty
            Save()
        End Sub

        ''' <summary>
        ''' Hardware inputs can and must be swapped rather than renumbered when their positions
        ''' change.
        ''' </summary>
        Public Overrides Function CanBeSwapped() As Boolean
            Return True
        End Function

        Public Overrides Function CanBeRenumbered() As Boolean
            Return False
        End Function

        Public Overrides Function MustBeSwapped() As Boolean
            Return True
        End Function
    End Class

End Namespace
