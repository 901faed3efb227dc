' Maps multi-state alarms to JSON on top of the general alarm provider, reader and writer. The
' provider hides both state-name lists and renames FaultStates and AlarmStates to "fault-values"
' and "alarm-values". The reader replaces those two integer lists from JSON arrays under those
' names. All other properties go to the alarm base reader.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization
  Public Class IP2MultiStateAlarmJsonAttributeProvider
    Inherits IP2AlarmJsonAttributeProvider

    Public Overrides Function CanProvide(objectType As Type) As Boolean
      Return GetType(BacnetIPMultiStateAlarm).IsAssignableFrom(objectType)
    End Function

    Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
      MyBase.GetPropertiesAttributes(container, propertyAttributes)
      Dim source = TryCast(container, BacnetIPMultiStateAlarm)
      If source IsNot Nothing Then
        propertyAttributes.AddAttribute(source.FaultStateNames, New JsonVisibleAttribute(False))
        propertyAttributes.AddAttribute(source.AlarmStateNames, New JsonVisibleAttribute(False))
        ' The reader and writer both find these keys through
        ' AttributeResolver.GetJsonPropertyName, so renaming one here changes both directions.
        propertyAttributes.AddAttribute(source.FaultStates, New JsonPropertyNameAttribute("fault-values"))
        propertyAttributes.AddAttribute(source.AlarmStates, New JsonPropertyNameAttribute("alarm-values"))
      End If
    End Sub
  End Class

  <ObjectAttributeProvider(GetType(IP2MultiStateAlarmJsonAttributeProvider))>
  Public Class IP2MultiStateAlarmJsonReader
    Inherits IP2AlarmJsonReader

    Public Shadows Property ObjectToRead As BacnetIPMultiStateAlarm
      Get
        Return DirectCast(MyBase.ObjectToRead, BacnetIPMultiStateAlarm)
      End Get
      Set(value As BacnetIPMultiStateAlarm)
        MyBase.ObjectToRead = value
      End Set
    End Property

    Public Overrides Function CanRead(objectType As Type) As Boolean
      Return GetType(BacnetIPMultiStateAlarm).IsAssignableFrom(objectType)
    End Function

    Protected Overrides Sub ReadPropertyFromJObject(prop As ObjectProperty, parentNode As JContainer)
      ' Select Case True runs the first case whose condition holds, which is how each property
      ' object is matched by reference.
      Select Case True
        Case prop Is ObjectToRead.FaultStates
          ' The token at the property's name is found, and its Parent is taken to reach the
          ' enclosing JProperty. The null-conditional leaves node as Nothing when the key is
          ' absent.
          Dim node = TryCast(TryCast(parentNode, JToken).SelectToken(AttributeResolver.GetJsonPropertyName(prop))?.Parent, JProperty)

          ' TypeOf on Nothing is False, so a missing key or a non-array value leaves the list
          ' untouched. An empty array empties it.
          If TypeOf node?.Value Is JArray Then
            ObjectToRead.FaultStates.Value.Clear()
            ' Each element must be a JValue or the loop throws. CInt converts it, so an element
            ' that is not numeric also fails.
            For Each value As JValue In DirectCast(node.Value, JArray)
              ObjectToRead.FaultStates.Value.Add(CInt(value))
            Next
          End If
        Case prop Is ObjectToRead.AlarmStates
          ' This is the same lookup as for FaultStates, using the "alarm-values" name.
          Dim node = TryCast(TryCast(parentNode, JToken).SelectToken(AttributeResolver.GetJsonPropertyName(prop))?.Parent, JProperty)

          If TypeOf node?.Value Is JArray Then
            ObjectToRead.AlarmStates.Value.Clear()
            For Each value As JValue In DirectCast(node.Value, JArray)
              ObjectToRead.AlarmStates.Value.Add(CInt(value))
            Next
          End If
        Case Else
          MyBase.ReadPropertyFromJObject(prop, parentNode)
      End Select
    End Sub
  End Class
End Namespace
