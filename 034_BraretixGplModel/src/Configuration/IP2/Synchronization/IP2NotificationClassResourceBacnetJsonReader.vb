' Maps notification class resources to JSON. The reader adds no logic of its own: all reading and
' writing go through the object-resource base classes. How each property appears is decided by the
' attributes this provider returns, and the matching writer uses the same provider.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization
  Public Class IP2NotificationClassResourceJsonAttributeProvider
    Inherits IP2ObjectResourceJsonAttributeProvider

    Public Overrides Function CanProvide(objectType As Type) As Boolean
      Return GetType(IP2BacnetNotificationClassResource).IsAssignableFrom(objectType)
    End Function

    Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
      MyBase.GetPropertiesAttributes(container, propertyAttributes)
      Dim source = TryCast(container, IP2BacnetNotificationClassResource)
      If source IsNot Nothing Then
        ' EmailRecipients is marked not visible, so it has no JSON key.
        propertyAttributes.AddAttribute(source.EmailRecipients, New JsonVisibleAttribute(False))
        ' The three transition priorities get short names here and a shared path below.
        propertyAttributes.AddAttribute(source.ToOffNormalPriority, New JsonPropertyNameAttribute("to-off-normal"))
        propertyAttributes.AddAttribute(source.ToFaultPriority, New JsonPropertyNameAttribute("to-fault"))
        propertyAttributes.AddAttribute(source.ToNormalPriority, New JsonPropertyNameAttribute("to-normal"))
        propertyAttributes.AddAttribute(source.AckRequired, New JsonPropertyNameAttribute("ack-required"))
        propertyAttributes.AddAttribute(source.Recipients, New JsonPropertyNameAttribute("recipient-list"))
        ' All three priorities receive the same "priority" path, so they sit together under one
        ' parent as "to-off-normal", "to-fault" and "to-normal".
        propertyAttributes.AddAttribute(source.ToOffNormalPriority, New JsonPropertyPathAttribute("priority"))
        propertyAttributes.AddAttribute(source.ToFaultPriority, New JsonPropertyPathAttribute("priority"))
        propertyAttributes.AddAttribute(source.ToNormalPriority, New JsonPropertyPathAttribute("priority"))
        ' Recipients is exchanged as "recipient-list" with the Collapsed collection
        ' representation.
        propertyAttributes.AddAttribute(source.Recipients, New JsonCollectionRepresentationAttribute(JsonCollectionRepresentation.Collapsed))

      End If
    End Sub
  End Class

  <ObjectAttributeProvider(GetType(IP2NotificationClassResourceJsonAttributeProvider))>
  Public Class IP2NotificationClassResourceBacnetJsonReader
    Inherits IP2ObjectResourceBacnetJsonReader

    ''' <summary>
    ''' This narrows the base ObjectToRead to the notification class type. The cast throws if the
    ''' base holds another type.
    ''' </summary>
    Public Shadows Property ObjectToRead As IP2BacnetNotificationClassResource
      Get
        Return DirectCast(MyBase.ObjectToRead, IP2BacnetNotificationClassResource)
      End Get
      Set(value As IP2BacnetNotificationClassResource)
        MyBase.ObjectToRead = value
      End Set
    End Property

    ''' <summary>
    ''' Any type assignable to IP2BacnetNotificationClassResource, including subclasses, is
    ''' accepted.
    ''' </summary>
    Public Overrides Function CanRead(objectType As Type) As Boolean
      Return GetType(IP2BacnetNotificationClassResource).IsAssignableFrom(objectType)
    End Function
  End Class
End Namespace
