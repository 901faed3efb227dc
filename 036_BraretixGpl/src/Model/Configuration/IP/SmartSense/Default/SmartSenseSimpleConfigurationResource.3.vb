' Builds the property set of a simple SmartSense configuration resource: display toggles, entity
' value holders, group definitions, image holders and schedule and custom-action components.
' InitializeProperties adds these properties, moves the inherited sensor, timeout and language
' properties to the end, sets their unit and management flags, and then saves. BeginUpdate and
' EndUpdate wrap an update by resetting and then reassigning configuration attributes.
' Deserialization, measurement-system changes and validation each do their own step and then hand
' off to the base class. Private helpers read defaults and browsability from the device template
' component, with fixed fallbacks when there is none.
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense.Compilation
Imports Braretix.Gpl.Model.Shapes.Blocks.IP.SmartSense
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP.SmartSense.Default
Imports Braretix.Network.Data
Imports Braretix.Shared.Collections
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization


Namespace Model.Configuration.IP.SmartSense.Default
    Partial Public Class SmartSenseSimpleConfigurationResource
        Inherits SmartSenseConfigurationResource

#Region "Init"
        ''' <summary>
        ''' Runs the base initialization first, so inherited properties such as the timeouts and
        ''' languages already exist when they are moved to the end below.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            ' Each property is registered under the NameOf its accessor, so renaming an accessor
            ' also renames the property key. Holder-typed properties get a fresh default instance
            ' carrying a label, value type, category and one or two value template names.
            MyBase.InitializeProperties()

            'ShowSummary
            Me.Properties.Add(New GenericProperty(Of Boolean)(Me, NameOf(ShowSummary)))

            'ShowLight
            Me.Properties.Add(New GenericProperty(Of Boolean)(Me, NameOf(ShowLight)))

            'LightGroupDefinition
            Me.Properties.Add(New GenericProperty(Of SmartSenseEntityGroupDefinitionHolder)(Me, NameOf(LightGroupDefinition), New SmartSenseEntityGroupDefinitionHolder("Lights Definition", GetType(SmartSenseLightGroupDefinition))))

            'ShowTemperature
            Me.Properties.Add(New GenericProperty(Of Boolean)(Me, NameOf(ShowTemperature)))

            'TemperatureValue
            Me.Properties.Add(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, NameOf(TemperatureValue), New SmartSenseEntityValueHolder("Temperature", SmartSenseValueType.Numeric, SmartSenseCategory.Temperature, False, "TemperatureMetricValueTemplate", "TemperatureUSValueTemplate")))

            'TemperaturePrecision
            Me.Properties.Add(New GenericProperty(Of Integer)(Me, NameOf(TemperaturePrecision)))

            'ShowTemperatureSetpoint
            Me.Properties.Add(New GenericProperty(Of Boolean)(Me, NameOf(ShowTemperatureSetpoint)))

            'TemperatureSetpointSupportAutoMode
            Me.Properties.Add(New GenericProperty(Of Boolean)(Me, NameOf(TemperatureSetpointSupportAutoMode)))

            'TemperatureSetpointLimitMode
            Me.Properties.Add(New GenericProperty(Of SmartSenseLimitMode)(Me, NameOf(TemperatureSetpointLimitMode)))

            'TemperatureSetpointDefault
            Me.Properties.Add(New PropertyWithUnits(Of Single)(Me, NameOf(TemperatureSetpointDefault)))

            'TemperatureSetpointLimitRangeMinValue
            Me.Properties.Add(New PropertyWithUnits(Of Single)(Me, NameOf(TemperatureSetpointLimitRangeMinValue)))

            'TemperatureSetpointLimitRangeMaxValue
            Me.Properties.Add(New PropertyWithUnits(Of Single)(Me, NameOf(TemperatureSetpointLimitRangeMaxValue)))

            'TemperatureSetpointLimitRelativeValue
            Me.Properties.Add(New PropertyWithUnits(Of Single)(Me, NameOf(TemperatureSetpointLimitRelativeValue)))

            'TemperatureSetpointIncrement
            Me.Properties.Add(New GenericProperty(Of Integer)(Me, NameOf(TemperatureSetpointIncrement)))

            'TemperatureSetpointValue
            Me.Properties.Add(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, NameOf(TemperatureSetpointValue), New SmartSenseEntityValueHolder("Setpoint", SmartSenseValueType.Numeric, SmartSenseCategory.Temperature, False, "TemperatureSetpointMetricValueTemplate", "TemperatureSetpointUSValueTemplate")))

            'TemperatureSetpointFeedbackValue
            Me.Properties.Add(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, NameOf(TemperatureSetpointFeedbackValue), New SmartSenseEntityValueHolder("Setpoint", SmartSenseValueType.Numeric, SmartSenseCategory.Temperature, False, "TemperatureSetpointFeedbackMetricValueTemplate", "TemperatureSetpointFeedbackUSValueTemplate")))

            'HeatingCoolingValue
            Me.Properties.Add(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, NameOf(HeatingCoolingValue), New SmartSenseEntityValueHolder("Heating/Cooling", SmartSenseValueType.Numeric, SmartSenseCategory.HeatingCooling, False, "HeatingCoolingValueTemplate")))

            'ShowFanSpeed
            Me.Properties.Add(New GenericProperty(Of Boolean)(Me, NameOf(ShowFanSpeed)))

            'FanSpeedSupportAutoMode
            Me.Properties.Add(New GenericProperty(Of Boolean)(Me, NameOf(FanSpeedSupportAutoMode)))

            'FanSpeedMode
            Me.Properties.Add(New GenericProperty(Of SmartSenseFanSpeedMode)(Me, NameOf(FanSpeedMode)))

            'FanSpeedOnOffValue
            Me.Properties.Add(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, NameOf(FanSpeedOnOffValue), New SmartSenseEntityValueHolder("Fan Speed", SmartSenseValueType.Numeric, SmartSenseCategory.FanSpeed, False, "FanSpeedOnOffValueTemplate")))

            'FanSpeedOnOffFeedbackValue
            Me.Properties.Add(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, NameOf(FanSpeedOnOffFeedbackValue), New SmartSenseEntityValueHolder("Fan Speed", SmartSenseValueType.Numeric, SmartSenseCategory.FanSpeed, False, "FanSpeedOnOffFeedbackValueTemplate")))

            'FanSpeedLevelValue
            Me.Properties.Add(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, NameOf(FanSpeedLevelValue), New SmartSenseEntityValueHolder("Fan Speed", SmartSenseValueType.Numeric, SmartSenseCategory.FanSpeed, False, "FanSpeedLevelValueTemplate")))

            'FanSpeedLevelFeedbackValue
            Me.Properties.Add(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, NameOf(FanSpeedLevelFeedbackValue), New SmartSenseEntityValueHolder("Fan Speed", SmartSenseValueType.Numeric, SmartSenseCategory.FanSpeed, False, "FanSpeedLevelFeedbackValueTemplate")))

            'FanSpeedAnalogValue
            Me.Properties.Add(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, NameOf(FanSpeedAnalogValue), New SmartSenseEntityValueHolder("Fan Speed", SmartSenseValueType.Numeric, SmartSenseCategory.FanSpeed, False, "FanSpeedAnalogValueTemplate")))

            'FanSpeedAnalogFeedbackValue
            Me.Properties.Add(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, NameOf(FanSpeedAnalogFeedbackValue), New SmartSenseEntityValueHolder("Fan Speed", SmartSenseValueType.Numeric, SmartSenseCategory.FanSpeed, False, "FanSpeedAnalogFeedbackValueTemplate")))

            'ShowHvacMode
            Me.Properties.Add(New GenericProperty(Of Boolean)(Me, NameOf(ShowHvacMode)))

            'HvacModeSupportEcoMode
            Me.Properties.Add(New GenericProperty(Of Boolean)(Me, NameOf(HvacModeSupportEcoMode)))

            'HvacModeValue
            Me.Properties.Add(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, NameOf(HvacModeValue), New SmartSenseEntityValueHolder("HVAC Mode", SmartSenseValueType.Numeric, SmartSenseCategory.Hvac, False, "HvacModeValueTemplate")))

            'ShowSunblind
            Me.Properties.Add(New GenericProperty(Of Boolean)(Me, NameOf(ShowSunblind)))

            'SunblindGroupDefinition
            Me.Properties.Add(New GenericProperty(Of SmartSenseEntityGroupDefinitionHolder)(Me, NameOf(SunblindGroupDefinition), New SmartSenseEntityGroupDefinitionHolder("Sunblinds Definition", GetType(SmartSenseSunblindGroupDefinition))))

            'ShowScenes
            Me.Properties.Add(New GenericProperty(Of Boolean)(Me, NameOf(ShowScenes)))

            'ShowCustomActions
            Me.Properties.Add(New GenericProperty(Of Boolean)(Me, NameOf(ShowCustomActions)))

            'CustomActionComponent
            Me.Properties.Add(New GenericProperty(Of SmartSenseCustomActionComponent)(Me, NameOf(CustomActionComponent), New SmartSenseCustomActionComponent))

            'ShowHumidity
            Me.Properties.Add(New GenericProperty(Of Boolean)(Me, NameOf(ShowHumidity)))

            'HumidityValue
            Me.Properties.Add(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, NameOf(HumidityValue), New SmartSenseEntityValueHolder("Humidity", SmartSenseValueType.Numeric, SmartSenseCategory.Humidity, False, "HumidityValueTemplate")))

            'HumidityPrecision
            Me.Properties.Add(New GenericProperty(Of Integer)(Me, NameOf(HumidityPrecision)))

            'ShowCo2
            Me.Properties.Add(New GenericProperty(Of Boolean)(Me, NameOf(ShowCo2)))

            'Co2Value
            Me.Properties.Add(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, NameOf(Co2Value), New SmartSenseEntityValueHolder("CO2", SmartSenseValueType.Numeric, SmartSenseCategory.CO2Level, False, "CO2LevelValueTemplate")))

            'Co2Precision
            Me.Properties.Add(New GenericProperty(Of Integer)(Me, NameOf(Co2Precision)))

            'ShowCustomImage
            Me.Properties.Add(New GenericProperty(Of Boolean)(Me, NameOf(ShowCustomImage)))

            'CustomImage
            Me.Properties.Add(New GenericProperty(Of SmartSenseEntityCustomImageHolder)(Me, NameOf(CustomImage), New SmartSenseEntityCustomImageHolder("Custom image")))

            'ShowPcaInfo
            Me.Properties.Add(New GenericProperty(Of Boolean)(Me, NameOf(ShowPcaInfo)))

            'ShowSettings
            Me.Properties.Add(New GenericProperty(Of Boolean)(Me, NameOf(ShowSettings)))

            'ShowTechnicianMenu
            Me.Properties.Add(New GenericProperty(Of Boolean)(Me, NameOf(ShowTechnicianMenu)))

            'ShowWeather
            Me.Properties.Add(New GenericProperty(Of Boolean)(Me, NameOf(ShowWeather)))

            'ShowSchedules
            Me.Properties.Add(New GenericProperty(Of Boolean)(Me, NameOf(ShowSchedules)))

            'ScheduleComponent
            Me.Properties.Add(New GenericProperty(Of SmartSenseScheduleComponent)(Me, NameOf(ScheduleComponent), New SmartSenseScheduleComponent))

            'ShowEcoVue
            Me.Properties.Add(New GenericProperty(Of Boolean)(Me, NameOf(ShowEcoVue)))

            'EcoVueValue
            Me.Properties.Add(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, NameOf(EcoVueValue), New SmartSenseEntityValueHolder("Eco-Vue", SmartSenseValueType.Numeric, SmartSenseCategory.EcoVue, False, "EcoVueValueTemplate")))

            'ShowOccupancy
            Me.Properties.Add(New GenericProperty(Of Boolean)(Me, NameOf(ShowOccupancy)))

            'OccupancyValue
            Me.Properties.Add(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, NameOf(OccupancyValue), New SmartSenseEntityValueHolder("Occupancy", SmartSenseValueType.Numeric, SmartSenseCategory.Occupancy, False, "OccupancyValueTemplate")))

            'ShowLogo
            Me.Properties.Add(New GenericProperty(Of Boolean)(Me, NameOf(ShowLogo)))

            'Logo
            Me.Properties.Add(New GenericProperty(Of SmartSenseEntityCustomImageHolder)(Me, NameOf(Logo), New SmartSenseEntityCustomImageHolder("Logo")))

            'Move
            Me.Properties.MoveItemToIndex(ShowTemperatureInternalSensorOnRemoteControl, Me.Properties.Count - 1)
            ' Each MoveItemToIndex call, including the one just above, moves one inherited
            ' property to the last index. After the whole sequence these properties come after
            ' every property added above, in call order. For example, with a list ending in [...,
            ' Logo], moving X and then Y gives [..., Logo, X, Y].
            Me.Properties.MoveItemToIndex(ShowHumidityInternalSensorOnRemoteControl, Me.Properties.Count - 1)
            Me.Properties.MoveItemToIndex(SystemRemoteTemperatureAValue, Me.Properties.Count - 1)
            Me.Properties.MoveItemToIndex(SystemRemoteHumidityAValue, Me.Properties.Count - 1)
            Me.Properties.MoveItemToIndex(SystemRemoteStatusAValue, Me.Properties.Count - 1)
            Me.Properties.MoveItemToIndex(SystemRemoteRSSIAValue, Me.Properties.Count - 1)
            Me.Properties.MoveItemToIndex(SystemRemoteTemperatureBValue, Me.Properties.Count - 1)
            Me.Properties.MoveItemToIndex(SystemRemoteHumidityBValue, Me.Properties.Count - 1)
            Me.Properties.MoveItemToIndex(SystemRemoteStatusBValue, Me.Properties.Count - 1)
            Me.Properties.MoveItemToIndex(SystemRemoteRSSIBValue, Me.Properties.Count - 1)
            ' The timeout properties follow the remote sensor values, so in the final list they
            ' sit after them.
            Me.Properties.MoveItemToIndex(RollingTimeout, Me.Properties.Count - 1)
            Me.Properties.MoveItemToIndex(EditionTimeout, Me.Properties.Count - 1)
            Me.Properties.MoveItemToIndex(SessionTimeout, Me.Properties.Count - 1)
            Me.Properties.MoveItemToIndex(ScreenTimeout, Me.Properties.Count - 1)
            Me.Properties.MoveItemToIndex(BLETimeout, Me.Properties.Count - 1)
            ' DefaultLanguage and Languages are moved last, so they end the list with Languages as
            ' the final item.
            Me.Properties.MoveItemToIndex(Me.DefaultLanguage, Me.Properties.Count - 1)
            Me.Properties.MoveItemToIndex(Me.Languages, Me.Properties.Count - 1)

            'Units freeze
            TemperatureSetpointDefault.FreezeUnits = True
            ' FreezeUnits is set on the four PropertyWithUnits setpoint values: the default, the
            ' range minimum and maximum, and the relative limit. These instances must already
            ' exist, so this comes after the Add calls.
            TemperatureSetpointLimitRangeMinValue.FreezeUnits = True
            TemperatureSetpointLimitRangeMaxValue.FreezeUnits = True
            TemperatureSetpointLimitRelativeValue.FreezeUnits = True

            'Disable value management
            TemperatureValue.Value.ValueManagementEnabled.Value = False
            ' ValueManagementEnabled is turned off for these holders at creation.
            ' FanSpeedOnOffValue and FanSpeedOnOffFeedbackValue are not in this list. Their flag
            ' is only set in DeserializeProperty, and only when the serialized data has no element
            ' for them.
            HumidityValue.Value.ValueManagementEnabled.Value = False
            Co2Value.Value.ValueManagementEnabled.Value = False
            TemperatureSetpointValue.Value.ValueManagementEnabled.Value = False
            TemperatureSetpointFeedbackValue.Value.ValueManagementEnabled.Value = False
            HeatingCoolingValue.Value.ValueManagementEnabled.Value = False
            ' Both level and analog fan speed holders and their feedback holders are set the same
            ' way. Which one applies depends on FanSpeedMode.
            FanSpeedLevelValue.Value.ValueManagementEnabled.Value = False
            FanSpeedLevelFeedbackValue.Value.ValueManagementEnabled.Value = False
            FanSpeedAnalogValue.Value.ValueManagementEnabled.Value = False
            FanSpeedAnalogFeedbackValue.Value.ValueManagementEnabled.Value = False
            HvacModeValue.Value.ValueManagementEnabled.Value = False
            EcoVueValue.Value.ValueManagementEnabled.Value = False
            OccupancyValue.Value.ValueManagementEnabled.Value = False

            'Disable group definition management
            LightGroupDefinition.Value.GroupDefinitionManagementEnabled.Value = False
            ' The light and sunblind group definition holders have their own management flag,
            ' GroupDefinitionManagementEnabled, which is turned off here.
            SunblindGroupDefinition.Value.GroupDefinitionManagementEnabled.Value = False

            'Disable custom image management
            CustomImage.Value.CustomImageManagementEnabled.Value = False
            ' The custom image and logo holders use CustomImageManagementEnabled, which is also
            ' turned off at creation.
            Logo.Value.CustomImageManagementEnabled.Value = False

            ' Save is called only after every property has been added, moved and flagged, so it
            ' sees this final state rather than a partial one.
            Me.Save()
        End Sub
#End Region

#Region "Update"
        ''' <summary>
        ''' The base BeginUpdate runs before the attributes are reset with
        ''' ConfigurationAction.Reset.
        ''' </summary>
        Public Overrides Sub BeginUpdate()
            MyBase.BeginUpdate()
            ' Resetting at the start of an update pairs with the Assign in EndUpdate. Calls are
            ' expected to come in matching Begin/End pairs.
            UpdateConfigurationAttributes(ConfigurationAction.Reset)
        End Sub

        ''' <summary>
        ''' The base EndUpdate completes first, and then attributes are assigned again from the
        ''' updated state.
        ''' </summary>
        Public Overrides Sub EndUpdate()
            MyBase.EndUpdate()
            UpdateConfigurationAttributes(ConfigurationAction.Assign)
        End Sub
#End Region

#Region "Deserialization"
        ''' <summary>
        ''' This override intercepts the two on/off fan speed properties before the base
        ''' deserializer handles them. All other properties pass straight through to the base.
        ''' </summary>
        Protected Overrides Sub DeserializeProperty(prop As ObjectProperty, info As SerializationInfo)
            If prop Is Me.FanSpeedOnOffValue Then
                ' When the SerializationInfo has no element named after this property, the holder
                ' keeps its default instance. Its value management is then turned off, matching
                ' the flag the other holders get in InitializeProperties.
                If Not SerializationTools.SerializationInfoContainsElementName(info, NameOf(Me.FanSpeedOnOffValue)) Then
                    Me.FanSpeedOnOffValue.Value.ValueManagementEnabled.Value = False
                End If
            ElseIf prop Is Me.FanSpeedOnOffFeedbackValue Then
                ' The same check is applied to the on/off feedback holder, using its own element
                ' name.
                If Not SerializationTools.SerializationInfoContainsElementName(info, NameOf(Me.FanSpeedOnOffFeedbackValue)) Then
                    Me.FanSpeedOnOffFeedbackValue.Value.ValueManagementEnabled.Value = False
                End If
            End If
            ' The base is called for every property, including the two above. When their element
            ' is present, the base reads it as usual and the flag above is not touched.
            MyBase.DeserializeProperty(prop, info)
        End Sub
#End Region

#Region "Change measurement system"
        ''' <summary>
        ''' The base conversion runs first, and then the schedule component is converted as well.
        ''' </summary>
        Public Overrides Sub ChangeMeasurementSystem(newSystem As MeasurementSystem)
            MyBase.ChangeMeasurementSystem(newSystem)

            ' The null-conditional guard skips the call when either the property or its value is
            ' Nothing, so a missing schedule component does not throw.
            If Me.ScheduleComponent?.Value IsNot Nothing Then
                Me.ScheduleComponent.Value.ChangeMeasurementSystem(newSystem)
            End If
        End Sub
