' Swaps in an IP2-specific learn manager for EnOcean devices shown in the property container's
' dynamic UI, and inherits all other UI customization behaviour from the base EnOcean handler.
#Region " Imports "

Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.IP.EnOcean
Imports Braretix.Gpl.Model.Configuration.IP2.EnOcean
Imports Braretix.Gpl.UI.UIPlatforms.IP.EnOcean
Imports Braretix.Network.Data
Imports Braretix.Network.Win.ObjectTree
#End Region

Public Class IP2EnOceanDeviceDynamicUICustomizationHandler
	Inherits EnOceanDeviceDynamicUICustomizationHandler

#Region " Construction "

	Public Sub New(ByVal dynamicUIControl As PropertyContainerDynamicUI)
		MyBase.New(dynamicUIControl)
	End Sub
#End Region

#Region " Overrides "

	' return the right learning manager
	Protected Overrides Function GetLearnManager(ByVal device As IDevice, ByVal synchronizationObject As ISynchronizeInvoke, ByVal learnParameters As EnOceanDeviceStartLearnRequestParameters) As EnOceanDeviceLearnManager
		' Device, synchronization object and learn parameters pass through unchanged, so only the
		' manager type differs from the base behaviour.
		Return New IP2EnOceanDeviceLearnManager(device, synchronizationObject, learnParameters)
	End Function

#End Region

End Class
