' A list of profiles written as the XML element Profiles. Its ObjectXmlWriter attribute selects
' BLEProfileCollectionXmlWriter, and it adds no members.
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties

Namespace Configuration.Common.BLE
  <XmlElementName("Profiles")>
  <ObjectXmlWriter(GetType(BLEProfileCollectionXmlWriter))>
  Public Class BLEProfileCollection
    Inherits ObjectPropertyContainerCollection(Of BLEProfile)
    Implements IWritableObject

  End Class
End Namespace
