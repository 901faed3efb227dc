' Models a SmartSense edit component that shows a space temperature, lets a setpoint be edited,
' and can also show heating/cooling, humidity and CO2 values. Each setting is a GenericProperty
' registered by name in InitializeProperties and read back through a typed accessor that casts the
' entry found in Properties, so the names used in both places must match. Changes arrive in
' OnPropertyChanged, which routes them to small handlers. The handlers switch value management on
' the matching value holder and refresh editor attributes such as display names, operational state
' and enum providers. AssignLimitsValue swaps the limit object between absolute and relative
' forms, and UpdateConfigurationAttributes reapplies every attribute before Save after
' construction and after deserialization.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Linq
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Tools

Namespace Model.Configuration.IP.SmartSense.Default

    ''' <summary>
    ''' Temperature setpoint component
    ''' </summary>
    <Serializable()>
    Public Class SmartSenseSpaceTempEditComponent
        Inherits SmartSenseEditComponent
        Implements ISmartSenseLimits

#Region "constants"

        ''' <summary>
        ''' Name for the default component.
        ''' </summary>
        Public Const DefaultComponentName As String = "Space Temperature Edit"

#End Region

#Region "properties"

        'temperature 
        <Category("Temperature")>
        <DisplayName("Show temperature")>
        <DefaultValue(True)>
        Public ReadOnly Property ShowTemperature As GenericProperty(Of Boolean)
            Get
                ' The key must match the name given to AddProperty in InitializeProperties, and
                ' the entry stored there must be a GenericProperty(Of Boolean) or the DirectCast
                ' throws.
                Return DirectCast(Properties("ShowTemperature"), GenericProperty(Of Boolean))
            End Get
        End Property

        ''' <summary>
        ''' The holder behind this property is created in InitializeProperties with the temperature
        ''' category and the metric and US temperature templates. AssignDisplayValue switches its
        ''' value management on and off to follow ShowTemperature.
        ''' </summary>
        <Category("Temperature")>
        <DisplayName("Temperature")>
        <MergeInParent(True)>
        <Braretix.Shared.Properties.XmlElementName("")>
        Public ReadOnly Property DisplayValue As GenericProperty(Of SmartSenseEntityValueHolder)
            Get
                Return DirectCast(Properties("DisplayValue"), GenericProperty(Of SmartSenseEntityValueHolder))
            End Get
        End Property

        ''' <summary>
        ''' The setpoint holder is the one value that no Show flag controls: InitializeProperties
        ''' enables its value management and nothing in this class disables it again.
        ''' </summary>
        <Category("Setpoint")>
        <DisplayName("Setpoint")>
        <MergeInParent(True)>
        <Braretix.Shared.Properties.XmlElementName("")>
        Public ReadOnly Property EditValue As GenericProperty(Of SmartSenseEntityValueHolder)
            Get
                Return DirectCast(Properties("EditValue"), GenericProperty(Of SmartSenseEntityValueHolder))
            End Get
        End Property

        ''' <summary>
        ''' Toggling this flag runs OnShowHeatingCoolingChanged, which switches value management on
        ''' HeatingCoolingValue and its operational attribute between visible and read-only.
        ''' </summary>
        <Category("Heating/Cooling")>
        <DisplayName("Show heating/cooling")>
        <DefaultValue(False)>
        Public ReadOnly Property ShowHeatingCooling As GenericProperty(Of Boolean)
            Get
                Return DirectCast(Properties("ShowHeatingCooling"), GenericProperty(Of Boolean))
            End Get
        End Property

        <Category("Heating/Cooling")>
        <DisplayName("Heating/Cooling")>
        <MergeInParent(True)>
        <Braretix.Shared.Properties.XmlElementName("")>
        Public ReadOnly Property HeatingCoolingValue As GenericProperty(Of SmartSenseEntityValueHolder)
            Get
                Return DirectCast(Properties("HeatingCoolingValue"), GenericProperty(Of SmartSenseEntityValueHolder))
            End Get
        End Property

        ''' <summary>
        ''' This property is hidden from the grid. Its choices come from
        ''' OnQuerySmartSenseComponentPrecision, which offers only TenthFahrenheit and
        ''' WholeFahrenheit. The stored integer is also the power of ten used to scale increment
        ''' labels, and comparing it with NoAction decides whether Increment is disabled.
        ''' </summary>
        <Category("Setpoint")>
        <DisplayName("Decimals")>
        <DefaultValue(1)>
        <Browsable(False)>
        <CustomEnumProvider("OnQuerySmartSenseComponentPrecision", False, True)>
        <ValueRepresentation(ValueRepresentation.ValueMember)>
        Public ReadOnly Property Precision As GenericProperty(Of Integer)
            Get
                Return DirectCast(Me.Properties("Precision"), GenericProperty(Of Integer))
            End Get
        End Property

        ''' <summary>
        ''' The unit mode is declared read-only through its Operational attribute, so the editor
        ''' shows the default of 2 without letting it be changed here.
        ''' </summary>
        <Category("Setpoint")>
        <DisplayName("Unit mode")>
        <DefaultValue(2)>
        <Operational(False, PropertyOperationState.ReadOnly)>
        Public ReadOnly Property TemperatureUnitMode As GenericProperty(Of SmartSenseUnitMode)
            Get
                Return DirectCast(Properties("TemperatureUnitMode"), GenericProperty(Of SmartSenseUnitMode))
            End Get
        End Property

        ''' <summary>
        ''' The default value is a SmartSenseDualUnit built from Fahrenheit and Celsius.
        ''' UpdateTemperatureUnitsAttributes relies on that type when it makes both of its units
        ''' read-only.
        ''' </summary>
        <Category("Setpoint")>
        <MergeInParent(True)>
        <Braretix.Shared.Properties.XmlElementName("")>
        Public ReadOnly Property TemperatureUnits As GenericProperty(Of SmartSenseUnit)
            Get
                Return DirectCast(Properties("TemperatureUnits"), GenericProperty(Of SmartSenseUnit))
            End Get
        End Property

        ''' <summary>
        ''' The stored integer is a key of _IncrementSteps and not the step itself. The enum
        ''' provider offers only keys 0, 5 and 7, whose steps are 1, 5 and 10. The default of 5 is
        ''' therefore the key whose step is 5.
        ''' </summary>
        <Category("Setpoint")>
        <DisplayName("Increment (+/-)")>
        <DefaultValue(5)>
        <CustomEnumProvider("OnQuerySmartSenseComponentIncrement", False, True)>
        <ValueRepresentation(ValueRepresentation.ValueMember)>
        Public ReadOnly Property Increment As GenericProperty(Of Integer)
            Get
                Return DirectCast(Properties("Increment"), GenericProperty(Of Integer))
            End Get
        End Property

        'Limits
        Public ReadOnly Property LimitMode As GenericProperty(Of SmartSenseLimitMode) Implements ISmartSenseLimits.LimitMode
            Get
                ' This value decides which limit object AssignLimitsValue places in
                ' LimitsProperty. Absolute gives SmartSenseAbsoluteLimits, Relative gives
                ' SmartSenseRelativeLimits, and any other value gives Nothing.
                Return DirectCast(Properties("LimitMode"), GenericProperty(Of SmartSenseLimitMode))
            End Get
        End Property

        ''' <summary>
        ''' The value of this property can be SmartSenseAbsoluteLimits, SmartSenseRelativeLimits or
        ''' Nothing. Every limit helper below checks or assumes which one it is before casting.
        ''' </summary>
        <Category("Limits")>
        <MergeInParent(True)>
        <Braretix.Shared.Properties.XmlElementName("")>
        Public ReadOnly Property LimitsProperty As GenericProperty(Of SmartSenseLimits) Implements ISmartSenseLimits.LimitsProperty
            Get
                ' The property is registered under the key "Limits", not under its own member
                ' name, so the lookup has to use that key.
                Return DirectCast(Properties("Limits"), GenericProperty(Of SmartSenseLimits))
            End Get
        End Property

        'Humidity

        <Category("Humidity")>
        <DisplayName("Show humidity")>
        <DefaultValue(False)>
        Public ReadOnly Property ShowHumidity As GenericProperty(Of Boolean)
            Get
                Return DirectCast(Properties("ShowHumidity"), GenericProperty(Of Boolean))
            End Get
        End Property

        ''' <summary>
        ''' This holder's value management is switched by ShowHumidity through
        ''' AssignHumidityDisplayValue. It starts disabled in InitializeProperties.
        ''' </summary>
        <Category("Humidity")>
        <DisplayName("Humidity")>
        <MergeInParent(True)>
        <Braretix.Shared.Properties.XmlElementName("")>
        Public ReadOnly Property HumidityDisplayValue As GenericProperty(Of SmartSenseEntityValueHolder)
            Get
                Return DirectCast(Properties("HumidityDisplayValue"), GenericProperty(Of SmartSenseEntityValueHolder))
            End Get
        End Property

        ''' <summary>
        ''' Humidity decimals use the same precision provider as the temperature setpoint, but they
        ''' are hidden and read-only. UpdateHumidityPrecisionAttributes changes the operational
        ''' state to visible only while ShowHumidity is True.
        ''' </summary>
        <Category("Humidity")>
        <DisplayName("Decimals")>
        <DefaultValue(0)>
        <Browsable(False)>
        <CustomEnumProvider("OnQuerySmartSenseComponentPrecision", False, True)>
        <ValueRepresentation(ValueRepresentation.ValueMember)>
        <Operational(False, PropertyOperationState.ReadOnly)>
        Public ReadOnly Property HumidityPrecision As GenericProperty(Of Integer)
            Get
                Return DirectCast(Properties("HumidityPrecision"), GenericProperty(Of Integer))
            End Get
        End Property

        ''' <summary>
        ''' The declared default of 1 differs from the temperature unit mode's default of 2. The
        ''' property is read-only in the editor.
        ''' </summary>
        <Category("Humidity")>
        <DisplayName("Unit mode")>
        <DefaultValue(1)>
        <Operational(False, PropertyOperationState.ReadOnly)>
        Public ReadOnly Property HumidityUnitMode As GenericProperty(Of SmartSenseUnitMode)
            Get
                Return DirectCast(Properties("HumidityUnitMode"), GenericProperty(Of SmartSenseUnitMode))
            End Get
        End Property

        ''' <summary>
        ''' The default value is a SmartSenseSingleUnit in percent. UpdateHumidityUnitsAttributes
        ''' only marks its unit read-only when the value really is a single unit.
        ''' </summary>
        <Category("Humidity")>
        <MergeInParent(True)>
        <Braretix.Shared.Properties.XmlElementName("")>
        Public ReadOnly Property HumidityUnits As GenericProperty(Of SmartSenseUnit)
            Get
                Return DirectCast(Properties("HumidityUnits"), GenericProperty(Of SmartSenseUnit))
            End Get
        End Property

        'CO2
        <Category("CO2")>
        <DisplayName("Show CO2")>
        <DefaultValue(False)>
        Public ReadOnly Property ShowCo2 As GenericProperty(Of Boolean)
            Get
                Return DirectCast(Properties("ShowCo2"), GenericProperty(Of Boolean))
            End Get
        End Property

        ''' <summary>
        ''' The CO2 holder follows ShowCo2 through AssignCo2DisplayValue and starts with value
        ''' management disabled.
        ''' </summary>
        <Category("CO2")>
        <DisplayName("CO2")>
        <MergeInParent(True)>
        <Braretix.Shared.Properties.XmlElementName("")>
        Public ReadOnly Property Co2DisplayValue As GenericProperty(Of SmartSenseEntityValueHolder)
            Get
                Return DirectCast(Properties("Co2DisplayValue"), GenericProperty(Of SmartSenseEntityValueHolder))
            End Get
        End Property

        ''' <summary>
        ''' Like HumidityPrecision, this property is hidden and read-only until ShowCo2 is True, and
        ''' then UpdateCo2PrecisionAttributes marks it visible.
        ''' </summary>
        <Category("CO2")>
        <DisplayName("Decimals")>
        <DefaultValue(0)>
        <Browsable(False)>
        <CustomEnumProvider("OnQuerySmartSenseComponentPrecision", False, True)>
        <ValueRepresentation(ValueRepresentation.ValueMember)>
        <Operational(False, PropertyOperationState.ReadOnly)>
        Public ReadOnly Property Co2Precision As GenericProperty(Of Integer)
            Get
                Return DirectCast(Properties("Co2Precision"), GenericProperty(Of Integer))
            End Get
        End Property

        ''' <summary>
        ''' The CO2 unit mode shares the default of 1 and the read-only state with the humidity unit
        ''' mode.
        ''' </summary>
        <Category("CO2")>
        <DisplayName("Unit mode")>
        <DefaultValue(1)>
        <Operational(False, PropertyOperationState.ReadOnly)>
        Public ReadOnly Property Co2UnitMode As GenericProperty(Of SmartSenseUnitMode)
            Get
                Return DirectCast(Properties("Co2UnitMode"), GenericProperty(Of SmartSenseUnitMode))
            End Get
        End Property

        ''' <summary>
        ''' The default value is a single unit in parts per million, and UpdateCo2UnitsAttributes
        ''' makes that unit read-only.
        ''' </summary>
        <Category("CO2")>
        <MergeInParent(True)>
        <Braretix.Shared.Properties.XmlElementName("")>
        Public ReadOnly Property Co2Units As GenericProperty(Of SmartSenseUnit)
            Get
                Return DirectCast(Properties("Co2Units"), GenericProperty(Of SmartSenseUnit))
            End Get
        End Property

