' Models the StartLearn XML response as a BacnetIPJobStartResponse with no members of its own.
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.Properties

Namespace Model.Configuration.IP.EnOcean
    <ObjectXmlReader(GetType(ComponentXmlReader)), XmlElementName("StartLearn")>
    Public Class EnOceanStartDeviceLearnResponse : Inherits BacnetIPJobStartResponse
    End Class


End Namespace
