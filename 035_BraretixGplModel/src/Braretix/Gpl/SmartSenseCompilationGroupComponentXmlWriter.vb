' A component XML writer class that adds nothing beyond its base.
Imports Braretix.Gpl.Model
Imports Braretix.Shared.Properties

Namespace Global.Braretix.Gpl
  Public Class SmartSenseCompilationGroupComponentXmlWriter
    Inherits ComponentXmlWriter
  End Class
End Namespace
