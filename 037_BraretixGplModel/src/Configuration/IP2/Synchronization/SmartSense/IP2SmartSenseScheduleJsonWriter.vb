' Writes a SmartSense schedule to JSON, optionally under a property keyed by the schedule's name.
' ShouldWriteProperty filters properties by schedule mode and by which occupancy setpoints are
' available and enabled. WritePropertyToJObject then emits what remains: enabled flags raw, the
' increment from a computed value, value holders and the schedule as one-based indexes, and
' everything else through the base writer.
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization.SmartSense
<ObjectAttributeProvider(GetType(IP2SmartSenseScheduleJsonAttributeProvider))>
Public Class IP2SmartSenseScheduleJsonWriter
    Inherits IP2SmartSenseEntityOwnableComponentJsonWriter

    Public Shadows Property ObjectToWrite() As SmartSenseSchedule
        Get
            Return DirectCast(MyBase.ObjectToWrite, SmartSenseSchedule)
        End Get
        Set(value As SmartSenseSchedule)
            MyBase.ObjectToWrite = value
        End Set
    End Property

    Public Overrides Function CanWrite(objectType As Type) As Boolean

        Return GetType(SmartSenseSchedule).IsAssignableFrom(objectType)

    End Function

    Protected Overrides Function InternalWriteToJToken(node As JToken, createContainerNode As Boolean) As JToken

        Dim schedulesNode As JToken

        If createContainerNode Then
            ' When a container is requested, the schedule's name becomes the key of a new property
            ' and the content goes inside it.
            schedulesNode = node.AppendProperty(Me.ObjectToWrite.Name.Value)
        Else
            schedulesNode = node
        End If

        ' Passes False because any container has already been created here.
        Return MyBase.InternalWriteToJToken(schedulesNode, False)

    End Function

    Protected Overrides Function ShouldWriteProperty(prop As ObjectProperty) As Boolean

        ' Limits and unit are written only in Simple mode; in any other mode they are left out.
        If prop Is ObjectToWrite.ScheduleValueMinValue OrElse prop Is ObjectToWrite.ScheduleValueMaxValue OrElse prop Is ObjectToWrite.ScheduleValueUnit Then
            Return ObjectToWrite.ScheduleMode.Value = SmartSenseScheduleMode.Simple
        ElseIf prop Is ObjectToWrite.ScheduleValueIncrement Then
            ' The increment is also written when occupancy setpoints are available, even outside
            ' Simple mode.
            Return ObjectToWrite.ScheduleMode.Value = SmartSenseScheduleMode.Simple OrElse ObjectToWrite.AreOccupancySetpointsAvailable
        ElseIf prop Is ObjectToWrite.OccupancySetpointsBypassEnabled OrElse prop Is ObjectToWrite.OccupancySetpointsStandbyEnabled Then
            Return ObjectToWrite.AreOccupancySetpointsAvailable
        ElseIf prop Is ObjectToWrite.OccupancySetpointsOccupiedCoolingSetpointValue Then
            ' Each setpoint needs both cooling or heating availability and the enabled flag of its
            ' state. For example, an occupied cooling value is skipped when cooling is available
            ' but occupied is disabled.
            Return ObjectToWrite.AreOccupancyCoolingSetpointsAvailable AndAlso ObjectToWrite.OccupancySetpointsOccupiedEnabled.Value
        ElseIf prop Is ObjectToWrite.OccupancySetpointsOccupiedHeatingSetpointValue Then
            Return ObjectToWrite.AreOccupancyHeatingSetpointsAvailable AndAlso ObjectToWrite.OccupancySetpointsOccupiedEnabled.Value
        ElseIf prop Is ObjectToWrite.OccupancySetpointsUnoccupiedCoolingSetpointValue Then
            Return ObjectToWrite.AreOccupancyCoolingSetpointsAvailable AndAlso ObjectToWrite.OccupancySetpointsUnoccupiedEnabled.Value
        ElseIf prop Is ObjectToWrite.OccupancySetpointsUnoccupiedHeatingSetpointValue Then
            Return ObjectToWrite.AreOccupancyHeatingSetpointsAvailable AndAlso ObjectToWrite.OccupancySetpointsUnoccupiedEnabled.Value
        ElseIf prop Is ObjectToWrite.OccupancySetpointsBypassCoolingSetpointValue Then
            Return ObjectToWrite.AreOccupancyCoolingSetpointsAvailable AndAlso ObjectToWrite.OccupancySetpointsBypassEnabled.Value
        ElseIf prop Is ObjectToWrite.OccupancySetpointsBypassHeatingSetpointValue Then
            Return ObjectToWrite.AreOccupancyHeatingSetpointsAvailable AndAlso ObjectToWrite.OccupancySetpointsBypassEnabled.Value
        ElseIf prop Is ObjectToWrite.OccupancySetpointsStandbyCoolingSetpointValue Then
            Return ObjectToWrite.AreOccupancyCoolingSetpointsAvailable AndAlso ObjectToWrite.OccupancySetpointsStandbyEnabled.Value
        ElseIf prop Is ObjectToWrite.OccupancySetpointsStandbyHeatingSetpointValue Then
            Return ObjectToWrite.AreOccupancyHeatingSetpointsAvailable AndAlso ObjectToWrite.OccupancySetpointsStandbyEnabled.Value
        End If

        ' Properties not listed above follow the base writer's rule.
        Return MyBase.ShouldWriteProperty(prop)

    End Function

    Protected Overrides Sub WritePropertyToJObject(prop As ObjectProperty, node As JContainer)

        If prop Is ObjectToWrite.OccupancySetpointsBypassEnabled OrElse prop Is ObjectToWrite.OccupancySetpointsStandbyEnabled Then
            ' These use the full JSON name, unlike the value holders below, which use the short
            ' name.
            node.WriteElementValueFromPath(Me.AttributeResolver.GetJsonPropertyFullName(prop), prop.Value)
        ElseIf prop Is ObjectToWrite.ScheduleValueIncrement Then
            ' The increment comes from GetScheduleValueIncrementValue rather than from the
            ' property's own value.
            node.WriteElementValueFromPath(Me.AttributeResolver.GetJsonPropertyFullName(prop), ObjectToWrite.GetScheduleValueIncrementValue())
        ElseIf TypeOf (prop.Value) Is SmartSenseEntityValueHolder Then
            ' The type test comes before the Schedule check, so any property whose value is a
            ' value holder is handled here first.
            WriteValueHolder(prop, node)
        ElseIf prop Is ObjectToWrite.Schedule Then
            ' The schedule holder's index is shifted by one, so index 0 is written as 1.
            node.WriteElementValueFromPath(Me.AttributeResolver.GetJsonPropertyFullName(prop), DirectCast(ObjectToWrite.Schedule.Value, SmartSenseScheduleHolder).ScheduleIndex.Value + 1)
        Else
            MyBase.WritePropertyToJObject(prop, node)
        End If

    End Sub

    Private Sub WriteValueHolder(prop As ObjectProperty, node As JContainer)

        Dim sunblindValueHolder As SmartSenseEntityValueHolder = DirectCast(prop.Value, SmartSenseEntityValueHolder)

        ' Writes the holder's index plus one under the short JSON name.
        node.WriteElementValueFromPath(Me.AttributeResolver.GetJsonPropertyName(prop), (sunblindValueHolder.ValueIndex.Value + 1))

    End Sub

End Class
End Namespace
