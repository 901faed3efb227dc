' Presents a hardware input resource as a set of editable view properties and decides which of
' them are operational, what units and ranges they carry and which choice lists they offer.
' InitializeViewProperties binds each view property by name to a resource property, adds a few
' computed ones, then attaches change handlers and runs a first configuration pass. The selected
' signal interpretation and signal type drive every later pass. Each pass runs as a Reset step
' that strips units, ranges and precisions and hides properties, followed by an Assign step that
' derives them again from the current state. These steps run inside batch attribute-update scopes.
' BeginUpdate/EndUpdate, value-change handlers and model-resource change notifications all trigger
' these passes, and Dispose and reinitialization detach the handlers again.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.ShortStack
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Network.Data

Namespace Configuration.ShortStack.ViewModel
    ''' <summary>
    ''' The attribute names ShortStackHardwareInput as the block type. The interface
    ''' ICovSubscribableObject is met by the two private Cov properties below, which only look up
    ''' entries that may or may not exist in Properties.
    ''' </summary>
    <ResourceBlockInfo(GetType(ShortStackHardwareInput))>
    Public Class ShortStackHardwareInputResourceViewModel
        Inherits ShortStackCommonResourceUserViewModel
        Implements ICovSubscribableObject

        Public Const YMaxInit As Integer = 100
        Public Const SetpointTemperatureRangeInit As Integer = 4
        Public Const SetpointNegativeMaximumFactorInit As Double = 0.45
        Public Const SetpointPositiveMinimumFactorInit As Double = 0.55
        Public Const SetpointResistanceMaxInit As Integer = 10000
        ''' <summary>
        ''' Caps how many enumeration states AssignMultiLevelTableValues spreads over the lookup
        ''' table. For example, a format with 40 states is treated as 32, so only the first 32
        ''' entries receive generated values.
        ''' </summary>
        Public Const MaximumLookupTableEntries As Integer = 32

        Private m_ManualChange As Boolean
        Private m_SuspendedProperties As List(Of ObjectProperty)

        ''' <summary>
        ''' Returns Nothing when the Properties collection holds no "CovMinSendTime" entry, so
        ''' interface callers must cope with a missing property. It uses the same Contains guard as
        ''' UpdateLonWorkProperties rather than indexing directly.
        ''' </summary>
        Private ReadOnly Property CovMinSendTime() As ObjectProperty Implements ICovSubscribableObject.CovMinSendTime
            Get
                Dim minSend As ObjectProperty = Nothing
                If Properties.Contains("CovMinSendTime") Then minSend = Properties("CovMinSendTime")
                Return minSend
            End Get
        End Property
        ''' <summary>
        ''' Same pattern as CovMinSendTime. The "CovPeriod" entry is optional, and Nothing is
        ''' returned when it is absent instead of letting the indexer fail.
        ''' </summary>
        Private ReadOnly Property CovPeriod() As ObjectProperty Implements ICovSubscribableObject.CovPeriod
            Get
                Dim interval As ObjectProperty = Nothing
                If Properties.Contains("CovPeriod") Then interval = Properties("CovPeriod")
                Return interval
            End Get
        End Property

        ''' <summary>
        ''' The cast throws InvalidCastException if ModelResource is not a
        ''' ShortStackHardwareInputResource. Many members of this class repeat this cast and rely on
        ''' the same precondition.
        ''' </summary>
        Public Overrides ReadOnly Property CommonResource As ShortStackResource
            Get
                Return DirectCast(ModelResource, ShortStackHardwareInputResource).GetCommonResource
            End Get
        End Property

        ''' <summary>
        ''' Bound to bit 0 of the resource Options in InitializeViewProperties.
        ''' UpdateReverseActionOperationalState makes it operational only for the Digital
        ''' interpretation.
        ''' </summary>
        <CategoryAttribute("Options")>
        <DisplayNameAttribute("Reverse action")>
        <DefaultValue(False)>
        <OperationalAttribute(False)>
        Public ReadOnly Property ReverseAction() As GenericProperty(Of Boolean)
            Get
                Return CType(Properties("ReverseAction"), GenericProperty(Of Boolean))
            End Get
        End Property

        ''' <summary>
        ''' Bound to Options bit 1. It is operational only for the Linear, TransTable and Thermistor
        ''' interpretations.
        ''' </summary>
        <CategoryAttribute("Options")>
        <DisplayNameAttribute("Use filter")>
        <DefaultValue(False)>
        <OperationalAttribute(False)>
        Public ReadOnly Property UseFilter() As GenericProperty(Of Boolean)
            Get
                Return CType(Properties("UseFilter"), GenericProperty(Of Boolean))
            End Get
        End Property

        ''' <summary>
        ''' Bound to Options bit 2. It is operational only for the TransTable and Thermistor
        ''' interpretations.
        ''' </summary>
        <CategoryAttribute("Options")>
        <DisplayNameAttribute("Use override")>
        <DefaultValue(False)>
        <OperationalAttribute(False)>
        <ResourceDrivenUserTrigger(True, True)>
        Public ReadOnly Property UseOverride() As GenericProperty(Of Boolean)
            Get
                Return CType(Properties("UseOverride"), GenericProperty(Of Boolean))
            End Get
        End Property
        ''' <summary>
        ''' Bound to Options bit 3. Its ValueChanged handler re-evaluates Minimum/Maximum, which
        ''' show as disabled-but-visible while this is False and the interpretation otherwise allows
        ''' them.
        ''' </summary>
        <CategoryAttribute("Out Of Range Management")>
        <DisplayNameAttribute("Check out of range")>
        <DefaultValue(False)>
        <OperationalAttribute(False)>
        Public ReadOnly Property CheckOutOfRange() As GenericProperty(Of Boolean)
            Get
                Return CType(Properties("CheckOutOfRange"), GenericProperty(Of Boolean))
            End Get
        End Property
        ''' <summary>
        ''' Bound to Options bit 4. Toggling it re-runs UpdateSignalLimitOperationalState, which
        ''' enables or disables SignalLowLimit and SignalHighLimit in the same way CheckOutOfRange
        ''' governs Minimum/Maximum.
        ''' </summary>
        <CategoryAttribute("Electrical Fault Management")>
        <DisplayNameAttribute("Check signal fault")>
        <DefaultValue(False)>
        <OperationalAttribute(False)>
        Public ReadOnly Property CheckSignalFault() As GenericProperty(Of Boolean)
            Get
                Return CType(Properties("CheckSignalFault"), GenericProperty(Of Boolean))
            End Get
        End Property

        ''' <summary>
        ''' Bound to Options bit 5. It is operational only for the TransTable interpretation.
        ''' </summary>
        <CategoryAttribute("Options")>
        <DisplayNameAttribute("Smooth curve")>
        <DefaultValue(False)>
        <OperationalAttribute(False)>
        Public ReadOnly Property UseBezierInterpolation() As GenericProperty(Of Boolean)
            Get
                Return CType(Properties("UseBezierInterpolation"), GenericProperty(Of Boolean))
            End Get
        End Property

        ''' <summary>
        ''' Registered with no resource reference. Its value is the lookup table view model fetched
        ''' from ViewModelManager for the resource's table. Its entries get numbered display names,
        ''' X ranges from the signal type and Y ranges from the interpretation.
        ''' </summary>
        <CategoryAttribute("Signal Configuration")>
        <BrowsableAttribute(False)>
        <OperationalAttribute(False, PropertyOperationState.Any)>
        Public ReadOnly Property LookupTable() As GenericProperty(Of LookupTableViewModel)
            Get
                Return CType(Properties("LookupTable"), GenericProperty(Of LookupTableViewModel))
            End Get
        End Property

        ''' <summary>
        ''' The choice list comes from OnQuerySupportedSignalTypes, so only types the hardware
        ''' reports are offered. A real change runs a Reset then Assign pass over signal units,
        ''' ranges and precisions.
        ''' </summary>
        <CategoryAttribute("Selection")>
        <DisplayNameAttribute("Signal type")>
        <ValueRepresentationAttribute(ValueRepresentation.EnumText)>
        <CustomEnumProviderAttribute("OnQuerySupportedSignalTypes", False, True)>
        <OperationalAttribute(False)>
        Public ReadOnly Property SignalType() As GenericProperty(Of InputSignalType)
            Get
                Return CType(Properties("SignalType"), GenericProperty(Of InputSignalType))
            End Get
        End Property

        ''' <summary>
        ''' The central switch of this view model. Almost every Update* method branches on it, and a
        ''' real change reruns the full Reset/Assign cycle in
        ''' UpdateConfigurationAfterSignalInterpretationChanged. The choices are filtered by
        ''' OnQuerySupportedSignalInterpretations.
        ''' </summary>
        <CategoryAttribute("Signal")>
        <DisplayNameAttribute("Interpretation")>
        <ValueRepresentationAttribute(ValueRepresentation.EnumText)>
        <CustomEnumProviderAttribute("OnQuerySupportedSignalInterpretations", False, True)>
        <ResourceDrivenUserTrigger(True, True)>
        Public ReadOnly Property SignalInterpretation() As GenericProperty(Of InputSignalInterpretation)
            Get
                Return CType(Properties("SignalInterpretation"), GenericProperty(Of InputSignalInterpretation))
            End Get
        End Property
        ''' <summary>
        ''' Created with Ohms and frozen units. On Assign its base unit comes from UnitForSignalType
        ''' and its range is symmetric, minus to plus MaximumValueForSignalType.
        ''' </summary>
        <CategoryAttribute("Selection")>
        <DisplayNameAttribute("Signal offset")>
        <OperationalAttribute(False)>
        Public ReadOnly Property SignalOffset() As PropertyWithUnits(Of Single)
            Get
                Return CType(Properties("SignalOffset"), PropertyWithUnits(Of Single))
            End Get
        End Property
        ''' <summary>
        ''' Ranged 0..MaximumValueForSignalType in the signal's unit on Assign. Its operational
        ''' state also depends on CheckSignalFault.
        ''' </summary>
        <CategoryAttribute("Electrical Fault Management")>
        <DisplayNameAttribute("Signal low limit")>
        <OperationalAttribute(False)>
        Public ReadOnly Property SignalLowLimit() As PropertyWithUnits(Of Single)
            Get
                Return CType(Properties("SignalLowLimit"), PropertyWithUnits(Of Single))
            End Get
        End Property
        ''' <summary>
        ''' Mirrors SignalLowLimit: same unit, same 0..maximum range, and the same
        ''' CheckSignalFault-dependent operational state.
        ''' </summary>
        <CategoryAttribute("Electrical Fault Management")>
        <DisplayNameAttribute("Signal high limit")>
        <OperationalAttribute(False)>
        Public ReadOnly Property SignalHighLimit() As PropertyWithUnits(Of Single)
            Get
                Return CType(Properties("SignalHighLimit"), PropertyWithUnits(Of Single))
            End Get
        End Property
        ''' <summary>
        ''' Base unit follows ObjectUnit, except for Thermistor, where absolute temperature units
        ''' are swapped for their delta counterparts.
        ''' </summary>
        <CategoryAttribute("Output Configuration")>
        <OperationalAttribute(False)>
        Public ReadOnly Property Offset() As PropertyWithUnits(Of Single)
            Get
                Return CType(Properties("Offset"), PropertyWithUnits(Of Single))
            End Get
        End Property

        ''' <summary>
        ''' Normally an out-of-range lower bound. In the Pulse interpretation
        ''' UpdateMinimumMaximumOperationalState relabels it "Falling increment" under the
        ''' "Configuration" category.
        ''' </summary>
        <CategoryAttribute("Out Of Range Management")>
        <DisplayNameAttribute("Minimum")>
        <OperationalAttribute(False)>
        Public ReadOnly Property Minimum() As PropertyWithUnits(Of Single)
            Get
                Return CType(Properties("Minimum"), PropertyWithUnits(Of Single))
            End Get
        End Property

        ''' <summary>
        ''' Counterpart of Minimum. In the Pulse interpretation it is relabelled "Rising increment",
        ''' and for SetpointOffset it is limited to zero and above.
        ''' </summary>
        <CategoryAttribute("Out Of Range Management")>
        <DisplayNameAttribute("Maximum")>
        <OperationalAttribute(False)>
        Public ReadOnly Property Maximum() As PropertyWithUnits(Of Single)
            Get
                Return CType(Properties("Maximum"), PropertyWithUnits(Of Single))
            End Get
        End Property
        ''' <summary>
        ''' For Digital and MultiLevel it gets a custom enum provider and no unit, so the value is
        ''' picked from the format's states. Otherwise it carries ObjectUnit.
        ''' </summary>
        <CategoryAttribute("Output Configuration")>
        <DisplayNameAttribute("Default value")>
        <ReportableAttribute(True, 30, "Default Value")>
        <DisplayValueProviderAttribute("GetFormattedDefaultValue")>
        <OperationalAttribute(False)>
        Public ReadOnly Property [Default]() As PropertyWithUnits(Of Single)
            Get
                Return CType(Properties("Default"), PropertyWithUnits(Of Single))
            End Get
        End Property

        ''' <summary>
        ''' Offers two choices built by OnQueryFastPulsActiveMembers. It is operational only under
        ''' the Pulse interpretation, and only when the hardware features include FastPulse.
        ''' </summary>
        <CategoryAttribute("Configuration")>
        <DisplayNameAttribute("Supply type")>
        <CustomEnumProviderAttribute("OnQueryFastPulsActiveMembers")>
        <OperationalAttribute(False, PropertyOperationState.Any)>
        Public ReadOnly Property FastPulseActive() As GenericProperty(Of Boolean)
            Get
                Return CType(Properties("FastPulseActive"), GenericProperty(Of Boolean))
            End Get
        End Property

        ''' <summary>
        ''' Not bound to the resource. UpdateObjectUnit derives it from the resource format, and it
        ''' supplies the base unit, via UnitFromObject, for Offset, Minimum, Maximum, Default and
        ''' the lookup table Y values.
        ''' </summary>
        <DefaultValue(EngineeringUnits.None)>
        <ValueRepresentationAttribute(ValueRepresentation.EnumText)>
        <OperationalAttribute(False)>
        Public ReadOnly Property ObjectUnit() As GenericProperty(Of EngineeringUnits)
            Get
                Return CType(Properties("ObjectUnit"), GenericProperty(Of EngineeringUnits))
            End Get
        End Property

        ''' <summary>
        ''' The choice list is built by OnQueryThermistorTypeMembers from the thermistors whose
        ''' requirements the device platform supports. It is operational only for the Thermistor
        ''' interpretation.
        ''' </summary>
        <CategoryAttribute("Selection")>
        <DisplayNameAttribute("Thermistor type")>
        <DefaultValue(4)>
        <CustomEnumProviderAttribute("OnQueryThermistorTypeMembers", False, True)>
        <OperationalAttribute(False)>
        Public ReadOnly Property ThermistorType() As GenericProperty(Of Integer)
            Get
                Return CType(Properties("ThermistorType"), GenericProperty(Of Integer))
            End Get
        End Property

        ''' <summary>
        ''' This class's InitializeViewProperties adds no "PersistBinaryStats" entry itself, so this
        ''' getter relies on the collection already holding one under that name.
        ''' </summary>
        <CategoryAttribute("General")>
        <DisplayNameAttribute("Persist binary statistics")>
        <OperationalAttribute(False)>
        Public ReadOnly Property PersistBinaryStats() As GenericProperty(Of Boolean)
            Get
                Return CType(Properties("PersistBinaryStats"), GenericProperty(Of Boolean))
            End Get
        End Property

        ''' <summary>
        ''' Upper bound used for the signal ranges. For example, Voltage0To10Volts gives 10, so
        ''' SignalOffset is ranged -10..10 and the limits and lookup X values 0..10. Any type not
        ''' listed gives 0, which collapses those ranges to 0..0.
        ''' </summary>
        Public ReadOnly Property MaximumValueForSignalType() As Double
            Get
                Select Case SignalType.Value
                    Case InputSignalType.Resistance
                        Return 350000
                    Case InputSignalType.Voltage0To10Volts
                        Return 10
                    Case InputSignalType.Current0To20Milliamps
                        Return 20
                    Case InputSignalType.Voltage0To5Volts
                        Return 5
                    Case Else
                        Return 0
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Kept in step with MaximumValueForSignalType so each range is expressed in the matching
        ''' unit. Both voltage types map to volts, and unlisted types map to the None unit.
        ''' </summary>
        Public ReadOnly Property UnitForSignalType() As Units.Unit
            Get
                Select Case SignalType.Value
                    Case InputSignalType.Current0To20Milliamps
                        Return Units.UnitsManager.GetUnit(Units.EngineeringUnits.MilliAmp)
                    Case InputSignalType.Resistance
                        Return Units.UnitsManager.GetUnit(Units.EngineeringUnits.Ohms)
                    Case InputSignalType.Voltage0To10Volts, InputSignalType.Voltage0To5Volts
                        Return Units.UnitsManager.GetUnit(Units.EngineeringUnits.volts)
                    Case Else
                        Return Units.UnitsManager.GetUnit(Units.EngineeringUnits.None)
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Value passed to NumericPrecisionAttribute for the signal properties. It is 4 for
        ''' resistance and both voltage types, and 0 for current or any other type.
        ''' </summary>
        Public ReadOnly Property NumericPrecisionForSignalType() As Integer
            Get
                Dim precision As Integer = 0
                Select Case SignalType.Value
                    Case InputSignalType.Resistance, InputSignalType.Voltage0To10Volts, InputSignalType.Voltage0To5Volts
                        precision = 4
                End Select
                Return precision
            End Get
        End Property

        ''' <summary>
        ''' Returns Nothing when ObjectUnit is None, so SetBaseUnits(UnitFromObject) clears the unit
        ''' rather than assigning a "None" unit object.
        ''' </summary>
        Public ReadOnly Property UnitFromObject() As Units.Unit
            Get
                Dim unit As Units.Unit = Nothing
                If ObjectUnit.Value <> Units.EngineeringUnits.None Then
                    unit = Units.UnitsManager.GetUnit(ObjectUnit.Value)
                End If
                Return unit
            End Get
        End Property

        ''' <summary>
        ''' Bound to the resource's ManualNetworkName. When the resource value changes,
        ''' UpdateNetworkNameStatus toggles whether NetworkName can be edited.
        ''' </summary>
        <CategoryAttribute("General")>
        <DisplayNameAttribute("Manual network name")>
        <DefaultValue(False)>
        Public ReadOnly Property ManualNetworkName() As GenericProperty(Of Boolean)
            Get
                Return CType(Properties("ManualNetworkName"), GenericProperty(Of Boolean))
            End Get
        End Property

        ''' <summary>
        ''' Read-only unless the resource's ManualNetworkName is True. UpdateNetworkNameStatus sets
        ''' this at init and on each resource change of that flag.
        ''' </summary>
        <CategoryAttribute("General")>
        <DisplayNameAttribute("Network name")>
        Public ReadOnly Property NetworkName() As GenericProperty(Of String)
            Get
                Return CType(Properties("NetworkName"), GenericProperty(Of String))
            End Get
        End Property

        ''' <summary>
        ''' Not bound to a resource property. Its value is computed once, by GetNetworkObjectName,
        ''' when the property is created in InitializeViewProperties.
        ''' </summary>
        <CategoryAttribute("General")>
        <DisplayNameAttribute("Common network name")>
        <ReadOnlyAttribute(True)>
        <BindablePropertyAttribute(False)>
        Public Overrides ReadOnly Property CommonNetworkName() As GenericProperty(Of String)
            Get
                Return CType(Properties("CommonNetworkName"), GenericProperty(Of String))
            End Get
        End Property


        ''' <summary>
        ''' Not shown in the grid. It reports the interpretation's enum member name, computed on
        ''' demand by GetSignalType.
        ''' </summary>
        <BrowsableAttribute(False)>
        <ReportableAttribute(True, 30, "Signal Interpretation")>
        Public ReadOnly Property ReportableSignalInterpretation() As CustomGenericProperty(Of String)
            Get
                Return CType(Properties("ReportableSignalInterpretation"), CustomGenericProperty(Of String))
            End Get
        End Property

        ''' <summary>
        ''' Computed by the same GetNetworkVariableTypeName as NetworkVariableTypeName, so the
        ''' report and the grid always show the same type name.
        ''' </summary>
        <BrowsableAttribute(False)>
        <ReportableAttribute(True, 25, "Network Variable Type")>
        Public ReadOnly Property ReportableNetworkVariableType() As CustomGenericProperty(Of String)
            Get
                Return CType(Properties("ReportableNetworkVariableType"), CustomGenericProperty(Of String))
            End Get
        End Property

        ''' <summary>
        ''' Read-only display of the resource's network variable type name. UpdateLonWorkProperties
        ''' makes it operational only under Assign with a nonzero interpretation.
        ''' </summary>
        <CategoryAttribute("LonWorks Properties")>
        <DisplayNameAttribute("Network variable type")>
        <ReadOnlyAttribute(True)>
        <BindablePropertyAttribute(False)>
        Public ReadOnly Property NetworkVariableTypeName() As CustomGenericProperty(Of String)
            Get
                Return CType(Properties("NetworkVariableTypeName"), CustomGenericProperty(Of String))
            End Get
        End Property

        ''' <summary>
        ''' Every Update* helper takes one of these. Reset strips units, ranges, precisions and enum
        ''' providers and marks properties not operational. Assign rebuilds them from the current
        ''' signal type, interpretation and object unit.
        ''' </summary>
        Private Enum ConfigurationAction
            Reset
            Assign
        End Enum

        ''' <summary>
        ''' The DirectCast throws if the owner is not a ShortStackResource, so only resources of
        ''' that kind can back this view model.
        ''' </summary>
        Public Sub New(ByVal owner As AdvancedConfigurableResource)
            MyBase.New(DirectCast(owner, ShortStackResource))
        End Sub

        ''' <summary>
        ''' Order matters here. Properties must be registered before any getter is used, the lookup
        ''' entries labelled before handlers are attached, and ObjectUnit set before the
        ''' configuration passes read it.
        ''' </summary>
        Protected Overrides Sub InitializeViewProperties()
            MyBase.InitializeViewProperties()

            Dim resource = DirectCast(ModelResource, ShortStackHardwareInputResource)

            ' Each call pairs a resource property with a view property whose name must match the
            ' string the getter above looks up. A mismatch makes the getter's cast fail or the
            ' lookup miss.
            AddViewModelPropertyWithReference(resource.SignalInterpretation, New GenericProperty(Of InputSignalInterpretation)(Me, "SignalInterpretation"))
            AddViewModelPropertyWithReference(resource.SignalType, New GenericProperty(Of InputSignalType)(Me, "SignalType"))
            ' The table has no resource reference of its own. Its value is the view model the
            ' manager holds for resource.LookupTable, and that value is what UpdateLookupTable and
            ' the range helpers walk.
            AddViewModelPropertyWithReference(Nothing, New GenericProperty(Of LookupTableViewModel)(Me, "LookupTable", CType(ViewModelManager.GetViewModelObject(resource.LookupTable), LookupTableViewModel)))
            AddViewModelPropertyWithReference(resource.Offset, New PropertyWithUnits(Of Single)(Me, "Offset"))
            AddViewModelPropertyWithReference(resource.Default, New PropertyWithUnits(Of Single)(Me, "Default"))

            ' The Options flags are bound by index: 0 ReverseAction, 1 UseFilter, 2 UseOverride, 3
            ' CheckOutOfRange, 4 CheckSignalFault, 5 UseBezierInterpolation. The registration
            ' order below does not follow the index order.
            AddViewModelPropertyWithReference(resource.Options.Value(3), New GenericProperty(Of Boolean)(Me, "CheckOutOfRange"))
            AddViewModelPropertyWithReference(resource.Options.Value(4), New GenericProperty(Of Boolean)(Me, "CheckSignalFault"))
            AddViewModelPropertyWithReference(resource.Options.Value(0), New GenericProperty(Of Boolean)(Me, "ReverseAction"))
            AddViewModelPropertyWithReference(resource.Options.Value(1), New GenericProperty(Of Boolean)(Me, "UseFilter"))
            AddViewModelPropertyWithReference(resource.Options.Value(2), New GenericProperty(Of Boolean)(Me, "UseOverride"))
            AddViewModelPropertyWithReference(resource.Options.Value(5), New GenericProperty(Of Boolean)(Me, "UseBezierInterpolation"))

            AddViewModelPropertyWithReference(resource.FastPulseActive, New GenericProperty(Of Boolean)(Me, "FastPulseActive"))
            AddViewModelPropertyWithReference(resource.Minimum, New PropertyWithUnits(Of Single)(Me, "Minimum"))
            AddViewModelPropertyWithReference(resource.Maximum, New PropertyWithUnits(Of Single)(Me, "Maximum"))
            AddViewModelPropertyWithReference(resource.ThermistorType, New GenericProperty(Of Integer)(Me, "ThermistorType"))

            ' Ohms is only the starting unit. On Assign, UpdateSignal*UnitAndRange replaces the
            ' base unit with UnitForSignalType.
            AddViewModelPropertyWithReference(resource.SignalOffset, New PropertyWithUnits(Of Single)(Me, "SignalOffset", EngineeringUnits.Ohms))
            AddViewModelPropertyWithReference(resource.SignalLowLimit, New PropertyWithUnits(Of Single)(Me, "SignalLowLimit", EngineeringUnits.Ohms))
            AddViewModelPropertyWithReference(resource.SignalHighLimit, New PropertyWithUnits(Of Single)(Me, "SignalHighLimit", EngineeringUnits.Ohms))

            AddViewModelPropertyWithReference(resource.ManualNetworkName, New GenericProperty(Of Boolean)(Me, "ManualNetworkName"))
            AddViewModelPropertyWithReference(resource.NetworkName, New GenericProperty(Of String)(Me, "NetworkName"))
            ' The value is evaluated once here. A later change in the common resource's variable
            ' name is not picked up by this property unless the view properties are rebuilt.
            AddViewModelPropertyWithReference(Nothing, New GenericProperty(Of String)(Me, "CommonNetworkName", GetNetworkObjectName))

            ' ObjectUnit and the reportable interpretation are added directly, with no resource
            ' counterpart. ObjectUnit gets its value from UpdateObjectUnit below.
            AddProperty(New GenericProperty(Of EngineeringUnits)(Me, "ObjectUnit"))
            AddProperty(New CustomGenericProperty(Of String)(Me, "ReportableSignalInterpretation", AddressOf GetSignalType))

            ' Both network-variable-type properties share GetNetworkVariableTypeName, so they
            ' cannot disagree.
            AddViewModelPropertyWithReference(Nothing, New CustomGenericProperty(Of String)(Me, "ReportableNetworkVariableType", AddressOf GetNetworkVariableTypeName))

            AddViewModelPropertyWithReference(Nothing, New CustomGenericProperty(Of String)(Me, "NetworkVariableTypeName", AddressOf GetNetworkVariableTypeName))

            ' Freezing applies to all seven unit-bearing properties whose base units this class
            ' sets explicitly through SetBaseUnits in the Update*Unit methods.
            SignalOffset.FreezeUnits = True
            SignalLowLimit.FreezeUnits = True
            SignalHighLimit.FreezeUnits = True
            Offset.FreezeUnits = True
            Minimum.FreezeUnits = True
            Maximum.FreezeUnits = True
            [Default].FreezeUnits = True

            ' Exceptions from labelling the lookup entries, for example when the table or its
            ' entries are not available, are swallowed so that initialization still attaches
            ' handlers and runs the configuration passes.
            Try
                UpdateLookupTableEntries()
            Catch ex As Exception
                'NOP
            End Try

            ' Handlers are attached after all values are registered. RemoveHandlers must detach
            ' exactly this set, or reinitialization and Dispose would leave stale subscriptions.
            AddHandler SignalType.ValueChanged, AddressOf OnSignalTypeChanged

            AddHandler CheckOutOfRange.ValueChanged, AddressOf OnCheckOutOfRangeValueChanged
            AddHandler CheckSignalFault.ValueChanged, AddressOf OnSignalFaultValueChanged
            AddHandler SignalInterpretation.ValueChanged, AddressOf OnSignalInterpretationChanged
            AddHandler ObjectUnit.ValueChanged, AddressOf OnObjectUnitsChanged

            ' The ObjectUnit handler is already attached at this point, so a unit change made here
            ' can run UpdateConfigurationAfterObjectUnitChanged before the operational states are
            ' assigned.
            UpdateObjectUnit(resource)
            UpdateOperationalStates(ConfigurationAction.Assign)
            UpdateNetworkNameStatus()
            AddLonWorksProperties()

            ' Converts ObjectUnit to the project's measurement system. That call and the next line
            ' each run the full interpretation Reset/Assign cycle, leaving the attributes
            ' consistent with the converted unit.
            ChangeMeasurementSystem(ViewModelManager.Project.MeasurementSystem)
            UpdateConfigurationAfterSignalInterpretationChanged(Nothing)

        End Sub

        ''' <summary>
        ''' Handlers are detached while the current property objects are still reachable through the
        ''' getters, before the base class rebuilds the view properties.
        ''' </summary>
        Protected Overrides Sub OnReinitializeViewProperties()
            RemoveHandlers()
            MyBase.OnReinitializeViewProperties()
        End Sub

        ''' <summary>
        ''' Must mirror the AddHandler list in InitializeViewProperties exactly. Removing a handler
        ''' that was never added is harmless in VB, but a missing removal leaves a subscription
        ''' behind.
        ''' </summary>
        Private Sub RemoveHandlers()
            RemoveHandler SignalType.ValueChanged, AddressOf OnSignalTypeChanged
            RemoveHandler CheckOutOfRange.ValueChanged, AddressOf OnCheckOutOfRangeValueChanged
            RemoveHandler CheckSignalFault.ValueChanged, AddressOf OnSignalFaultValueChanged
            RemoveHandler SignalInterpretation.ValueChanged, AddressOf OnSignalInterpretationChanged
            RemoveHandler ObjectUnit.ValueChanged, AddressOf OnObjectUnitsChanged
        End Sub

        ''' <summary>
        ''' Converts ObjectUnit through a temporary PropertyWithUnits with no owner. It takes the
        ''' converted unit's ID, saves it, and then reruns the interpretation configuration so
        ''' ranges and units follow the new system.
        ''' </summary>
        Protected Overrides Sub ChangeMeasurementSystem(ByVal newMeasure As MeasurementSystem)

            MyBase.ChangeMeasurementSystem(newMeasure)

            ' The temporary property exists only to reuse the unit conversion logic of
            ' PropertyWithUnits. Its name and Double value type are irrelevant; only copy.Units.ID
            ' is read back.
            Dim copy As New Network.Data.PropertyWithUnits(Of Double)(Nothing, "Tempo", ObjectUnit.Value)
            copy.ChangeMeasurementSystem(newMeasure)
            ObjectUnit.Value = copy.Units.ID
            ObjectUnit.Save()
            UpdateConfigurationAfterSignalInterpretationChanged(Nothing)
        End Sub

        ''' <summary>
        ''' The ValueChanged flag filters out notifications where the value is unchanged, so
        ''' re-setting the same signal type does not trigger a Reset/Assign cycle.
        ''' </summary>
        Private Sub OnSignalTypeChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
            If e.ValueChanged Then
                UpdateConfigurationAfterSignalTypeChanged()
            End If
        End Sub

        ''' <summary>
        ''' Forwards the previous interpretation to the configuration update, but only when the
        ''' value actually changed.
        ''' </summary>
        Private Sub OnSignalInterpretationChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)

            If e.ValueChanged Then
                UpdateConfigurationAfterSignalInterpretationChanged(e.OldValue)
            End If

        End Sub

        ''' <summary>
        ''' Only the Minimum/Maximum state needs to be recomputed, because CheckOutOfRange.Value is
        ''' read inside UpdateMinimumMaximumOperationalState to choose enabled or disabled.
        ''' </summary>
        Private Sub OnCheckOutOfRangeValueChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
            If e.ValueChanged Then
                UpdateMinimumMaximumOperationalState(ConfigurationAction.Assign)
            End If
        End Sub
        ''' <summary>
        ''' Recomputes only the signal limit properties, whose enabled state is taken from
        ''' CheckSignalFault.Value.
        ''' </summary>
        Private Sub OnSignalFaultValueChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
            If e.ValueChanged Then
                UpdateSignalLimitOperationalState(ConfigurationAction.Assign)
            End If
        End Sub
        ''' <summary>
        ''' Handlers are detached only on explicit disposal. The finalizer path skips them, since
        ''' managed event lists must not be touched there.
        ''' </summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                RemoveHandlers()
            End If
            MyBase.Dispose(disposing)
        End Sub
        ''' <summary>
        ''' Labels each lookup entry 1-based, so the first pair shows as "Signal value #1" and
        ''' "Output value #1". The counter is incremented before use for that reason.
        ''' </summary>
        Private Sub UpdateLookupTableEntries()

            Using scope = DirectCast(PropertyAttributeBatchUpdateScope.Acquire(Me), PropertyAttributeBatchUpdateScope)
                Dim i As Integer = 0
                For Each entry As LookupTableEntryViewModel In LookupTable.Value.Entries.Value
                    i += 1
                    scope.BatchUpdater.QueuePropertyAttributeAddition(entry.XValue, New System.ComponentModel.DisplayNameAttribute("Signal value #" & i))
                    scope.BatchUpdater.QueuePropertyAttributeAddition(entry.YValue, New System.ComponentModel.DisplayNameAttribute("Output value #" & i))
                Next
            End Using

        End Sub

        ''' <summary>
        ''' Strips every configuration attribute when a batch update starts. While InUpdate is True,
        ''' ShouldHandleAttributes returns False, so change handlers skip their passes until
        ''' EndUpdate.
        ''' </summary>
        Public Overrides Sub BeginUpdate()
            MyBase.BeginUpdate()
            UpdateConfigurationAttributes(ConfigurationAction.Reset)
        End Sub

        ''' <summary>
        ''' Reapplies all attributes once the batch has finished, using the values the batch left
        ''' behind, instead of reacting to each intermediate change.
        ''' </summary>
        Public Overrides Sub EndUpdate()
            MyBase.EndUpdate()
            UpdateConfigurationAttributes(ConfigurationAction.Assign)
        End Sub

        ''' <summary>
        ''' Guards attribute passes against running during deserialization or inside a
        ''' BeginUpdate/EndUpdate bracket, where the state may be only partly set.
        ''' </summary>
        Protected Function ShouldHandleAttributes() As Boolean
            If InDeserializationProcess Then Return False
            If InUpdate Then Return False
            Return True
        End Function

        ''' <summary>
        ''' Unlike the other handlers, this one does not check e.ValueChanged, so every ObjectUnit
        ''' notification reassigns the output units and ranges.
        ''' </summary>
        Private Sub OnObjectUnitsChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
            UpdateConfigurationAfterObjectUnitChanged()
        End Sub


        ''' <summary>
        ''' Reacts by property name. A format or enum ID change refreshes the Default choice
        ''' provider, a ResourceFormat change also re-derives ObjectUnit, and a "Format" change
        ''' rebuilds all view properties.
        ''' </summary>
        Protected Overrides Sub OnModelResourcePropertyChanged(ByVal sender As Object, ByVal e As ComponentModel.PropertyChangedEventArgs)
            MyBase.OnModelResourcePropertyChanged(sender, e)

            ' Select Case True runs only the first case whose condition holds. "ResourceFormat"
            ' and "EnumID" therefore share one branch, with the inner If telling them apart.
            Select Case True
                Case e.PropertyName.Equals("ResourceFormat"), e.PropertyName.Equals("EnumID")
                    ' Only queues an addition for Digital and MultiLevel. It removes no earlier
                    ' provider, unlike UpdateDefaultCustomEnumProvider, which first strips the
                    ' OnQueryDefaultValueMembersFor providers.
                    Using scope = DirectCast(PropertyAttributeBatchUpdateScope.Acquire(Me), PropertyAttributeBatchUpdateScope)
                        Select Case SignalInterpretation.Value
                            Case InputSignalInterpretation.Digital
                                scope.BatchUpdater.QueuePropertyAttributeAddition([Default], New CustomEnumProviderAttribute("OnQueryDefaultValueMembersForDigital", False, True))
                            Case InputSignalInterpretation.MultiLevel
                                scope.BatchUpdater.QueuePropertyAttributeAddition([Default], New CustomEnumProviderAttribute("OnQueryDefaultValueMembersForMultiLevel", False, False))
                        End Select
                    End Using
                    If e.PropertyName.Equals("ResourceFormat") Then
                        UpdateObjectUnit(DirectCast(ModelResource, ShortStackHardwareInputResource))
                    End If
                Case e.PropertyName.Equals("Format")
                    ReinitializeViewProperties()
            End Select

        End Sub

        ''' <summary>
        ''' Handles changes of individual resource properties, compared by reference against the
        ''' resource's own property objects. Each case refreshes just the view state tied to that
        ''' property.
        ''' </summary>
        Protected Overrides Sub OnModelResourceResourcePropertyChanged(ByVal sender As Object, ByVal e As ResourcePropertyChangedEventArgs)
            MyBase.OnModelResourceResourcePropertyChanged(sender, e)
            Select Case True
                Case e.Property Is DirectCast(ModelResource, ShortStackHardwareInputResource).SignalInterpretation
                    UpdateObjectUnit(DirectCast(ModelResource, ShortStackHardwareInputResource))
                Case e.Property Is DirectCast(ModelResource, ShortStackHardwareInputResource).ManualNetworkName
                    UpdateNetworkNameStatus()
                Case e.Property Is DirectCast(ModelResource, ShortStackHardwareInputResource).CovIncrement
                    ' Copies the resource CovIncrement unit to the view property of the same name.
                    ' The DirectCast to IPropertyWithUnits fails if that view entry is missing or
                    ' has no units.
                    UpdatePropertyUnit(DirectCast(Properties("CovIncrement"), IPropertyWithUnits), DirectCast(e.Property, IPropertyWithUnits))
                Case e.Property Is DirectCast(ModelResource, ShortStackHardwareInputResource).LookupTable
                    ' Lookup table events can bubble up from child entries. Only an event whose
                    ' root is the table itself triggers the refresh below, which avoids rebuilding
                    ' on every entry edit.
                    If e.RootEvent Is Nothing OrElse Not e.RootEvent.Property Is e.Property Then
                        Exit Select
                    End If
                    ' Entries are first refreshed from the model, then their X and Y ranges
                    ' reassigned. This order lets the ranges apply to the refreshed entries.
                    UpdateLookupTable()
                    UpdateLookupTableXValuesUnitAndRange(ConfigurationAction.Assign)
                    UpdateLookupTableYValuesUnitAndRange(ConfigurationAction.Assign)
            End Select

        End Sub

        ''' <summary>
        ''' Pushes model values into every entry view model. It returns quietly if there is no
        ''' resource, no lookup property, or no table value.
        ''' </summary>
        Private Sub UpdateLookupTable()
            If Not ShouldAutoUpdateProperties() Then Return
            If ModelResource Is Nothing Then Return
            If LookupTable Is Nothing Then Return
            If LookupTable.Value Is Nothing Then Return
            For Each entry In LookupTable.Value.Entries.Value
                entry.UpdateViewModel()
            Next
        End Sub

        ''' <summary>
        ''' Adds a ReadOnlyAttribute that is the negation of ManualNetworkName. For example,
        ''' ManualNetworkName False makes NetworkName read-only.
        ''' </summary>
        Private Sub UpdateNetworkNameStatus()
            NetworkName.AddAttribute(New ReadOnlyAttribute(Not DirectCast(ModelResource, ShortStackHardwareInputResource).ManualNetworkName.Value))
        End Sub

        ''' <summary>
        ''' Uses the format's unit only if the format is an EngineeringUnitsFormat with a unit other
        ''' than None. For example, a format in DegreesCelsius sets ObjectUnit to DegreesCelsius,
        ''' while any other format gives None.
        ''' </summary>
        Private Sub UpdateObjectUnit(ByVal resource As ShortStackHardwareInputResource)
            If TypeOf resource.ResourceFormat Is EngineeringUnitsFormat AndAlso DirectCast(resource.ResourceFormat, EngineeringUnitsFormat).Units.ID <> Units.EngineeringUnits.None Then
                ObjectUnit.Value = DirectCast(resource.ResourceFormat, EngineeringUnitsFormat).Units.ID
            Else
                ObjectUnit.Value = Units.EngineeringUnits.None
            End If
        End Sub

        ''' <summary>
        ''' Runs the Reset and Assign passes in two separate scopes, each obtained with AcquireNew,
        ''' so the stripped state is committed before the new units, ranges and precisions are
        ''' queued. Each step rechecks ShouldHandleAttributes.
        ''' </summary>
        Private Sub UpdateConfigurationAfterSignalTypeChanged()
            If ShouldHandleAttributes Then
                Using scope = PropertyAttributeBatchUpdateScope.AcquireNew(Me)
                    UpdateSignalUnitsAndRanges(ConfigurationAction.Reset)
                    UpdateSignalPrecisions(ConfigurationAction.Reset)
                End Using
            End If

            If ShouldHandleAttributes Then
                Using scope = PropertyAttributeBatchUpdateScope.AcquireNew(Me)
                    UpdateSignalUnitsAndRanges(ConfigurationAction.Assign)
                    UpdateSignalPrecisions(ConfigurationAction.Assign)
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Always True here. UpdateLookupTable and UpdateConfigurationAfterObjectUnitChanged
        ''' consult it before touching values.
        ''' </summary>
        Protected Function ShouldAutoUpdateProperties() As Boolean
            Return True
        End Function


        ''' <summary>
        ''' Resets output, Default choice, operational state and signal attributes, then assigns
        ''' them again in a second scope. On Assign the signal units come first, then the output
        ''' units, Default provider and operational states.
        ''' </summary>
        Private Sub UpdateConfigurationAfterSignalInterpretationChanged(ByVal oldValue As Object)

            If ShouldHandleAttributes() Then
                Using scope = PropertyAttributeBatchUpdateScope.AcquireNew(Me)
                    UpdateOutputUnitsAndRanges(ConfigurationAction.Reset)
                    UpdateDefaultCustomEnumProvider(ConfigurationAction.Reset)
                    UpdateOperationalStates(ConfigurationAction.Reset)
                    UpdateSignalUnitsAndRanges(ConfigurationAction.Reset)
                    UpdateSignalPrecisions(ConfigurationAction.Reset)
                End Using
            End If

            If ShouldHandleAttributes Then
                Using scope = PropertyAttributeBatchUpdateScope.AcquireNew(Me)
                    UpdateSignalUnitsAndRanges(ConfigurationAction.Assign)
                    UpdateSignalPrecisions(ConfigurationAction.Assign)
                    UpdateOutputUnitsAndRanges(ConfigurationAction.Assign)
                    UpdateDefaultCustomEnumProvider(ConfigurationAction.Assign)
                    UpdateOperationalStates(ConfigurationAction.Assign)
                End Using
            End If

        End Sub

        Private Sub UpdateConfigurationAfterObjectUnitChanged()

            If ShouldAutoUpdateProperties() Then

                Select Case SignalInterpretation.Value
                    Case InputSignalInterpretation.Digital, InputSignalInterpretation.MultiLevel

                End Select

            End If

            ' Only an Assign pass is run here, with no Reset, so the output units and ranges are
            ' overwritten in place for the new ObjectUnit.
            If ShouldHandleAttributes Then
                Using scope = PropertyAttributeBatchUpdateScope.AcquireNew(Me)
                    UpdateOutputUnitsAndRanges(ConfigurationAction.Assign)
                End Using
            End If
        End Sub


        ''' <summary>
        ''' Applies one action to every attribute group inside a single scope.
        ''' UpdateCustomEnumProviders also runs inside UpdateOperationalStates, so the Default
        ''' provider is processed twice per call.
        ''' </summary>
        Private Sub UpdateConfigurationAttributes(ByVal action As ConfigurationAction)

            Using scope = PropertyAttributeBatchUpdateScope.Acquire(Me)
                UpdateOperationalStates(action)
                UpdateOutputUnitsAndRanges(action)
                UpdateSignalUnitsAndRanges(action)
                UpdateSignalPrecisions(action)
                UpdateCustomEnumProviders(action)
            End Using
        End Sub

        ''' <summary>
        ''' Assign sets the Y unit from ObjectUnit. For SetpointOffset, entry 0's Y is limited to
        ''' zero or below and entry 3's Y to zero or above. The table must hold at least four
        ''' entries, or the indexing throws.
        ''' </summary>
        Private Sub UpdateLookupTableYValuesUnitAndRange(ByVal action As ConfigurationAction)
            Using scope = DirectCast(PropertyAttributeBatchUpdateScope.Acquire(Me), PropertyAttributeBatchUpdateScope)
                Select action
                    Case ConfigurationAction.Assign
                        LookupTable.Value.SetYValuesUnit(UnitFromObject)
                        If SignalInterpretation.Value = InputSignalInterpretation.SetpointOffset Then
                            scope.BatchUpdater.QueuePropertyAttributeAddition(LookupTable.Value.Entries.Value(0).YValue, New RangeAttribute(Single.MinValue, 0.0!))
                            scope.BatchUpdater.QueuePropertyAttributeAddition(LookupTable.Value.Entries.Value(3).YValue, New RangeAttribute(0.0!, Single.MaxValue))
                        Else
                            ' Removes whatever RangeAttribute entries 0 and 3 carry, so switching
                            ' away from SetpointOffset lifts the sign limits.
                            scope.BatchUpdater.QueuePropertyAttributeRemoval(LookupTable.Value.Entries.Value(0).YValue, LookupTable.Value.Entries.Value(0).YValue.GetAttribute(Of RangeAttribute))
                            scope.BatchUpdater.QueuePropertyAttributeRemoval(LookupTable.Value.Entries.Value(3).YValue, LookupTable.Value.Entries.Value(3).YValue.GetAttribute(Of RangeAttribute))
                        End If
                    Case Else

                        ' Reset clears the Y unit and the two sign limits, the same removals as
                        ' the non-setpoint Assign branch.
                        LookupTable.Value.SetYValuesUnit(Nothing)
                        scope.BatchUpdater.QueuePropertyAttributeRemoval(LookupTable.Value.Entries.Value(0).YValue, LookupTable.Value.Entries.Value(0).YValue.GetAttribute(Of RangeAttribute))
                        scope.BatchUpdater.QueuePropertyAttributeRemoval(LookupTable.Value.Entries.Value(3).YValue, LookupTable.Value.Entries.Value(3).YValue.GetAttribute(Of RangeAttribute))

                End Select
            End Using
        End Sub

        ''' <summary>
        ''' Spreads the format's states evenly across the signal range. With Voltage0To10Volts and 5
        ''' states, the X values are 0, 2.5, 5, 7.5 and 10 and the Y values are 1 to 5, and the
        ''' remaining entries are zeroed.
        ''' </summary>
        Private Sub AssignMultiLevelTableValues()
            Dim max As Double = MaximumValueForSignalType
            Dim statesCount As Integer = ShortStackEnumHelper.GetStatesFromFormat(ModelResource.ResourceFormat, ViewModelManager.Project).Count
            ' With one state or none there is no spacing to compute, since the divisor statesCount
            ' - 1 would be 0, so the whole table is reset instead.
            If statesCount > MaximumLookupTableEntries Then statesCount = MaximumLookupTableEntries
            If statesCount > 1 Then
                For i As Integer = 0 To statesCount - 1
                    ' The dividend is converted to Double, so the position fraction i /
                    ' (statesCount - 1) is exact before it is scaled by the signal maximum.
                    LookupTable.Value.Entries.Value(i).SetValues(CDbl(i) / (statesCount - 1) * max, i + 1)
                Next
                For i As Integer = statesCount To LookupTable.Value.Entries.Value.Count - 1
                    LookupTable.Value.Entries.Value(i).SetValues(0.0, 0.0)
                Next
            Else
                LookupTable.Value.ResetValues()
            End If
        End Sub

        ''' <summary>
        ''' Groups the output side: offset, minimum, maximum, Default, network variable visibility,
        ''' lookup Y values and alarms, all under one action and one scope.
        ''' </summary>
        Private Sub UpdateOutputUnitsAndRanges(ByVal action As ConfigurationAction)
            Using scope = PropertyAttributeBatchUpdateScope.Acquire(Me)
                UpdateOffsetUnit(action)
                UpdateMinimumUnitAndRange(action)
                UpdateMaximumUnitAndRange(action)
                UpdateDefaultUnit(action)
                UpdateLonWorkProperties(action)
                UpdateLookupTableYValuesUnitAndRange(action)
                UpdateAlarmUnitAndRange(action)
            End Using
        End Sub

        ''' <summary>
        ''' On Assign with Thermistor, an absolute temperature unit becomes its delta unit because
        ''' the offset is a difference. For example, DegreesCelsius gives DeltaDegreesCelsius. Any
        ''' other case uses ObjectUnit, and Reset clears the unit.
        ''' </summary>
        Private Sub UpdateOffsetUnit(ByVal action As ConfigurationAction)
            Select Case action
                Case ConfigurationAction.Assign
                    Select Case SignalInterpretation.Value
                        Case InputSignalInterpretation.Thermistor
                            If ObjectUnit.Value = EngineeringUnits.DegreesCelsius Then
                                Offset.SetBaseUnits(Units.UnitsManager.GetUnit(EngineeringUnits.DeltaDegreesCelsius))
                            ElseIf ObjectUnit.Value = EngineeringUnits.DegreesFahrenheit Then
                                Offset.SetBaseUnits(Units.UnitsManager.GetUnit(EngineeringUnits.DeltaDegreesFahrenheit))
                            ElseIf ObjectUnit.Value = EngineeringUnits.DegreesKelvin Then
                                Offset.SetBaseUnits(Units.UnitsManager.GetUnit(EngineeringUnits.DeltaDegreesKelvin))
                            Else
                                Offset.SetBaseUnits(UnitFromObject)
                            End If
                        Case Else
                            Offset.SetBaseUnits(UnitFromObject)
                    End Select
                Case Else
                    Offset.SetBaseUnits(Nothing)
            End Select
        End Sub

        ''' <summary>
        ''' On Assign, the unit comes from ObjectUnit. For SetpointOffset the range is capped at
        ''' zero or below; otherwise any range is removed. Reset clears both.
        ''' </summary>
        Private Sub UpdateMinimumUnitAndRange(ByVal action As ConfigurationAction)
            Using scope = DirectCast(PropertyAttributeBatchUpdateScope.Acquire(Me), PropertyAttributeBatchUpdateScope)
                Select Case action
                    Case ConfigurationAction.Assign
                        Minimum.SetBaseUnits(UnitFromObject)
                        If SignalInterpretation.Value = InputSignalInterpretation.SetpointOffset Then
                            scope.BatchUpdater.QueuePropertyAttributeAddition(Minimum, New RangeAttribute(Single.MinValue, 0.0!))
                        Else
                            scope.BatchUpdater.QueuePropertyAttributeRemoval(Minimum, Minimum.GetAttribute(Of RangeAttribute))
                        End If
                    Case Else
                        Minimum.SetBaseUnits(Nothing)
                        scope.BatchUpdater.QueuePropertyAttributeRemoval(Minimum, Minimum.GetAttribute(Of RangeAttribute))
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' Counterpart of the Minimum helper. For SetpointOffset the range is zero up to
        ''' Single.MaxValue.
        ''' </summary>
        Private Sub UpdateMaximumUnitAndRange(ByVal action As ConfigurationAction)
            Using scope = DirectCast(PropertyAttributeBatchUpdateScope.Acquire(Me), PropertyAttributeBatchUpdateScope)
                Select Case action
                    Case ConfigurationAction.Assign
                        Maximum.SetBaseUnits(UnitFromObject)
                        If SignalInterpretation.Value = InputSignalInterpretation.SetpointOffset Then
                            scope.BatchUpdater.QueuePropertyAttributeAddition(Maximum, New RangeAttribute(0.0!, Single.MaxValue))
                        Else
                            scope.BatchUpdater.QueuePropertyAttributeRemoval(Maximum, Maximum.GetAttribute(Of RangeAttribute))
                        End If
                    Case Else
                        Maximum.SetBaseUnits(Nothing)
                        scope.BatchUpdater.QueuePropertyAttributeRemoval(Maximum, Maximum.GetAttribute(Of RangeAttribute))
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' The Cov properties and the type name are operational only under Assign with a nonzero
        ''' interpretation value. CovIncrement is additionally off for Digital. These attributes are
        ''' added directly, not queued on a batch scope.
        ''' </summary>
        Private Sub UpdateLonWorkProperties(ByVal action As ConfigurationAction)
            Dim propsVisibility As Boolean = SignalInterpretation.Value <> 0 AndAlso
                                            action = ConfigurationAction.Assign

            If Properties.Contains("CovIncrement") Then
                Properties("CovIncrement").AddAttribute(New OperationalAttribute(propsVisibility AndAlso SignalInterpretation.Value <> InputSignalInterpretation.Digital))
            End If
            If Properties.Contains("CovPeriod") Then
                Properties("CovPeriod").AddAttribute(New OperationalAttribute(propsVisibility))
            End If
            If Properties.Contains("CovMinSendTime") Then
                Properties("CovMinSendTime").AddAttribute(New OperationalAttribute(propsVisibility))
            End If

            NetworkVariableTypeName.AddAttribute(New OperationalAttribute(propsVisibility))
        End Sub

        ''' <summary>
        ''' Digital and MultiLevel defaults are chosen from enumeration states, so they carry no
        ''' unit. Other interpretations use ObjectUnit, and Reset clears it.
        ''' </summary>
        Private Sub UpdateDefaultUnit(ByVal action As ConfigurationAction)

            Select Case action
                Case ConfigurationAction.Assign
                    Select Case SignalInterpretation.Value
                        Case InputSignalInterpretation.MultiLevel, InputSignalInterpretation.Digital
                            [Default].SetBaseUnits(Nothing)
                        Case Else
                            [Default].SetBaseUnits(UnitFromObject)
                    End Select
                Case Else
                    [Default].SetBaseUnits(Nothing)
            End Select

            ' Network variable visibility is recomputed here as well as in
            ' UpdateOutputUnitsAndRanges, so a Default unit change on its own still leaves those
            ' properties consistent.
            UpdateLonWorkProperties(action)

        End Sub

        Private Sub UpdateAlarmUnitAndRange(ByVal action As ConfigurationAction)
        End Sub

        ''' <summary>
        ''' Groups the signal side: offset, low and high limits, and lookup X values. All of them
        ''' use the signal type's unit and maximum.
        ''' </summary>
        Private Sub UpdateSignalUnitsAndRanges(ByVal action As ConfigurationAction)
            Using scope = PropertyAttributeBatchUpdateScope.Acquire(Me)
                UpdateSignalOffsetUnitAndRange(action)
                UpdateSignalLowLimitUnitAndRange(action)
                UpdateSignalHighLimitUnitAndRange(action)
                UpdateLookupTableXValuesUnitAndRange(action)
            End Using
        End Sub

        ''' <summary>
        ''' On Assign the range is symmetric around zero. For example, Resistance gives -350000 to
        ''' 350000 ohms. Reset clears the unit and removes the range.
        ''' </summary>
        Private Sub UpdateSignalOffsetUnitAndRange(ByVal action As ConfigurationAction)
            Using scope = DirectCast(PropertyAttributeBatchUpdateScope.Acquire(Me), PropertyAttributeBatchUpdateScope)
                Select Case action
                    Case ConfigurationAction.Assign
                        SignalOffset.SetBaseUnits(UnitForSignalType)
                        scope.BatchUpdater.QueuePropertyAttributeAddition(SignalOffset, New RangeAttribute(-MaximumValueForSignalType, MaximumValueForSignalType))
                    Case Else
                        SignalOffset.SetBaseUnits(Nothing)
                        scope.BatchUpdater.QueuePropertyAttributeRemoval(SignalOffset, SignalOffset.GetAttribute(Of RangeAttribute))
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' Limits cannot be negative, so the range is 0 to the signal maximum, for example 0..20
        ''' for Current0To20Milliamps.
        ''' </summary>
        Private Sub UpdateSignalLowLimitUnitAndRange(ByVal action As ConfigurationAction)
            Using scope = DirectCast(PropertyAttributeBatchUpdateScope.Acquire(Me), PropertyAttributeBatchUpdateScope)
                Select Case action
                    Case ConfigurationAction.Assign
                        SignalLowLimit.SetBaseUnits(UnitForSignalType)
                        scope.BatchUpdater.QueuePropertyAttributeAddition(SignalLowLimit, New RangeAttribute(0.0!, MaximumValueForSignalType))
                    Case Else
                        SignalLowLimit.SetBaseUnits(Nothing)
                        scope.BatchUpdater.QueuePropertyAttributeRemoval(SignalLowLimit, SignalLowLimit.GetAttribute(Of RangeAttribute))
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' Same unit and 0..maximum range as the low limit.
        ''' </summary>
        Private Sub UpdateSignalHighLimitUnitAndRange(ByVal action As ConfigurationAction)
            Using scope = DirectCast(PropertyAttributeBatchUpdateScope.Acquire(Me), PropertyAttributeBatchUpdateScope)
                Select Case action
                    Case ConfigurationAction.Assign
                        SignalHighLimit.SetBaseUnits(UnitForSignalType)
                        scope.BatchUpdater.QueuePropertyAttributeAddition(SignalHighLimit, New RangeAttribute(0.0!, MaximumValueForSignalType))
                    Case Else
                        SignalHighLimit.SetBaseUnits(Nothing)
                        scope.BatchUpdater.QueuePropertyAttributeRemoval(SignalHighLimit, SignalHighLimit.GetAttribute(Of RangeAttribute))
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' Every entry's X value gets a 0..maximum range on Assign and has it removed on Reset. The
        ''' unit of the X values is not changed here.
        ''' </summary>
        Private Sub UpdateLookupTableXValuesUnitAndRange(ByVal action As ConfigurationAction)
            Using scope = DirectCast(PropertyAttributeBatchUpdateScope.Acquire(Me), PropertyAttributeBatchUpdateScope)
                For Each entry In LookupTable.Value.Entries.Value
                    Select Case action
                        Case ConfigurationAction.Assign
                            scope.BatchUpdater.QueuePropertyAttributeAddition(entry.XValue, New RangeAttribute(0.0!, MaximumValueForSignalType))
                        Case Else
                            scope.BatchUpdater.QueuePropertyAttributeRemoval(entry.XValue, entry.XValue.GetAttribute(Of RangeAttribute))
                    End Select
                Next
            End Using
        End Sub

        ''' <summary>
        ''' Acquires one outer scope so that the nested Acquire calls in each helper add to the same
        ''' batch of queued attribute changes.
        ''' </summary>
        Private Sub UpdateOperationalStates(ByVal action As ConfigurationAction)
            Using DirectCast(PropertyAttributeBatchUpdateScope.Acquire(Me), PropertyAttributeBatchUpdateScope)
                UpdateLonWorksOperationalState(action)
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
                UpdateGenerateTrendLogOperationalState(action)
                UpdateCustomEnumProviders(action)
            End Using
        End Sub
        ''' <summary>
        ''' Assign makes the network objects operational for any nonzero interpretation. Reset uses
        ''' the explicit NotOperational state instead of a plain False.
        ''' </summary>
        Private Sub UpdateLonWorksOperationalState(ByVal action As ConfigurationAction)
            Dim attr As OperationalAttribute
            Select Case action
                Case ConfigurationAction.Assign
                    attr = New OperationalAttribute(SignalInterpretation.Value <> 0)
                Case Else
                    attr = New OperationalAttribute(False, PropertyOperationState.NotOperational)
            End Select
            SetAttributeToLonWorksObjects(attr)
        End Sub

        ''' <summary>
        ''' The signal type is selectable only for Linear, TransTable and MultiLevel. Because
        ''' enabled is passed as True, the resulting attribute is a plain
        ''' OperationalAttribute(visible).
        ''' </summary>
        Private Sub UpdateSignalTypeOperationalState(ByVal action As ConfigurationAction)
            Using scope = DirectCast(PropertyAttributeBatchUpdateScope.Acquire(Me), PropertyAttributeBatchUpdateScope)
                Dim visible As Boolean = (action = ConfigurationAction.Assign)
                If visible Then
                    Select Case SignalInterpretation.Value
                        Case InputSignalInterpretation.Linear,
                        InputSignalInterpretation.TransTable,
                        InputSignalInterpretation.MultiLevel
                            '-- keep visible
                        Case InputSignalInterpretation.Digital
                            visible = False
                        Case Else
                            visible = False
                    End Select
                End If

                scope.BatchUpdater.QueuePropertyAttributeAddition(SignalType, CreatePropertyOperationalAttirbute(True, visible))
            End Using
        End Sub

        ''' <summary>
        ''' Reverse action applies only to Digital inputs. All other interpretations, and every
        ''' Reset, give a non-operational attribute.
        ''' </summary>
        Private Sub UpdateReverseActionOperationalState(ByVal action As ConfigurationAction)
            Using scope = DirectCast(PropertyAttributeBatchUpdateScope.Acquire(Me), PropertyAttributeBatchUpdateScope)
                Dim operational As Boolean = (action = ConfigurationAction.Assign)
                If operational Then
                    Select Case SignalInterpretation.Value
                        Case InputSignalInterpretation.Digital
                            '-- keep visible
                        Case Else
                            operational = False
                    End Select
                End If
                scope.BatchUpdater.QueuePropertyAttributeAddition(ReverseAction, New OperationalAttribute(operational))
            End Using
        End Sub

        ''' <summary>
        ''' Filtering is offered for the analogue-style Linear, TransTable and Thermistor
        ''' interpretations only.
        ''' </summary>
        Private Sub UpdateUseFilterOperationalState(ByVal action As ConfigurationAction)
            Using scope = DirectCast(PropertyAttributeBatchUpdateScope.Acquire(Me), PropertyAttributeBatchUpdateScope)
                Dim operational As Boolean = (action = ConfigurationAction.Assign)
                If operational Then
                    Select Case SignalInterpretation.Value
                        Case InputSignalInterpretation.Linear,
                        InputSignalInterpretation.TransTable,
                        InputSignalInterpretation.Thermistor
                            '-- keep visible
                        Case InputSignalInterpretation.Digital
                            operational = False
                        Case Else
                            operational = False
                    End Select
                End If
                scope.BatchUpdater.QueuePropertyAttributeAddition(UseFilter, New OperationalAttribute(operational))
            End Using
        End Sub

        ''' <summary>
        ''' Override is offered only for TransTable and Thermistor.
        ''' </summary>
        Private Sub UpdateUseOverrideOperationalState(ByVal action As ConfigurationAction)
            Using scope = DirectCast(PropertyAttributeBatchUpdateScope.Acquire(Me), PropertyAttributeBatchUpdateScope)
                Dim operational As Boolean = (action = ConfigurationAction.Assign)
                If operational Then
                    Select Case SignalInterpretation.Value
                        Case InputSignalInterpretation.TransTable,
                        InputSignalInterpretation.Thermistor
                            '-- keep visible
                        Case Else
                            operational = False
                    End Select
                End If
                scope.BatchUpdater.QueuePropertyAttributeAddition(UseOverride, New OperationalAttribute(operational))
            End Using
        End Sub
        ''' <summary>
        ''' Out-of-range checking is offered for Linear, TransTable, Thermistor and SetpointOffset;
        ''' Digital and all others hide it.
        ''' </summary>
        Private Sub UpdateCheckOutOfRangeOperationalState(ByVal action As ConfigurationAction)
            Using scope = DirectCast(PropertyAttributeBatchUpdateScope.Acquire(Me), PropertyAttributeBatchUpdateScope)
                Dim operational As Boolean = (action = ConfigurationAction.Assign)
                If operational Then
                    Select Case SignalInterpretation.Value
                        Case InputSignalInterpretation.Linear,
                        InputSignalInterpretation.TransTable,
                        InputSignalInterpretation.Thermistor,
                        InputSignalInterpretation.SetpointOffset
                            '-- keep visible
                        Case InputSignalInterpretation.Digital
                            operational = False
                        Case Else
                            operational = False
                    End Select
                End If
                scope.BatchUpdater.QueuePropertyAttributeAddition(CheckOutOfRange, New OperationalAttribute(operational))
            End Using
        End Sub

        ''' <summary>
        ''' Signal fault checking is offered for Linear, TransTable, MultiLevel and SetpointOffset,
        ''' but not for Thermistor or Digital.
        ''' </summary>
        Private Sub UpdateCheckSignalFaultOperationalState(ByVal action As ConfigurationAction)
            Using scope = DirectCast(PropertyAttributeBatchUpdateScope.Acquire(Me), PropertyAttributeBatchUpdateScope)
                Dim operational As Boolean = (action = ConfigurationAction.Assign)
                If operational Then
                    Select Case SignalInterpretation.Value
                        Case InputSignalInterpretation.Linear,
                        InputSignalInterpretation.TransTable,
                        InputSignalInterpretation.MultiLevel,
                        InputSignalInterpretation.SetpointOffset
                            '-- keep visible
                        Case InputSignalInterpretation.Digital
                            operational = False
                        Case InputSignalInterpretation.Thermistor
                            operational = False
                        Case Else
                            operational = False
                    End Select
                End If
                scope.BatchUpdater.QueuePropertyAttributeAddition(CheckSignalFault, New OperationalAttribute(operational))
            End Using
        End Sub

        ''' <summary>
        ''' The smooth curve option exists only for TransTable, the interpretation that uses the
        ''' lookup table curve.
        ''' </summary>
        Private Sub UpdateUseBezierInterpolationOperationalState(ByVal action As ConfigurationAction)
            Using scope = DirectCast(PropertyAttributeBatchUpdateScope.Acquire(Me), PropertyAttributeBatchUpdateScope)
                Dim operational As Boolean = (action = ConfigurationAction.Assign)
                If operational Then
                    Select Case SignalInterpretation.Value
                        Case InputSignalInterpretation.TransTable
                            '-- keep visible
                        Case Else
                            operational = False
                    End Select
                End If
                scope.BatchUpdater.QueuePropertyAttributeAddition(UseBezierInterpolation, New OperationalAttribute(operational))
            End Using
        End Sub

        ''' <summary>
        ''' The signal offset is offered only for TransTable and Thermistor.
        ''' </summary>
        Private Sub UpdateSignalOffsetOperationalState(ByVal action As ConfigurationAction)
            Using scope = DirectCast(PropertyAttributeBatchUpdateScope.Acquire(Me), PropertyAttributeBatchUpdateScope)
                Dim operational As Boolean = (action = ConfigurationAction.Assign)
                If operational Then
                    Select Case SignalInterpretation.Value
                        Case InputSignalInterpretation.TransTable,
                        InputSignalInterpretation.Thermistor
                            '-- keep visible
                        Case Else
                            operational = False
                    End Select
                End If
                scope.BatchUpdater.QueuePropertyAttributeAddition(SignalOffset, New OperationalAttribute(operational))
            End Using
        End Sub

        ''' <summary>
        ''' Visible for the same interpretations as CheckSignalFault. When visible but
        ''' CheckSignalFault is False, both limits show as NotOperational rather than hidden.
        ''' </summary>
        Private Sub UpdateSignalLimitOperationalState(ByVal action As ConfigurationAction)
            Using scope = DirectCast(PropertyAttributeBatchUpdateScope.Acquire(Me), PropertyAttributeBatchUpdateScope)
                Dim operational As Boolean = (action = ConfigurationAction.Assign)
                If operational Then
                    Select Case SignalInterpretation.Value
                        Case InputSignalInterpretation.Linear,
                        InputSignalInterpretation.TransTable,
                        InputSignalInterpretation.MultiLevel,
                        InputSignalInterpretation.SetpointOffset
                            '-- keep visible
                        Case InputSignalInterpretation.Digital
                            operational = False
                        Case InputSignalInterpretation.Thermistor
                            operational = False
                        Case Else
                            operational = False
                    End Select
                End If
                scope.BatchUpdater.QueuePropertyAttributeAddition(SignalLowLimit, CreatePropertyOperationalAttirbute(CheckSignalFault.Value, operational))
                scope.BatchUpdater.QueuePropertyAttributeAddition(SignalHighLimit, CreatePropertyOperationalAttirbute(CheckSignalFault.Value, operational))
            End Using
        End Sub

        ''' <summary>
        ''' For visible True and enabled False, returns OperationalAttribute(False, NotOperational).
        ''' For visible True and enabled True, returns OperationalAttribute(True). For visible
        ''' False, returns OperationalAttribute(False) whatever enabled is.
        ''' </summary>
        Private Function CreatePropertyOperationalAttirbute(enabled As Boolean, visible As Boolean) As Attribute
            If visible Then
                If Not enabled Then
                    Return New OperationalAttribute(False, PropertyOperationState.NotOperational)
                Else
                    Return New OperationalAttribute(visible)
                End If
            Else
                Return New OperationalAttribute(visible)
            End If
        End Function
        ''' <summary>
        ''' The output offset follows the same interpretation set as the signal offset, TransTable
        ''' and Thermistor.
        ''' </summary>
        Private Sub UpdateOffsetOperationalState(ByVal action As ConfigurationAction)
            Using scope = DirectCast(PropertyAttributeBatchUpdateScope.Acquire(Me), PropertyAttributeBatchUpdateScope)
                Dim operational As Boolean = (action = ConfigurationAction.Assign)
                If operational Then
                    Select Case SignalInterpretation.Value
                        Case InputSignalInterpretation.TransTable,
                            InputSignalInterpretation.Thermistor
                            '-- keep visible
                        Case Else
                            operational = False
                    End Select
                End If
                scope.BatchUpdater.QueuePropertyAttributeAddition(Me.Offset, New OperationalAttribute(operational))
            End Using
        End Sub
        ''' <summary>
        ''' Outside Pulse, Minimum and Maximum are out-of-range limits enabled by CheckOutOfRange.
        ''' Under Pulse, the switch sets operational False, but the Pulse branch below makes both
        ''' operational again and relabels them as increments.
        ''' </summary>
        Private Sub UpdateMinimumMaximumOperationalState(ByVal action As ConfigurationAction)
            Using scope = DirectCast(PropertyAttributeBatchUpdateScope.Acquire(Me), PropertyAttributeBatchUpdateScope)
                Dim operational As Boolean = (action = ConfigurationAction.Assign)
                Dim showAsPulse As Boolean = False
                If operational Then
                    Select Case SignalInterpretation.Value
                        Case InputSignalInterpretation.Linear,
                    InputSignalInterpretation.TransTable,
                    InputSignalInterpretation.Thermistor,
                    InputSignalInterpretation.SetpointOffset
                        '-- keep visible
                        Case InputSignalInterpretation.Digital
                            operational = False
                        Case InputSignalInterpretation.MultiLevel
                            operational = False
                        Case Else
                            operational = False
                    End Select
                    ' Evaluated only under Assign, so a Reset always takes the non-pulse branch
                    ' and restores the standard category and labels.
                    showAsPulse = SignalInterpretation.Value = InputSignalInterpretation.Pulse
                End If
                If showAsPulse Then
                    Dim fastPulseSupported = False
                    Dim features As HardwareInputFeatures
                    ' If the hardware features cannot be read, fast pulse support stays False and
                    ' FastPulseActive remains non-operational.
                    If DirectCast(ModelResource, ShortStackHardwareInputResource).TryGetHardwareInputFeatures(features) Then
                        fastPulseSupported = (features And HardwareInputFeatures.FastPulse) = HardwareInputFeatures.FastPulse
                    End If

                    scope.BatchUpdater.QueuePropertyAttributesAddition(Minimum,
                                                                       {New OperationalAttribute(True),
                                                                        New CategoryAttribute("Configuration"),
                                                                        New DisplayNameAttribute("Falling increment")})
                    scope.BatchUpdater.QueuePropertyAttributesAddition(Maximum,
                                                                       {New OperationalAttribute(True),
                                                                        New CategoryAttribute("Configuration"),
                                                                        New DisplayNameAttribute("Rising increment")})
                    scope.BatchUpdater.QueuePropertyAttributeAddition(FastPulseActive, New OperationalAttribute(fastPulseSupported))
                Else
                    ' The category and display name are restored on every non-pulse pass, which
                    ' undoes the pulse relabelling after the interpretation changes.
                    scope.BatchUpdater.QueuePropertyAttributesAddition(Minimum,
                                                                       {CreatePropertyOperationalAttirbute(CheckOutOfRange.Value, operational),
                                                                        New CategoryAttribute("Out Of Range Management"),
                                                                        New DisplayNameAttribute("Minimum")})
                    scope.BatchUpdater.QueuePropertyAttributesAddition(Maximum,
                                                                       {CreatePropertyOperationalAttirbute(CheckOutOfRange.Value, operational),
                                                                        New CategoryAttribute("Out Of Range Management"),
                                                                        New DisplayNameAttribute("Maximum")})
                    scope.BatchUpdater.QueuePropertyAttributeAddition(FastPulseActive, New OperationalAttribute(False))
                End If
            End Using
        End Sub
        ''' <summary>
        ''' Every interpretation listed has a Default. For example, Pulse is not in the list, so
        ''' Default becomes non-operational under Assign with Pulse, as it does on any Reset.
        ''' </summary>
        Private Sub UpdateDefaultOperationalState(ByVal action As ConfigurationAction)
            Using scope = DirectCast(PropertyAttributeBatchUpdateScope.Acquire(Me), PropertyAttributeBatchUpdateScope)
                Select Case action
                    Case ConfigurationAction.Assign
                        Dim defaultValueAvailable As New List(Of InputSignalInterpretation)
                        defaultValueAvailable.Add(InputSignalInterpretation.Digital)
                        defaultValueAvailable.Add(InputSignalInterpretation.Linear)
                        defaultValueAvailable.Add(InputSignalInterpretation.MultiLevel)
                        defaultValueAvailable.Add(InputSignalInterpretation.Thermistor)
                        defaultValueAvailable.Add(InputSignalInterpretation.SetpointOffset)
                        defaultValueAvailable.Add(InputSignalInterpretation.TransTable)
                        scope.BatchUpdater.QueuePropertyAttributeAddition([Default], New OperationalAttribute(defaultValueAvailable.Contains(SignalInterpretation.Value)))
                    Case Else
                        scope.BatchUpdater.QueuePropertyAttributeAddition([Default], New OperationalAttribute(False))
                End Select
            End Using
        End Sub
        Private Sub UpdateLookupTableOperationalState(ByVal action As ConfigurationAction)
            Using DirectCast(PropertyAttributeBatchUpdateScope.Acquire(Me), PropertyAttributeBatchUpdateScope)
                Select Case action
                    Case ConfigurationAction.Assign
                        Select Case SignalInterpretation.Value
                            Case InputSignalInterpretation.MultiLevel
                                Dim EnumLenght As Integer = (ShortStackEnumHelper.GetStatesFromFormat(ModelResource.ResourceFormat, ViewModelManager.Project)).Count        'get the enum lenght
                            Case InputSignalInterpretation.Linear,
                             InputSignalInterpretation.TransTable,
                             InputSignalInterpretation.Digital,
                             InputSignalInterpretation.Thermistor,
                             InputSignalInterpretation.SetpointOffset,
                             InputSignalInterpretation.Pulse
                                ' Keep visible
                        End Select

                        Select Case SignalInterpretation.Value
                            Case InputSignalInterpretation.MultiLevel

                            Case Else

                        End Select

                End Select
            End Using
        End Sub

        ''' <summary>
        ''' The thermistor type is offered only for the Thermistor interpretation.
        ''' </summary>
        Private Sub UpdateThermistorTypeOperationalState(ByVal action As ConfigurationAction)
            Using scope = DirectCast(PropertyAttributeBatchUpdateScope.Acquire(Me), PropertyAttributeBatchUpdateScope)
                Dim operational As Boolean = (action = ConfigurationAction.Assign)
                If operational Then
                    Select Case SignalInterpretation.Value
                        Case InputSignalInterpretation.Thermistor
                            '-- keep visible
                        Case Else
                            operational = False
                    End Select
                End If
                scope.BatchUpdater.QueuePropertyAttributeAddition(ThermistorType, New OperationalAttribute(operational))
            End Using
        End Sub

        Private Sub UpdateAlarmOperationalState(ByVal action As ConfigurationAction)
        End Sub

        Private Sub UpdateGenerateTrendLogOperationalState(ByVal action As ConfigurationAction)
        End Sub

        ''' <summary>
        ''' Default is the only property whose enum provider depends on the interpretation, so this
        ''' delegates straight to its helper.
        ''' </summary>
        Private Sub UpdateCustomEnumProviders(ByVal action As ConfigurationAction)
            UpdateDefaultCustomEnumProvider(action)
        End Sub

        ''' <summary>
        ''' First queues removal of every interpretation-specific Default provider, then adds the
        ''' one for Digital or MultiLevel on Assign. Other CustomEnumProviderAttribute instances on
        ''' Default are left in place.
        ''' </summary>
        Private Sub UpdateDefaultCustomEnumProvider(ByVal action As ConfigurationAction)
            Using scope = DirectCast(PropertyAttributeBatchUpdateScope.Acquire(Me), PropertyAttributeBatchUpdateScope)
                Dim attributes = [Default].GetAttributes(Of CustomEnumProviderAttribute)(False)
                For Each attribute In attributes
                    ' The prefix matches both the Digital and the MultiLevel provider names, so
                    ' whichever one was active is removed.
                    If attribute.MethodName.StartsWith("OnQueryDefaultValueMembersFor") Then
                        scope.BatchUpdater.QueuePropertyAttributeRemoval([Default], attribute)
                    End If
                Next
                Select Case action
                    Case ConfigurationAction.Assign
                        Select Case SignalInterpretation.Value
                            Case InputSignalInterpretation.Digital
                                scope.BatchUpdater.QueuePropertyAttributeAddition([Default], New CustomEnumProviderAttribute("OnQueryDefaultValueMembersForDigital", False, True))
                            Case InputSignalInterpretation.MultiLevel
                                scope.BatchUpdater.QueuePropertyAttributeAddition([Default], New CustomEnumProviderAttribute("OnQueryDefaultValueMembersForMultiLevel", False, False))
                        End Select

                End Select
            End Using
        End Sub

        ''' <summary>
        ''' Groups the precision helpers for the signal side, mirroring UpdateSignalUnitsAndRanges.
        ''' </summary>
        Private Sub UpdateSignalPrecisions(ByVal action As ConfigurationAction)
            Using scope = PropertyAttributeBatchUpdateScope.Acquire(Me)
                UpdateSignalOffsetPrecision(action)
                UpdateSignalLowLimitPrecision(action)
                UpdateSignalHighLimitPrecision(action)
                UpdateLookupTableXValuesPrecision(action)
            End Using
        End Sub

        ''' <summary>
        ''' Assign adds the signal type's precision, and Reset removes whatever
        ''' NumericPrecisionAttribute is present. For example, Resistance gives precision 4.
        ''' </summary>
        Private Sub UpdateSignalOffsetPrecision(ByVal action As ConfigurationAction)
            Using scope = DirectCast(PropertyAttributeBatchUpdateScope.Acquire(Me), PropertyAttributeBatchUpdateScope)
                Select Case action
                    Case ConfigurationAction.Assign
                        scope.BatchUpdater.QueuePropertyAttributeAddition(SignalOffset, New NumericPrecisionAttribute(NumericPrecisionForSignalType))
                    Case Else
                        scope.BatchUpdater.QueuePropertyAttributeRemoval(SignalOffset, SignalOffset.GetAttribute(Of NumericPrecisionAttribute))
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' Same precision rule as the signal offset, applied to the low limit.
        ''' </summary>
        Private Sub UpdateSignalLowLimitPrecision(ByVal action As ConfigurationAction)
            Using scope = DirectCast(PropertyAttributeBatchUpdateScope.Acquire(Me), PropertyAttributeBatchUpdateScope)
                Select Case action
                    Case ConfigurationAction.Assign
                        scope.BatchUpdater.QueuePropertyAttributeAddition(SignalLowLimit, New NumericPrecisionAttribute(NumericPrecisionForSignalType))
                    Case Else
                        scope.BatchUpdater.QueuePropertyAttributeRemoval(SignalLowLimit, SignalLowLimit.GetAttribute(Of NumericPrecisionAttribute))
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' Same precision rule, applied to the high limit.
        ''' </summary>
        Private Sub UpdateSignalHighLimitPrecision(ByVal action As ConfigurationAction)
            Using scope = DirectCast(PropertyAttributeBatchUpdateScope.Acquire(Me), PropertyAttributeBatchUpdateScope)
                Select Case action
                    Case ConfigurationAction.Assign
                        scope.BatchUpdater.QueuePropertyAttributeAddition(SignalHighLimit, New NumericPrecisionAttribute(NumericPrecisionForSignalType))
                    Case Else
                        scope.BatchUpdater.QueuePropertyAttributeRemoval(SignalHighLimit, SignalHighLimit.GetAttribute(Of NumericPrecisionAttribute))
                End Select
            End Using
        End Sub

        Private Sub UpdateLookupTableXValuesPrecision(ByVal action As ConfigurationAction)
            Using DirectCast(PropertyAttributeBatchUpdateScope.Acquire(Me), PropertyAttributeBatchUpdateScope)
            End Using
        End Sub

        ''' <summary>
        ''' Sets how the format's members are looked up. MultiLevel uses ByMemberNumber; for an
        ''' EnumFormat, Digital uses ByMemberIndex. Any other case uses ByMemberValue, and formats
        ''' other than Boolean or Enum are left untouched.
        ''' </summary>
        Private Sub AssignResourceFormatLookupMethod()
            Select Case True
                Case TypeOf ModelResource.ResourceFormat Is BooleanFormat
                    Dim lookupMethod As Gpl.Model.CustomEnumerations.EnumLookupMethod = Gpl.Model.CustomEnumerations.EnumLookupMethod.ByMemberValue
                    If SignalInterpretation.Value = InputSignalInterpretation.MultiLevel Then
                        lookupMethod = Gpl.Model.CustomEnumerations.EnumLookupMethod.ByMemberNumber
                    End If
                    DirectCast(ModelResource.ResourceFormat, BooleanFormat).LookupMethod = lookupMethod
                Case TypeOf ModelResource.ResourceFormat Is EnumFormat
                    Dim lookupMethod As Gpl.Model.CustomEnumerations.EnumLookupMethod = Gpl.Model.CustomEnumerations.EnumLookupMethod.ByMemberValue
                    If SignalInterpretation.Value = InputSignalInterpretation.MultiLevel Then
                        lookupMethod = Gpl.Model.CustomEnumerations.EnumLookupMethod.ByMemberNumber
                    End If
                    ' This check comes after the MultiLevel one, and the two interpretations
                    ' exclude each other, so the order does not change the result.
                    If SignalInterpretation.Value = InputSignalInterpretation.Digital Then
                        lookupMethod = Gpl.Model.CustomEnumerations.EnumLookupMethod.ByMemberIndex
                    End If
                    DirectCast(ModelResource.ResourceFormat, EnumFormat).LookupMethod = lookupMethod
            End Select
        End Sub

        ''' <summary>
        ''' Lists only thermistors whose requirements the device platform supports, keyed by ID with
        ''' the name as display text.
        ''' </summary>
        Private Function OnQueryThermistorTypeMembers(ByVal prop As ObjectProperty) As List(Of PropertyEnumMember)
            Dim members As New List(Of PropertyEnumMember)
            For Each thermistorInfo In ThermistorManager.Thermistors
                If Me.ModelResource.DevicePlatform.SupportsRequirements(thermistorInfo.Requirements) Then
                    members.Add(New PropertyEnumMember(thermistorInfo.ID, thermistorInfo.Name))
                End If
            Next
            Return members
        End Function

        ''' <summary>
        ''' The last argument differs between the Digital and MultiLevel providers: True here, False
        ''' for MultiLevel.
        ''' </summary>
        Private Function OnQueryDefaultValueMembersForDigital(ByVal prop As ObjectProperty) As List(Of PropertyEnumMember)
            Return ShortStackEnumHelper.GetResourceFormatPropertyEnumMembers(ModelResource.ResourceFormat, ViewModelManager.Project, True)
        End Function

        Private Function OnQueryDefaultValueMembersForMultiLevel(ByVal prop As ObjectProperty) As List(Of PropertyEnumMember)
            Return ShortStackEnumHelper.GetResourceFormatPropertyEnumMembers(ModelResource.ResourceFormat, ViewModelManager.Project, False)
        End Function

        ''' <summary>
        ''' Returns an empty list when the hardware features cannot be read, so no interpretation
        ''' can be chosen. Otherwise it offers each enum member that passes
        ''' SupportedSignalInterpretations, labelled by its description.
        ''' </summary>
        Private Function OnQuerySupportedSignalInterpretations() As List(Of PropertyEnumMember)
            Dim members As New List(Of PropertyEnumMember)
            Dim features As HardwareInputFeatures
            If DirectCast(ModelResource, ShortStackHardwareInputResource).TryGetHardwareInputFeatures(features) Then
                For Each value As InputSignalInterpretation In System.Enum.GetValues(GetType(InputSignalInterpretation))
                    If SupportedSignalInterpretations(value, features) Then
                        members.Add(New PropertyEnumMember(value, [Shared].Tools.EnumTools.GetEnumMemberDescription(GetType(InputSignalInterpretation), value)))
                    End If
                Next
            End If
            Return members
        End Function

        ''' <summary>
        ''' Same pattern as the interpretation list: an empty list without features, otherwise each
        ''' supported InputSignalType with its description.
        ''' </summary>
        Private Function OnQuerySupportedSignalTypes() As List(Of PropertyEnumMember)
            Dim members As New List(Of PropertyEnumMember)
            Dim features As HardwareInputFeatures
            If DirectCast(ModelResource, ShortStackHardwareInputResource).TryGetHardwareInputFeatures(features) Then
                For Each value As InputSignalType In System.Enum.GetValues(GetType(InputSignalType))
                    If SupportedSignalTypes(value, features) Then
                        members.Add(New PropertyEnumMember(value, [Shared].Tools.EnumTools.GetEnumMemberDescription(GetType(InputSignalType), value)))
                    End If
                Next
            End If
            Return members
        End Function

        ''' <summary>
        ''' Each listed interpretation requires its matching feature flag. Any value not listed
        ''' returns True, so it is always offered once the features have been read.
        ''' </summary>
        Private Function SupportedSignalInterpretations(ByVal value As InputSignalInterpretation, ByVal features As HardwareInputFeatures) As Boolean
            Select Case value
                Case InputSignalInterpretation.Digital
                    Return (features And HardwareInputFeatures.Digital) > 0
                Case InputSignalInterpretation.MultiLevel
                    Return (features And HardwareInputFeatures.Multilevel) > 0
                Case InputSignalInterpretation.Pulse
                    Return (features And HardwareInputFeatures.Pulse) > 0
                Case InputSignalInterpretation.TransTable
                    Return (features And HardwareInputFeatures.TransTable) > 0
                Case InputSignalInterpretation.SetpointOffset
                    Return (features And HardwareInputFeatures.SetpointOffset) > 0
                Case InputSignalInterpretation.Thermistor
                    Return (features And HardwareInputFeatures.Thermistor) > 0
                Case InputSignalInterpretation.Linear
                    Return (features And HardwareInputFeatures.Linear) > 0
                Case Else
                    Return True
            End Select
        End Function

        ''' <summary>
        ''' Only the two voltage types and the current type are checked against feature flags.
        ''' Resistance and any other type are always allowed.
        ''' </summary>
        Private Function SupportedSignalTypes(ByVal value As InputSignalType, ByVal features As HardwareInputFeatures) As Boolean
            Select Case value
                Case InputSignalType.Voltage0To5Volts
                    Return (features And HardwareInputFeatures.Voltage0To5Volts) > 0
                Case InputSignalType.Voltage0To10Volts
                    Return (features And HardwareInputFeatures.Voltage0To10Volts) > 0
                Case InputSignalType.Current0To20Milliamps
                    Return (features And HardwareInputFeatures.Current0To20Milliamps) > 0
                Case Else
                    Return True
            End Select
        End Function
        ''' <summary>
        ''' Builds at most two members, values 0 and 1, labelled with the states the helper returns
        ''' for the names "Internal" and "External". If it returns fewer, the loop stops early.
        ''' </summary>
        Private Function OnQueryFastPulsActiveMembers(ByVal prop As ObjectProperty) As List(Of PropertyEnumMember)
            Dim members As New List(Of PropertyEnumMember)
            Dim enumForm = ShortStackEnumHelper.GetStatesFromFormat(Nothing, ViewModelManager.Project, {"Internal", "External"})
            For i As Integer = 0 To 1
                If i >= enumForm.Count Then
                    Exit For
                End If
                Dim sate = enumForm(i)
                members.Add(New PropertyEnumMember(i, sate))
            Next
            Return members
        End Function

        ''' <summary>
        ''' Takes the variable name from the common resource of this input. The result seeds
        ''' CommonNetworkName at initialization.
        ''' </summary>
        Public Overrides Function GetNetworkObjectName() As String
            Return DirectCast(ModelResource, ShortStackHardwareInputResource).GetCommonResource.GetCommonVariableName
        End Function

        ''' <summary>
        ''' Returns the enum member name, for example "Thermistor". It returns an empty string if
        ''' the property is not registered yet.
        ''' </summary>
        Private Function GetSignalType() As String
            If Not SignalInterpretation Is Nothing Then
                Return SignalInterpretation.Value.ToString
            Else
                Return ""
            End If
        End Function

        ''' <summary>
        ''' ModelResource must implement INetworkVariableChangeableType, or the cast throws. A
        ''' missing Type gives an empty string rather than an exception.
        ''' </summary>
        Private Function GetNetworkVariableTypeName() As String
            If Not DirectCast(ModelResource, INetworkVariableChangeableType).Type Is Nothing Then
                Return DirectCast(ModelResource, INetworkVariableChangeableType).Type.TypeName
            Else
                Return ""
            End If
        End Function

    End Class

End Namespace
