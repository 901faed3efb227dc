' Reads a notification recipient from JSON and converts three properties. A boolean becomes the
' Confirmed or Unconfirmed notification type. Start and end times are parsed and stored as "HH:mm"
' text. Each converted value is set with FastSetValue and then Save. A missing key or an
' unparsable time leaves the property unchanged, and every other property goes to the component
' base reader.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization
  <ObjectAttributeProvider(GetType(IP2NotificationRecipientJsonAttributeProvider))>
  Public Class IP2NotificationRecipientJsonReader
    Inherits ComponentJsonReader

    Public Shadows Property ObjectToRead As BacnetIPNotificationRecipient
      Get
        Return DirectCast(MyBase.ObjectToRead, BacnetIPNotificationRecipient)
      End Get
      Set(value As BacnetIPNotificationRecipient)
        MyBase.ObjectToRead = value
      End Set
    End Property

    Public Overrides Function CanRead(objectType As Type) As Boolean
      Return GetType(BacnetIPNotificationRecipient).IsAssignableFrom(objectType)
    End Function

    Protected Overrides Sub ReadPropertyFromJObject(prop As ObjectProperty, node As JContainer)
      Select Case True
        Case prop Is ObjectToRead.NotificationType
          Dim confirmedNotification As JProperty = TryCast(TryCast(node, JToken).SelectToken(AttributeResolver.GetJsonPropertyName(prop))?.Parent, JProperty)
          If confirmedNotification IsNot Nothing Then
            ' True gives Confirmed and false gives Unconfirmed.
            Dim value As BacnetIPNotificationType = If(Convert.ToBoolean(confirmedNotification.Value), BacnetIPNotificationType.Confirmed, BacnetIPNotificationType.Unconfirmed)
            prop.FastSetValue(value)
            prop.Save()
          End If
        Case prop Is ObjectToRead.StartTime
          Dim startTimeNode As JProperty = TryCast(TryCast(node, JToken).SelectToken(AttributeResolver.GetJsonPropertyName(prop))?.Parent, JProperty)
          Dim startTime As DateTime
          ' DateTime.TryParse uses the current culture. Failure skips the assignment instead of
          ' throwing.
          If startTimeNode IsNot Nothing AndAlso DateTime.TryParse(startTimeNode.Value.ToString(), startTime) Then
            ' Seconds and fractions are dropped. Example: "08:30:00.00" parses to 08:30 and is
            ' stored as "08:30".
            Dim value As String = String.Format("{0:D2}:{1:D2}", startTime.Hour, startTime.Minute)
            prop.FastSetValue(value)
            prop.Save()
          End If
        Case prop Is ObjectToRead.EndTime
          Dim endTimeNode As JProperty = TryCast(TryCast(node, JToken).SelectToken(AttributeResolver.GetJsonPropertyName(prop))?.Parent, JProperty)
          Dim endTime As DateTime
          If endTimeNode IsNot Nothing AndAlso DateTime.TryParse(endTimeNode.Value.ToString(), endTime) Then
            ' Example: "17:00:59.99" becomes "17:00", so the writer's end-of-minute suffix is
            ' removed on read.
            Dim value As String = String.Format("{0:D2}:{1:D2}", endTime.Hour, endTime.Minute)
            prop.FastSetValue(value)
            prop.Save()
          End If
        Case Else
          MyBase.ReadPropertyFromJObject(prop, node)
      End Select
    End Sub
  End Class
End Namespace
