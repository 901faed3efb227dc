' Writer named by BLEStructuredValue's attribute; it adds nothing to BLEValueXmlWriter.
Namespace Configuration.Common.BLE
  Public Class BLEStructuredValueXmlWriter
    Inherits BLEValueXmlWriter

  End Class
End Namespace