#End Region

#Region "Validation"
        ''' <summary>
        ''' Validation may first recompile the SmartSense configuration so that base validation
        ''' checks compiled, current data.
        ''' </summary>
        Public Overrides Sub ValidateConfiguration(platform As Platform)
            ' The common resource is looked up through this resource's ResourceManager. Its
            ' compilation manager may be Nothing, and that case is checked below.
            Dim ssConfigResource As SmartSenseCommonResource = SmartSenseCommonResource.GetSmartSenseCommonResource(Me.ResourceManager)
            Dim ssConfigCompilationMgr As SmartSenseConfigurationCompilationManager = ssConfigResource.ConfigurationCompilationManager

            If ssConfigCompilationMgr IsNot Nothing Then
                ' CurrentlyWithinCompilationScope stops a nested compile when validation is
                ' reached from inside a compilation already in progress. Outside such a scope,
                ' CompileConfigurationIfNeeded decides whether any work is needed.
                If Not SmartSenseConfigurationCompiler.CurrentlyWithinCompilationScope Then ssConfigCompilationMgr.CompileConfigurationIfNeeded()
            End If

            ' Base validation always runs, whether or not a compilation manager exists or a
            ' compile took place.
            MyBase.ValidateConfiguration(platform)
        End Sub
#End Region

