' Plugs the IP2 EnOcean device handler into the IP UI platform by registering it on each dynamic
' UI control passed in.
Imports Braretix.Gpl.UI.UIPlatforms.IP
Imports Braretix.Gpl.UI.UIPlatforms.IP.EnOcean
Imports Braretix.Network.Win.ObjectTree

Public Class IP2EnOceanUIPlatformExtension
	Inherits EnOceanUIPlatformExtension

#Region " Construction "

	Public Sub New(ByVal platform As IPUIPlatform)
		MyBase.New(platform)
	End Sub

#End Region

#Region " Overrides "

	Public Overrides Sub RegisterDynamicUICustomizationHandlers(ByVal dynamicUIControl As PropertyContainerDynamicUI)
		' The handler is built around the same control it is added to, so its customizations apply
		' to that control.
		dynamicUIControl.UICustomizationHandlers.Add(New IP2EnOceanDeviceDynamicUICustomizationHandler(dynamicUIControl))
	End Sub
#End Region

End Class
