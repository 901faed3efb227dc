' Fills in a simple-style SmartSense layout from a simple configuration resource while a module is
' being compiled. The builder is created with the module's compilation output, a component manager
' and the simple configuration. BuildLayout then casts the layout it receives and writes the
' header, menu, rolling, edit and footer sections in that order. Each configured value is turned
' into an index into the output's value registers, and each image into an index into the output's
' compiled custom images, so the layout points into tables that the module output holds.
' Visibility flags come from configuration switches, from register indices of -1 and, for several
' rolling items, from the summary setting.
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.SmartSense.Layout.Model
Imports Braretix.Gpl.SmartSense.Layout.Model.[Default].Simple
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense.[Default]

Namespace Model.Configuration.IP.SmartSense.Compilation.Default
    Public Class SmartSenseCompilationSimpleLayoutBuilder
        Implements ISmartSenseCompilationLayoutBuilder

        ''' <summary>
        ''' Supplies the ValueRegisters and CustomImages tables that BuildLayout resolves every
        ''' register and image reference against.
        ''' </summary>
        Public ReadOnly Property ModuleOutput As SmartSenseModuleCompilationOutput Implements ISmartSenseCompilationLayoutBuilder.ModuleOutput
        Public ReadOnly Property ComponentManager As SmartSenseLayoutComponentManager Implements ISmartSenseCompilationLayoutBuilder.ComponentManager

        ''' <summary>
        ''' Satisfies the interface's Config by handing back the same object as SimpleConfig, so
        ''' callers that go through the interface see the simple configuration typed as the general
        ''' resource.
        ''' </summary>
        Private ReadOnly Property ISmartSenseCompilationLayoutBuilder_Config As SmartSenseConfigurationResource Implements ISmartSenseCompilationLayoutBuilder.Config
            Get
                Return SimpleConfig
            End Get
        End Property

        Public ReadOnly Property SimpleConfig As SmartSenseSimpleConfigurationResource

        ''' <summary>
        ''' Stores the three collaborators as given, with no checks; a Nothing argument only
        ''' surfaces when BuildLayout dereferences it.
        ''' </summary>
        Public Sub New(moduleOutput As SmartSenseModuleCompilationOutput, componentManager As SmartSenseLayoutComponentManager, simpleConfig As SmartSenseSimpleConfigurationResource)
            Me.ModuleOutput = moduleOutput
            Me.ComponentManager = componentManager
            Me.SimpleConfig = simpleConfig
        End Sub

        ''' <summary>
        ''' Only assigns properties of the existing layout objects and never creates or removes
        ''' sections, so every sub-object such as Header, Rolling.Fan or Edit.Lights must already
        ''' exist on the layout passed in.
        ''' </summary>
        Public Sub BuildLayout(layout As SmartSenseLayout) Implements ISmartSenseCompilationLayoutBuilder.BuildLayout
            ' The caller must pass a SmartSenseSimpleLayout; any other layout type makes CType
            ' throw InvalidCastException before anything is written.
            Dim simpleLayout As SmartSenseSimpleLayout = CType(layout, SmartSenseSimpleLayout)

            'First get the associated registers.
            Dim co2RegisterIndex As Integer = Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(SimpleConfig.Co2Value.Value.GetValue())
            ' The CO2 and humidity indices are looked up once because the header, rolling and edit
            ' sections all reuse them; an index of -1 is treated as absent, so the matching Show
            ' or Visible flags become False while a reference to -1 is still stored.
            Dim humidityRegisterIndex As Integer = Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(SimpleConfig.HumidityValue.Value.GetValue())
            ' Read once and reused to gate several rolling items: it must be on for Summary,
            ' Setpoint, HeatingCooling, Hvac and Weather, and off for Lights and Sunblinds.
            Dim showSummary As Boolean = SimpleConfig.GetEffectiveShowSummaryValue()
            Dim effectiveLogo As SmartSenseCustomImage = SimpleConfig.Logo.Value.GetCustomImage()
            ' When no custom logo is configured, the configuration's default logo is fetched or
            ' created so the menu image has something to index.
            If (effectiveLogo Is Nothing) Then
                effectiveLogo = SimpleConfig.GetOrCreateDefaultLogo()
            End If

            'Adjust header items
            simpleLayout.Header.ShowCo2.Value = co2RegisterIndex <> -1
            ' The register reference is written even when the index is -1; only the ShowCo2 flag
            ' above records whether the value exists.
            simpleLayout.Header.Co2Register.Value = New SmartSenseLayoutRegisterReference(co2RegisterIndex)
            simpleLayout.Header.ShowEcoVue.Value = SimpleConfig.ShowEcoVue.Value
            ' The EcoVue register is resolved whether or not ShowEcoVue is set, so visibility and
            ' register stay independent.
            simpleLayout.Header.EcoVueRegister.Value = New SmartSenseLayoutRegisterReference(Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(SimpleConfig.EcoVueValue.Value.GetValue()))

            'Adjust menu items.
            simpleLayout.Menu.Image.Value = New SmartSenseLayoutImageReference(Me.ModuleOutput.CustomImages.GetCompilationImageIndex(effectiveLogo))
            simpleLayout.Menu.ShowPcaInfo.Value = SimpleConfig.ShowPcaInfo.Value
            simpleLayout.Menu.ShowSettings.Value = SimpleConfig.ShowSettings.Value
            ' Technician menu and schedule visibility come from the configuration's GetEffective
            ' methods rather than from a stored flag, unlike the settings and weather entries
            ' around them.
            simpleLayout.Menu.ShowTechnicianMenu.Value = SimpleConfig.GetEffectiveShowTechnicianMenuValue()
            simpleLayout.Menu.ShowSchedule.Value = SimpleConfig.GetEffectiveShowSchedulesValue()
            simpleLayout.Menu.ShowWeather.Value = SimpleConfig.ShowWeather.Value

            'Setup rolling items.
            simpleLayout.Rolling.Summary.Visible.Value = showSummary
            ' Temperature visibility follows ShowTemperature alone and is not gated by the summary
            ' setting, unlike the setpoint row.
            simpleLayout.Rolling.Temperature.Visible.Value = SimpleConfig.ShowTemperature.Value
            simpleLayout.Rolling.Temperature.Register.Value = New SmartSenseLayoutRegisterReference(Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(SimpleConfig.TemperatureValue.Value.GetValue()))
            ' Precision reuses the setpoint increment, so the shown space temperature is rounded
            ' to the same step the setpoint moves by.
            simpleLayout.Rolling.Temperature.Precision.Value = SimpleConfig.GetTemperatureSetpointIncrementValue()
            simpleLayout.Rolling.Setpoint.Visible.Value = showSummary AndAlso SimpleConfig.ShowTemperatureSetpoint.Value
            simpleLayout.Rolling.Setpoint.Register.Value = New SmartSenseLayoutRegisterReference(Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(SimpleConfig.TemperatureSetpointFeedbackValue.Value.GetValue()))
            simpleLayout.Rolling.Setpoint.Mode.Value = SimpleConfig.TemperatureSetpointLimitMode.Value
            simpleLayout.Rolling.Setpoint.Precision.Value = SimpleConfig.GetTemperatureSetpointIncrementValue()
            simpleLayout.Rolling.Setpoint.ShowAuto.Value = SimpleConfig.GetEffectiveTemperatureSetpointSupportAutoModeValue()
            ' Heating/cooling has no switch of its own; it appears exactly when the setpoint row
            ' does.
            simpleLayout.Rolling.HeatingCooling.Visible.Value = showSummary AndAlso SimpleConfig.ShowTemperatureSetpoint.Value
            simpleLayout.Rolling.HeatingCooling.Register.Value = New SmartSenseLayoutRegisterReference(Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(SimpleConfig.HeatingCoolingValue.Value.GetValue()))
            simpleLayout.Rolling.Hvac.Visible.Value = showSummary AndAlso SimpleConfig.GetEffectiveShowHvacModeValue()
            simpleLayout.Rolling.Hvac.Register.Value = New SmartSenseLayoutRegisterReference(Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(SimpleConfig.HvacModeValue.Value.GetValue()))
            ' The configuration says whether eco mode is supported, and the layout stores the
            ' opposite as HideEco.
            simpleLayout.Rolling.Hvac.HideEco.Value = Not SimpleConfig.GetEffectiveHvacModeSupportEcoModeValue()
            simpleLayout.Rolling.CO2.Visible.Value = co2RegisterIndex <> -1
            simpleLayout.Rolling.CO2.Register.Value = New SmartSenseLayoutRegisterReference(co2RegisterIndex)
            simpleLayout.Rolling.Humidity.Visible.Value = humidityRegisterIndex <> -1
            simpleLayout.Rolling.Humidity.Register.Value = New SmartSenseLayoutRegisterReference(humidityRegisterIndex)
            simpleLayout.Rolling.Weather.Visible.Value = showSummary AndAlso SimpleConfig.ShowWeather.Value
            ' Comparison binds tighter than AndAlso, so this reads as (showSummary = False)
            ' AndAlso ShowLight; for example, summary on with lights on hides this rolling item,
            ' while Edit.Lights and the footer still show lights.
            simpleLayout.Rolling.Lights.Visible.Value = showSummary = False AndAlso SimpleConfig.ShowLight.Value
            simpleLayout.Rolling.Fan.Visible.Value = SimpleConfig.ShowFanSpeed.Value
            simpleLayout.Rolling.Fan.Mode.Value = SimpleConfig.FanSpeedMode.Value
            ' Picks the feedback register that matches the fan mode; for None, or any value not
            ' listed, Fan.Register is not assigned and keeps whatever the layout already held.
            Select Case SimpleConfig.FanSpeedMode.Value
                Case SmartSenseFanSpeedMode.None
                Case SmartSenseFanSpeedMode.OnOff
                    simpleLayout.Rolling.Fan.Register.Value = New SmartSenseLayoutRegisterReference(Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(SimpleConfig.FanSpeedOnOffFeedbackValue.Value.GetValue()))
                Case SmartSenseFanSpeedMode.Level
                    simpleLayout.Rolling.Fan.Register.Value = New SmartSenseLayoutRegisterReference(Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(SimpleConfig.FanSpeedLevelFeedbackValue.Value.GetValue()))
                Case SmartSenseFanSpeedMode.Analog
                    simpleLayout.Rolling.Fan.Register.Value = New SmartSenseLayoutRegisterReference(Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(SimpleConfig.FanSpeedAnalogFeedbackValue.Value.GetValue()))
            End Select

            'Sunblinds.
            simpleLayout.Rolling.Sunblinds.Visible.Value = showSummary = False AndAlso SimpleConfig.ShowSunblind.Value
            ' Unlike the menu logo, no default image is substituted here; the rolling logo is
            ' shown only when a custom image is configured.
            simpleLayout.Rolling.Logo.Visible.Value = SimpleConfig.CustomImage.Value.GetCustomImage() IsNot Nothing
            simpleLayout.Rolling.Logo.Image.Value = New SmartSenseLayoutImageReference(Me.ModuleOutput.CustomImages.GetCompilationImageIndex(SimpleConfig.CustomImage.Value.GetCustomImage()))

            'Setup edit items.
            simpleLayout.Edit.Temperature.Visible.Value = SimpleConfig.ShowTemperatureSetpoint.Value
            ' The edit section does not consult the summary setting; heating/cooling follows the
            ' setpoint switch directly.
            simpleLayout.Edit.Temperature.ShowHeatingCooling.Value = SimpleConfig.ShowTemperatureSetpoint.Value
            simpleLayout.Edit.Temperature.HeatingCoolingRegister.Value = New SmartSenseLayoutRegisterReference(Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(SimpleConfig.HeatingCoolingValue.Value.GetValue()))
            simpleLayout.Edit.Temperature.ShowHumidity.Value = humidityRegisterIndex <> -1
            simpleLayout.Edit.Temperature.HumidityRegister.Value = New SmartSenseLayoutRegisterReference(humidityRegisterIndex)
            simpleLayout.Edit.Temperature.ShowCO2.Value = co2RegisterIndex <> -1
            simpleLayout.Edit.Temperature.CO2Register.Value = New SmartSenseLayoutRegisterReference(co2RegisterIndex)
            simpleLayout.Edit.Temperature.ShowSpaceTemp.Value = SimpleConfig.ShowTemperature.Value
            simpleLayout.Edit.Temperature.SpaceTempRegister.Value = New SmartSenseLayoutRegisterReference(Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(SimpleConfig.TemperatureValue.Value.GetValue()))
            ' Same setpoint increment as the rolling temperature, so both views round the space
            ' temperature alike.
            simpleLayout.Edit.Temperature.SpaceTempPrecision.Value = SimpleConfig.GetTemperatureSetpointIncrementValue()
            ' The edit view references both the setpoint value and its feedback value, whereas the
            ' rolling setpoint references only the feedback value.
            simpleLayout.Edit.Temperature.SetpointRegister.Value = New SmartSenseLayoutRegisterReference(Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(SimpleConfig.TemperatureSetpointValue.Value.GetValue()))
            simpleLayout.Edit.Temperature.SetpointFeedbackRegister.Value = New SmartSenseLayoutRegisterReference(Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(SimpleConfig.TemperatureSetpointFeedbackValue.Value.GetValue()))
            simpleLayout.Edit.Temperature.SetpointLimitMode.Value = SimpleConfig.TemperatureSetpointLimitMode.Value
            ' In Absolute mode the configured min and max are used as given; in any other mode the
            ' limits are a symmetric band of plus or minus the relative value, e.g. a relative
            ' value of -2 or 2 gives low -2 and high 2, because Math.Abs drops the sign.
            simpleLayout.Edit.Temperature.SetpointLowLimit.Value = If(SimpleConfig.TemperatureSetpointLimitMode.Value = SmartSenseLimitMode.Absolute, SimpleConfig.TemperatureSetpointLimitRangeMinValue.Value, -1 * Math.Abs(SimpleConfig.TemperatureSetpointLimitRelativeValue.Value))
            simpleLayout.Edit.Temperature.SetpointHighLimit.Value = If(SimpleConfig.TemperatureSetpointLimitMode.Value = SmartSenseLimitMode.Absolute, SimpleConfig.TemperatureSetpointLimitRangeMaxValue.Value, Math.Abs(SimpleConfig.TemperatureSetpointLimitRelativeValue.Value))
            simpleLayout.Edit.Temperature.SetpointIncrement.Value = SimpleConfig.GetTemperatureSetpointIncrementValue()
            simpleLayout.Edit.Temperature.SetpointShowAuto.Value = SimpleConfig.GetEffectiveTemperatureSetpointSupportAutoModeValue()
            simpleLayout.Edit.Fan.Visible.Value = SimpleConfig.ShowFanSpeed.Value
            simpleLayout.Edit.Fan.Mode.Value = SimpleConfig.FanSpeedMode.Value
            ' Unlike the rolling fan, edit needs both the value to write and its feedback for each
            ' mode; None or an unlisted mode leaves both registers untouched.
            Select Case SimpleConfig.FanSpeedMode.Value
                Case SmartSenseFanSpeedMode.None
                Case SmartSenseFanSpeedMode.OnOff
                    simpleLayout.Edit.Fan.Register.Value = New SmartSenseLayoutRegisterReference(Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(SimpleConfig.FanSpeedOnOffValue.Value.GetValue()))
                    simpleLayout.Edit.Fan.FeedbackRegister.Value = New SmartSenseLayoutRegisterReference(Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(SimpleConfig.FanSpeedOnOffFeedbackValue.Value.GetValue()))
                Case SmartSenseFanSpeedMode.Level
                    simpleLayout.Edit.Fan.Register.Value = New SmartSenseLayoutRegisterReference(Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(SimpleConfig.FanSpeedLevelValue.Value.GetValue()))
                    simpleLayout.Edit.Fan.FeedbackRegister.Value = New SmartSenseLayoutRegisterReference(Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(SimpleConfig.FanSpeedLevelFeedbackValue.Value.GetValue()))
                Case SmartSenseFanSpeedMode.Analog
                    simpleLayout.Edit.Fan.Register.Value = New SmartSenseLayoutRegisterReference(Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(SimpleConfig.FanSpeedAnalogValue.Value.GetValue()))
                    simpleLayout.Edit.Fan.FeedbackRegister.Value = New SmartSenseLayoutRegisterReference(Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(SimpleConfig.FanSpeedAnalogFeedbackValue.Value.GetValue()))
            End Select
            ' Set from the configuration whatever the fan mode is, including None.
            simpleLayout.Edit.Fan.ShowAuto.Value = SimpleConfig.FanSpeedSupportAutoMode.Value
            simpleLayout.Edit.Hvac.Visible.Value = SimpleConfig.GetEffectiveShowHvacModeValue()
            simpleLayout.Edit.Hvac.Register.Value = New SmartSenseLayoutRegisterReference(Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(SimpleConfig.HvacModeValue.Value.GetValue()))
            simpleLayout.Edit.Hvac.HideEco.Value = Not SimpleConfig.GetEffectiveHvacModeSupportEcoModeValue()
            simpleLayout.Edit.Lights.Visible.Value = SimpleConfig.ShowLight.Value
            ' ShowAuto is only assigned when a light group definition resolves; without one the
            ' layout keeps its previous ShowAuto value.
            Dim simpleLightGroupDef As SmartSenseLightGroupDefinition = SimpleConfig.LightGroupDefinition.Value.GetGroupDefinition()
            If (simpleLightGroupDef IsNot Nothing) Then
                simpleLayout.Edit.Lights.ShowAuto.Value = simpleLightGroupDef.SupportAutoMode.Value
            End If
            simpleLayout.Edit.Sunblinds.Visible.Value = SimpleConfig.ShowSunblind.Value
            ' Same rule as the lights: sunblind ShowAuto changes only when a sunblind group
            ' definition is present.
            Dim simpleSunblindLightGroupDef As SmartSenseSunblindGroupDefinition = SimpleConfig.SunblindGroupDefinition.Value.GetGroupDefinition()
            If (simpleSunblindLightGroupDef IsNot Nothing) Then
                simpleLayout.Edit.Sunblinds.ShowAuto.Value = simpleSunblindLightGroupDef.SupportAutoMode.Value
            End If
            simpleLayout.Edit.Scenes.Visible.Value = SimpleConfig.ShowScenes.Value
            ' Custom actions use the effective getter, like the technician menu and schedules.
            simpleLayout.Edit.CustomActions.Visible.Value = SimpleConfig.GetEffectiveShowCustomActionsValue()

            'Footer
            simpleLayout.Footer.ShowLight.Value = SimpleConfig.ShowLight.Value
            ' The occupancy register is resolved even when ShowOccupancy is False, matching how
            ' the other register references are filled regardless of visibility.
            simpleLayout.Footer.ShowOccupancy.Value = SimpleConfig.ShowOccupancy.Value
            simpleLayout.Footer.OccupancyRegister.Value = New SmartSenseLayoutRegisterReference(Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(SimpleConfig.OccupancyValue.Value.GetValue()))
        End Sub
    End Class
End Namespace
