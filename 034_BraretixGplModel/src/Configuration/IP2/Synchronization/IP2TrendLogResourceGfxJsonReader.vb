' Reads the GFX-side configuration of a trend log resource. ReadConfigration passes the node to
' ReadRequestConfiguration under the "ReadBacnet" key. A callback registers
' IP2TrendLogResourceBacnetJsonReader for the resource's runtime type, so that reader handles the
' BACnet section, including its interval conversions.
Namespace Configuration.IP2.Synchronization
''' <summary>
''' JSON deserialization for <see cref="IP2BacnetTrendLogResource" />.
''' </summary>
Public Class IP2TrendLogResourceGfxJsonReader
    Inherits IP2GfxConfigurableResourceJsonReader

    Public Shadows Property ObjectToRead As IP2BacnetTrendLogResource
        Get
            Return DirectCast(MyBase.ObjectToRead, IP2BacnetTrendLogResource)
        End Get
        Set(value As IP2BacnetTrendLogResource)
            MyBase.ObjectToRead = value
        End Set
    End Property

    Public Overrides Function CanRead(objectType As Type) As Boolean
        Return (GetType(IP2BacnetTrendLogResource).IsAssignableFrom(objectType))
    End Function

    Protected Overrides Sub ReadConfigration(node As Newtonsoft.Json.Linq.JToken)
        ReadBacnetConfiguration(node)
    End Sub

    Private Sub ReadBacnetConfiguration(node As Newtonsoft.Json.Linq.JToken)
        ReadRequestConfiguration(
            node,
            "ReadBacnet",
            Sub(readerResolver) readerResolver.RegisterObjectReader(ObjectToRead.GetType(), GetType(IP2TrendLogResourceBacnetJsonReader))
        )
    End Sub
End Class
End Namespace
