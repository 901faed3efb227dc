' Inherits BLEValueElementXmlWriter unchanged, including its ValueTag handling.
Namespace Configuration.Common.BLE
  Public Class BLESignedInt32ValueElementXmlWriter
    Inherits BLEValueElementXmlWriter

  End Class
End Namespace
