Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties

''' <summary>
''' Defines the Xml Writer for <see cref="SmartSenseLayoutParameters"/>.
''' </summary>
Public Class SmartSenseLayoutParametersXmlWriter
    Inherits ComponentXmlWriter


End Class