#Region "Helpers"
        ''' <summary>
        ''' Returns the device template's ShowLightDefaultValue, or True when no template component
        ''' is found.
        ''' </summary>
        Private Function GetShowLightDefaultValue() As Boolean
            ' GetDeviceTemplateComponent may return Nothing, and every helper below checks for it
            ' the same way.
            Dim simpleTemplate As ISmartSenseSimpleConfigurationComponent = Me.GetDeviceTemplateComponent()

            If simpleTemplate Is Nothing Then
                ' Without a template, the light view defaults to shown.
                Return True
            Else
                Return simpleTemplate.ShowLightDefaultValue
            End If
        End Function

        ''' <summary>
        ''' Returns whether ShowSummary should be browsable, which is False when there is no
        ''' template component.
        ''' </summary>
        Private Function IsShowSummaryBrowsable() As Boolean
            Dim simpleTemplate As ISmartSenseSimpleConfigurationComponent = Me.GetDeviceTemplateComponent()

            If simpleTemplate Is Nothing Then
                ' Without a template, the summary toggle is hidden, while its default value in
                ' GetShowSummaryDefaultValue falls back to True.
                Return False
            Else
                Return simpleTemplate.ShowSummaryBrowsable
            End If
        End Function

        ''' <summary>
        ''' Returns the template's ShowSummaryDefaultValue, or True when no template component is
        ''' found.
        ''' </summary>
        Private Function GetShowSummaryDefaultValue() As Boolean
            Dim simpleTemplate As ISmartSenseSimpleConfigurationComponent = Me.GetDeviceTemplateComponent()

            If simpleTemplate Is Nothing Then
                Return True
            Else
                Return simpleTemplate.ShowSummaryDefaultValue
            End If
        End Function

        ''' <summary>
        ''' Returns the template's TemperatureSetpointSupportAutoModeBrowsable, or False when there
        ''' is no template.
        ''' </summary>
        Private Function IsTemperatureSetpointSupportAutoModeBrowsable() As Boolean
            Dim simpleTemplate As ISmartSenseSimpleConfigurationComponent = Me.GetDeviceTemplateComponent()

            If simpleTemplate Is Nothing Then
                ' Without a template, the auto-mode option for the setpoint is not browsable.
                Return False
            Else
                Return simpleTemplate.TemperatureSetpointSupportAutoModeBrowsable
            End If
        End Function

        ''' <summary>
        ''' Returns the template's ShowHvacModeBrowsable, or False when there is no template.
        ''' </summary>
        Private Function IsShowHvacModeBrowsable() As Boolean
            Dim simpleTemplate As ISmartSenseSimpleConfigurationComponent = Me.GetDeviceTemplateComponent()

            If simpleTemplate Is Nothing Then
                Return False
            Else
                Return simpleTemplate.ShowHvacModeBrowsable
            End If
        End Function

        ''' <summary>
        ''' Returns the template's ShowTechnicianMenuBrowsable. This fallback is True, unlike the
        ''' other browsability helpers here, which return False without a template.
        ''' </summary>
        Private Function IsShowTechnicianMenuBrowsable() As Boolean
            Dim simpleTemplate As ISmartSenseSimpleConfigurationComponent = Me.GetDeviceTemplateComponent()

            If simpleTemplate Is Nothing Then
                ' Without a template, the technician menu toggle stays browsable.
                Return True
            Else
                Return simpleTemplate.ShowTechnicianMenuBrowsable
            End If
        End Function
#End Region

    End Class
End Namespace
