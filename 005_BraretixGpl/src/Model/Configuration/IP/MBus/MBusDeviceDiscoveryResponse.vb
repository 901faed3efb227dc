' Marks a StartDiscovery XML element as an M-Bus discovery start response, read by the generic
' component reader.
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties

Namespace Model.Configuration.IP.MBus

    <XmlElementName("StartDiscovery")>
    <ObjectXmlReader(GetType(ComponentXmlReader))>
    Public Class MBusDeviceDiscoveryResponse
        Inherits BacnetIPJobStartResponse
    End Class

End Namespace
