' Converts Modbus device resources between the IP and IP2 configuration models, in either
' direction. ConvertResourceTo checks the runtime type of the source and the requested target
' type, then hands off to one of two private routines. Each routine asks the project's resource
' manager for an inactive resource of the target type at the source's index and registers named
' handlers in a copy-rule collection. It then passes the source, target and handlers to
' AdvancedResourceCopyRule.CopyResource. The handlers copy the attached network and MAC address,
' adjust point resource references, and rebuild the point list.
Namespace Compatibility.IP2
	Public Class IP2ModbusDeviceResourceConverter
		Implements IResourceConverter
		
		Public Function ConvertResourceTo(fromResource As Braretix.Gpl.Model.Configuration.AdvancedConfigurableResource, toResourceType As Type, project As Braretix.Gpl.Model.Project, platform As Braretix.Gpl.Model.Platforms.Platform) As Braretix.Gpl.Model.Configuration.AdvancedConfigurableResource Implements Braretix.Gpl.Model.Compatibility.IResourceConverter.ConvertResourceTo
			' The source is matched with TypeOf and the target with IsAssignableFrom, so
			' subclasses of the source type and target types derived from IP2ModbusDeviceResource
			' both take this branch.
			If TypeOf fromResource Is Braretix.Gpl.Model.Configuration.IP.IPModbusDeviceResource AndAlso GetType(Braretix.Gpl.Model.Configuration.IP2.IP2ModbusDeviceResource).IsAssignableFrom(toResourceType) Then
				Return ConvertModbusDeviceFromIP(CType(fromResource, Braretix.Gpl.Model.Configuration.IP.IPModbusDeviceResource), project, platform)
			ElseIf TypeOf fromResource Is Braretix.Gpl.Model.Configuration.IP2.IP2ModbusDeviceResource AndAlso GetType(Braretix.Gpl.Model.Configuration.IP.IPModbusDeviceResource).IsAssignableFrom(toResourceType) Then
				Return ConvertModbusDeviceToIP(CType(fromResource, Braretix.Gpl.Model.Configuration.IP2.IP2ModbusDeviceResource), project, platform)
			End If
			' Any other pairing, including same-model requests, lands here and raises a plain
			' Exception naming both types. A Nothing source fails both TypeOf tests, and the
			' message's own GetType call then fails.
			Throw New Exception($"Unsupported conversion from {fromResource.GetType().FullName} to {toResourceType.FullName}")
		End Function
		
		''' <summary>
		''' Builds an IP2 device from an IP device, keeping the same index; point values are wrapped
		''' as they are, with no scale or offset adjustment.
		''' </summary>
		Private Function ConvertModbusDeviceFromIP(fromResource As Braretix.Gpl.Model.Configuration.IP.IPModbusDeviceResource, project As Braretix.Gpl.Model.Project, platform As Braretix.Gpl.Model.Platforms.Platform) As Braretix.Gpl.Model.Configuration.IP2.IP2ModbusDeviceResource
			'Create the appropriate resource.
			Dim toResource As Braretix.Gpl.Model.Configuration.IP2.IP2ModbusDeviceResource = CType(project.ResourceManager.CreateInactiveResource(GetType(Braretix.Gpl.Model.Configuration.IP2.IP2ModbusDeviceResource), fromResource.Index), Braretix.Gpl.Model.Configuration.IP2.IP2ModbusDeviceResource)
			' A Nothing from CreateInactiveResource is passed straight back, so callers of
			' ConvertResourceTo must allow for a Nothing result.
			If toResource Is Nothing Then
				Return Nothing
			End If
			
			'Apply copy rule to new resource.
			Dim copyRuleHandler As New AdvancedResourceCopyRuleHandlerCollection(Of Braretix.Gpl.Model.Configuration.IP.IPModbusDeviceResource, Braretix.Gpl.Model.Configuration.IP2.IP2ModbusDeviceResource)()
			' Each handler is registered under a name and receives the source and target typed by
			' the collection's generic arguments.
			copyRuleHandler.AddHandler("SetAttachedNetworkFromSource", Sub (fromRes, toRes)
				                                                           ' The value is written with FastSetValue and then
				                                                           ' Save is called on the same property, a pattern
				                                                           ' repeated for each copied property in both
				                                                           ' directions.
				                                                           toRes.AttachedNetwork.FastSetValue(fromRes.AttachedNetwork.Value)
				                                                           toRes.AttachedNetwork.Save()
			                                                           End Sub)
			copyRuleHandler.AddHandler("SetMacAddressFromSource", Sub (fromRes, toRes)
				                                                       toRes.MacAddress.FastSetValue(fromRes.MacAddress.Value)
				                                                       toRes.MacAddress.Save()
			                                                       End Sub)
			copyRuleHandler.AddHandler("ClearIP2ResourceReferences", Sub (fromRes, toRes)
				                                                          ' Collects the ResourceReference of every point on
				                                                          ' the target at the moment this runs and passes them
				                                                          ' to ClearResourceReferences. What it touches
				                                                          ' therefore depends on whether it runs before or
				                                                          ' after FixPointsDefaultValue replaces the list.
				                                                          IP2ResourceReferenceConverterHelper.ClearResourceReferences(toRes.Points.Value.Select(Function (p) p.ResourceReference.Value).ToArray())
			                                                          End Sub)
			copyRuleHandler.AddHandler("FixPointsDefaultValue", Sub (fromRes, toRes)
				                                                    ' The source points are captured with ToList before
				                                                    ' the target list is cleared. Each one becomes an
				                                                    ' IP2ModbusPoint through that type's constructor.
				                                                    Dim oldPoints As List(Of Braretix.Gpl.Model.Configuration.IP.IPModbusPoint) = fromRes.Points.Value.ToList()
				                                                    
				                                                    toRes.Points.Value.Clear()
				                                                    For Each pointToConvert As Braretix.Gpl.Model.Configuration.IP.IPModbusPoint In oldPoints
					                                                    Dim tmPoint As New Braretix.Gpl.Model.Configuration.IP2.IP2ModbusPoint(pointToConvert)
					                                                    toRes.Points.Value.Add(tmPoint)
				                                                    Next
				                                                    
				                                                    ' One Save after the loop persists the whole rebuilt
				                                                    ' list.
				                                                    toRes.Points.Value.Save()
			                                                    End Sub)
			
			' The result is the created target whatever the handlers did. Only a failed creation
			' yields Nothing.
			AdvancedResourceCopyRule.CopyResource(fromResource, toResource, False, copyRuleHandler)
			Return toResource
		End Function
		
		''' <summary>
		''' The reverse direction, building an IP device from an IP2 device at the same index.
		''' </summary>
		Private Function ConvertModbusDeviceToIP(fromResource As Braretix.Gpl.Model.Configuration.IP2.IP2ModbusDeviceResource, project As Braretix.Gpl.Model.Project, platform As Braretix.Gpl.Model.Platforms.Platform) As Braretix.Gpl.Model.Configuration.IP.IPModbusDeviceResource
			'Create the appropriate resource.
			Dim toResource As Braretix.Gpl.Model.Configuration.IP.IPModbusDeviceResource = CType(project.ResourceManager.CreateInactiveResource(GetType(Braretix.Gpl.Model.Configuration.IP.IPModbusDeviceResource), fromResource.Index), Braretix.Gpl.Model.Configuration.IP.IPModbusDeviceResource)
			If toResource Is Nothing Then
				Return Nothing
			End If
			
			'Apply copy rule to new resource.
			Dim copyRuleHandler As New AdvancedResourceCopyRuleHandlerCollection(Of Braretix.Gpl.Model.Configuration.IP2.IP2ModbusDeviceResource, Braretix.Gpl.Model.Configuration.IP.IPModbusDeviceResource)()
			copyRuleHandler.AddHandler("SetAttachedNetworkFromSource", Sub (fromRes, toRes)
				                                                           toRes.AttachedNetwork.FastSetValue(fromRes.AttachedNetwork.Value)
				                                                           toRes.AttachedNetwork.Save()
			                                                           End Sub)
			copyRuleHandler.AddHandler("SetMacAddressFromSource", Sub (fromRes, toRes)
				                                                       toRes.MacAddress.FastSetValue(fromRes.MacAddress.Value)
				                                                       toRes.MacAddress.Save()
			                                                       End Sub)
			copyRuleHandler.AddHandler("FixIPResourceReferences", Sub (fromRes, toRes)
				                                                      ' Only points whose reference is Enabled reach
				                                                      ' FixResourceReferences, so disabled references on
				                                                      ' the target are left as they are.
				                                                      IP2ResourceReferenceConverterHelper.FixResourceReferences(toRes.Points.Value.Where(Function (p) p.ResourceReference.Value.Enabled.Value).[Select](Function (p) p.ResourceReference.Value).ToArray())
			                                                      End Sub)
			copyRuleHandler.AddHandler("FixPointsDefaultValue", Sub (fromRes, toRes)
				                                                    ' Reads PointsToConvert instead of Points. Its items
				                                                    ' may be IP2ModbusPoint instances, which the loop
				                                                    ' detects below.
				                                                    Dim pointsToConvert As List(Of Braretix.Gpl.Model.Configuration.IP.IPModbusPoint) = fromRes.PointsToConvert
				                                                    
				                                                    toRes.Points.Value.Clear()
				                                                    For Each pointToConvert As Braretix.Shared.Properties.Component In pointsToConvert
					                                                    Dim tmPoint As New Braretix.Gpl.Model.Configuration.IP.IPModbusPoint()
					                                                    ' CopyTo fills a fresh IP point from the source
					                                                    ' component, and the default value is then adjusted
					                                                    ' on that copy.
					                                                    pointToConvert.CopyTo(tmPoint)
					                                                    If TypeOf pointToConvert Is Braretix.Gpl.Model.Configuration.IP2.IP2ModbusPoint Then
						                                                    'convert fih value format since UI will be the same
						                                                    If tmPoint.Scale.Value <> tmPoint.Scale.DefaultValue OrElse tmPoint.Offset.Value <> tmPoint.Offset.DefaultValue Then
							                                                    ' Undoes the scale and offset so the IP point stores
							                                                    ' the raw value. For example, default 25, offset 5
							                                                    ' and scale 2 give (25 - 5) / 2 = 10. If both scale
							                                                    ' and offset equal their defaults, the value stays
							                                                    ' as it is.
							                                                    tmPoint.DefaultValue.FastSetValue((tmPoint.DefaultValue.Value - tmPoint.Offset.Value) / tmPoint.Scale.Value)
						                                                    End If
					                                                    End If
					                                                    toRes.Points.Value.Add(tmPoint)
				                                                    Next
				                                                    
				                                                    ' As in the forward direction, the rebuilt list is
				                                                    ' saved once after all points are added.
				                                                    toRes.Points.Value.Save()
			                                                    End Sub)
			
			AdvancedResourceCopyRule.CopyResource(fromResource, toResource, False, copyRuleHandler)
			Return toResource
		End Function
		
	End Class
End Namespace
