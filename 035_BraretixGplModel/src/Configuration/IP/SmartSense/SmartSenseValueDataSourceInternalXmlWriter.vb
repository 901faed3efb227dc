' Data-source writer for internal values, adding nothing to the shared SmartSense data-source
' writer.
Imports Braretix.Gpl.Model.Configuration.IP.CschBase
Imports Braretix.Gpl.Model.Configuration.IP.GenericIO

Namespace Configuration.IP.SmartSense

    Public Class SmartSenseValueDataSourceInternalXmlWriter
        Inherits SmartSenseValueDataSourceXmlWriter

    End Class
End Namespace
