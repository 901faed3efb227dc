' Inherits BLEElementXmlWriter unchanged, resolver override included.
Namespace Configuration.Common.BLE
  Public Class BLEListElementXmlWriter
    Inherits BLEElementXmlWriter

  End Class
End Namespace
