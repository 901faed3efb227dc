' Inherits SmartSenseGroupXmlWriter unchanged; the empty constructor adds no extra behavior.
Namespace Configuration.IP.SmartSense

  Public Class SmartSenseLightGroupXmlWriter
    Inherits SmartSenseGroupXmlWriter

    Public Sub New()

    End Sub
  End Class

End Namespace
