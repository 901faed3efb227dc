' Assigns JSON attributes to the properties of BACnet IP notification recipients, so one property
' is hidden and the others get lowercase, hyphenated key names. CanProvide decides whether this
' provider applies to a type, and GetPropertiesAttributes then adds its entries after the base
' provider's.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization
  ''' <summary>
  ''' The recipient's Name is hidden. NotificationType maps to "issue-confirmed-notifications",
  ''' which the recipient reader and writer carry as a boolean rather than the enum value.
  ''' </summary>
  Public Class IP2NotificationRecipientJsonAttributeProvider
    Inherits ComponentJsonAttributeProvider

    ''' <summary>
    ''' IsAssignableFrom also accepts types derived from the recipient class, so they get the same
    ''' key names.
    ''' </summary>
    Public Overrides Function CanProvide(objectType As Type) As Boolean
      Return GetType(BacnetIPNotificationRecipient).IsAssignableFrom(objectType)
    End Function

    Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
      MyBase.GetPropertiesAttributes(container, propertyAttributes)
      ' For any other container, TryCast yields Nothing, and only the base attributes are
      ' registered.
      Dim recipient = TryCast(container, BacnetIPNotificationRecipient)
      If recipient IsNot Nothing Then
        propertyAttributes.AddAttribute(recipient.Name, New JsonVisibleAttribute(False))
        ' The schedule fields take keys unlike their property names, so DayOfWeek is written as
        ' "valid-days".
        propertyAttributes.AddAttribute(recipient.DayOfWeek, New JsonPropertyNameAttribute("valid-days"))
        propertyAttributes.AddAttribute(recipient.StartTime, New JsonPropertyNameAttribute("from-time"))
        propertyAttributes.AddAttribute(recipient.EndTime, New JsonPropertyNameAttribute("to-time"))
        propertyAttributes.AddAttribute(recipient.ProcessIdentifier, New JsonPropertyNameAttribute("process-identifier"))
        propertyAttributes.AddAttribute(recipient.NotificationType, New JsonPropertyNameAttribute("issue-confirmed-notifications"))
        ' TransitionEnable is written under the shorter key "transitions".
        propertyAttributes.AddAttribute(recipient.TransitionEnable, New JsonPropertyNameAttribute("transitions"))
        propertyAttributes.AddAttribute(recipient.Recipient, New JsonPropertyNameAttribute("recipient"))
      End If
    End Sub
  End Class
End Namespace
