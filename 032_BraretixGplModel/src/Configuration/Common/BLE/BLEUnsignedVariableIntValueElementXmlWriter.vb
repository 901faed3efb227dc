' Inherits BLEValueElementXmlWriter unchanged, including its ValueTag handling.
Namespace Configuration.Common.BLE
  Public Class BLEUnsignedVariableIntValueElementXmlWriter
    Inherits BLEValueElementXmlWriter

  End Class
End Namespace
