' Inherits BLEElementXmlWriter unchanged, resolver override included.
Namespace Configuration.Common.BLE
  Public Class BLEGroupElementXmlWriter
    Inherits BLEElementXmlWriter

  End Class
End Namespace
