Imports Braretix.Gpl.Model.Configuration.IP2.MBus
Imports Braretix.Gpl.Model.Configuration.IP.MBus
Imports Braretix.Gpl.Network.Data.MBus
Imports Braretix.Gpl.UI.UIPlatforms.IP.MBus

Imports Braretix.Network.Win.ObjectTree

Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties


Namespace UI.UIPlatforms.IP2.MBus
''' <summary>
''' Device editor handler that keeps the generic M-Bus behaviour and only sends info copying through
''' the IP2 helper.
''' </summary>
Public Class IP2MBusDeviceDynamicUICustomizationHandler
  Inherits MBusDeviceDynamicUICustomizationHandler

#Region "Construction"
  Public Sub New(dynamicUIControl As PropertyContainerDynamicUI)
    MyBase.New(dynamicUIControl)
  End Sub
#End Region


#Region "Implementation Details"
  ''' <summary>
  ''' Both casts throw InvalidCastException if info or a resource that is not IP2 reaches this
  ''' handler.
  ''' </summary>
  Protected Overrides Sub CopyInfoToResource(ByVal deviceInfo As MBusDeviceInfo, ByVal deviceResource As MBusDeviceResource)
    '  If there are certain things we need to do that are not already 
    '  handled generically (on an existing Property or in the default
    '  code) we can add them here.
    IP2MBusDeviceHelper.CopyInfoToResource(CType(deviceInfo, IP2MBusDeviceInfo), CType(deviceResource, IP2MBusDeviceResource))
  End Sub
#End Region

End Class
End Namespace
