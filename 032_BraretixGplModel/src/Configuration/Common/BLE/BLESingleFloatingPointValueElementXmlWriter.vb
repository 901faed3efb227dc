' Inherits BLEValueElementXmlWriter unchanged, including its ValueTag handling.
Namespace Configuration.Common.BLE
  Public Class BLESingleFloatingPointValueElementXmlWriter
    Inherits BLEValueElementXmlWriter

  End Class
End Namespace
