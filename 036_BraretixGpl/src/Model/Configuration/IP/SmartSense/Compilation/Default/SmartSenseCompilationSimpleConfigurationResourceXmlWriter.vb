Imports Braretix.Gpl.Model.Configuration.ModuleVariable.Common
Imports Braretix.Gpl.Model.Configuration.ModuleVariable
Imports Braretix.Gpl.Model.Configuration.IP.Common.LocationRef
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense.ShapeExtension
Imports Braretix.Gpl.Model.Shapes.Platforms

Namespace Model.Configuration.IP.SmartSense.Compilation.Default
Partial Public Class SmartSenseCompilationSimpleConfigurationResourceXmlWriter
    Inherits SmartSenseConfigurationResourceXmlWriter

End Class
End Namespace