#End Region

#Region "construction"

        ''' <summary>
        ''' A component created without a name gets DefaultComponentName.
        ''' </summary>
        Public Sub New()
            Me.New(DefaultComponentName)
        End Sub

        Public Sub New(name As String)
            ' All construction work is passed to the base class. The properties used by the
            ' accessors above are created in the InitializeProperties override below.
            MyBase.New(name)
        End Sub

        ''' <summary>
        ''' Custom deserialization constructor.
        ''' </summary>
        ''' <param name="info">The serialization info.</param>
        ''' <param name="context">The streaming context.</param>
        Public Sub New(info As SerializationInfo, context As StreamingContext)
            ' Once the whole graph has been deserialized, OnDeserializationProcessCompleted
            ' rebuilds the limit object if needed and reapplies all attributes.
            MyBase.New(info, context)
        End Sub

#End Region

#Region "overrides"

        Protected Overrides Sub InitializeProperties()
            ' The base properties are registered first. The additions below then join the same
            ' Properties collection.
            MyBase.InitializeProperties()

            ' The Show flags are created without an explicit value. Their starting state is
            ' described by the DefaultValue attributes on the accessors.
            AddProperty(New GenericProperty(Of Boolean)(Me, "ShowTemperature"))
            ' The holder arguments are a label, the value type, the category, a flag and two
            ' template names. The first template is metric and the second is US, as the template
            ' names show.
            AddProperty(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, "DisplayValue", New SmartSenseEntityValueHolder("Temperature", SmartSenseValueType.Numeric, SmartSenseCategory.Temperature, False, "TemperatureMetricValueTemplate", "TemperatureUSValueTemplate")))
            AddProperty(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, "EditValue", New SmartSenseEntityValueHolder("Setpoint", SmartSenseValueType.Numeric, SmartSenseCategory.Temperature, False, "TemperatureSetpointMetricValueTemplate", "TemperatureSetpointUSValueTemplate")))
            AddProperty(New GenericProperty(Of Integer)(Me, "Precision"))
            AddProperty(New GenericProperty(Of SmartSenseUnitMode)(Me, "TemperatureUnitMode"))
            ' The value must stay a SmartSenseDualUnit so that the TryCast in
            ' UpdateTemperatureUnitsAttributes finds it.
            AddProperty(New GenericProperty(Of SmartSenseUnit)(Me, "TemperatureUnits", New SmartSenseDualUnit(Network.Data.Units.EngineeringUnits.DegreeFahrenheit, Network.Data.Units.EngineeringUnits.DegreeCelsius)))
            AddProperty(New GenericProperty(Of Integer)(Me, "Increment"))

            'limits
            AddProperty(New GenericProperty(Of SmartSenseLimitMode)(Me, "LimitMode"))
            ' Limits starts as Nothing. The next call fills it from LimitMode, which is why
            ' LimitMode is registered on the line before.
            AddProperty(New GenericProperty(Of SmartSenseLimits)(Me, "Limits", Nothing))
            ' AssignLimitsValue reads LimitMode.Value, so it can only run after both LimitMode and
            ' Limits exist.
            AssignLimitsValue()

            'extra value
            AddProperty(New GenericProperty(Of Boolean)(Me, "ShowHeatingCooling"))
            ' Heating/cooling is an Enumeration value with a single template, unlike the numeric
            ' temperature holders, which carry both a metric and a US template.
            AddProperty(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, "HeatingCoolingValue", New SmartSenseEntityValueHolder("Heating/Cooling", SmartSenseValueType.Enumeration, SmartSenseCategory.HeatingCooling, False, "HeatingCoolingValueTemplate")))

            'humidity
            AddProperty(New GenericProperty(Of Boolean)(Me, "ShowHumidity"))
            AddProperty(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, "HumidityDisplayValue", New SmartSenseEntityValueHolder("Humidity", SmartSenseValueType.Numeric, SmartSenseCategory.Humidity, False, "HumidityValueTemplate")))
            AddProperty(New GenericProperty(Of Integer)(Me, "HumidityPrecision"))
            AddProperty(New GenericProperty(Of SmartSenseUnitMode)(Me, "HumidityUnitMode"))
            ' The default value is a single unit in percent, so UpdateHumidityUnitsAttributes
            ' finds a SmartSenseSingleUnit.
            AddProperty(New GenericProperty(Of SmartSenseUnit)(Me, "HumidityUnits", New SmartSenseSingleUnit(Network.Data.Units.EngineeringUnits.Percent)))

            'co2
            AddProperty(New GenericProperty(Of Boolean)(Me, "ShowCo2"))
            AddProperty(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, "Co2DisplayValue", New SmartSenseEntityValueHolder("CO2", SmartSenseValueType.Numeric, SmartSenseCategory.CO2Level, False, "CO2LevelValueTemplate")))
            AddProperty(New GenericProperty(Of Integer)(Me, "Co2Precision"))
            AddProperty(New GenericProperty(Of SmartSenseUnitMode)(Me, "Co2UnitMode"))
            ' The default value is a single unit in parts per million, so UpdateCo2UnitsAttributes
            ' finds a SmartSenseSingleUnit.
            AddProperty(New GenericProperty(Of SmartSenseUnit)(Me, "Co2Units", New SmartSenseSingleUnit(Network.Data.Units.EngineeringUnits.PartsPerMillion)))

            'operational
            DisplayValue.Value.ValueManagementEnabled.Value = True
            ' The initial value management matches the declared defaults: temperature is shown and
            ' the setpoint is active, while heating/cooling, humidity and CO2 are off.
            EditValue.Value.ValueManagementEnabled.Value = True
            HeatingCoolingValue.Value.ValueManagementEnabled.Value = False
            HumidityDisplayValue.Value.ValueManagementEnabled.Value = False
            Co2DisplayValue.Value.ValueManagementEnabled.Value = False

            ' Attributes are applied only now, because the updaters read sibling properties. For
            ' example, UpdateIncrementValueAttributes reads Precision, and the Show flags decide
            ' the operational states.
            UpdateConfigurationAttributes()
            ' Save is called last, in the same order OnDeserializationProcessCompleted uses: first
            ' the limits, then the attributes, then Save.
            Save()
        End Sub

        ''' <summary>
        ''' See <see cref="OnDeserializationProcessCompleted"/>.
        ''' </summary>
        ''' <param name="context">The deserialization streaming context.</param>
        Protected Overrides Sub OnDeserializationProcessCompleted(context As DeserializationStreamingContext)
            Try
                ' ManualChange is the same flag that OnPropertyChanged raises around its handlers,
                ' and it stays set during the rebuild.
                ManualChange = True

                ' If the deserialized Limits already matches LimitMode, AssignLimitsValue returns
                ' early and the restored limit values are kept. If the two disagree, a fresh limit
                ' object replaces the restored one.
                AssignLimitsValue()
                UpdateConfigurationAttributes()
                Save()
            Finally
                ' The Finally block clears the flag and still calls the base handler even if
                ' rebuilding throws.
                ManualChange = False
                MyBase.OnDeserializationProcessCompleted(context)
            End Try
        End Sub

