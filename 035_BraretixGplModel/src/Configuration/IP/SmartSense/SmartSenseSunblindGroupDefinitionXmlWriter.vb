' Inherits everything from SmartSenseGroupDefinitionXmlWriter unchanged, declaring no members of
' its own.
Namespace Configuration.IP.SmartSense
    Public Class SmartSenseSunblindGroupDefinitionXmlWriter
        Inherits SmartSenseGroupDefinitionXmlWriter
    End Class
End Namespace
