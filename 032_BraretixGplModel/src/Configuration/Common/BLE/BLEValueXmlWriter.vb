' Shared base for value writers; adds nothing to ComponentXmlWriter itself.
Imports Braretix.Shared.Properties

Namespace Configuration.Common.BLE
  Public Class BLEValueXmlWriter
    Inherits ComponentXmlWriter

  End Class
End Namespace
