' Inherits everything from SmartSenseGroupXmlWriter unchanged, declaring no members of its own.
Namespace Configuration.IP.SmartSense
    Public Class SmartSenseSunblindGroupXmlWriter
        Inherits SmartSenseGroupXmlWriter
    End Class
End Namespace
