' Converts BACnet remote device resources between the IP and IP2 configuration models in either
' direction, picking the direction from the source's runtime type and the requested target type.
' Each direction creates an inactive resource of the other type at the source's Index and copies
' properties into it with AdvancedResourceCopyRule. It also passes named handlers that copy
' ObjectName and re-attach network value resources. Those network values are found through an
' index window derived from the device's Index.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Shared.Properties
Imports System.Linq

Namespace Compatibility.IP2
	Public Class IP2BacnetRemoteDeviceResourceConverter
		Implements IResourceConverter

		Public Function ConvertResourceTo(fromResource As Configuration.AdvancedConfigurableResource,
										  toResourceType As Type,
										  project As Project,
										  platform As Platforms.Platform) As Configuration.AdvancedConfigurableResource _
										  Implements IResourceConverter.ConvertResourceTo
			' The target check passes when toResourceType is the IP2 type or a subclass of it, but
			' the resource created is always of the base IP2 type.
			If TypeOf fromResource Is BacnetIPRemoteDeviceResource AndAlso GetType(IP2BacnetRemoteDeviceResource).IsAssignableFrom(toResourceType) Then
				Return ConvertRemoteDeviceFromIP(fromResource, project)
			ElseIf TypeOf fromResource Is IP2BacnetRemoteDeviceResource AndAlso GetType(BacnetIPRemoteDeviceResource).IsAssignableFrom(toResourceType) Then
				Return ConvertRemoteDeviceToIP(fromResource, project)
			End If

			' Any other pairing throws, including same-model requests such as IP to IP.
			Throw New Exception(String.Format("Unsupported conversion from {0} to {1}", fromResource.[GetType]().FullName, toResourceType.FullName))
		End Function


		''' <summary>
		''' Convert an IP Bacnet remote device into an IP2 Bacnet remote device
		''' </summary>
		Private Function ConvertRemoteDeviceFromIP(fromResource As BacnetIPRemoteDeviceResource, project As Project) As IP2BacnetRemoteDeviceResource
			' The new resource reuses the source's Index, so the window computed later from that
			' Index still selects the same network values. If creation yields Nothing, the caller
			' receives Nothing.
			Dim toResource = DirectCast(project.ResourceManager.CreateInactiveResource(GetType(IP2BacnetRemoteDeviceResource), fromResource.Index), IP2BacnetRemoteDeviceResource)

			If toResource IsNot Nothing Then
				Dim copyRuleHandlers = New AdvancedResourceCopyRuleHandlerCollection(Of BacnetIPRemoteDeviceResource, IP2BacnetRemoteDeviceResource)()
				' The name is written with FastSetValue and then persisted by casting to
				' ObjectProperty and calling Save.
				copyRuleHandlers.AddHandler("SetObjectNameFromSource", Sub(fromRes, toRes)
																		   toRes.ObjectName.FastSetValue(fromRes.ObjectName.Value)
																		   DirectCast(toRes.ObjectName, ObjectProperty).Save()
																	   End Sub)
				' The lambda closes over project because the handler signature only supplies the
				' two resources.
				copyRuleHandlers.AddHandler("RestoreRemoteObjectsRelations", Sub(fromRes, toRes) RestoreIP2RemoteObjectsRelations(project, fromRes, toRes))

				AdvancedResourceCopyRule.CopyResource(fromResource, toResource, False, copyRuleHandlers)
				Return toResource
			End If

			Return Nothing
		End Function

		Private Sub RestoreIP2RemoteObjectsRelations(project As Project, fromResource As BacnetIPRemoteDeviceResource, toResource As IP2BacnetRemoteDeviceResource)
			' The window spans 1000 indices from the computed start; for example, a start of 5000
			' gives 5000 through 5999 inclusive.
			Dim startSerial = BacnetIPRemoteDeviceResourceHelper.ComputeRemoteObjectResourceStartIndex(fromResource.Index)
			Dim endSerial = startSerial + 1000 - 1

			' Only IP2 network values are matched here, because they are the ones meant to belong
			' to the new IP2 device.
			Dim networkValueResources = project.ResourceManager.GetResources(Of IP2BacnetNetworkValueResource)(True).Where(Function(nv) nv.Index >= startSerial AndAlso nv.Index <= endSerial)

			For Each nv In networkValueResources
				' Each value whose index falls in the window becomes singly owned by the converted
				' device.
				project.ResourceManager.AddRelation(toResource, nv, ResourceRelationshipType.SingleOwnership)
			Next
		End Sub

		''' <summary>
		''' Convert an IP2 Bacnet remote device into an IP Bacnet remote device
		''' </summary>
		Private Function ConvertRemoteDeviceToIP(fromResource As IP2BacnetRemoteDeviceResource, project As Project) As BacnetIPRemoteDeviceResource
			Dim toResource = DirectCast(project.ResourceManager.CreateInactiveResource(GetType(BacnetIPRemoteDeviceResource), fromResource.Index), BacnetIPRemoteDeviceResource)

			If toResource IsNot Nothing Then
				Dim copyRuleHandlers = New AdvancedResourceCopyRuleHandlerCollection(Of IP2BacnetRemoteDeviceResource, BacnetIPRemoteDeviceResource)()
				copyRuleHandlers.AddHandler("SetObjectNameFromSource", Sub(fromRes, toRes)
																		   toRes.ObjectName.FastSetValue(fromRes.ObjectName.Value)
																		   DirectCast(toRes.ObjectName, ObjectProperty).Save()
																	   End Sub)
				' Mirrors the IP-to-IP2 path but re-attaches IP network values instead.
				copyRuleHandlers.AddHandler("RestoreRemoteObjectsRelations", Sub(fromRes, toRes) RestoreIPRemoteObjectsRelations(project, fromRes, toRes))

				AdvancedResourceCopyRule.CopyResource(fromResource, toResource, False, copyRuleHandlers)
				Return toResource
			End If

			Return Nothing
		End Function

		Private Sub RestoreIPRemoteObjectsRelations(project As Project, fromResource As IP2BacnetRemoteDeviceResource, toResource As BacnetIPRemoteDeviceResource)
			Dim startSerial = BacnetIPRemoteDeviceResourceHelper.ComputeRemoteObjectResourceStartIndex(fromResource.Index)
			Dim endSerial = startSerial + 1000 - 1

			' The source's IP2 Index is passed to the IP helper, giving the same window as the
			' forward direction.
			Dim networkValueResources = project.ResourceManager.GetResources(Of BacnetIPNetworkValueResource)(True).Where(Function(nv) nv.Index >= startSerial AndAlso nv.Index <= endSerial)

			For Each nv In networkValueResources
				project.ResourceManager.AddRelation(toResource, nv, ResourceRelationshipType.SingleOwnership)
			Next
		End Sub
	End Class
End Namespace
