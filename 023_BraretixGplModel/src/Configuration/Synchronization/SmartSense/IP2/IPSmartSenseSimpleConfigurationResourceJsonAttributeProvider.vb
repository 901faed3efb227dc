Namespace Configuration.Synchronization.SmartSense.IP2
''' <summary>
''' This class provides the JSON attributes used to serialize the SmartSense simple configuration resource.
''' </summary>
Public Class IPSmartSenseSimpleConfigurationResourceJsonAttributeProvider
    Inherits IPSmartSenseConfigurationResourceJsonAttributeProvider

End Class
End Namespace
