' Turns the simple configuration's schedules into BLE schedule configuration elements in a
' profile's global configuration. BuildProfileSchedulesConfiguration walks each schedule and fills
' one DefaultSmartSenseBLEScheduleConfiguration from it. It then calls SetOccupancySetpointLimits
' eight times, for the occupied, unoccupied, bypass and standby heating and cooling limits, before
' appending the element. The helper writes the limits into the element's own properties, so those
' calls must come before the Add.
Imports Braretix.Gpl.Model.Configuration.Common.BLE
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense.Compilation
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense.[Default]
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools

Namespace Model.Configuration.IP.SmartSense.Compilation.Default

   Partial Public Class SmartSenseCompilationSimpleBLEProfileBuilder

      ''' <summary>
      ''' Builds the schedules configuration elements of the profile: one entry per schedule of the schedule
      ''' component in the global configuration's schedule collection, under the condition of HasSchedule
      ''' and of the menu settings.
      ''' </summary>
      ''' <param name="simpleProfile"></param>
      Private Sub BuildProfileSchedulesConfiguration(ByVal simpleProfile As DefaultSmartSenseBLEProfile)
         ' Both menu settings must be True. AndAlso reads ShowSchedulesInPca only when the
         ' effective show value is True, and when either one is False nothing is appended.
         If Me.SimpleConfig.GetEffectiveShowSchedulesValue AndAlso Me.SimpleConfig.ScheduleComponent.Value.ShowSchedulesInPca.Value Then

            ' The target collection is reached through the profile, so the entries land in that
            ' profile's global configuration. Each call appends, and nothing here clears earlier
            ' entries.
            Dim globalConfig As DefaultSmartSenseBLEGlobalConfiguration = simpleProfile.ConfigurationSection.ConfigurationService.GlobalConfigurationCharacteristic.Value.Value
            Dim scheduleComponent As SmartSenseScheduleComponent = Me.SimpleConfig.ScheduleComponent.Value

            For Each schedule As SmartSenseSchedule In scheduleComponent.Schedules.Value
               ' The type is the compilation schedule type of the schedule's mode, Time when the mode names
               ' none, as in the configuration's "Cfg.Schedule.Type" definition.
               Dim scheduleType As SmartSenseCompilationScheduleType = SmartSenseCompilationScheduleType.Time
               ' FirstOrDefault gives Nothing when the mode's enum member has no such attribute,
               ' which keeps the Time default; if several are returned, the first one wins.
               Dim supportedScheduleType As SupportedSmartSenseCompilationScheduleTypeAttribute = EnumTools.GetEnumMemberAttributes(Of SupportedSmartSenseCompilationScheduleTypeAttribute)(GetType(SmartSenseScheduleMode), schedule.ScheduleMode.Value).FirstOrDefault()
               If supportedScheduleType IsNot Nothing Then
                  scheduleType = supportedScheduleType.ScheduleType
               End If

               Dim singleScheduleConfiguration As New DefaultSmartSenseBLEScheduleConfiguration()
               ' The index is the schedule's position in the same collection being iterated, as
               ' IndexOf reports it; with zero-based positions the third schedule gets 2.
               singleScheduleConfiguration.Index.Value.Value = CULng(scheduleComponent.Schedules.Value.IndexOf(schedule))
               ' The enum's numeric value is stored, not its name, so renumbering
               ' SmartSenseCompilationScheduleType changes the compiled output.
               singleScheduleConfiguration.Type.Value.Value = CULng(scheduleType)
               singleScheduleConfiguration.SetpointLowLimit.Value.Value = schedule.ScheduleValueMinValue.Value
               singleScheduleConfiguration.SetpointHighLimit.Value.Value = schedule.ScheduleValueMaxValue.Value
               singleScheduleConfiguration.Increment.Value.Value = schedule.GetScheduleValueIncrementValue()
               singleScheduleConfiguration.Unit.Value.Value = CLng(schedule.ScheduleValueUnit.Value)
               singleScheduleConfiguration.OccupancyFilter.Value.Value = schedule.GetOccupancyEnumFilter()
               ' Read-only access is a component setting, so every schedule in one build gets the
               ' same flag.
               singleScheduleConfiguration.IsReadOnly.Value.Value = scheduleComponent.AccessReadOnly.Value

               ' An occupancy setpoint's limits are the range of its numeric value, when the mode offers that
               ' setpoint and its value uses a range; else they stay unset (NaN).
               SetOccupancySetpointLimits(schedule, schedule.OccupancySetpointsOccupiedHeatingSetpointValue, singleScheduleConfiguration.OccupiedHeatingSetpointLowLimit, singleScheduleConfiguration.OccupiedHeatingSetpointHighLimit)
               SetOccupancySetpointLimits(schedule, schedule.OccupancySetpointsOccupiedCoolingSetpointValue, singleScheduleConfiguration.OccupiedCoolingSetpointLowLimit, singleScheduleConfiguration.OccupiedCoolingSetpointHighLimit)
               SetOccupancySetpointLimits(schedule, schedule.OccupancySetpointsUnoccupiedHeatingSetpointValue, singleScheduleConfiguration.UnoccupiedHeatingSetpointLowLimit, singleScheduleConfiguration.UnoccupiedHeatingSetpointHighLimit)
               SetOccupancySetpointLimits(schedule, schedule.OccupancySetpointsUnoccupiedCoolingSetpointValue, singleScheduleConfiguration.UnoccupiedCoolingSetpointLowLimit, singleScheduleConfiguration.UnoccupiedCoolingSetpointHighLimit)
               SetOccupancySetpointLimits(schedule, schedule.OccupancySetpointsBypassHeatingSetpointValue, singleScheduleConfiguration.BypassHeatingSetpointLowLimit, singleScheduleConfiguration.BypassHeatingSetpointHighLimit)
               SetOccupancySetpointLimits(schedule, schedule.OccupancySetpointsBypassCoolingSetpointValue, singleScheduleConfiguration.BypassCoolingSetpointLowLimit, singleScheduleConfiguration.BypassCoolingSetpointHighLimit)
               SetOccupancySetpointLimits(schedule, schedule.OccupancySetpointsStandbyHeatingSetpointValue, singleScheduleConfiguration.StandbyHeatingSetpointLowLimit, singleScheduleConfiguration.StandbyHeatingSetpointHighLimit)
               SetOccupancySetpointLimits(schedule, schedule.OccupancySetpointsStandbyCoolingSetpointValue, singleScheduleConfiguration.StandbyCoolingSetpointLowLimit, singleScheduleConfiguration.StandbyCoolingSetpointHighLimit)

               globalConfig.Schedules.Elements.Value.Add(singleScheduleConfiguration)
            Next

         End If
      End Sub

      ''' <summary>
      ''' Writes the low and high limit pair for one occupancy setpoint. The caller passes the
      ''' element's own limit properties, so the values go straight into the schedule configuration
      ''' being built.
      ''' </summary>
      Private Sub SetOccupancySetpointLimits(ByVal schedule As SmartSenseSchedule, ByVal setpoint As GenericProperty(Of SmartSenseEntityValueHolder), ByVal lowLimit As BLESingleFloatingPointValueElement, ByVal highLimit As BLESingleFloatingPointValueElement)
         ' AndAlso guards the dereference: a setpoint the mode does not offer, or one holding
         ' Nothing, leaves both limits untouched.
         If schedule.IsOccupancySetpointAvailable(setpoint) AndAlso setpoint.Value IsNot Nothing Then
            Dim numericValue As SmartSenseNumericValue = setpoint.Value.GetValue(Of SmartSenseNumericValue)()
            If numericValue IsNot Nothing AndAlso numericValue.UseRange.Value Then
               ' CSng narrows both bounds to single precision for the BLE float elements. A
               ' minimum of 15 and a maximum of 30 are written as 15.0 and 30.0, while values with
               ' more digits than a Single holds are rounded.
               lowLimit.Value.Value = CSng(numericValue.Minimum.Value)
               highLimit.Value.Value = CSng(numericValue.Maximum.Value)
            End If
         End If
      End Sub

   End Class

End Namespace
