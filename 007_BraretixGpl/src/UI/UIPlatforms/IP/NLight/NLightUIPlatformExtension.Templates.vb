Imports Braretix.Gpl.Model.Configuration.IP.NLight
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Network.Win.ObjectTree

Namespace UI.UIPlatforms.IP.NLight

Partial Public Class NLightUIPlatformExtension

	''' <summary>
	''' Loads a device template into every selected nLight device.
	''' </summary>
	Private Sub OnLoadTemplatesAction(action As DisplayableObjectAction, obj As IDisplayableObject)
		Dim devices = DirectCast(obj, MultiplePropertyContainerDisplayableObjects).DisplayableObjects.Cast(Of DisplayableResource)().Select(Function(d) DirectCast(d.Resource, NLightDeviceResource)).ToList()
		LoadDeviceTemplate(devices)
	End Sub

	''' <summary>
	''' Offered only when every selected object is an nLight device in manual configuration mode.
	''' </summary>
	Private Function OnQueryLoadTemplatesAction(action As DisplayableObjectAction, obj As IDisplayableObject) As Boolean
		For Each displayableObj As DisplayableObject In DirectCast(obj, MultiplePropertyContainerDisplayableObjects).DisplayableObjects
			Dim device = TryCast(TryCast(displayableObj, DisplayableResource)?.Resource, NLightDeviceResource)
			If device Is Nothing OrElse Not IsDeviceModeManual(device) Then
				Return False
			End If
		Next
		Return True
	End Function

End Class

End Namespace
