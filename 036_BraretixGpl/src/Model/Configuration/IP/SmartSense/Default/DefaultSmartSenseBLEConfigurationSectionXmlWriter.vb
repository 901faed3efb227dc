' Provides a SmartSense BLE section XML writer that adds nothing to its base writer.
Namespace Model.Configuration.IP.SmartSense.Default
  Public Class DefaultSmartSenseBLEConfigurationSectionXmlWriter
    Inherits Braretix.Gpl.Model.Configuration.Common.BLE.BLEProfileSectionXmlWriter

    Public Sub New()
      MyBase.New()

    End Sub

  End Class
End Namespace
