' Writes notification class resources through the object-resource base writer, using the key
' names, paths, visibility and collection form set by the shared notification class provider.
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization
  ''' <summary>
  ''' This is the same provider as the reader's, so the written keys match the ones read back.
  ''' </summary>
  <ObjectAttributeProvider(GetType(IP2NotificationClassResourceJsonAttributeProvider))>
  Public Class IP2NotificationClassResourceBacnetJsonWriter
    Inherits IP2ObjectResourceBacnetJsonWriter

    Public Shadows Property ObjectToWrite As IP2BacnetNotificationClassResource
      Get
        Return DirectCast(MyBase.ObjectToWrite, IP2BacnetNotificationClassResource)
      End Get
      Set(value As IP2BacnetNotificationClassResource)
        MyBase.ObjectToWrite = value
      End Set
    End Property

    Public Overrides Function CanWrite(objectType As Type) As Boolean
      Return GetType(IP2BacnetNotificationClassResource).IsAssignableFrom(objectType)
    End Function
  End Class
End Namespace
