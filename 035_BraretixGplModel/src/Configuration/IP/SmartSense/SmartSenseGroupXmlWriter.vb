' SmartSenseGroup names this writer in its ObjectXmlWriter attribute; it adds nothing to
' ComponentXmlWriter.
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml

Namespace Configuration.IP.SmartSense
    Public Class SmartSenseGroupXmlWriter
        Inherits ComponentXmlWriter

    End Class
End Namespace