#End Region

#Region "properties changed dispatchers"

        ''' <summary>
        ''' See <see cref="SmartSenseEditComponent.OnPropertyChanged"/>.
        ''' </summary>
        ''' <param name="e">The event arguments.</param>
        Protected Overrides Sub OnPropertyChanged(e As PropertyValueChangedEventArgs)
            ' Routing happens only when ShouldHandleChange accepts the event. The base handler at
            ' the end runs either way.
            If ShouldHandleChange(e) Then
                ' The flag is raised before a handler runs and cleared in the Finally block, so an
                ' exception inside a handler cannot leave it set.
                ManualChange = True
                Try

                    ' Select Case True tests the cases from top to bottom and runs only the first
                    ' one that matches.
                    Select Case True
                        Case e.Property Is ShowTemperature
                            OnShowTemperatureChanged(e)

                        Case e.Property Is Precision
                            OnPrecisionChanged(e)

                        Case e.Property Is LimitMode
                            OnLimitModeChanged(e)

                        ' A change nested inside the limit object reaches this handler as a change
                        ' of LimitsProperty. e.RootEvent.Property is then compared with the
                        ' LowLimitType of the current absolute limits to find out what changed.
                        Case e.Property Is LimitsProperty AndAlso TypeOf LimitsProperty.Value Is SmartSenseAbsoluteLimits AndAlso e.RootEvent.Property Is DirectCast(LimitsProperty.Value, SmartSenseAbsoluteLimits).LowLimitType
                            OnLimitsLowLimitTypeChanged(e)

                        ' This case works the same way as the one above, but matches HighLimitType
                        ' of the absolute limits.
                        Case e.Property Is LimitsProperty AndAlso TypeOf LimitsProperty.Value Is SmartSenseAbsoluteLimits AndAlso e.RootEvent.Property Is DirectCast(LimitsProperty.Value, SmartSenseAbsoluteLimits).HighLimitType
                            OnLimitsHighLimitTypeChanged(e)

                        ' The relative form has a single LimitType. It is matched only when the
                        ' current limit object is SmartSenseRelativeLimits.
                        Case e.Property Is LimitsProperty AndAlso TypeOf LimitsProperty.Value Is SmartSenseRelativeLimits AndAlso e.RootEvent.Property Is DirectCast(LimitsProperty.Value, SmartSenseRelativeLimits).LimitType
                            OnLimitsLimitTypeChanged(e)

                        ' This catch-all for LimitsProperty has to stay after the three specific
                        ' limit-type cases, or it would take their events first.
                        Case e.Property Is LimitsProperty
                            OnLimitsChanged(e)

                        Case e.Property Is ShowHeatingCooling
                            OnShowHeatingCoolingChanged(e)

                        Case e.Property Is ShowHumidity
                            OnShowHumidityChanged(e)

                        Case e.Property Is ShowCo2
                            OnShowCo2Changed(e)

                    End Select
                Finally
                    ManualChange = False
                End Try
            End If

            ' The base handler runs for every change, whether it was routed above or not.
            MyBase.OnPropertyChanged(e)
        End Sub

        ''' <summary>
        ''' Handles the event when the <see cref="ShowTemperature"/> value has changed.
        ''' </summary>
        ''' <param name="e">The event arguments.</param>
        Protected Overridable Sub OnShowTemperatureChanged(e As PropertyValueChangedEventArgs)
            ' Value management is switched before the attributes are refreshed, so both reflect
            ' the same ShowTemperature value.
            AssignDisplayValue()
            UpdateDisplayValueAttributes()
        End Sub

        ''' <summary>
        ''' Handles the event when the <see cref="Precision"/> value has changed.
        ''' </summary>
        ''' <param name="e">The event arguments.</param>
        Protected Overridable Sub OnPrecisionChanged(e As PropertyValueChangedEventArgs)
            ' Precision decides whether Increment is disabled and which labels its choices carry,
            ' so the Increment attributes are rebuilt.
            UpdateIncrementValueAttributes()
        End Sub

        ''' <summary>
        ''' Handles the event when the <see cref="LimitMode"/> value has changed.
        ''' </summary>
        ''' <param name="e">The event arguments.</param>
        Protected Overridable Sub OnLimitModeChanged(e As PropertyValueChangedEventArgs)
            ' The limit object may have been replaced by the previous call, so the labels are
            ' applied to the current object.
            AssignLimitsValue()
            UpdateLimitsValueAttributes()
        End Sub

        ''' <summary>
        ''' Handles the event when the <see cref="ISmartSenseLimits.LimitsProperty"/> properties LowLimitType value has changed.
        ''' </summary>
        ''' <param name="e">The event arguments.</param>
        Protected Overridable Sub OnLimitsLowLimitTypeChanged(e As PropertyValueChangedEventArgs)
            ' The labels are refreshed first. Then, if the low limit type is now Static, the
            ' dynamic value's ValueIndex is set to -1.
            UpdateLimitsLowLimitValuesAttributes()
            UpdateLimitsLowLimitDynamicValue()
        End Sub

        ''' <summary>
        ''' Handles the event when the <see cref="ISmartSenseLimits.LimitsProperty"/> properties HighLimitType value has changed.
        ''' </summary>
        ''' <param name="e">The event arguments.</param>
        Protected Overridable Sub OnLimitsHighLimitTypeChanged(e As PropertyValueChangedEventArgs)
            ' This is the same sequence as for the low limit, applied to the absolute high limit.
            UpdateLimitsHighLimitValuesAttributes()
            UpdateLimitsHighLimitDynamicValue()
        End Sub

        ''' <summary>
        ''' Handles the event when the <see cref="ISmartSenseLimits.LimitsProperty"/> properties LimitType value has changed.
        ''' </summary>
        ''' <param name="e">The event arguments.</param>
        Protected Overridable Sub OnLimitsLimitTypeChanged(e As PropertyValueChangedEventArgs)
            ' This is the same sequence for the single limit of the relative form.
            UpdateLimitsLimitValuesAttributes()
            UpdateLimitsLimitDynamicValue()
        End Sub

        ''' <summary>
        ''' Handles the event when the <see cref="ISmartSenseLimits.LimitsProperty"/> value has changed.
        ''' </summary>
        ''' <param name="e">The event arguments.</param>
        Protected Overridable Sub OnLimitsChanged(e As PropertyValueChangedEventArgs)
            ' Any other change inside Limits only reapplies the display names for whichever limit
            ' form is present.
            UpdateLimitsValueAttributes()
        End Sub

        ''' <summary>
        ''' Handles the event when the <see cref="ShowHeatingCooling"/> value has changed.
        ''' </summary>
        ''' <param name="e">The event arguments.</param>
        Protected Overridable Sub OnShowHeatingCoolingChanged(e As PropertyValueChangedEventArgs)
            ' The flag is mirrored into value management, and then the operational attribute is
            ' switched between visible and read-only.
            AssignHeatingCoolingIconValue()
            UpdateHeatingCoolingIconValueAttributes()
        End Sub

        ''' <summary>
        ''' Handles the event when the <see cref="ShowHumidity"/> value has changed.
        ''' </summary>
        ''' <param name="e">The event arguments.</param>
        Protected Overridable Sub OnShowHumidityChanged(e As PropertyValueChangedEventArgs)
            ' Humidity also refreshes its precision attribute, because the decimals are only
            ' visible while the value is shown.
            AssignHumidityDisplayValue()
            UpdateHumidityDisplayValueAttributes()
            UpdateHumidityPrecisionAttributes()
        End Sub

        ''' <summary>
        ''' Handles the event when the <see cref="ShowCo2"/> value has changed.
        ''' </summary>
        ''' <param name="e">The event arguments.</param>
        Protected Overridable Sub OnShowCo2Changed(e As PropertyValueChangedEventArgs)
            ' CO2 follows the same steps as humidity: value management, display attributes, then
            ' the precision visibility.
            AssignCo2DisplayValue()
            UpdateCo2DisplayValueAttributes()
            UpdateCo2PrecisionAttributes()
        End Sub

