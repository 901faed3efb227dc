' Adds nothing to BLEValueElementXmlWriter; Boolean elements use its inherited output.
Namespace Configuration.Common.BLE
  Public Class BLEBooleanValueElementXmlWriter
    Inherits BLEValueElementXmlWriter

  End Class
End Namespace
