' Attaches JSON serialization attributes to the properties of an IP2 SmartSense simple
' configuration resource, adding to what the inherited provider already supplies.
' GetPropertiesAttributes runs the base provider first and then, only if the container really is
' the IP2 resource type, calls one private helper per UI section. Most helpers follow the same
' two-step pattern: a JsonPropertyPathAttribute places each property under a section path, and a
' JsonPropertyNameAttribute gives its key inside that section. Some helpers also add
' JsonVisibleAttribute entries, either fixed to False or computed from the resource's current
' values. The class holds no state beyond the path constants, so every call depends only on the
' container passed in.
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.Configuration.IP2.SmartSense.Default

Namespace Configuration.Synchronization.SmartSense.IP2
    Public Class IP2SmartSenseSimpleConfigurationResourceJsonAttributeProvider
        Inherits IPSmartSenseSimpleConfigurationResourceJsonAttributeProvider

#Region "Config File Constants"

        ''' <summary>
        ''' Section path strings for the grouped helpers below. Each constant is used by exactly one
        ''' helper; the custom-actions and hvac-mode paths are written inline in their helpers
        ''' instead.
        ''' </summary>
        Private Const AmbientTemperaturePath As String = "ambient-temperature"
        Private Const Co2Path As String = "co2"
        Private Const EcoVuePath As String = "eco-vue"
        Private Const FanPath As String = "fan"
        Private Const HumidityPath As String = "humidity"
        Private Const LightsPath As String = "lights"
        Private Const MenuPath As String = "menu"
        Private Const OccupancyPath As String = "occupancy"
        Private Const TemperatureSchedulePath As String = "temperature-schedule"
        Private Const SetpointTemperaturePath As String = "setpoint-temperature"
        Private Const SunblindsPath As String = "sunblinds"

#End Region

        ''' <summary>
        ''' Adds nothing to the base constructor; all attribute work happens per call in
        ''' GetPropertiesAttributes.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' IsAssignableFrom makes this provider accept IP2SmartSenseSimpleConfigurationResource
        ''' itself and any type derived from it. It rejects the resource's base types, which are
        ''' left to whichever provider accepts them.
        ''' </summary>
        Public Overrides Function CanProvide(ByVal objectType As System.Type) As Boolean
            Return GetType(IP2SmartSenseSimpleConfigurationResource).IsAssignableFrom(objectType)
        End Function

        Public Overrides Sub GetPropertiesAttributes(ByVal container As [Shared].Properties.IObjectPropertyContainer, ByVal propertyAttributes As [Shared].Properties.DynamicAttributesDictionary(Of [Shared].Properties.ObjectProperty))
            ' The base provider runs first, so its attributes are already in the dictionary before
            ' any IP2-specific attribute is added to the same properties.
            MyBase.GetPropertiesAttributes(container, propertyAttributes)

            ' TryCast yields Nothing for a container of any other type, and that case ends with
            ' only the base attributes applied. For a matching container, each helper below works
            ' on its own set of properties, none shared with another helper.
            Dim resource As IP2SmartSenseSimpleConfigurationResource = TryCast(container, IP2SmartSenseSimpleConfigurationResource)
            If (resource IsNot Nothing) Then
                GetAmbientTemperaturePropertiesAttributes(resource, propertyAttributes)
                GetCo2PropertiesAttributes(resource, propertyAttributes)
                GetCustomActionsPropertiesAttributes(resource, propertyAttributes)
                GetCustomImagePropertiesAttributes(resource, propertyAttributes)
                GetEcoVuePropertiesAttributes(resource, propertyAttributes)
                GetFanPropertiesAttributes(resource, propertyAttributes)
                GetHumidityPropertiesAttributes(resource, propertyAttributes)
                GetHvacModePropertiesAttributes(resource, propertyAttributes)
                GetLightsPropertiesAttributes(resource, propertyAttributes)
                GetMenuPropertiesAttributes(resource, propertyAttributes)
                GetOccupancyPropertiesAttributes(resource, propertyAttributes)
                GetScenesPropertiesAttributes(resource, propertyAttributes)
                GetSchedulePropertiesAttributes(resource, propertyAttributes)
                GetScreenPropertiesAttributes(resource, propertyAttributes)
                GetSummaryViewPropertiesAttributes(resource, propertyAttributes)
                GetSunblindsPropertiesAttributes(resource, propertyAttributes)
                GetTemperatureSetpointPropertiesAttributes(resource, propertyAttributes)
                GetWeatherPropertiesAttributes(resource, propertyAttributes)
            End If
        End Sub

        ''' <summary>
        ''' Groups the ambient temperature flag and reading under one path. For example,
        ''' ShowTemperature gets path ambient-temperature and key enabled, and TemperatureValue gets
        ''' the same path with key feedback-value.
        ''' </summary>
        Private Sub GetAmbientTemperaturePropertiesAttributes(ByVal resource As IP2SmartSenseSimpleConfigurationResource, ByVal propertyAttributes As [Shared].Properties.DynamicAttributesDictionary(Of [Shared].Properties.ObjectProperty))
            propertyAttributes.AddAttribute(resource.ShowTemperature, New [Shared].Properties.JsonPropertyPathAttribute(AmbientTemperaturePath))
            propertyAttributes.AddAttribute(resource.TemperatureValue, New [Shared].Properties.JsonPropertyPathAttribute(AmbientTemperaturePath))

            propertyAttributes.AddAttribute(resource.ShowTemperature, New [Shared].Properties.JsonPropertyNameAttribute("enabled"))
            propertyAttributes.AddAttribute(resource.TemperatureValue, New [Shared].Properties.JsonPropertyNameAttribute("feedback-value"))
        End Sub

        ''' <summary>
        ''' Same path-plus-key layout as the ambient temperature section, using the co2 path, with
        ''' one extra step: Co2Precision is marked not JSON-visible.
        ''' </summary>
        Private Sub GetCo2PropertiesAttributes(ByVal resource As IP2SmartSenseSimpleConfigurationResource, ByVal propertyAttributes As [Shared].Properties.DynamicAttributesDictionary(Of [Shared].Properties.ObjectProperty))
            propertyAttributes.AddAttribute(resource.Co2Precision, New [Shared].Properties.JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.ShowCo2, New [Shared].Properties.JsonPropertyPathAttribute(Co2Path))
            propertyAttributes.AddAttribute(resource.Co2Value, New [Shared].Properties.JsonPropertyPathAttribute(Co2Path))

            propertyAttributes.AddAttribute(resource.ShowCo2, New [Shared].Properties.JsonPropertyNameAttribute("enabled"))
            propertyAttributes.AddAttribute(resource.Co2Value, New [Shared].Properties.JsonPropertyNameAttribute("feedback-value"))
        End Sub

        ''' <summary>
        ''' The visibility of ShowCustomActions is not fixed. It comes from
        ''' GetEffectiveShowCustomActionsValue, evaluated once when this helper runs, so the
        ''' attribute reflects the resource's state at that moment. CustomActionComponent gets no
        ''' visibility attribute here. It shares the custom-actions path and is keyed actions.
        ''' </summary>
        Private Sub GetCustomActionsPropertiesAttributes(ByVal resource As IP2SmartSenseSimpleConfigurationResource, ByVal propertyAttributes As [Shared].Properties.DynamicAttributesDictionary(Of [Shared].Properties.ObjectProperty))
            propertyAttributes.AddAttribute(resource.ShowCustomActions, New [Shared].Properties.JsonVisibleAttribute(resource.GetEffectiveShowCustomActionsValue()))
            propertyAttributes.AddAttribute(resource.ShowCustomActions, New [Shared].Properties.JsonPropertyPathAttribute("custom-actions"))
            propertyAttributes.AddAttribute(resource.CustomActionComponent, New [Shared].Properties.JsonPropertyPathAttribute("custom-actions"))

            propertyAttributes.AddAttribute(resource.ShowCustomActions, New [Shared].Properties.JsonPropertyNameAttribute("enabled"))
            propertyAttributes.AddAttribute(resource.CustomActionComponent, New [Shared].Properties.JsonPropertyNameAttribute("actions"))
        End Sub

        ''' <summary>
        ''' CustomImage is hidden from JSON, while ShowCustomImage gets only a key name and no path
        ''' attribute from this class, unlike the grouped sections.
        ''' </summary>
        Private Sub GetCustomImagePropertiesAttributes(ByVal resource As IP2SmartSenseSimpleConfigurationResource, ByVal propertyAttributes As [Shared].Properties.DynamicAttributesDictionary(Of [Shared].Properties.ObjectProperty))
            propertyAttributes.AddAttribute(resource.CustomImage, New [Shared].Properties.JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.ShowCustomImage, New [Shared].Properties.JsonPropertyNameAttribute("custom-image-enabled"))
        End Sub

        ''' <summary>
        ''' Eco-vue flag and value share the eco-vue path. The value is keyed status-value rather
        ''' than feedback-value, matching the occupancy section.
        ''' </summary>
        Private Sub GetEcoVuePropertiesAttributes(ByVal resource As IP2SmartSenseSimpleConfigurationResource, ByVal propertyAttributes As [Shared].Properties.DynamicAttributesDictionary(Of [Shared].Properties.ObjectProperty))
            propertyAttributes.AddAttribute(resource.ShowEcoVue, New [Shared].Properties.JsonPropertyPathAttribute(EcoVuePath))
            propertyAttributes.AddAttribute(resource.EcoVueValue, New [Shared].Properties.JsonPropertyPathAttribute(EcoVuePath))

            propertyAttributes.AddAttribute(resource.ShowEcoVue, New [Shared].Properties.JsonPropertyNameAttribute("enabled"))
            propertyAttributes.AddAttribute(resource.EcoVueValue, New [Shared].Properties.JsonPropertyNameAttribute("status-value"))
        End Sub

        ''' <summary>
        ''' Nine fan properties go under the fan path. The analog, level and on-off pairs each get
        ''' identical key names, command-value and feedback-value. This helper sets no visibility
        ''' attribute on any fan property.
        ''' </summary>
        Private Sub GetFanPropertiesAttributes(ByVal resource As IP2SmartSenseSimpleConfigurationResource, ByVal propertyAttributes As [Shared].Properties.DynamicAttributesDictionary(Of [Shared].Properties.ObjectProperty))
            propertyAttributes.AddAttribute(resource.ShowFanSpeed, New [Shared].Properties.JsonPropertyPathAttribute(FanPath))
            propertyAttributes.AddAttribute(resource.FanSpeedMode, New [Shared].Properties.JsonPropertyPathAttribute(FanPath))
            propertyAttributes.AddAttribute(resource.FanSpeedSupportAutoMode, New [Shared].Properties.JsonPropertyPathAttribute(FanPath))
            propertyAttributes.AddAttribute(resource.FanSpeedAnalogValue, New [Shared].Properties.JsonPropertyPathAttribute(FanPath))
            propertyAttributes.AddAttribute(resource.FanSpeedAnalogFeedbackValue, New [Shared].Properties.JsonPropertyPathAttribute(FanPath))
            propertyAttributes.AddAttribute(resource.FanSpeedLevelValue, New [Shared].Properties.JsonPropertyPathAttribute(FanPath))
            propertyAttributes.AddAttribute(resource.FanSpeedLevelFeedbackValue, New [Shared].Properties.JsonPropertyPathAttribute(FanPath))
            propertyAttributes.AddAttribute(resource.FanSpeedOnOffValue, New [Shared].Properties.JsonPropertyPathAttribute(FanPath))
            propertyAttributes.AddAttribute(resource.FanSpeedOnOffFeedbackValue, New [Shared].Properties.JsonPropertyPathAttribute(FanPath))

            ' Key names follow the path assignments above one for one. The same key string recurs
            ' across the three value pairs.
            propertyAttributes.AddAttribute(resource.ShowFanSpeed, New [Shared].Properties.JsonPropertyNameAttribute("enabled"))
            propertyAttributes.AddAttribute(resource.FanSpeedMode, New [Shared].Properties.JsonPropertyNameAttribute("mode"))
            propertyAttributes.AddAttribute(resource.FanSpeedSupportAutoMode, New [Shared].Properties.JsonPropertyNameAttribute("supports-auto"))
            propertyAttributes.AddAttribute(resource.FanSpeedAnalogValue, New [Shared].Properties.JsonPropertyNameAttribute("command-value"))
            propertyAttributes.AddAttribute(resource.FanSpeedAnalogFeedbackValue, New [Shared].Properties.JsonPropertyNameAttribute("feedback-value"))
            propertyAttributes.AddAttribute(resource.FanSpeedLevelValue, New [Shared].Properties.JsonPropertyNameAttribute("command-value"))
            propertyAttributes.AddAttribute(resource.FanSpeedLevelFeedbackValue, New [Shared].Properties.JsonPropertyNameAttribute("feedback-value"))
            propertyAttributes.AddAttribute(resource.FanSpeedOnOffValue, New [Shared].Properties.JsonPropertyNameAttribute("command-value"))
            propertyAttributes.AddAttribute(resource.FanSpeedOnOffFeedbackValue, New [Shared].Properties.JsonPropertyNameAttribute("feedback-value"))
        End Sub

        ''' <summary>
        ''' Mirrors the co2 section: HumidityPrecision is hidden, and the flag and reading sit under
        ''' the humidity path as enabled and feedback-value.
        ''' </summary>
        Private Sub GetHumidityPropertiesAttributes(ByVal resource As IP2SmartSenseSimpleConfigurationResource, ByVal propertyAttributes As [Shared].Properties.DynamicAttributesDictionary(Of [Shared].Properties.ObjectProperty))
            propertyAttributes.AddAttribute(resource.HumidityPrecision, New [Shared].Properties.JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.ShowHumidity, New [Shared].Properties.JsonPropertyPathAttribute(HumidityPath))
            propertyAttributes.AddAttribute(resource.HumidityValue, New [Shared].Properties.JsonPropertyPathAttribute(HumidityPath))

            propertyAttributes.AddAttribute(resource.ShowHumidity, New [Shared].Properties.JsonPropertyNameAttribute("enabled"))
            propertyAttributes.AddAttribute(resource.HumidityValue, New [Shared].Properties.JsonPropertyNameAttribute("feedback-value"))
        End Sub

        ''' <summary>
        ''' The three HVAC mode properties share an inline hvac-mode path. Their keys are enabled,
        ''' supports-eco and mode-value.
        ''' </summary>
        Private Sub GetHvacModePropertiesAttributes(ByVal resource As IP2SmartSenseSimpleConfigurationResource, ByVal propertyAttributes As [Shared].Properties.DynamicAttributesDictionary(Of [Shared].Properties.ObjectProperty))
            propertyAttributes.AddAttribute(resource.ShowHvacMode, New [Shared].Properties.JsonPropertyPathAttribute("hvac-mode"))
            propertyAttributes.AddAttribute(resource.HvacModeSupportEcoMode, New [Shared].Properties.JsonPropertyPathAttribute("hvac-mode"))
            propertyAttributes.AddAttribute(resource.HvacModeValue, New [Shared].Properties.JsonPropertyPathAttribute("hvac-mode"))

            propertyAttributes.AddAttribute(resource.ShowHvacMode, New [Shared].Properties.JsonPropertyNameAttribute("enabled"))
            propertyAttributes.AddAttribute(resource.HvacModeSupportEcoMode, New [Shared].Properties.JsonPropertyNameAttribute("supports-eco"))
            propertyAttributes.AddAttribute(resource.HvacModeValue, New [Shared].Properties.JsonPropertyNameAttribute("mode-value"))
        End Sub

        ''' <summary>
        ''' The lights flag and group definition share the lights path, keyed enabled and
        ''' group-definition, the same shape as the sunblinds section.
        ''' </summary>
        Private Sub GetLightsPropertiesAttributes(ByVal resource As IP2SmartSenseSimpleConfigurationResource, ByVal propertyAttributes As [Shared].Properties.DynamicAttributesDictionary(Of [Shared].Properties.ObjectProperty))
            propertyAttributes.AddAttribute(resource.ShowLight, New [Shared].Properties.JsonPropertyPathAttribute(LightsPath))
            propertyAttributes.AddAttribute(resource.LightGroupDefinition, New [Shared].Properties.JsonPropertyPathAttribute(LightsPath))

            propertyAttributes.AddAttribute(resource.ShowLight, New [Shared].Properties.JsonPropertyNameAttribute("enabled"))
            propertyAttributes.AddAttribute(resource.LightGroupDefinition, New [Shared].Properties.JsonPropertyNameAttribute("group-definition"))
        End Sub

        ''' <summary>
        ''' Logo is hidden from JSON. The four menu flags share the menu path, each with its own
        ''' key, so none of them is named enabled as in the other sections.
        ''' </summary>
        Private Sub GetMenuPropertiesAttributes(ByVal resource As IP2SmartSenseSimpleConfigurationResource, ByVal propertyAttributes As [Shared].Properties.DynamicAttributesDictionary(Of [Shared].Properties.ObjectProperty))
            propertyAttributes.AddAttribute(resource.Logo, New [Shared].Properties.JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.ShowLogo, New [Shared].Properties.JsonPropertyPathAttribute(MenuPath))
            propertyAttributes.AddAttribute(resource.ShowPcaInfo, New [Shared].Properties.JsonPropertyPathAttribute(MenuPath))
            propertyAttributes.AddAttribute(resource.ShowSettings, New [Shared].Properties.JsonPropertyPathAttribute(MenuPath))
            propertyAttributes.AddAttribute(resource.ShowTechnicianMenu, New [Shared].Properties.JsonPropertyPathAttribute(MenuPath))

            propertyAttributes.AddAttribute(resource.ShowLogo, New [Shared].Properties.JsonPropertyNameAttribute("logo-enabled"))
            propertyAttributes.AddAttribute(resource.ShowPcaInfo, New [Shared].Properties.JsonPropertyNameAttribute("ble-enabled"))
            propertyAttributes.AddAttribute(resource.ShowSettings, New [Shared].Properties.JsonPropertyNameAttribute("settings-enabled"))
            propertyAttributes.AddAttribute(resource.ShowTechnicianMenu, New [Shared].Properties.JsonPropertyNameAttribute("technician-enabled"))
        End Sub

        ''' <summary>
        ''' Occupancy flag and value sit under the occupancy path, with keys enabled and
        ''' status-value.
        ''' </summary>
        Private Sub GetOccupancyPropertiesAttributes(ByVal resource As IP2SmartSenseSimpleConfigurationResource, ByVal propertyAttributes As [Shared].Properties.DynamicAttributesDictionary(Of [Shared].Properties.ObjectProperty))
            propertyAttributes.AddAttribute(resource.ShowOccupancy, New [Shared].Properties.JsonPropertyPathAttribute(OccupancyPath))
            propertyAttributes.AddAttribute(resource.OccupancyValue, New [Shared].Properties.JsonPropertyPathAttribute(OccupancyPath))

            propertyAttributes.AddAttribute(resource.ShowOccupancy, New [Shared].Properties.JsonPropertyPathAttribute(OccupancyPath))
            propertyAttributes.AddAttribute(resource.OccupancyValue, New [Shared].Properties.JsonPropertyPathAttribute(OccupancyPath))

            propertyAttributes.AddAttribute(resource.ShowOccupancy, New [Shared].Properties.JsonPropertyNameAttribute("enabled"))
            propertyAttributes.AddAttribute(resource.OccupancyValue, New [Shared].Properties.JsonPropertyNameAttribute("status-value"))

            propertyAttributes.AddAttribute(resource.ShowOccupancy, New [Shared].Properties.JsonPropertyNameAttribute("enabled"))
            propertyAttributes.AddAttribute(resource.OccupancyValue, New [Shared].Properties.JsonPropertyNameAttribute("status-value"))
        End Sub

        ''' <summary>
        ''' ShowScenes is the only property this helper touches, and it is marked not JSON-visible.
        ''' </summary>
        Private Sub GetScenesPropertiesAttributes(ByVal resource As IP2SmartSenseSimpleConfigurationResource, ByVal propertyAttributes As [Shared].Properties.DynamicAttributesDictionary(Of [Shared].Properties.ObjectProperty))
            propertyAttributes.AddAttribute(resource.ShowScenes, New [Shared].Properties.JsonVisibleAttribute(False))
        End Sub

        ''' <summary>
        ''' ShowSchedules and ScheduleComponent share the temperature-schedule path, and
        ''' ShowSchedules is keyed enabled.
        ''' </summary>
        Private Sub GetSchedulePropertiesAttributes(ByVal resource As IP2SmartSenseSimpleConfigurationResource, ByVal propertyAttributes As [Shared].Properties.DynamicAttributesDictionary(Of [Shared].Properties.ObjectProperty))
            propertyAttributes.AddAttribute(resource.ScheduleComponent, New [Shared].Properties.JsonPropertyPathAttribute(TemperatureSchedulePath))
            propertyAttributes.AddAttribute(resource.ShowSchedules, New [Shared].Properties.JsonPropertyPathAttribute(TemperatureSchedulePath))

            propertyAttributes.AddAttribute(resource.ShowSchedules, New [Shared].Properties.JsonPropertyNameAttribute("enabled"))
            propertyAttributes.AddAttribute(resource.ScheduleComponent, New [Shared].Properties.JsonPropertyNameAttribute(String.Empty))
        End Sub

        ''' <summary>
        ''' SystemWakeupScreenValue is read through the SmartSenseConfigurationResource type rather
        ''' than through the IP2 type, so the attribute is attached to the member as declared there.
        ''' It is marked not JSON-visible.
        ''' </summary>
        Private Sub GetScreenPropertiesAttributes(ByVal resource As IP2SmartSenseSimpleConfigurationResource, ByVal propertyAttributes As [Shared].Properties.DynamicAttributesDictionary(Of [Shared].Properties.ObjectProperty))
            propertyAttributes.AddAttribute(DirectCast(resource, SmartSenseConfigurationResource).SystemWakeupScreenValue, New [Shared].Properties.JsonVisibleAttribute(False))
        End Sub

        ''' <summary>
        ''' ShowSummary gets only a key name, summary-view-enabled, with no path attribute from this
        ''' class.
        ''' </summary>
        Private Sub GetSummaryViewPropertiesAttributes(ByVal resource As IP2SmartSenseSimpleConfigurationResource, ByVal propertyAttributes As [Shared].Properties.DynamicAttributesDictionary(Of [Shared].Properties.ObjectProperty))
            propertyAttributes.AddAttribute(resource.ShowSummary, New [Shared].Properties.JsonPropertyNameAttribute("summary-view-enabled"))
        End Sub

        ''' <summary>
        ''' Sunblind flag and group definition share the sunblinds path, keyed enabled and
        ''' group-definition, the same shape as the lights section.
        ''' </summary>
        Private Sub GetSunblindsPropertiesAttributes(ByVal resource As IP2SmartSenseSimpleConfigurationResource, ByVal propertyAttributes As [Shared].Properties.DynamicAttributesDictionary(Of [Shared].Properties.ObjectProperty))
            propertyAttributes.AddAttribute(resource.ShowSunblind, New [Shared].Properties.JsonPropertyPathAttribute(SunblindsPath))
            propertyAttributes.AddAttribute(resource.SunblindGroupDefinition, New [Shared].Properties.JsonPropertyPathAttribute(SunblindsPath))

            propertyAttributes.AddAttribute(resource.ShowSunblind, New [Shared].Properties.JsonPropertyNameAttribute("enabled"))
            propertyAttributes.AddAttribute(resource.SunblindGroupDefinition, New [Shared].Properties.JsonPropertyNameAttribute("group-definition"))
        End Sub

        Private Sub GetTemperatureSetpointPropertiesAttributes(ByVal resource As IP2SmartSenseSimpleConfigurationResource, ByVal propertyAttributes As [Shared].Properties.DynamicAttributesDictionary(Of [Shared].Properties.ObjectProperty))
            ' The limit mode decides which limit fields are emitted. Absolute makes useRangeLimits
            ' True; any other mode value makes it False.
            Dim useRangeLimits = resource.TemperatureSetpointLimitMode.Value = SmartSenseLimitMode.Absolute

            ' TemperaturePrecision is always hidden. The remaining four visibility attributes form
            ' a switch. With mode Absolute, the default, low and high limits are visible and the
            ' relative value is hidden. With any other mode, only the relative value stays
            ' visible. The mode property itself gets no visibility attribute here.
            propertyAttributes.AddAttribute(resource.TemperaturePrecision, New [Shared].Properties.JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.TemperatureSetpointDefault, New [Shared].Properties.JsonVisibleAttribute(useRangeLimits))
            propertyAttributes.AddAttribute(resource.TemperatureSetpointLimitRangeMaxValue, New [Shared].Properties.JsonVisibleAttribute(useRangeLimits))
            propertyAttributes.AddAttribute(resource.TemperatureSetpointLimitRangeMinValue, New [Shared].Properties.JsonVisibleAttribute(useRangeLimits))
            propertyAttributes.AddAttribute(resource.TemperatureSetpointLimitRelativeValue, New [Shared].Properties.JsonVisibleAttribute(Not useRangeLimits))

            ' All eleven setpoint properties share the setpoint-temperature path, including those
            ' hidden by the limit mode, so the path stays the same whichever limits are visible.
            propertyAttributes.AddAttribute(resource.ShowTemperatureSetpoint, New [Shared].Properties.JsonPropertyPathAttribute(SetpointTemperaturePath))
            propertyAttributes.AddAttribute(resource.HeatingCoolingValue, New [Shared].Properties.JsonPropertyPathAttribute(SetpointTemperaturePath))
            propertyAttributes.AddAttribute(resource.TemperatureSetpointDefault, New [Shared].Properties.JsonPropertyPathAttribute(SetpointTemperaturePath))
            propertyAttributes.AddAttribute(resource.TemperatureSetpointFeedbackValue, New [Shared].Properties.JsonPropertyPathAttribute(SetpointTemperaturePath))
            propertyAttributes.AddAttribute(resource.TemperatureSetpointIncrement, New [Shared].Properties.JsonPropertyPathAttribute(SetpointTemperaturePath))
            propertyAttributes.AddAttribute(resource.TemperatureSetpointLimitRangeMinValue, New [Shared].Properties.JsonPropertyPathAttribute(SetpointTemperaturePath))
            propertyAttributes.AddAttribute(resource.TemperatureSetpointLimitRangeMaxValue, New [Shared].Properties.JsonPropertyPathAttribute(SetpointTemperaturePath))
            propertyAttributes.AddAttribute(resource.TemperatureSetpointLimitRelativeValue, New [Shared].Properties.JsonPropertyPathAttribute(SetpointTemperaturePath))
            propertyAttributes.AddAttribute(resource.TemperatureSetpointSupportAutoMode, New [Shared].Properties.JsonPropertyPathAttribute(SetpointTemperaturePath))
            propertyAttributes.AddAttribute(resource.TemperatureSetpointLimitMode, New [Shared].Properties.JsonPropertyPathAttribute(SetpointTemperaturePath))
            propertyAttributes.AddAttribute(resource.TemperatureSetpointValue, New [Shared].Properties.JsonPropertyPathAttribute(SetpointTemperaturePath))

            ' Keys inside setpoint-temperature: the min and max range values become low-limit and
            ' high-limit, TemperatureSetpointLimitMode becomes mode, and the command and feedback
            ' values follow the naming used by the fan section.
            propertyAttributes.AddAttribute(resource.ShowTemperatureSetpoint, New [Shared].Properties.JsonPropertyNameAttribute("enabled"))
            propertyAttributes.AddAttribute(resource.HeatingCoolingValue, New [Shared].Properties.JsonPropertyNameAttribute("heating-cooling-status-value"))
            propertyAttributes.AddAttribute(resource.TemperatureSetpointDefault, New [Shared].Properties.JsonPropertyNameAttribute("default-value"))
            propertyAttributes.AddAttribute(resource.TemperatureSetpointFeedbackValue, New [Shared].Properties.JsonPropertyNameAttribute("feedback-value"))
            propertyAttributes.AddAttribute(resource.TemperatureSetpointIncrement, New [Shared].Properties.JsonPropertyNameAttribute("increment"))
            propertyAttributes.AddAttribute(resource.TemperatureSetpointLimitRangeMinValue, New [Shared].Properties.JsonPropertyNameAttribute("low-limit"))
            propertyAttributes.AddAttribute(resource.TemperatureSetpointLimitRangeMaxValue, New [Shared].Properties.JsonPropertyNameAttribute("high-limit"))
            propertyAttributes.AddAttribute(resource.TemperatureSetpointLimitRelativeValue, New [Shared].Properties.JsonPropertyNameAttribute("relative-value"))
            propertyAttributes.AddAttribute(resource.TemperatureSetpointSupportAutoMode, New [Shared].Properties.JsonPropertyNameAttribute("supports-auto"))
            propertyAttributes.AddAttribute(resource.TemperatureSetpointLimitMode, New [Shared].Properties.JsonPropertyNameAttribute("mode"))
            propertyAttributes.AddAttribute(resource.TemperatureSetpointValue, New [Shared].Properties.JsonPropertyNameAttribute("command-value"))
        End Sub

        ''' <summary>
        ''' ShowWeather gets only a key name, weather-enabled, with no path attribute from this
        ''' class, like the summary view and custom image flags.
        ''' </summary>
        Private Sub GetWeatherPropertiesAttributes(ByVal resource As IP2SmartSenseSimpleConfigurationResource, ByVal propertyAttributes As [Shared].Properties.DynamicAttributesDictionary(Of [Shared].Properties.ObjectProperty))
            propertyAttributes.AddAttribute(resource.ShowWeather, New [Shared].Properties.JsonPropertyNameAttribute("weather-enabled"))
        End Sub
    End Class
End Namespace
