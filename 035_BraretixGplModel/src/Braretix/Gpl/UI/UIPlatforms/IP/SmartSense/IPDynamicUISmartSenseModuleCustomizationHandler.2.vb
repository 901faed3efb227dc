Imports Braretix.Gpl.Model.Configuration.IP.SmartSense

Namespace Global.Braretix.Gpl.UI.UIPlatforms.IP.SmartSense

  Partial Public Class IPDynamicUISmartSenseModuleCustomizationHandler

    ''' <summary>
    ''' The module resources this handler is attached to; emptied again in Dispose.
    ''' </summary>
    Private m_RegisteredResources As HashSet(Of SmartSenseModuleResource)

  End Class

End Namespace
