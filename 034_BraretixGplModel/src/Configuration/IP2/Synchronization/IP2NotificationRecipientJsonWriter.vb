' Writes a notification recipient to JSON. The notification type becomes a boolean that is true
' only for Confirmed. The "HH:mm" start and end times are extended with seconds so that the end
' time covers its whole minute. All other properties go to the component base writer.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization
  <ObjectAttributeProvider(GetType(IP2NotificationRecipientJsonAttributeProvider))>
  Public Class IP2NotificationRecipientJsonWriter
    Inherits ComponentJsonWriter

    Public Shadows Property ObjectToWrite As BacnetIPNotificationRecipient
      Get
        Return DirectCast(MyBase.ObjectToWrite, BacnetIPNotificationRecipient)
      End Get
      Set(value As BacnetIPNotificationRecipient)
        MyBase.ObjectToWrite = value
      End Set
    End Property

    Public Overrides Function CanWrite(objectType As Type) As Boolean
      Return GetType(BacnetIPNotificationRecipient).IsAssignableFrom(objectType)
    End Function

    Protected Overrides Sub WritePropertyToJObject(prop As ObjectProperty, node As JContainer)
      Select Case True
        Case prop Is ObjectToWrite.NotificationType
          JsonTools.WriteElementValueFromPath(node, AttributeResolver.GetJsonPropertyName(prop), ObjectToWrite.NotificationType.Value = BacnetIPNotificationType.Confirmed)
        Case prop Is ObjectToWrite.StartTime
          ' A start time gets ":00.00". Example: "08:30" is written as "08:30:00.00", the first
          ' instant of that minute.
          JsonTools.WriteElementValueFromPath(node, AttributeResolver.GetJsonPropertyName(prop), ObjectToWrite.StartTime.Value & ":00.00")
        Case prop Is ObjectToWrite.EndTime
          ' An end time gets ":59.99". Example: "17:00" is written as "17:00:59.99". The reader
          ' truncates it back to "17:00", so the stored value survives the round trip.
          JsonTools.WriteElementValueFromPath(node, AttributeResolver.GetJsonPropertyName(prop), ObjectToWrite.EndTime.Value & ":59.99")
        Case Else
          MyBase.WritePropertyToJObject(prop, node)
      End Select
    End Sub
  End Class
End Namespace
