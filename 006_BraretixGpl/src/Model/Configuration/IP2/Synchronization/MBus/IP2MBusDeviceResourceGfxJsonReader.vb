' Reads the graphics-side configuration of an M-Bus device resource from JSON. ReadConfigration is
' the hook the base reader calls, and it passes the node on to the base request-reading routine
' under the "Read" key. The callback given to that routine registers
' IP2MBusDeviceResourceJsonReader for the resource's type, so the request content is parsed by the
' full resource reader rather than by this one.
Imports Braretix.Gpl.Model.Configuration.IP.JSon.Synchronization
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Gpl.Model.Configuration.IP2.MBus
Imports Braretix.Shared.ObjectRead

Namespace Model.Configuration.IP2.Synchronization.MBus
    Public Class IP2MBusDeviceResourceGfxJsonReader
        Inherits IP2GfxConfigurableResourceJsonReader

        Public Overloads Property ObjectToRead As IP2MBusDeviceResource
            Get
                Return MyBase.ObjectToRead
            End Get
            Set(value As IP2MBusDeviceResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2MBusDeviceResource).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub ReadConfigration(node As Newtonsoft.Json.Linq.JToken)
            ReadMBusDeviceConfiguration(node)
        End Sub

        Private Sub ReadMBusDeviceConfiguration(node As Newtonsoft.Json.Linq.JToken)
            MyBase.ReadRequestConfiguration(node, "Read", Sub(readerResolver As ObjectReaderResolver)
                                                              ' The key is the runtime type of ObjectToRead, not
                                                              ' the declared IP2MBusDeviceResource, so a derived
                                                              ' resource type is also routed to the full reader.
                                                              readerResolver.RegisterObjectReader(ObjectToRead.[GetType](), GetType(IP2MBusDeviceResourceJsonReader))
                                                          End Sub, True)
        End Sub
    End Class
End Namespace
