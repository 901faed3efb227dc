' Reads the GFX-side configuration of an analog value resource and hands its BACnet section to
' IP2AnalogValueResourceBacnetJsonReader. ReadConfigration, overridden from the base reader,
' passes the node to ReadRequestConfiguration under the "ReadBacnet" key. A callback then
' registers the BACnet reader in the resolver used for that section.
Imports Braretix.Shared.Json
Imports Braretix.Shared.ObjectRead
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization
''' <summary>
''' JSON deserialization for <see cref="IP2BacnetAnalogValueResource" />.
''' </summary>
Public Class IP2AnalogValueResourceGfxJsonReader
    Inherits IP2GfxConfigurableResourceJsonReader

    Public Shadows Property ObjectToRead As IP2BacnetAnalogValueResource
        Get
            Return DirectCast(MyBase.ObjectToRead, IP2BacnetAnalogValueResource)
        End Get
        Set(value As IP2BacnetAnalogValueResource)
            MyBase.ObjectToRead = value
        End Set
    End Property

    Public Overrides Function CanRead(objectType As Type) As Boolean
        Return (GetType(IP2BacnetAnalogValueResource).IsAssignableFrom(objectType))
    End Function

    Protected Overrides Sub ReadConfigration(node As Newtonsoft.Json.Linq.JToken)
        ReadBacnetConfiguration(node)
    End Sub

    Private Sub ReadBacnetConfiguration(node As Newtonsoft.Json.Linq.JToken)
        ' The reader is registered against the resource's runtime type, so a subclass instance is
        ' also read by the analog value BACnet reader.
        ReadRequestConfiguration(
            node,
            "ReadBacnet",
            Sub(readerResolver) readerResolver.RegisterObjectReader(ObjectToRead.GetType(), GetType(IP2AnalogValueResourceBacnetJsonReader))
        )
    End Sub
End Class
End Namespace
