' Writes the fault and alarm state lists of a multi-state alarm as JSON arrays under their
' provider-given names. Every other property goes to the alarm base writer.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization
  <ObjectAttributeProvider(GetType(IP2MultiStateAlarmJsonAttributeProvider))>
  Public Class IP2MultiStateAlarmJsonWriter
    Inherits IP2AlarmJsonWriter

    Public Shadows Property ObjectToWrite As BacnetIPMultiStateAlarm
      Get
        Return DirectCast(MyBase.ObjectToWrite, BacnetIPMultiStateAlarm)
      End Get
      Set(value As BacnetIPMultiStateAlarm)
        MyBase.ObjectToWrite = value
      End Set
    End Property

    Public Overrides Function CanWrite(objectType As Type) As Boolean
      Return GetType(BacnetIPMultiStateAlarm).IsAssignableFrom(objectType)
    End Function

    Protected Overrides Sub WritePropertyToJObject(prop As ObjectProperty, node As JContainer)
      Select Case True
        Case prop Is ObjectToWrite.FaultStates
          ' When the list is Nothing, `?.Count` yields Nothing and the condition is False. Both
          ' that case and an empty list skip the Return and fall through to the base writer.
          If ObjectToWrite.FaultStates.Value?.Count > 0 Then
            ' The key is created or found at the property's JSON name, and the cast assumes the
            ' result is a JProperty.
            Dim property_node = DirectCast(JsonTools.CreatePropertyFromPath(node, AttributeResolver.GetJsonPropertyName(prop)), JProperty)
            Dim array = New JArray()
            ' Each state is widened to Long before it is wrapped as a JValue.
            For Each value As Long In ObjectToWrite.FaultStates.Value
              array.Add(New JValue(value))
            Next
            property_node.Value = array
            Return
          End If
        Case prop Is ObjectToWrite.AlarmStates
          If ObjectToWrite.AlarmStates.Value?.Count > 0 Then
            Dim property_node = DirectCast(JsonTools.CreatePropertyFromPath(node, AttributeResolver.GetJsonPropertyName(prop)), JProperty)
            Dim array = New JArray()
            For Each value As Long In ObjectToWrite.AlarmStates.Value
              array.Add(New JValue(value))
            Next
            property_node.Value = array
            Return
          End If
      End Select
      MyBase.WritePropertyToJObject(prop, node)
    End Sub
  End Class
End Namespace
