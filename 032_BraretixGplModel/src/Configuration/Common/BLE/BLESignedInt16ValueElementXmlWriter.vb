' Inherits BLEValueElementXmlWriter unchanged, including its ValueTag handling.
Namespace Configuration.Common.BLE
  Public Class BLESignedInt16ValueElementXmlWriter
    Inherits BLEValueElementXmlWriter

  End Class
End Namespace
