Imports Braretix.Shared.Properties

Namespace Configuration.Synchronization.SmartSense.IP2
''' <summary>
''' JSON Writer for IP SmartSense simple configuration resource 
''' </summary>
<ObjectAttributeProviderAttribute(GetType(IPSmartSenseSimpleConfigurationResourceJsonAttributeProvider))> _
Public Class IPSmartSenseSimpleConfigurationResourceJsonWriter
    Inherits IPSmartSenseConfigurationResourceJsonWriter

End Class

End Namespace
