' Writer named by BLEXmlBinaryValue's attribute; it adds nothing to BLEValueXmlWriter.
Namespace Configuration.Common.BLE
  Public Class BLEXmlBinaryValueXmlWriter
    Inherits BLEValueXmlWriter

  End Class
End Namespace
