' GFX reader for notification class resources. It claims types assignable to
' IP2BacnetNotificationClassResource and reads only the "ReadBacnet" request configuration.
' Through the callback passed to ReadRequestConfiguration, it registers
' IP2NotificationClassResourceBacnetJsonReader for the resource's runtime type.
Imports Braretix.Shared.ObjectRead

Namespace Configuration.IP2.Synchronization
    Public Class IP2NotificationClassResourceGfxJsonReader
        Inherits IP2GfxConfigurableResourceJsonReader

#Region "Properties"
        Public Shadows Property ObjectToRead As IP2BacnetNotificationClassResource
            Set(value As IP2BacnetNotificationClassResource)
                MyBase.ObjectToRead = value
            End Set
            Get
                Return CType(MyBase.ObjectToRead, IP2BacnetNotificationClassResource)
            End Get
        End Property

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2BacnetNotificationClassResource).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub ReadConfigration(node As Newtonsoft.Json.Linq.JToken)
            ReadBacnetConfiguration(node)
        End Sub

#End Region

#Region "Packaging ReadBacnet Request"       
        Private Sub ReadBacnetConfiguration(node As Newtonsoft.Json.Linq.JToken)
            ' The callback receives the resolver for this request, and the registration is keyed
            ' by GetType, so subclass instances are registered under their own runtime type.
            ReadRequestConfiguration(node, "ReadBacnet", Sub(readerResolver)
                                                             readerResolver.RegisterObjectReader(ObjectToRead.GetType, GetType(IP2NotificationClassResourceBacnetJsonReader))
                                                         End Sub)
        End Sub
#End Region

    End Class
End Namespace
