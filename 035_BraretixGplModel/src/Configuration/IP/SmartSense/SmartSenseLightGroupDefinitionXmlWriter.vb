' Inherits SmartSenseGroupDefinitionXmlWriter unchanged; the empty constructor adds no behavior.
Namespace Configuration.IP.SmartSense

  Public Class SmartSenseLightGroupDefinitionXmlWriter
    Inherits SmartSenseGroupDefinitionXmlWriter

    Public Sub New()

    End Sub

  End Class

End Namespace
