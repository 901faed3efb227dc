' Fills a BLE profile object from a simple SmartSense configuration and the module's compilation
' output. Configuration switches become capability flags and bit masks, and configured values
' become register tags of the form {Register:n}. BuildProfile is the single entry point: it sets
' the capability flags, then the configuration section, then the live data section, and last walks
' every structured characteristic to number its elements by byte offset. The two fields are set
' once by the constructor and read by every step; ValueRegisters in the module output supplies
' register indices, and a lookup result of -1 is read as "no register" and leaves the matching tag
' as Nothing. Group and custom action lists are appended in the order of the configuration
' collections, so position i refers to the same item in the configuration list and in the live
' data list.
Imports Braretix.Gpl.Model.Configuration.Common.BLE
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense.[Default]
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense.Compilation
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Shared.Properties
Imports Braretix.Network.Data

Namespace Model.Configuration.IP.SmartSense.Compilation.Default
   ''' <summary>
   ''' This class handles the building of a simple BLE profile. It relays on the compilation output, so compilation outuput must be computed and serialized before the BLE profile is built
   ''' </summary>
   Partial Public Class SmartSenseCompilationSimpleBLEProfileBuilder
      Implements ISmartSenseCompilationBLEProfileBuilder

#Region "Constants"
      ''' <summary>
      ''' Written unchanged into the BLEUpdateRate field of every profile built here; no
      ''' configuration setting in this class overrides it.
      ''' </summary>
      Private Const BLEUpdateRateDefaultValue As UInt32 = 180
#End Region

#Region "Private members"
      ''' <summary>
      ''' Compilation output whose ValueRegisters map configured values to register indices; the
      ''' constructor sets it and this class never reassigns it, so its registers must already be
      ''' final when BuildProfile runs.
      ''' </summary>
      Private m_ModuleOutput As SmartSenseModuleCompilationOutput
      ''' <summary>
      ''' Source of every switch, mode and value read while building; like m_ModuleOutput it is set
      ''' only by the constructor and is not checked for Nothing before use.
      ''' </summary>
      Private m_SimpleConfig As SmartSenseSimpleConfigurationResource
#End Region