#End Region

#Region "values management"

        ''' <summary>
        ''' Assigns the values for the Limits property
        ''' </summary>
        Private Sub AssignLimitsValue()
            ' Example: if LimitMode is Absolute and Limits already holds absolute limits, nothing
            ' changes. If the mode switches to Relative, a new relative object replaces the
            ' absolute one and its values are dropped. Any mode other than these two clears Limits
            ' to Nothing.
            Select Case Me.LimitMode.Value
                Case SmartSenseLimitMode.Absolute
                    If TypeOf LimitsProperty.Value Is SmartSenseAbsoluteLimits Then
                        Return
                    End If

                    Dim absoluteLimit As New SmartSenseAbsoluteLimits()
                    ' The dynamic low and high holders are given the temperature category and
                    ' limit-specific templates before the object is assigned.
                    absoluteLimit.LowLimitDynamicValue.Value.ValueCategory.FastSetValue(SmartSenseCategory.Temperature)
                    absoluteLimit.LowLimitDynamicValue.Value.ValueTemplateNameMetric.FastSetValue("AbsoluteDynamicLowLimitTemperatureSetpointMetricValueTemplate")
                    absoluteLimit.LowLimitDynamicValue.Value.ValueTemplateNameUS.FastSetValue("AbsoluteDynamicLowLimitTemperatureSetpointUSValueTemplate")
                    absoluteLimit.HighLimitDynamicValue.Value.ValueCategory.FastSetValue(SmartSenseCategory.Temperature)
                    absoluteLimit.HighLimitDynamicValue.Value.ValueTemplateNameMetric.FastSetValue("AbsoluteDynamicHighLimitTemperatureSetpointMetricValueTemplate")
                    absoluteLimit.HighLimitDynamicValue.Value.ValueTemplateNameUS.FastSetValue("AbsoluteDynamicHighLimitTemperatureSetpointUSValueTemplate")

                    ' The object is assigned only after it is fully configured, so anything
                    ' reacting to the change sees finished dynamic holders.
                    LimitsProperty.Value = absoluteLimit
                Case SmartSenseLimitMode.Relative
                    If TypeOf LimitsProperty.Value Is SmartSenseRelativeLimits Then
                        Return
                    End If

                    Dim relativeLimit As New SmartSenseRelativeLimits()
                    ' The relative form has one dynamic holder, which is set up with the
                    ' temperature category and relative-limit templates.
                    relativeLimit.LimitDynamicValue.Value.ValueCategory.FastSetValue(SmartSenseCategory.Temperature)
                    relativeLimit.LimitDynamicValue.Value.ValueTemplateNameMetric.FastSetValue("RelativeDynamicLimitTemperatureSetpointMetricValueTemplate")
                    relativeLimit.LimitDynamicValue.Value.ValueTemplateNameUS.FastSetValue("RelativeDynamicLimitTemperatureSetpointUSValueTemplate")

                    LimitsProperty.Value = relativeLimit
                Case Else
                    ' Any mode outside Absolute and Relative leaves Limits as Nothing.
                    ' UpdateLimitsValueAttributes then matches neither of its cases.
                    LimitsProperty.Value = Nothing
            End Select
        End Sub

#End Region

#Region "attributes management"

        ''' <summary>
        ''' Updates the attributes of the properties.
        ''' </summary>
        Private Sub UpdateConfigurationAttributes()
            ' Every attribute updater is run here. Each one reads current values and removes or
            ' replaces what it sets, so calling this again after a change is harmless.
            UpdateDisplayValueAttributes()
            UpdateEditValueAttributes()
            UpdateHeatingCoolingIconValueAttributes()
            UpdateHumidityDisplayValueAttributes()
            UpdateCo2DisplayValueAttributes()
            UpdateTemperatureUnitsAttributes()
            UpdateIncrementValueAttributes()
            UpdateLimitsValueAttributes()
            UpdateHumidityPrecisionAttributes()
            UpdateHumidityUnitsAttributes()
            UpdateCo2PrecisionAttributes()
            UpdateCo2UnitsAttributes()
        End Sub

        ''' <summary>
        ''' Updates the attributes of the <see cref="DisplayValue"/> property.
        ''' </summary>
        Private Sub UpdateDisplayValueAttributes()
            ' If the property is Nothing, the method returns without changing any attributes.
            If DisplayValue Is Nothing Then
                Return
            End If

            ' The old DisplayNameAttribute is removed before the new one is added, so repeated
            ' calls leave a single name. The name comes from the outer property's display name.
            DisplayValue.Value.ValueIndex.RemoveAttribute(Of DisplayNameAttribute)()
            DisplayValue.Value.ValueIndex.AddAttribute(New DisplayNameAttribute(DisplayValue.DisplayName))

            ' When ShowTemperature is True the index is operational and visible. Otherwise it is
            ' kept and shown as read-only.
            If ShowTemperature.Value Then
                DisplayValue.Value.ValueIndex.AddAttribute(New OperationalAttribute(True)) 'visible
            Else
                DisplayValue.Value.ValueIndex.AddAttribute(New OperationalAttribute(False, PropertyOperationState.ReadOnly)) 'read only
            End If
        End Sub

        ''' <summary>
        ''' Updates the attributes of the <see cref="EditValue"/> property.
        ''' </summary>
        Private Sub UpdateEditValueAttributes()
            ' If the property is Nothing, the method returns without changing any attributes.
            If EditValue Is Nothing Then
                Return
            End If

            ' The setpoint gets only its display name. It has no Show flag, so its operational
            ' state is never toggled here.
            EditValue.Value.ValueIndex.RemoveAttribute(Of DisplayNameAttribute)()
            EditValue.Value.ValueIndex.AddAttribute(New DisplayNameAttribute(EditValue.DisplayName))
        End Sub

        ''' <summary>
        ''' Updates the attributes of the <see cref="HeatingCoolingValue"/> property.
        ''' </summary>
        Private Sub UpdateHeatingCoolingIconValueAttributes()
            ' If the property is Nothing, the method returns without changing any attributes.
            If HeatingCoolingValue Is Nothing Then
                Return
            End If

            HeatingCoolingValue.Value.ValueIndex.RemoveAttribute(Of DisplayNameAttribute)()
            HeatingCoolingValue.Value.ValueIndex.AddAttribute(New DisplayNameAttribute(HeatingCoolingValue.DisplayName))

            ' ShowHeatingCooling chooses between the visible and the read-only operational
            ' attribute, in the same pattern as the temperature display.
            If ShowHeatingCooling.Value Then
                HeatingCoolingValue.Value.ValueIndex.AddAttribute(New OperationalAttribute(True)) 'visible
            Else
                HeatingCoolingValue.Value.ValueIndex.AddAttribute(New OperationalAttribute(False, PropertyOperationState.ReadOnly)) 'read only
            End If
        End Sub

        ''' <summary>
        ''' Updates the attributes of the <see cref="HumidityDisplayValue"/> property.
        ''' </summary>
        Private Sub UpdateHumidityDisplayValueAttributes()
            ' If the property is Nothing, the method returns without changing any attributes.
            If HumidityDisplayValue Is Nothing Then
                Return
            End If

            HumidityDisplayValue.Value.ValueIndex.RemoveAttribute(Of DisplayNameAttribute)()
            HumidityDisplayValue.Value.ValueIndex.AddAttribute(New DisplayNameAttribute(HumidityDisplayValue.DisplayName))

            ' While ShowHumidity is False, the humidity index stays listed but cannot be edited.
            If ShowHumidity.Value Then
                HumidityDisplayValue.Value.ValueIndex.AddAttribute(New OperationalAttribute(True))
            Else
                HumidityDisplayValue.Value.ValueIndex.AddAttribute(New OperationalAttribute(False, PropertyOperationState.ReadOnly))
            End If
        End Sub

        ''' <summary>
        ''' Updates the attributes of the <see cref="Co2DisplayValue"/> property.
        ''' </summary>
        Private Sub UpdateCo2DisplayValueAttributes()
            ' If the property is Nothing, the method returns without changing any attributes.
            If Co2DisplayValue Is Nothing Then
                Return
            End If

            Co2DisplayValue.Value.ValueIndex.RemoveAttribute(Of DisplayNameAttribute)()
            Co2DisplayValue.Value.ValueIndex.AddAttribute(New DisplayNameAttribute(Co2DisplayValue.DisplayName))

            ' The CO2 index is operational only while ShowCo2 is True.
            If ShowCo2.Value Then
                Co2DisplayValue.Value.ValueIndex.AddAttribute(New OperationalAttribute(True))
            Else
                Co2DisplayValue.Value.ValueIndex.AddAttribute(New OperationalAttribute(False, PropertyOperationState.ReadOnly))
            End If
        End Sub


        ''' <summary>
        ''' Update the attributes of the <see cref="TemperatureUnits"/> property.
        ''' </summary>
        ''' <remarks>
        ''' Sets both the US unit and the SI unit as read only.
        ''' </remarks>
        Private Sub UpdateTemperatureUnitsAttributes()
            ' If the property is Nothing, the method returns without changing any attributes.
            If Me.TemperatureUnits Is Nothing Then
                Return
            End If


            ' TryCast yields Nothing for any unit type other than SmartSenseDualUnit, and the
            ' method then leaves the units alone.
            Dim dualValue = TryCast(TemperatureUnits.Value, SmartSenseDualUnit)
            If dualValue Is Nothing Then
                Return
            End If

            ' Both units of the pair are fixed as read-only.
            dualValue.UsUnit.AddAttribute(New OperationalAttribute(False, PropertyOperationState.ReadOnly))
            dualValue.SiUnit.AddAttribute(New OperationalAttribute(False, PropertyOperationState.ReadOnly))
        End Sub

        ''' <summary>
        ''' Update the attributes of the <see cref="Increment"/> property.
        ''' </summary>
        ''' <remarks>
        ''' If <see cref="Precision"/> is set to No action, set the OperationalAttribute of the <see cref="Increment"/> as not operational.
        ''' </remarks>
        Private Sub UpdateIncrementValueAttributes()
            ' If the property is Nothing, the method returns without changing any attributes.
            If Me.Increment Is Nothing Then
                Return
            End If

            ' NoAction disables Increment, and its provider is attached with False. Any other
            ' precision attaches the provider with True and makes Increment visible.
            If Precision.Value = SmartSensePrecision.NoAction Then
                ' The lambda ignores its ObjectProperty argument and queries the increment list
                ' anew each time. Under NoAction that list comes back empty.
                Increment.AddAttribute(New CustomEnumProviderAttribute(Function(a0 As ObjectProperty) OnQuerySmartSenseComponentIncrement(), False))
                Increment.AddAttribute(New OperationalAttribute(False, PropertyOperationState.Disabled))
            Else
                Increment.AddAttribute(New CustomEnumProviderAttribute(Function(a0 As ObjectProperty) OnQuerySmartSenseComponentIncrement(), True))
                Increment.AddAttribute(New OperationalAttribute(True)) 'visible
            End If
        End Sub

        ''' <summary>
        ''' Updates the attributes of the <see cref="HumidityPrecision"/> property.
        ''' </summary>
        Private Sub UpdateHumidityPrecisionAttributes()
            ' If the property is Nothing, the method returns without changing any attributes.
            If Me.HumidityPrecision Is Nothing Then
                Return
            End If

            ' The humidity decimals become editable only while humidity is shown.
            If ShowHumidity.Value Then
                HumidityPrecision.AddAttribute(New OperationalAttribute(True)) 'visible
            Else
                HumidityPrecision.AddAttribute(New OperationalAttribute(False, PropertyOperationState.ReadOnly))
            End If
        End Sub

        ''' <summary>
        ''' Updates the attributes of the <see cref="HumidityUnits"/> property.
        ''' </summary>
        Private Sub UpdateHumidityUnitsAttributes()
            ' If the property is Nothing, the method returns without changing any attributes.
            If HumidityUnits Is Nothing Then
                Return
            End If

            ' Only a SmartSenseSingleUnit has its ObjectUnit made read-only. Any other type is
            ' skipped.
            Dim singleValue = TryCast(HumidityUnits.Value, SmartSenseSingleUnit)
            If singleValue Is Nothing Then
                Return
            End If

            singleValue.ObjectUnit.AddAttribute(New OperationalAttribute(False, PropertyOperationState.ReadOnly))
        End Sub

        ''' <summary>
        ''' Updates the attributes of the <see cref="Co2Precision"/> property.
        ''' </summary>
        Private Sub UpdateCo2PrecisionAttributes()
            ' If the property is Nothing, the method returns without changing any attributes.
            If Co2Precision Is Nothing Then
                Return
            End If

            ' The CO2 decimals become editable only while CO2 is shown.
            If ShowCo2.Value Then
                Co2Precision.AddAttribute(New OperationalAttribute(True)) 'visible
            Else
                Co2Precision.AddAttribute(New OperationalAttribute(False, PropertyOperationState.ReadOnly))
            End If
        End Sub

        ''' <summary>
        ''' Updates the attributes of the <see cref="Co2Units"/> property.
        ''' </summary>
        Private Sub UpdateCo2UnitsAttributes()
            ' If the property is Nothing, the method returns without changing any attributes.
            If Co2Units Is Nothing Then
                Return
            End If

            ' Only a SmartSenseSingleUnit has its ObjectUnit made read-only. Any other type is
            ' skipped.
            Dim singleValue = TryCast(Co2Units.Value, SmartSenseSingleUnit)
            If singleValue Is Nothing Then
                Return
            End If

            singleValue.ObjectUnit.AddAttribute(New OperationalAttribute(False, PropertyOperationState.ReadOnly))
        End Sub

        ''' <summary>
        ''' Updates the attributes of the <see cref="LimitsProperty"/> property.
        ''' </summary>
        Private Sub UpdateLimitsValueAttributes()
            ' If the property is Nothing, the method returns without changing any attributes.
            If LimitsProperty Is Nothing Then
                Return
            End If

            ' The runtime type of the limit object decides which labels are applied. Absolute
            ' limits get low and high labels, relative limits get one label, and Nothing gets
            ' none.
            Select Case True
                Case TypeOf LimitsProperty.Value Is SmartSenseAbsoluteLimits
                    UpdateLimitsLowLimitValuesAttributes()
                    UpdateLimitsHighLimitValuesAttributes()
                Case TypeOf LimitsProperty.Value Is SmartSenseRelativeLimits
                    UpdateLimitsLimitValuesAttributes()
            End Select
        End Sub

        ''' <summary>
        ''' Updates the attributes of the <see cref="SmartSenseAbsoluteLimits.LowLimitStaticValue"/> property.
        ''' </summary>
        Private Sub UpdateLimitsLowLimitValuesAttributes()
            ' The DirectCast requires absolute limits. Both callers reach this only after checking
            ' that type, either in UpdateLimitsValueAttributes or in the OnPropertyChanged cases.
            Dim limits = DirectCast(LimitsProperty.Value, SmartSenseAbsoluteLimits)

            ' The static and dynamic variants get the same "Low limit" label, so the field reads
            ' the same whichever variant is in use.
            limits.LowLimitStaticValue.RemoveAttribute(Of DisplayNameAttribute)()
            limits.LowLimitStaticValue.AddAttribute(New DisplayNameAttribute("Low limit"))

            limits.LowLimitDynamicValue.Value.ValueIndex.RemoveAttribute(Of DisplayNameAttribute)()
            limits.LowLimitDynamicValue.Value.ValueIndex.AddAttribute(New DisplayNameAttribute("Low limit"))
        End Sub

        ''' <summary>
        ''' Updates the attributes of the <see cref="SmartSenseAbsoluteLimits.HighLimitStaticValue"/> property.
        ''' </summary>
        Private Sub UpdateLimitsHighLimitValuesAttributes()
            ' This requires absolute limits for the same reason as the low-limit updater.
            Dim limits = DirectCast(LimitsProperty.Value, SmartSenseAbsoluteLimits)

            ' The static and dynamic variants share the "High limit" label.
            limits.HighLimitStaticValue.RemoveAttribute(Of DisplayNameAttribute)()
            limits.HighLimitStaticValue.AddAttribute(New DisplayNameAttribute("High limit"))

            limits.HighLimitDynamicValue.Value.ValueIndex.RemoveAttribute(Of DisplayNameAttribute)()
            limits.HighLimitDynamicValue.Value.ValueIndex.AddAttribute(New DisplayNameAttribute("High limit"))
        End Sub

        ''' <summary>
        ''' Updates the attributes of the <see cref="SmartSenseRelativeLimits.LimitStaticValue"/> property.
        ''' </summary>
        Private Sub UpdateLimitsLimitValuesAttributes()
            ' This requires relative limits. Both callers check that type before calling.
            Dim limits = DirectCast(LimitsProperty.Value, SmartSenseRelativeLimits)

            ' The single relative limit is labelled "Limit (+/-)" in both its static and dynamic
            ' variants.
            limits.LimitStaticValue.RemoveAttribute(Of DisplayNameAttribute)()
            limits.LimitStaticValue.AddAttribute(New DisplayNameAttribute("Limit (+/-)"))

            limits.LimitDynamicValue.Value.ValueIndex.RemoveAttribute(Of DisplayNameAttribute)()
            limits.LimitDynamicValue.Value.ValueIndex.AddAttribute(New DisplayNameAttribute("Limit (+/-)"))
        End Sub

        ''' <summary>
        ''' Updates the low limit dynamic value.
        ''' </summary>
        ''' <remarks>
        ''' If type os Static, set the ValueIndex's FastSetValue to -1.
        ''' </remarks>
        Private Sub UpdateLimitsLowLimitDynamicValue()
            ' The method continues only when Limits is not Nothing, holds absolute limits, and has
            ' its low limit type set to Static. A Dynamic type leaves the index untouched.
            If Not (LimitsProperty IsNot Nothing AndAlso TypeOf LimitsProperty.Value Is SmartSenseAbsoluteLimits AndAlso DirectCast(LimitsProperty.Value, SmartSenseAbsoluteLimits).LowLimitType.Value = SmartSenseLimitType.Static) Then
                Return
            End If

            ' FastSetValue writes -1 directly into the ValueIndex of the dynamic low-limit holder.
            DirectCast(LimitsProperty.Value, SmartSenseAbsoluteLimits).LowLimitDynamicValue.Value.ValueIndex.FastSetValue(-1)
        End Sub

        ''' <summary>
        ''' Updates the high limit dynamic value.
        ''' </summary>
        ''' <remarks>
        ''' If type os Static, set the ValueIndex's FastSetValue to -1.
        ''' </remarks>
        Private Sub UpdateLimitsHighLimitDynamicValue()
            ' The same guard as for the low limit, but it tests HighLimitType.
            If Not (LimitsProperty IsNot Nothing AndAlso TypeOf LimitsProperty.Value Is SmartSenseAbsoluteLimits AndAlso DirectCast(LimitsProperty.Value, SmartSenseAbsoluteLimits).HighLimitType.Value = SmartSenseLimitType.Static) Then
                Return
            End If

            ' -1 is written into the ValueIndex of the dynamic high-limit holder.
            DirectCast(LimitsProperty.Value, SmartSenseAbsoluteLimits).HighLimitDynamicValue.Value.ValueIndex.FastSetValue(-1)
        End Sub

        ''' <summary>
        ''' Updates the limit dynamic value.
        ''' </summary>
        ''' <remarks>
        ''' If type os Static, set the ValueIndex's FastSetValue to -1.
        ''' </remarks>
        Private Sub UpdateLimitsLimitDynamicValue()
            ' The method continues only for relative limits whose LimitType is Static.
            If Not (LimitsProperty IsNot Nothing AndAlso TypeOf LimitsProperty.Value Is SmartSenseRelativeLimits AndAlso DirectCast(LimitsProperty.Value, SmartSenseRelativeLimits).LimitType.Value = SmartSenseLimitType.Static) Then
                Return
            End If

            ' -1 is written into the ValueIndex of the single dynamic limit holder.
            DirectCast(LimitsProperty.Value, SmartSenseRelativeLimits).LimitDynamicValue.Value.ValueIndex.FastSetValue(-1)
        End Sub

#End Region

#Region "visibility management"

        ''' <summary>
        ''' Assign the visibility of <see cref="DisplayValue"/> according to the value <see cref="ShowTemperature"/>.
        ''' </summary>
        Private Sub AssignDisplayValue()
            ' The flag is copied straight into ValueManagementEnabled. OnShowTemperatureChanged
            ' runs this before it refreshes the attributes.
            If ShowTemperature.Value Then
                DisplayValue.Value.ValueManagementEnabled.Value = True
            Else
                DisplayValue.Value.ValueManagementEnabled.Value = False
            End If
        End Sub

        ''' <summary>
        ''' Assign the visibility of <see cref="HeatingCoolingValue"/> according to the value <see cref="ShowHeatingCooling"/>.
        ''' </summary>
        Private Sub AssignHeatingCoolingIconValue()
            ' ValueManagementEnabled on the heating/cooling holder follows ShowHeatingCooling
            ' exactly.
            If ShowHeatingCooling.Value Then
                HeatingCoolingValue.Value.ValueManagementEnabled.Value = True
            Else
                HeatingCoolingValue.Value.ValueManagementEnabled.Value = False
            End If
        End Sub

        ''' <summary>
        ''' Assign the visibility of <see cref="HumidityDisplayValue"/> according to the value <see cref="ShowHumidity"/>.
        ''' </summary>
        Private Sub AssignHumidityDisplayValue()
            ' ValueManagementEnabled on the humidity holder follows ShowHumidity exactly.
            If ShowHumidity.Value Then
                HumidityDisplayValue.Value.ValueManagementEnabled.Value = True
            Else
                HumidityDisplayValue.Value.ValueManagementEnabled.Value = False
            End If
        End Sub

        ''' <summary>
        ''' Assign the visibility of <see cref="Co2DisplayValue"/> according to the value <see cref="ShowCo2"/>.
        ''' </summary>
        Private Sub AssignCo2DisplayValue()
            ' ValueManagementEnabled on the CO2 holder follows ShowCo2 exactly.
            If ShowCo2.Value Then
                Co2DisplayValue.Value.ValueManagementEnabled.Value = True
            Else
                Co2DisplayValue.Value.ValueManagementEnabled.Value = False
            End If

        End Sub

#End Region

#Region "enum providers"

        ''' <summary>
        ''' See <see cref="SmartSenseEditComponent.OnQuerySmartSenseComponentPrecision"/>.
        ''' </summary>
        Protected Overrides Function OnQuerySmartSenseComponentPrecision() As List(Of PropertyEnumMember)
            ' After the first call, the cached list is returned as a new list, so callers can
            ' change their copy without touching the cache.
            If m_ComponentPrecisions IsNot Nothing Then 'use cache to get the enumeration values in order to save resources
                Return New List(Of PropertyEnumMember)(m_ComponentPrecisions)
            Else
                Dim enumerator As New List(Of PropertyEnumMember)

                ' Each enum member comes with its description. Only TenthFahrenheit and
                ' WholeFahrenheit are kept, so NoAction and any other member are never offered
                ' here.
                For Each pair In EnumTools.GetEnumMembersUsingDescription(GetType(SmartSensePrecision))
                    Select Case CType(pair.Key, SmartSensePrecision)
                        Case SmartSensePrecision.TenthFahrenheit, SmartSensePrecision.WholeFahrenheit
                            enumerator.Add(New PropertyEnumMember(pair.Key, pair.Value))
                    End Select
                Next

                ' The cache keeps its own copy, and the freshly built list goes to the caller.
                m_ComponentPrecisions = New List(Of PropertyEnumMember)(enumerator)
                Return enumerator
            End If
        End Function

        ''' <summary>
        ''' Increment action steps.
        ''' </summary>
        <NonSerialized()>
        Private Shared _IncrementSteps As New Dictionary(Of Integer, Double) From {
            {0, 1},
            {1, 1.25},
            {2, 2},
            {3, 2.5},
            {4, 3.33},
            {5, 5},
            {6, 6.66},
            {7, 10},
            {8, 12.5},
            {9, 20},
            {10, 25},
            {11, 33.33},
            {12, 50},
            {13, 66.66},
            {14, 100}
        }

        ''' <summary>
        ''' The increment choices are built from the shared _IncrementSteps table of key-to-step
        ''' pairs. Each choice keeps the table key as its value and shows the step scaled by the
        ''' current Precision.
        ''' </summary>
        Protected Function OnQuerySmartSenseComponentIncrement() As List(Of PropertyEnumMember)
            Dim enumerator As New List(Of PropertyEnumMember)

            ' Under NoAction the list is empty, which matches the Disabled state set by
            ' UpdateIncrementValueAttributes.
            If Precision.Value = SmartSensePrecision.NoAction Then
                Return enumerator
            End If

            For Each pair In _IncrementSteps
                ' Only the steps 1, 5 and 10 pass this filter, so at most three choices are
                ' offered: keys 0, 5 and 7.
                If pair.Value = 1 OrElse pair.Value = 5 OrElse pair.Value = 10 Then
                    ' The label is step / 10^Precision. With Precision.Value = 1 the labels are
                    ' 0.1, 0.5 and 1, and with 0 they are 1, 5 and 10. CStr formats with the
                    ' current culture, so the decimal separator can vary.
                    Dim displayName = CStr((1 / (10 ^ Precision.Value)) * pair.Value)
                    enumerator.Add(New PropertyEnumMember(pair.Key, displayName))
                End If
            Next

            Return enumerator
        End Function

#End Region

        ''' <summary>
        ''' This always returns the constant, even when the component was constructed with a
        ''' different name.
        ''' </summary>
        Protected Overrides Function GetDefaultNameToDisplay() As String
            Return DefaultComponentName
        End Function
    End Class


End Namespace
