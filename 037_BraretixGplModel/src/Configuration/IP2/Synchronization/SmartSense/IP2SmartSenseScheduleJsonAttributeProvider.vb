' Configures how a SmartSense schedule appears in JSON. It hides the name, the occupied and
' unoccupied enabled flags, the mode and the precision, and gives the remaining schedule, limit
' and setpoint properties their JSON names. The schedule writer's ShouldWriteProperty decides
' separately whether each named property is actually written.
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization.SmartSense
Public Class IP2SmartSenseScheduleJsonAttributeProvider
    Inherits IP2SmartSenseEntityOwnableComponentJsonAttributeProvider
    Public Overrides Function CanProvide(objectType As Type) As Boolean

        Return GetType(SmartSenseSchedule).IsAssignableFrom(objectType)

    End Function

    Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))

        MyBase.GetPropertiesAttributes(container, propertyAttributes)

        Dim schedule As SmartSenseSchedule = TryCast(container, SmartSenseSchedule)

        If schedule IsNot Nothing Then
            ' The name is hidden as a field, but the writer still uses it as the key of the
            ' container property it creates.
            propertyAttributes.AddAttribute(schedule.Name, New JsonVisibleAttribute(False))
            ' The occupied and unoccupied enabled flags are hidden, yet the writer still reads
            ' them to decide whether the matching setpoints are written.
            propertyAttributes.AddAttribute(schedule.OccupancySetpointsOccupiedEnabled, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(schedule.OccupancySetpointsUnoccupiedEnabled, New JsonVisibleAttribute(False))
            ' Mode is hidden but decides which limit, unit and increment fields the writer
            ' includes.
            propertyAttributes.AddAttribute(schedule.ScheduleMode, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(schedule.ScheduleValuePrecision, New JsonVisibleAttribute(False))

            ' The writer emits the schedule under this name as a one-based index.
            propertyAttributes.AddAttribute(schedule.Schedule, New JsonPropertyNameAttribute("schedule"))
            propertyAttributes.AddAttribute(schedule.ScheduleValueUnit, New JsonPropertyNameAttribute("units"))
            propertyAttributes.AddAttribute(schedule.ScheduleValueMinValue, New JsonPropertyNameAttribute("low-limit"))
            propertyAttributes.AddAttribute(schedule.ScheduleValueMaxValue, New JsonPropertyNameAttribute("high-limit"))
            propertyAttributes.AddAttribute(schedule.ScheduleValueIncrement, New JsonPropertyNameAttribute("increment"))
            ' Bypass and standby have visible enabled flags, which the writer emits as-is; the
            ' occupied and unoccupied enabled flags are hidden.
            propertyAttributes.AddAttribute(schedule.OccupancySetpointsBypassCoolingSetpointValue, New JsonPropertyNameAttribute("bypass-cooling-command-value"))
            propertyAttributes.AddAttribute(schedule.OccupancySetpointsBypassEnabled, New JsonPropertyNameAttribute("bypass-enabled"))
            propertyAttributes.AddAttribute(schedule.OccupancySetpointsBypassHeatingSetpointValue, New JsonPropertyNameAttribute("bypass-heating-command-value"))

            ' Each setpoint value is written only when its cooling or heating side is available
            ' and its occupancy state is enabled.
            propertyAttributes.AddAttribute(schedule.OccupancySetpointsOccupiedCoolingSetpointValue, New JsonPropertyNameAttribute("occupied-cooling-command-value"))
            propertyAttributes.AddAttribute(schedule.OccupancySetpointsOccupiedHeatingSetpointValue, New JsonPropertyNameAttribute("occupied-heating-command-value"))

            propertyAttributes.AddAttribute(schedule.OccupancySetpointsStandbyCoolingSetpointValue, New JsonPropertyNameAttribute("standby-cooling-command-value"))
            propertyAttributes.AddAttribute(schedule.OccupancySetpointsStandbyEnabled, New JsonPropertyNameAttribute("standby-enabled"))
            propertyAttributes.AddAttribute(schedule.OccupancySetpointsStandbyHeatingSetpointValue, New JsonPropertyNameAttribute("standby-heating-command-value"))

            propertyAttributes.AddAttribute(schedule.OccupancySetpointsUnoccupiedCoolingSetpointValue, New JsonPropertyNameAttribute("unoccupied-cooling-command-value"))
            propertyAttributes.AddAttribute(schedule.OccupancySetpointsUnoccupiedHeatingSetpointValue, New JsonPropertyNameAttribute("unoccupied-heating-command-value"))

        End If

    End Sub
End Class
End Namespace