#Region "Properties"
      ''' <summary>
      ''' Exposes the same object the interface requires, so a caller can read the register table
      ''' the tags were built from.
      ''' </summary>
      Public ReadOnly Property ModuleOutput As SmartSenseModuleCompilationOutput Implements ISmartSenseCompilationBLEProfileBuilder.ModuleOutput
         Get
            Return m_ModuleOutput
         End Get
      End Property

      ''' <summary>
      ''' Explicit interface implementation that returns the same object as SimpleConfig, typed as
      ''' the general configuration resource, so access through the interface sees no separate
      ''' state.
      ''' </summary>
      Private ReadOnly Property ISmartSenseCompilationBLEProfileBuilder_Config As SmartSenseConfigurationResource Implements ISmartSenseCompilationBLEProfileBuilder.Config
         Get
            Return SimpleConfig
         End Get
      End Property

      ''' <summary>
      ''' Typed access to the simple configuration used by all build steps; the interface only sees
      ''' the general type through the member above.
      ''' </summary>
      Public ReadOnly Property SimpleConfig As SmartSenseSimpleConfigurationResource
         Get
            Return m_SimpleConfig
         End Get
      End Property
#End Region

      ''' <summary>
      ''' Constructor
      ''' </summary>
      ''' <param name="moduleOutput"></param>
      ''' <param name="simpleConfig"></param>
      Public Sub New(ByVal moduleOutput As SmartSenseModuleCompilationOutput, ByVal simpleConfig As SmartSenseSimpleConfigurationResource)
         ' Both arguments are stored as given without validation; nothing is read from them until
         ' BuildProfile runs, so changes made to them before that call are picked up.
         m_ModuleOutput = moduleOutput
         m_SimpleConfig = simpleConfig
      End Sub

      ''' <summary>
      ''' Builds the BLE profile
      ''' </summary>
      ''' <param name="profile"></param>
      Public Sub BuildProfile(ByVal profile As BLEProfile) Implements ISmartSenseCompilationBLEProfileBuilder.BuildProfile
         ' Order matters: capabilities come first because BuildProfileGlobalConfiguration packs
         ' simpleProfile.Capabilities into GlobalCapabilities, and offsets come last because the
         ' earlier steps append group and custom action elements that shift every later offset.
         ' The argument goes to methods taking DefaultSmartSenseBLEProfile, so the profile must be
         ' of that type or the implicit conversion throws an InvalidCastException.
         BuildProfileCapabilities(profile)
         BuildProfileConfigurationSection(profile)
         ' Live data is built after configuration, although neither section reads the other; both
         ' read the same group definitions, so their lists line up by position.
         BuildProfileLiveDataSection(profile)

         'Compute the profile structured characteristic elements offset 
         ComputeProfileStructuredCharacteristicElementsOffset(profile)
      End Sub

      ''' <summary>
      ''' Builds the capabilities of the profiles
      ''' </summary>
      ''' <param name="simpleProfile"></param>
      Private Sub BuildProfileCapabilities(ByVal simpleProfile As DefaultSmartSenseBLEProfile)
         ' The temperature capability follows the setpoint switch, not ShowTemperature; the
         ' ambient temperature reading is reported separately through HasAmbientTemperature in the
         ' global configuration.
         simpleProfile.Capabilities.Value.HasTemperature.Value = Me.SimpleConfig.ShowTemperatureSetpoint.Value
         simpleProfile.Capabilities.Value.HasLights.Value = Me.SimpleConfig.ShowLight.Value
         simpleProfile.Capabilities.Value.HasFan.Value = Me.SimpleConfig.ShowFanSpeed.Value
         simpleProfile.Capabilities.Value.HasSunblinds.Value = Me.SimpleConfig.ShowSunblind.Value
         simpleProfile.Capabilities.Value.HasScenes.Value = Me.SimpleConfig.ShowScenes.Value
         ' HasActions uses the same effective custom actions test that gates both custom action
         ' lists, so the flag is set exactly when those lists are filled.
         simpleProfile.Capabilities.Value.HasActions.Value = Me.SimpleConfig.GetEffectiveShowCustomActionsValue
         simpleProfile.Capabilities.Value.HasHVAC.Value = Me.SimpleConfig.GetEffectiveShowHvacModeValue()
         ' The schedule flag needs both the effective schedules value and ShowSchedulesInPca; the
         ' same pair decides menu bit 4 and whether the first schedule's setpoints are looked up,
         ' so these three places must change together.
         simpleProfile.Capabilities.Value.HasSchedule.Value = Me.SimpleConfig.GetEffectiveShowSchedulesValue AndAlso Me.SimpleConfig.ScheduleComponent.Value.ShowSchedulesInPca.Value
      End Sub

      ''' <summary>
      ''' Builds the configuration section of the profile
      ''' </summary>
      ''' <param name="simpleProfile"></param>
      Private Sub BuildProfileConfigurationSection(ByVal simpleProfile As DefaultSmartSenseBLEProfile)
         ' Each step writes into its own characteristic of the configuration service; the group
         ' and custom action steps append elements, so running this section twice on one profile
         ' would add every element twice.
         BuildProfileGlobalConfiguration(simpleProfile)
         BuildProfileLightGroupsConfiguration(simpleProfile)
         BuildProfileSunblindGroupsConfiguration(simpleProfile)
         BuildProfileCustomActionsConfiguration(simpleProfile)
         BuildProfileSchedulesConfiguration(simpleProfile)
      End Sub

      ''' <summary>
      ''' Builds the live data section of the profile
      ''' </summary>
      ''' <param name="simpleProfile"></param>
      Private Sub BuildProfileLiveDataSection(ByVal simpleProfile As DefaultSmartSenseBLEProfile)
         ' The light, sunblind and custom action live data lists are appended in the same
         ' collection order as their configuration lists, which keeps element i of each pair
         ' pointing at the same group or action.
         BuildProfileGlobalLiveData(simpleProfile)
         BuildProfileLightsLiveData(simpleProfile)
         BuildProfileSunblindsLiveData(simpleProfile)
         BuildProfileCustomActionsLiveData(simpleProfile)
      End Sub

      ''' <summary>
      ''' Builds the global configuration elements of the profile
      ''' </summary>
      ''' <param name="simpleProfile"></param>
      Private Sub BuildProfileGlobalConfiguration(ByVal simpleProfile As DefaultSmartSenseBLEProfile)
         ' The global configuration is edited in place through the characteristic's value; nothing
         ' is returned.
         Dim globalConfig As DefaultSmartSenseBLEGlobalConfiguration = simpleProfile.ConfigurationSection.ConfigurationService.GlobalConfigurationCharacteristic.Value.Value
         ' The sunblind definition is used here only for the global rotation mode;
         ' GetGlobalSunblindRotationMode returns None when the definition is Nothing.
         Dim sunblindGroupsDefinition As SmartSenseSunblindGroupDefinition = Me.SimpleConfig.SunblindGroupDefinition.Value.GetGroupDefinition()

         ' The CO2 and humidity lookups serve only to decide HasCO2 and HasHumidity below, while
         ' HasEcoVue comes straight from ShowEcoVue and needs no register.
         Dim ecoVueRegisterIndex As Integer = Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(Me.SimpleConfig.Co2Value.Value.GetValue)
         Dim humidityRegisterIndex As Integer = Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(Me.SimpleConfig.HumidityValue.Value.GetValue)

         ' The SI measurement system gives 1, any other system gives 0.
         globalConfig.TemperatureUnit.Value.Value = If(Me.SimpleConfig.Project.MeasurementSystem = MeasurementSystem.Si, 1, 0)
         ' In absolute mode the limits are the configured range; in relative mode both come from
         ' one offset, forced negative for the minimum and positive for the maximum. Example: a
         ' relative value of 2 or -2 gives minimum -2 and maximum 2.
         globalConfig.TemperatureMinimumSetpoint.Value.Value = If(Me.SimpleConfig.TemperatureSetpointLimitMode.Value = SmartSenseLimitMode.Absolute, Me.SimpleConfig.TemperatureSetpointLimitRangeMinValue.Value, -1 * Math.Abs(Me.SimpleConfig.TemperatureSetpointLimitRelativeValue.Value))
         globalConfig.TemperatureMaximumSetpoint.Value.Value = If(Me.SimpleConfig.TemperatureSetpointLimitMode.Value = SmartSenseLimitMode.Absolute, Me.SimpleConfig.TemperatureSetpointLimitRangeMaxValue.Value, Math.Abs(Me.SimpleConfig.TemperatureSetpointLimitRelativeValue.Value))
         ' The setpoint increment feeds both the step and the display precision, so changing
         ' GetTemperatureSetpointIncrementValue changes both fields.
         globalConfig.TemperatureSetpointStep.Value.Value = Me.SimpleConfig.GetTemperatureSetpointIncrementValue()
         globalConfig.TemperatureDisplayPrecision.Value.Value = Me.SimpleConfig.GetTemperatureSetpointIncrementValue()
         ' Relative mode gives 1 and absolute mode gives 0, matching the two branches chosen for
         ' the limits above.
         globalConfig.TemperatureIsRelative.Value.Value = If(Me.SimpleConfig.TemperatureSetpointLimitMode.Value = SmartSenseLimitMode.Relative, 1, 0)
         ' Global light controls follow ShowLight, the same switch that sets the HasLights
         ' capability.
         globalConfig.HasGlobalLightControls.Value.Value = Me.SimpleConfig.ShowLight.Value
         
         ' OnOff maps to one step, Level to three and Analog to zero; a mode outside these three
         ' leaves FanStepCount as it was. The count is written even when ShowFanSpeed is off,
         ' whereas fan registers are looked up only when it is on.
         Select Case Me.SimpleConfig.FanSpeedMode.Value
            Case SmartSenseFanSpeedMode.OnOff
               globalConfig.FanStepCount.Value.Value = 1
            Case SmartSenseFanSpeedMode.Level
               globalConfig.FanStepCount.Value.Value = 3
            Case SmartSenseFanSpeedMode.Analog
               globalConfig.FanStepCount.Value.Value = 0
         End Select

         globalConfig.FanHasAuto.Value.Value = Me.SimpleConfig.FanSpeedSupportAutoMode.Value
         ' The mapped rotation mode is stored as the SByte values of SunblindRotationMode below: 0
         ' for none, 1 for 90 and 2 for 180.
         globalConfig.GlobalBlindRotationMode.Value.Value = GetGlobalSunblindRotationMode(sunblindGroupsDefinition)
         ' -1 means GetValueRegisterIndex found no register for the value, so each flag is true
         ' only when its value was compiled into a register.
         globalConfig.HasCO2.Value.Value = ecoVueRegisterIndex <> -1
         globalConfig.HasHumidity.Value.Value = humidityRegisterIndex <> -1
         globalConfig.HasAmbientTemperature.Value.Value = Me.SimpleConfig.ShowTemperature.Value
         globalConfig.HasEcoVue.Value.Value = Me.SimpleConfig.ShowEcoVue.Value
         ' Bit mask: 1 for the internal temperature sensor, 2 for the internal humidity sensor;
         ' see FormatUseInternalSensorsOnRemoteControl.
         globalConfig.UseInternalSensorsOnRemoteControl.Value.Value = FormatUseInternalSensorsOnRemoteControl(Me.SimpleConfig)
         ' The constant 180 is used regardless of configuration.
         globalConfig.BLEUpdateRate.Value.Value = BLEUpdateRateDefaultValue
         ' Packs the flags set by BuildProfileCapabilities into one number; see FormatCapabilities
         ' for the bit values.
         globalConfig.GlobalCapabilities.Value.Value = FormatCapabilities(simpleProfile.Capabilities.Value)
         globalConfig.HasOccupancy.Value.Value = Me.SimpleConfig.ShowOccupancy.Value
         ' HasHVACMode uses the effective value, while FormatHVACModeFilter tests the raw
         ' ShowHvacMode switch, so the flag and the filter come from different inputs.
         globalConfig.HasHVACMode.Value.Value = Me.SimpleConfig.GetEffectiveShowHvacModeValue()
         ' Bit mask of settings, PCA info and schedules; see FormatMenuSettings.
         globalConfig.MenuSettings.Value.Value = FormatMenuSettings(Me.SimpleConfig)

         ' Auto support for the setpoint comes from the effective value helper rather than a raw
         ' switch.
         globalConfig.TemperatureSetpointHasAuto.Value.Value = Me.SimpleConfig.GetEffectiveTemperatureSetpointSupportAutoModeValue()
         globalConfig.HVACModeFilter.Value.Value = FormatHVACModeFilter(Me.SimpleConfig)

      End Sub

      ''' <summary>
      ''' Builds the light groups configuration elements of the profile
      ''' </summary>
      ''' <param name="simpleProfile"></param>
      Private Sub BuildProfileLightGroupsConfiguration(ByVal simpleProfile As DefaultSmartSenseBLEProfile)
         ' The light groups configuration is edited in place; its Groups list receives one entry
         ' per light group.
         Dim lightGroupsConfiguration As DefaultSmartSenseBLELightGroupsConfiguration = simpleProfile.ConfigurationSection.ConfigurationService.LightGroupsConfigurationCharacteristic.Value.Value

         'create the light configuration
         Dim lightGroupsDefinition As SmartSenseLightGroupDefinition = Me.SimpleConfig.LightGroupDefinition.Value.GetGroupDefinition()

         ' A Nothing definition leaves the group list empty; BuildProfileLightsLiveData checks the
         ' same definition, so both light lists stay empty together.
         If lightGroupsDefinition IsNot Nothing Then
            For Each singleLightGroup As SmartSenseLightGroup In lightGroupsDefinition.LightGroups.Value
               ' The index is the group's position found by IndexOf, so with distinct entries it
               ' runs 0, 1, 2 in loop order; an entry occurring twice would get the index of its
               ' first occurrence.
               Dim index As Integer = lightGroupsDefinition.LightGroups.Value.IndexOf(singleLightGroup)
               Dim singleLightGroupConfiguration As New DefaultSmartSenseBLELightGroupConfiguration()
               singleLightGroupConfiguration.Index.Value.Value = index
               ' Display name and enabled state are written as placeholder tags rather than
               ' values; index 1 gives {LightGroup[1].DisplayName}, using the same index as the
               ' Index field above.
               singleLightGroupConfiguration.DisplayName.ValueTag.Value = FormatLightGroupValueTag(index, "DisplayName")
               ' Capabilities is 1 for an OnOff group and 0 for any other light mode.
               singleLightGroupConfiguration.Capabilities.Value.Value = If(singleLightGroup.LightMode.Value = SmartSenseLightMode.OnOff, 1, 0)
               ' Auto support is a setting of the whole definition, copied into every group.
               singleLightGroupConfiguration.HasAuto.Value.Value = lightGroupsDefinition.SupportAutoMode.Value
               singleLightGroupConfiguration.Enabled.ValueTag.Value = FormatLightGroupValueTag(index, "Enabled")
               ' Appended in collection order, so an element's position in the list equals its
               ' Index.
               lightGroupsConfiguration.Groups.Elements.Value.Add(singleLightGroupConfiguration)
            Next
         End If
      End Sub

      ''' <summary>
      ''' Builds the sunblind groups configuration elements of the profile
      ''' </summary>
      ''' <param name="simpleProfile"></param>
      Private Sub BuildProfileSunblindGroupsConfiguration(ByVal simpleProfile As DefaultSmartSenseBLEProfile)
         ' The sunblind groups configuration is edited in place; its Groups list receives one
         ' entry per sunblind group.
         Dim sunblindGroupsConfiguration As DefaultSmartSenseBLESunblindGroupsConfiguration = simpleProfile.ConfigurationSection.ConfigurationService.SunblindGroupsConfigurationCharacteristic.Value.Value

         'create the sunblind configuration
         Dim sunblindGroupsDefinition As SmartSenseSunblindGroupDefinition = Me.SimpleConfig.SunblindGroupDefinition.Value.GetGroupDefinition()

         ' As for lights, a Nothing definition leaves both this list and the sunblind live data
         ' list empty.
         If sunblindGroupsDefinition IsNot Nothing Then
            For Each singleSunblindGroup As SmartSenseSunblindGroup In sunblindGroupsDefinition.SunblindGroups.Value
               ' Index is the position in SunblindGroups, found with IndexOf the same way as for
               ' light groups.
               Dim index As Integer = sunblindGroupsDefinition.SunblindGroups.Value.IndexOf(singleSunblindGroup)
               Dim singleSunblindGroupConfiguration As New DefaultSmartSenseBLESunblindGroupConfiguration()
               singleSunblindGroupConfiguration.Index.Value.Value = index
               ' Index 0 gives the tag {SunblindGroup[0].DisplayName}.
               singleSunblindGroupConfiguration.DisplayName.ValueTag.Value = FormatSunblindGroupValueTag(index, "DisplayName")
               ' The group's own SunblindMode is stored as its raw integer value, unlike the
               ' global rotation mode, which is mapped through SunblindRotationMode.
               singleSunblindGroupConfiguration.RotationMode.Value.Value = CInt(singleSunblindGroup.SunblindMode.Value)
               ' Auto support is a setting of the whole definition, copied into every sunblind
               ' group.
               singleSunblindGroupConfiguration.HasAuto.Value.Value = sunblindGroupsDefinition.SupportAutoMode.Value
               singleSunblindGroupConfiguration.Enabled.ValueTag.Value = FormatSunblindGroupValueTag(index, "Enabled")
               ' Appended in collection order, so position matches Index and the live data list
               ' built later.
               sunblindGroupsConfiguration.Groups.Elements.Value.Add(singleSunblindGroupConfiguration)
            Next
         End If
      End Sub

      ''' <summary>
      ''' Builds the custom action elements of the profile
      ''' </summary>
      ''' <param name="simpleProfile"></param>
      Private Sub BuildProfileCustomActionsConfiguration(ByVal simpleProfile As DefaultSmartSenseBLEProfile)
         ' Custom actions are configured only when the effective show value is true; otherwise the
         ' list is left untouched, and BuildProfileCustomActionsLiveData applies the same test.
         If Me.SimpleConfig.GetEffectiveShowCustomActionsValue() Then

            Dim customActionsConfiguration As DefaultSmartSenseBLECustomActionsConfiguration = simpleProfile.ConfigurationSection.ConfigurationService.CustomActionsConfigurationCharacteristic.Value.Value

            ' The holder collection, not the resolved actions, is iterated, so its count fixes the
            ' number of entries.
            Dim customActionsCollection As SmartSenseEntityOwnableObjectPropertyContainerCollection(Of SmartSenseEntityCustomActionHolder) = Me.SimpleConfig.CustomActionComponent.Value.CustomActions.Value

            ' Every holder gets an entry, including one whose custom action cannot be resolved;
            ' the live data loop also adds one entry per holder, keeping the two lists the same
            ' length.
            For Each customActionHolder As SmartSenseEntityCustomActionHolder In customActionsCollection

               ' Position of the holder in the collection, found with IndexOf as for the groups.
               Dim index As Integer = customActionsCollection.IndexOf(customActionHolder)
               Dim singlecustomActionConfiguration As New DefaultSmartSenseBLECustomActionConfiguration()
               singlecustomActionConfiguration.Index.Value.Value = index
               ' Index 0 gives the tag {CustomAction[0].DisplayName}; the enabled tag below uses
               ' the same index.
               singlecustomActionConfiguration.DisplayName.ValueTag.Value = FormatCustomActionValueTag(index, "DisplayName")
               singlecustomActionConfiguration.Enabled.ValueTag.Value = FormatCustomActionValueTag(index, "Enabled")
               customActionsConfiguration.CustomActions.Elements.Value.Add(singlecustomActionConfiguration)

            Next

         End If
      End Sub

      ''' <summary>
      ''' Builds the global live data elements of the profile
      ''' </summary>
      ''' <param name="simpleProfile"></param>
      Private Sub BuildProfileGlobalLiveData(ByVal simpleProfile As DefaultSmartSenseBLEProfile)
         ' Every lookup below uses the same register table; a -1 result becomes a Nothing tag
         ' instead of a register tag.
         Dim globalLiveData As DefaultSmartSenseBLEGlobalLiveData = simpleProfile.LiveDataSection.LiveDataService.GlobalLiveDataCharacteristic.Value.Value

         ' EcoVue, humidity, CO2 and heating/cooling status each get their own register tag here;
         ' the global configuration decides HasCO2 from the CO2 value register only.
         Dim ecoVueRegisterIndex As Integer = Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(Me.SimpleConfig.EcoVueValue.Value.GetValue)
         Dim humidityRegisterIndex As Integer = Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(Me.SimpleConfig.HumidityValue.Value.GetValue)
         Dim co2RegisterIndex As Integer = Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(Me.SimpleConfig.Co2Value.Value.GetValue)
         Dim hvacStatusRegisterIndex As Integer = Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(Me.SimpleConfig.HeatingCoolingValue.Value.GetValue)

         ' Ambient temperature, setpoint and setpoint feedback are looked up unconditionally,
         ' whatever the show switches say.
         Dim ambientTemperatureRegisterIndex As Integer = Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(Me.SimpleConfig.TemperatureValue.Value.GetValue)
         Dim temperatureSetpointRegisterIndex As Integer = Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(Me.SimpleConfig.TemperatureSetpointValue.Value.GetValue)
         Dim temperatureSetpointFeedbackRegisterIndex As Integer = Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(Me.SimpleConfig.TemperatureSetpointFeedbackValue.Value.GetValue)

         ' Fan indices start at -1 so that, when the fan is hidden or its mode is none of the
         ' three cases, both fan tags end up Nothing.
         Dim fanSpeedRegisterIndex As Integer = -1
         Dim fanSpeedFeedbackRegisterIndex As Integer = -1

         ' Occupancy is looked up unconditionally, while HasOccupancy in the configuration follows
         ' ShowOccupancy.
         Dim occupancyRegisterIndex As Integer = Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(Me.SimpleConfig.OccupancyValue.Value.GetValue)

         ' Remote temperature, humidity and status each come in an A and a B variant, each with
         ' its own register lookup and tag.
         Dim remoteTemperatureARegisterIndex As Integer = Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(Me.SimpleConfig.SystemRemoteTemperatureAValue.Value.GetValue)
         Dim remoteTemperatureBRegisterIndex As Integer = Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(Me.SimpleConfig.SystemRemoteTemperatureBValue.Value.GetValue)
         Dim remoteHumidityARegisterIndex As Integer = Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(Me.SimpleConfig.SystemRemoteHumidityAValue.Value.GetValue)
         Dim remoteHumidityBRegisterIndex As Integer = Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(Me.SimpleConfig.SystemRemoteHumidityBValue.Value.GetValue)
         Dim remoteStatusARegisterIndex As Integer = Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(Me.SimpleConfig.SystemRemoteStatusAValue.Value.GetValue)
         Dim remoteStatusBRegisterIndex As Integer = Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(Me.SimpleConfig.SystemRemoteStatusBValue.Value.GetValue)
         Dim hvacModeRegisterIndex As Integer = Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(Me.SimpleConfig.HvacModeValue.Value.GetValue)

         ' Only the register pair matching the configured fan mode is read; values configured for
         ' the other modes are ignored even if they have registers.
         If Me.SimpleConfig.ShowFanSpeed.Value Then
            Select Case SimpleConfig.FanSpeedMode.Value
               Case SmartSenseFanSpeedMode.OnOff
                  fanSpeedRegisterIndex = Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(Me.SimpleConfig.FanSpeedOnOffValue.Value.GetValue)
                  fanSpeedFeedbackRegisterIndex = Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(Me.SimpleConfig.FanSpeedOnOffFeedbackValue.Value.GetValue)
               Case SmartSenseFanSpeedMode.Level
                  fanSpeedRegisterIndex = Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(Me.SimpleConfig.FanSpeedLevelValue.Value.GetValue)
                  fanSpeedFeedbackRegisterIndex = Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(Me.SimpleConfig.FanSpeedLevelFeedbackValue.Value.GetValue)
               Case SmartSenseFanSpeedMode.Analog
                  fanSpeedRegisterIndex = Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(Me.SimpleConfig.FanSpeedAnalogValue.Value.GetValue)
                  fanSpeedFeedbackRegisterIndex = Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(Me.SimpleConfig.FanSpeedAnalogFeedbackValue.Value.GetValue)
            End Select
         End If

         ' Schedule setpoint indices default to -1 and stay there unless schedules are shown in
         ' the PCA and at least one schedule exists.
         Dim occupancyHeatingSetpointRegisterIndex As Integer = -1
         Dim occupancyCoolingSetpointRegisterIndex As Integer = -1
         Dim unoccupancyHeatingSetpointRegisterIndex As Integer = -1
         Dim unoccupancyCoolingSetpointRegisterIndex As Integer = -1
         Dim bypassHeatingSetpointRegisterIndex As Integer = -1
         Dim bypassCoolingSetpointRegisterIndex As Integer = -1
         Dim standbyHeatingSetpointRegisterIndex As Integer = -1
         Dim standbyCoolingSetpointRegisterIndex As Integer = -1


         ' Same condition as the HasSchedule capability and menu bit 4.
         If Me.SimpleConfig.GetEffectiveShowSchedulesValue AndAlso Me.SimpleConfig.ScheduleComponent.Value.ShowSchedulesInPca.Value Then
            ' Only the first schedule supplies setpoints; FirstOrDefault returns Nothing for an
            ' empty list, which keeps all eight indices at -1.
            Dim firstSchedule As SmartSenseSchedule = Me.SimpleConfig.ScheduleComponent.Value.Schedules.Value.FirstOrDefault
            If firstSchedule IsNot Nothing Then
               ' Each of the four occupancy states (occupied, unoccupied, bypass, standby) has a
               ' heating and a cooling setpoint, giving eight lookups.
               occupancyHeatingSetpointRegisterIndex = Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(firstSchedule.OccupancySetpointsOccupiedHeatingSetpointValue.Value.GetValue)
               occupancyCoolingSetpointRegisterIndex = Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(firstSchedule.OccupancySetpointsOccupiedCoolingSetpointValue.Value.GetValue)
               unoccupancyHeatingSetpointRegisterIndex = Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(firstSchedule.OccupancySetpointsUnoccupiedHeatingSetpointValue.Value.GetValue)
               unoccupancyCoolingSetpointRegisterIndex = Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(firstSchedule.OccupancySetpointsUnoccupiedCoolingSetpointValue.Value.GetValue)
               bypassHeatingSetpointRegisterIndex = Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(firstSchedule.OccupancySetpointsBypassHeatingSetpointValue.Value.GetValue)
               bypassCoolingSetpointRegisterIndex = Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(firstSchedule.OccupancySetpointsBypassCoolingSetpointValue.Value.GetValue)
               standbyHeatingSetpointRegisterIndex = Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(firstSchedule.OccupancySetpointsStandbyHeatingSetpointValue.Value.GetValue)
               standbyCoolingSetpointRegisterIndex = Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(firstSchedule.OccupancySetpointsStandbyCoolingSetpointValue.Value.GetValue)
            End If
         End If

         ' Example: a register index of 7 gives the tag {Register:7}; -1 gives Nothing.
         globalLiveData.Ecovue.ValueTag.Value = If(ecoVueRegisterIndex <> -1, FormatRegisterValueTag(ecoVueRegisterIndex), Nothing)
         globalLiveData.HumidityValue.ValueTag.Value = If(humidityRegisterIndex <> -1, FormatRegisterValueTag(humidityRegisterIndex), Nothing)
         globalLiveData.CO2Value.ValueTag.Value = If(co2RegisterIndex <> -1, FormatRegisterValueTag(co2RegisterIndex), Nothing)
         globalLiveData.HVACStatus.ValueTag.Value = If(hvacStatusRegisterIndex <> -1, FormatRegisterValueTag(hvacStatusRegisterIndex), Nothing)

         globalLiveData.AmbientTemperature.ValueTag.Value = If(ambientTemperatureRegisterIndex <> -1, FormatRegisterValueTag(ambientTemperatureRegisterIndex), Nothing)
         globalLiveData.TemperatureSetpoint.ValueTag.Value = If(temperatureSetpointRegisterIndex <> -1, FormatRegisterValueTag(temperatureSetpointRegisterIndex), Nothing)
         globalLiveData.TemperatureSetpointFeedback.ValueTag.Value = If(temperatureSetpointFeedbackRegisterIndex <> -1, FormatRegisterValueTag(temperatureSetpointFeedbackRegisterIndex), Nothing)
         ' With the fan hidden these two tags are Nothing, because both indices kept their -1
         ' start value.
         globalLiveData.FanSpeed.ValueTag.Value = If(fanSpeedRegisterIndex <> -1, FormatRegisterValueTag(fanSpeedRegisterIndex), Nothing)
         globalLiveData.FanSpeedFeedback.ValueTag.Value = If(fanSpeedFeedbackRegisterIndex <> -1, FormatRegisterValueTag(fanSpeedFeedbackRegisterIndex), Nothing)
         globalLiveData.Occupancy.ValueTag.Value = If(occupancyRegisterIndex <> -1, FormatRegisterValueTag(occupancyRegisterIndex), Nothing)

         ' Remote A and B values are tagged independently, so one can have a tag while the other
         ' is Nothing.
         globalLiveData.RemoteAmbientTemperatureA.ValueTag.Value = If(remoteTemperatureARegisterIndex <> -1, FormatRegisterValueTag(remoteTemperatureARegisterIndex), Nothing)
         globalLiveData.RemoteAmbientTemperatureB.ValueTag.Value = If(remoteTemperatureBRegisterIndex <> -1, FormatRegisterValueTag(remoteTemperatureBRegisterIndex), Nothing)
         globalLiveData.RemoteHumidityA.ValueTag.Value = If(remoteHumidityARegisterIndex <> -1, FormatRegisterValueTag(remoteHumidityARegisterIndex), Nothing)
         globalLiveData.RemoteHumidityB.ValueTag.Value = If(remoteHumidityBRegisterIndex <> -1, FormatRegisterValueTag(remoteHumidityBRegisterIndex), Nothing)
         globalLiveData.RemoteStatusA.ValueTag.Value = If(remoteStatusARegisterIndex <> -1, FormatRegisterValueTag(remoteStatusARegisterIndex), Nothing)
         globalLiveData.RemoteStatusB.ValueTag.Value = If(remoteStatusBRegisterIndex <> -1, FormatRegisterValueTag(remoteStatusBRegisterIndex), Nothing)
         globalLiveData.HVACModeValue.ValueTag.Value = If(hvacModeRegisterIndex <> -1, FormatRegisterValueTag(hvacModeRegisterIndex), Nothing)

         ' Tags are written for all eight setpoints; they are Nothing unless the schedule
         ' condition above held and each value has a register.
         globalLiveData.OccupiedHeatingSetpoint.ValueTag.Value = If(occupancyHeatingSetpointRegisterIndex <> -1, FormatRegisterValueTag(occupancyHeatingSetpointRegisterIndex), Nothing)
         globalLiveData.OccupiedCoolingSetpoint.ValueTag.Value = If(occupancyCoolingSetpointRegisterIndex <> -1, FormatRegisterValueTag(occupancyCoolingSetpointRegisterIndex), Nothing)
         globalLiveData.UnoccupiedHeatingSetpoint.ValueTag.Value = If(unoccupancyHeatingSetpointRegisterIndex <> -1, FormatRegisterValueTag(unoccupancyHeatingSetpointRegisterIndex), Nothing)
         globalLiveData.UnoccupiedCoolingSetpoint.ValueTag.Value = If(unoccupancyCoolingSetpointRegisterIndex <> -1, FormatRegisterValueTag(unoccupancyCoolingSetpointRegisterIndex), Nothing)
         globalLiveData.StandbyHeatingSetpoint.ValueTag.Value = If(standbyHeatingSetpointRegisterIndex <> -1, FormatRegisterValueTag(standbyHeatingSetpointRegisterIndex), Nothing)
         globalLiveData.StandbyCoolingSetpoint.ValueTag.Value = If(standbyCoolingSetpointRegisterIndex <> -1, FormatRegisterValueTag(standbyCoolingSetpointRegisterIndex), Nothing)
         globalLiveData.BypassHeatingSetpoint.ValueTag.Value = If(bypassHeatingSetpointRegisterIndex <> -1, FormatRegisterValueTag(bypassHeatingSetpointRegisterIndex), Nothing)
         globalLiveData.BypassCoolingSetpoint.ValueTag.Value = If(bypassCoolingSetpointRegisterIndex <> -1, FormatRegisterValueTag(bypassCoolingSetpointRegisterIndex), Nothing)
      End Sub

      ''' <summary>
      ''' Builds the light groups live data elements of the profile
      ''' </summary>
      ''' <param name="simpleProfile"></param>
      Private Sub BuildProfileLightsLiveData(ByVal simpleProfile As DefaultSmartSenseBLEProfile)
         ' Holds the lights live data characteristic, edited in place.
         Dim globalLiveData As DefaultSmartSenseBLELightsLiveData = simpleProfile.LiveDataSection.LiveDataService.LightsLiveDataCharacteristic.Value.Value

         'create the light configuration
         Dim lightGroupsDefinition As SmartSenseLightGroupDefinition = Me.SimpleConfig.LightGroupDefinition.Value.GetGroupDefinition()

         ' With no light definition, neither the global light tags nor any group entries are set.
         If lightGroupsDefinition IsNot Nothing Then

            ' The global light value and its feedback get tags of their own, separate from any
            ' group.
            Dim globalLightValueRegisterIndex As Integer = Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(lightGroupsDefinition.GlobalLightValue.Value.GetValue)
            Dim globalLightFeedbackValueRegisterIndex As Integer = Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(lightGroupsDefinition.GlobalLightFeedbackValue.Value.GetValue)

            globalLiveData.GlobalLightsIntensity.ValueTag.Value = If(globalLightValueRegisterIndex <> -1, FormatRegisterValueTag(globalLightValueRegisterIndex), Nothing)
            globalLiveData.GlobalLightsIntensityFeedback.ValueTag.Value = If(globalLightFeedbackValueRegisterIndex <> -1, FormatRegisterValueTag(globalLightFeedbackValueRegisterIndex), Nothing)

            ' One live data entry per light group, in the same order as the light group
            ' configuration list.
            For Each singleLightGroup As SmartSenseLightGroup In lightGroupsDefinition.LightGroups.Value
               Dim singleLightGroupLiveData As New DefaultSmartSenseBLELightGroupLiveData()
               ' Intensity, feedback and color start at -1; intensity and feedback then get tags,
               ' while LightColor keeps only -1 with no tag in this method.
               singleLightGroupLiveData.LightIntensity.Value.Value = -1
               singleLightGroupLiveData.LightIntensityFeedback.Value.Value = -1
               singleLightGroupLiveData.LightColor.Value.Value = -1

               ' A group with neither register still gets an entry with Nothing tags, so the list
               ' stays parallel to the configuration list.
               Dim lightValueRegisterIndex As Integer = Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(singleLightGroup.LightValue.Value.GetValue)
               Dim lightFeedbackValueRegisterIndex As Integer = Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(singleLightGroup.LightFeedbackValue.Value.GetValue)

               singleLightGroupLiveData.LightIntensity.ValueTag.Value = If(lightValueRegisterIndex <> -1, FormatRegisterValueTag(lightValueRegisterIndex), Nothing)
               singleLightGroupLiveData.LightIntensityFeedback.ValueTag.Value = If(lightFeedbackValueRegisterIndex <> -1, FormatRegisterValueTag(lightFeedbackValueRegisterIndex), Nothing)
               globalLiveData.Groups.Elements.Value.Add(singleLightGroupLiveData)
            Next
         End If
      End Sub

      ''' <summary>
      ''' Builds the sunblind groups live data elements of the profile
      ''' </summary>
      ''' <param name="simpleProfile"></param>
      Private Sub BuildProfileSunblindsLiveData(ByVal simpleProfile As DefaultSmartSenseBLEProfile)
         ' Holds the sunblinds live data characteristic, edited in place.
         Dim sunblindLiveData As DefaultSmartSenseBLESunblindsLiveData = simpleProfile.LiveDataSection.LiveDataService.SunblindsLiveDataCharacteristic.Value.Value

         'create the sunblind configuration
         Dim sunblindGroupsDefinition As SmartSenseSunblindGroupDefinition = Me.SimpleConfig.SunblindGroupDefinition.Value.GetGroupDefinition()

         ' With no sunblind definition, neither the global sunblind tags nor any group entries are
         ' set.
         If sunblindGroupsDefinition IsNot Nothing Then

            ' Translation values feed the level tags and rotation values the rotation tags, each
            ' paired with a feedback register.
            Dim globalSunblindTranslationRegisterIndex As Integer = Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(sunblindGroupsDefinition.GlobalSunblindTranslationValue.Value.GetValue)
            Dim globalSunblindTranslationFeedbackRegisterIndex As Integer = Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(sunblindGroupsDefinition.GlobalSunblindTranslationFeedbackValue.Value.GetValue)

            Dim globalSunblindRotationRegisterIndex As Integer = Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(sunblindGroupsDefinition.GlobalSunblindRotationValue.Value.GetValue)
            Dim globalSunblindRotationFeedbackRegisterIndex As Integer = Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(sunblindGroupsDefinition.GlobalSunblindRotationFeedbackValue.Value.GetValue)


            sunblindLiveData.GlobalSunblindLevel.ValueTag.Value = If(globalSunblindTranslationRegisterIndex <> -1, FormatRegisterValueTag(globalSunblindTranslationRegisterIndex), Nothing)
            sunblindLiveData.GlobalSunblindLevelFeedback.ValueTag.Value = If(globalSunblindTranslationFeedbackRegisterIndex <> -1, FormatRegisterValueTag(globalSunblindTranslationFeedbackRegisterIndex), Nothing)

            sunblindLiveData.GlobalSunblindRotation.ValueTag.Value = If(globalSunblindRotationRegisterIndex <> -1, FormatRegisterValueTag(globalSunblindRotationRegisterIndex), Nothing)
            sunblindLiveData.GlobalSunblindRotationFeedback.ValueTag.Value = If(globalSunblindRotationFeedbackRegisterIndex <> -1, FormatRegisterValueTag(globalSunblindRotationFeedbackRegisterIndex), Nothing)

            ' One live data entry per sunblind group, in the same order as the sunblind
            ' configuration list.
            For Each singleSunblindGroup As SmartSenseSunblindGroup In sunblindGroupsDefinition.SunblindGroups.Value
               Dim singleSunblindGroupLiveData As New DefaultSmartSenseBLESunblindGroupLiveData()

               ' The group's translation value and its feedback feed the SunblindLevel and
               ' SunblindLevelFeedback tags below; the rotation pair feeds the rotation tags.
               Dim ecoVueRegisterIndex As Integer = Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(singleSunblindGroup.SunblindTranslationValue.Value.GetValue)
               Dim humidityRegisterIndex As Integer = Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(singleSunblindGroup.SunblindTranslationFeedbackValue.Value.GetValue)

               Dim singleSunblindRotationValueRegisterIndex As Integer = Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(singleSunblindGroup.SunblindRotationValue.Value.GetValue)
               Dim singleSunblindRotationFeedbackRegisterIndex As Integer = Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(singleSunblindGroup.SunblindRotationFeedbackValue.Value.GetValue)

               singleSunblindGroupLiveData.SunblindLevel.ValueTag.Value = If(ecoVueRegisterIndex <> -1, FormatRegisterValueTag(ecoVueRegisterIndex), Nothing)
               singleSunblindGroupLiveData.SunblindLevelFeedback.ValueTag.Value = If(humidityRegisterIndex <> -1, FormatRegisterValueTag(humidityRegisterIndex), Nothing)

               singleSunblindGroupLiveData.SunblindRotation.ValueTag.Value = If(singleSunblindRotationValueRegisterIndex <> -1, FormatRegisterValueTag(singleSunblindRotationValueRegisterIndex), Nothing)
               singleSunblindGroupLiveData.SunblindRotationFeedback.ValueTag.Value = If(singleSunblindRotationFeedbackRegisterIndex <> -1, FormatRegisterValueTag(singleSunblindRotationFeedbackRegisterIndex), Nothing)

               ' Added even when all four tags are Nothing, so positions match the configuration
               ' list.
               sunblindLiveData.Groups.Elements.Value.Add(singleSunblindGroupLiveData)
            Next
         End If
      End Sub

      ''' <summary>
      ''' Builds the custom action live data elements of the profile
      ''' </summary>
      ''' <param name="simpleProfile"></param>
      Private Sub BuildProfileCustomActionsLiveData(ByVal simpleProfile As DefaultSmartSenseBLEProfile)
         ' Same gate as BuildProfileCustomActionsConfiguration; when false the custom actions live
         ' data list stays as it was.
         If Me.SimpleConfig.GetEffectiveShowCustomActionsValue() Then

            Dim customActionsLiveData As DefaultSmartSenseBLECustomActionsLiveData = simpleProfile.LiveDataSection.LiveDataService.CustomActionsLiveDataCharacteristic.Value.Value

            Dim customActionsCollection As SmartSenseEntityOwnableObjectPropertyContainerCollection(Of SmartSenseEntityCustomActionHolder) = Me.SimpleConfig.CustomActionComponent.Value.CustomActions.Value

            ' Holders whose GetCustomAction returns Nothing get an entry with status -1 and no tag,
            ' so this list stays the same length as the configuration list.
            For Each customActionHolder As SmartSenseEntityCustomActionHolder In customActionsCollection
               ' Resolves the holder to its custom action; a Nothing result takes the Else branch.
               Dim singleCustomAction As SmartSenseCustomAction = customActionHolder.GetCustomAction()
               If singleCustomAction IsNot Nothing Then
                  Dim singlecustomActionLiveData As New DefaultSmartSenseBLECustomActionLiveData()
                  ' Status starts at -1; the tag set below, when present, carries the register of
                  ' the action's value.
                  singlecustomActionLiveData.CustomActionStatus.Value.Value = -1

                  ' The action's ActionValue decides the register; -1 leaves the status tag as
                  ' Nothing.
                  Dim valueRegisterIndex As Integer = Me.ModuleOutput.ValueRegisters.GetValueRegisterIndex(singleCustomAction.ActionValue.Value.GetValue)
                  singlecustomActionLiveData.CustomActionStatus.ValueTag.Value = If(valueRegisterIndex <> -1, FormatRegisterValueTag(valueRegisterIndex), Nothing)

                  customActionsLiveData.CustomActions.Elements.Value.Add(singlecustomActionLiveData)
               Else
                  Dim unresolvedCustomActionLiveData As New DefaultSmartSenseBLECustomActionLiveData()
                  unresolvedCustomActionLiveData.CustomActionStatus.Value.Value = -1
                  customActionsLiveData.CustomActions.Elements.Value.Add(unresolvedCustomActionLiveData)
               End If
            Next
         End If
      End Sub

      ''' <summary>
      ''' Compute structured characteristic elements offset, so we know where each element value will be inserted in the compilation output 
      ''' </summary>
      ''' <param name="simpleProfile"></param>
      Private Sub ComputeProfileStructuredCharacteristicElementsOffset(ByVal simpleProfile As DefaultSmartSenseBLEProfile)
         ' Walks every section, service and characteristic of the profile, including ones this
         ' builder never fills; characteristics without structured values are skipped by the next
         ' method.
         For Each profileSection As BLEProfileSection In simpleProfile.Sections.Value
            For Each profileService As BLEService In profileSection.Services.Value
               For Each profileCharacteristic As IBLECharacteristic In profileService.Characteristics.Value
                  Me.ComputeStructuredCharacteristicElementsOffset(profileCharacteristic)
               Next
            Next
         Next
      End Sub

      ''' <summary>
      ''' Computes the structured characteristic elements offset of a single characteristic
      ''' </summary>
      ''' <param name="characteristic"></param>
      Private Sub ComputeStructuredCharacteristicElementsOffset(ByVal characteristic As IBLECharacteristic)
         ' Only structured values have elements to number; the value is then used as an element
         ' container.
         If TypeOf (characteristic.Value) Is BLEStructuredValue Then
            ' The offset restarts at 0 for each characteristic, so element ids are relative to the
            ' start of that characteristic's value, not to the whole profile.
            Dim characteristicOffset As Integer = 0

            For Each element As BLEElement In CType(characteristic.Value, IBLEElementContainer).Elements
               ' Passed ByRef, so each call advances this counter and the next element starts
               ' where the previous one ended.
               Me.ComputeElementIdFromOffset(element, characteristicOffset)
            Next

         End If
      End Sub

      ''' <summary>
      ''' compute the given element offset, and recursively if it an bleelementcontainer
      ''' </summary>
      ''' <param name="element"></param>
      ''' <param name="offset"></param>
      Private Sub ComputeElementIdFromOffset(ByVal element As BLEElement, ByRef offset As Integer)
         ' The id is the element's starting offset, set before its own size is added. Example:
         ' three elements where the first two are 2 and 4 bytes get ids 0, 2 and 6.
         element.Id.FastSetValue(offset)

         ' An element that is not binary representable still gets an id but does not move the
         ' offset.
         If TypeOf (element) Is IBLEBinaryRepresentable Then
            If TypeOf (element) Is IBLEElementContainer Then
               ' A binary collection advances the offset by the size the helper gives for its
               ' ElementsBinarySizeRepresentation, and its children are then numbered after that;
               ' a representable container that is not a collection adds nothing itself, so its
               ' size comes from its children alone.
               If TypeOf (element) Is IBLEBinaryRepresentableCollection Then
                  'if the element is an bleelementcontainer, the total size of its to bue used to compute the next offset
                  offset += BLEBinaryCollectionSizeRepresentationHelper.GetBinarySize(CType(element, IBLEBinaryRepresentableCollection).ElementsBinarySizeRepresentation)
               End If
            Else
               'if the element is not an bleelementcontainer, its simple size can be used to compute the next offset
               offset += CType(element, IBLEBinaryRepresentable).GetBinarySize()
            End If

         End If

         ' Children are numbered after the container's own increment, through the same ByRef
         ' offset, so containers nest to any depth and the offset after the call points past the
         ' whole subtree.
         If TypeOf (element) Is IBLEElementContainer Then
            'its an bleelement container, we must compute each subelement id to compute the next offset
            For Each subEelement As BLEElement In CType(element, IBLEElementContainer).Elements
               Me.ComputeElementIdFromOffset(subEelement, offset)
            Next
         End If
      End Sub

      ''' <summary>
      ''' Formats bleprofile capabilities
      ''' </summary>
      ''' <param name="capabilities"></param>
      ''' <returns></returns>
      Private Function FormatCapabilities(ByVal capabilities As DefaultSmartSenseBLESimpleProfileCapabilities) As UInt64
         ' Bits: temperature 1, lights 2, fan 4, sunblinds 8, scenes 16, actions 32, HVAC 64,
         ' schedule 128. Example: temperature and fan only give 1 Or 4 = 5.
         Return If(capabilities.HasTemperature.Value, 1, 0) _
             Or If(capabilities.HasLights.Value, 2, 0) _
             Or If(capabilities.HasFan.Value, 4, 0) _
             Or If(capabilities.HasSunblinds.Value, 8, 0) _
             Or If(capabilities.HasScenes.Value, 16, 0) _
             Or If(capabilities.HasActions.Value, 32, 0) _
             Or If(capabilities.HasHVAC.Value, 64, 0) _
             Or If(capabilities.HasSchedule.Value, 128, 0)
      End Function

      ''' <summary>
      ''' Formats menu settings
      ''' </summary>
      ''' <returns></returns>
      Private Function FormatMenuSettings(ByVal simpleConfig As SmartSenseSimpleConfigurationResource) As UInt64
         ' Bits: settings 1, PCA info 2, schedules 4 under the same condition as HasSchedule.
         ' Example: settings and schedules give 1 Or 4 = 5.
         Return If(simpleConfig.ShowSettings.Value, 1, 0) _
             Or If(simpleConfig.ShowPcaInfo.Value, 2, 0) _
             Or If(simpleConfig.GetEffectiveShowSchedulesValue AndAlso simpleConfig.ScheduleComponent.Value.ShowSchedulesInPca.Value, 4, 0)
      End Function

      ''' <summary>
      ''' Formats hvac mode filter
      ''' </summary>
      ''' <param name="simpleConfig"></param>
      ''' <returns></returns>
      ''' <remarks></remarks>
      Private Function FormatHVACModeFilter(ByVal simpleConfig As SmartSenseSimpleConfigurationResource) As UInt64
         ' Stays 0 when ShowHvacMode is false, so the filter then enables no mode.
         Dim result As UInt64 = 0

         If simpleConfig.ShowHvacMode.Value Then
            ' Bit positions come from the member order of the project's HVAC mode enumeration, not
            ' from fixed numbers, so reordering that enumeration moves the bits. Example: with
            ' members Auto, Off, Cool, Heat, Eco in that order the mask is 1+2+4+8 = 15, or 31
            ' with eco support.
            Dim enumDef As CustomEnumerations.Enumeration = CustomEnumerations.EnumerationHelper.GetEnumeration(simpleConfig.Project, "GE", "General.SmartSense.HvacMode")
            result = result Or (1 << enumDef.Members.IndexOf("Auto"))
            result = result Or (1 << enumDef.Members.IndexOf("Off"))
            result = result Or (1 << enumDef.Members.IndexOf("Cool"))
            result = result Or (1 << enumDef.Members.IndexOf("Heat"))
            ' The Eco bit is added only when the effective eco mode support value is true.
            result = result Or If(simpleConfig.GetEffectiveHvacModeSupportEcoModeValue(), (1 << enumDef.Members.IndexOf("Eco")), 0)
         End If

         ' Written to HVACModeFilter in the global configuration.
         Return result
      End Function

      ''' <summary>
      ''' Bit mask for internal sensors on the remote control: temperature 1, humidity 2, both 3.
      ''' </summary>
      Private Function FormatUseInternalSensorsOnRemoteControl(ByVal simpleConfig As SmartSenseSimpleConfigurationResource) As UInt64
         Return If(simpleConfig.ShowTemperatureInternalSensorOnRemoteControl.Value, 1, 0) _
             Or If(simpleConfig.ShowHumidityInternalSensorOnRemoteControl.Value, 2, 0)
      End Function

#Region "Value tags format"

      ''' <summary>
      ''' Formats the light group value tag
      ''' </summary>
      ''' <param name="index"></param>
      ''' <param name="propName"></param>
      ''' <returns></returns>
      Private Function FormatLightGroupValueTag(ByVal index As Integer, ByVal propName As String) As String
         ' Doubled braces are literal braces in String.Format, so index 3 and "Enabled" give
         ' {LightGroup[3].Enabled}.
         Return String.Format("{{LightGroup[{0}].{1}}}", index, propName)
      End Function

      ''' <summary>
      ''' Formats the sunblind group value tag
      ''' </summary>
      ''' <param name="index"></param>
      ''' <param name="propName"></param>
      ''' <returns></returns>
      Private Function FormatSunblindGroupValueTag(ByVal index As Integer, ByVal propName As String) As String
         ' Same pattern for sunblind groups: index 2 and "Enabled" give
         ' {SunblindGroup[2].Enabled}.
         Return String.Format("{{SunblindGroup[{0}].{1}}}", index, propName)
      End Function

      ''' <summary>
      ''' Formats the custom action value tag
      ''' </summary>
      ''' <param name="index"></param>
      ''' <param name="propName"></param>
      ''' <returns></returns>
      Private Function FormatCustomActionValueTag(ByVal index As Integer, ByVal propName As String) As String
         ' Same pattern for custom actions: index 1 and "Enabled" give {CustomAction[1].Enabled}.
         Return String.Format("{{CustomAction[{0}].{1}}}", index, propName)
      End Function

      ''' <summary>
      ''' Formats the given output register value tag
      ''' </summary>
      ''' <param name="registerIndex"></param>
      ''' <returns></returns>
      Private Function FormatRegisterValueTag(ByVal registerIndex As Integer) As String
         ' Example: register 12 gives {Register:12}; the callers in this class pass only indices
         ' other than -1.
         Return String.Format("{{Register:{0}}}", registerIndex)
      End Function

      ''' <summary>
      ''' Formats the given global configuration value tag
      ''' </summary>
      ''' <param name="globalConfigValue"></param>
      ''' <returns></returns>
      Private Function FormatGlobalConfigurationValueTag(ByVal globalConfigValue As String) As String
         ' Example: "TemperatureUnit" gives {Configuration.TemperatureUnit}.
         Return String.Format("{{Configuration.{0}}}", globalConfigValue)
      End Function

#End Region

      ''' <summary>
      ''' Values written to GlobalBlindRotationMode; 0 means the blinds have no rotation.
      ''' </summary>
      Private Enum SunblindRotationMode As SByte
         None = 0
         Rotation90 = 1
         Rotation180 = 2
      End Enum

      ''' <summary>
      ''' Maps the definition's global sunblind mode to the rotation enum: TranslationRotation90
      ''' gives Rotation90, TranslationRotation180 gives Rotation180, and any other mode or a
      ''' Nothing definition gives None.
      ''' </summary>
      Private Function GetGlobalSunblindRotationMode(ByVal sunblindGroupDefinition As SmartSenseSunblindGroupDefinition) As SunblindRotationMode
         Dim globalSunblindMode As SmartSenseSunblindMode = SmartSenseSunblindMode.None
         Dim result As SunblindRotationMode = SunblindRotationMode.None

         If sunblindGroupDefinition IsNot Nothing Then
            globalSunblindMode = sunblindGroupDefinition.GetGlobalSunblindMode()

            Select Case globalSunblindMode
               Case SmartSenseSunblindMode.TranslationRotation90
                  result = SunblindRotationMode.Rotation90
               Case SmartSenseSunblindMode.TranslationRotation180
                  result = SunblindRotationMode.Rotation180
            End Select
         End If
         Return result
      End Function
   End Class
End Namespace
