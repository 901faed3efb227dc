' Converts M-Bus device resources between the IP and IP2 models in both directions.
' ConvertResourceTo looks at the source instance and the target type and sends the work to one of
' two private converters. Each converter creates an inactive target resource at the source's
' index, registers named handlers that adjust what a plain copy cannot map, and then runs the
' shared resource copy with them. Point lists are rebuilt point by point, moving the unit between
' Unit and VifeUnit when standard VIF is not available on one side. Any other pairing throws.
Imports System.Runtime.CompilerServices
Imports Braretix.Gpl.Model.Configuration

Namespace Model.Compatibility.IP2.MBus
	Public Class IP2MBusDeviceResourceConverter
		Implements IResourceConverter

#Region " Methods "

		Public Function ConvertResourceTo(ByVal fromResource As Model.Configuration.AdvancedConfigurableResource,
										  ByVal toResourceType As System.Type,
										  ByVal project As Project,
										  ByVal platform As Braretix.Gpl.Model.Platforms.Platform) As Braretix.Gpl.Model.Configuration.AdvancedConfigurableResource Implements IResourceConverter.ConvertResourceTo
			' Select Case True takes the first case whose condition holds. The target test uses
			' IsAssignableFrom, so a subtype of the requested resource class also matches. Other
			' pairings, such as IP2 to IP2, reach Case Else.
			Select Case True
				Case TypeOf fromResource Is Model.Configuration.IP.MBus.MBusDeviceResource AndAlso GetType(Model.Configuration.IP2.MBus.IP2MBusDeviceResource).IsAssignableFrom(toResourceType)
					Return ConvertMBusDeviceFromIP(DirectCast(fromResource, Model.Configuration.IP.MBus.MBusDeviceResource), project, platform)
				Case TypeOf fromResource Is Model.Configuration.IP2.MBus.IP2MBusDeviceResource AndAlso GetType(Model.Configuration.IP.MBus.MBusDeviceResource).IsAssignableFrom(toResourceType)
					Return ConvertMBusDeviceToIP(DirectCast(fromResource, Model.Configuration.IP2.MBus.IP2MBusDeviceResource), project, platform)
				Case Else
					Throw New Exception(String.Format("Unsupported conversion from {0} to {1}", fromResource.GetType().FullName, toResourceType.FullName))
			End Select
		End Function

		Private Function ConvertMBusDeviceFromIP(ByVal fromResource As Model.Configuration.IP.MBus.MBusDeviceResource, ByVal project As Project, ByVal platform As Gpl.Model.Platforms.Platform) As Model.Configuration.IP2.MBus.IP2MBusDeviceResource
			' The target is created inactive and reuses the source index. A Nothing result from
			' the resource manager is returned to the caller without any copy.
			Dim numResource = DirectCast(project.ResourceManager.CreateInactiveResource(GetType(Model.Configuration.IP2.MBus.IP2MBusDeviceResource), fromResource.Index), Model.Configuration.IP2.MBus.IP2MBusDeviceResource)

			If numResource Is Nothing Then
				Return Nothing
			End If

			Dim ruleHandlers = New AdvancedResourceCopyRuleHandlerCollection(Of Model.Configuration.IP.MBus.MBusDeviceResource, Model.Configuration.IP2.MBus.IP2MBusDeviceResource)()
			' When the IP2 target does not support a manufacturer id, the value is set to 0 and
			' saved, so no copied id is left on it.
			ruleHandlers.AddHandler("ClearManufacturerId", Sub(fromRes, toRes)
															   If toRes.IsManufacturerIdSupported = False Then
																   toRes.ManufacturerId.FastSetValue(0)
																   toRes.ManufacturerId.Save()
															   End If
														   End Sub)

			ruleHandlers.AddHandler("FixPointsProperties", Sub(fromRes, toRes)
															   ' The source points are taken into a list before the
															   ' target list is cleared, and each target point is
															   ' rebuilt from its source point.
															   Dim fromPoints = fromRes.Points.Value.ToList()
															   toRes.Points.Value.Clear()

															   For Each fromPoint In fromPoints
																   Dim toPoint As Model.Configuration.IP2.MBus.IP2MBusPoint = New Model.Configuration.IP2.MBus.IP2MBusPoint(fromPoint)

																   ' Example: a source point has standard VIF selected,
																   ' and its Unit maps through the unit manager to an
																   ' engineering unit, but the IP2 point does not
																   ' support standard VIF. That unit moves into
																   ' VifeUnit, Unit becomes NoUnits, AdditionalInfo
																   ' becomes 0 and Multiplier becomes 1. If the unit is
																   ' unknown, VifeUnit is set to NoUnits.
																   If fromPoint.IsStandardVifSelected AndAlso toPoint.IsStandardVifSupported = False Then
																	   Dim vifEngUnit As Braretix.Network.Data.Units.EngineeringUnits = Braretix.Network.Data.Units.EngineeringUnits.NoUnits
																	   Dim MBusUnitInfo = Model.Configuration.IP.MBus.MBusPointUnitManager.GetUnitInfo(fromPoint.Unit.Value)

																	   If MBusUnitInfo IsNot Nothing Then
																		   vifEngUnit = MBusUnitInfo.EngineeringUnitId
																	   End If

																	   toPoint.VifeUnit.FastSetValue(vifEngUnit)
																	   toPoint.Unit.FastSetValue(Braretix.Network.Data.Units.EngineeringUnits.NoUnits)
																	   toPoint.AdditionalInfo.FastSetValue(0)
																	   toPoint.Multiplier.FastSetValue(1)
																   End If

																   ' Vife text is kept only where the target point
																   ' reports Vife as available.
																   If toPoint.IsVifeAvailable = False Then
																	   toPoint.Vife.FastSetValue(String.Empty)
																   End If

																   ' Each point's index is reset to its default instead
																   ' of being carried over from the source. The list is
																   ' saved once, after all points are added.
																   toPoint.Index.ResetToDefault()
																   toRes.Points.Value.Add(toPoint)
															   Next
															   toRes.Points.Value.Save()
														   End Sub)

			' The handlers are registered first and then passed to the copy as a collection. The
			' same call shape is used in the reverse conversion.
			AdvancedResourceCopyRule.CopyResource(fromResource, numResource, False, ruleHandlers)
			Return numResource
		End Function

		Private Function ConvertMBusDeviceToIP(ByVal fromResource As Model.Configuration.IP2.MBus.IP2MBusDeviceResource, ByVal project As Project, ByVal platform As Gpl.Model.Platforms.Platform) As Model.Configuration.IP.MBus.MBusDeviceResource
			Dim MBusDeviceResource = DirectCast(project.ResourceManager.CreateInactiveResource(GetType(Model.Configuration.IP.MBus.MBusDeviceResource), fromResource.Index), Model.Configuration.IP.MBus.MBusDeviceResource)

			If MBusDeviceResource Is Nothing Then
				Return Nothing
			End If

			' No manufacturer id handler is registered in this direction, so that value is copied
			' as is.
			Dim ruleHandlers = New AdvancedResourceCopyRuleHandlerCollection(Of Model.Configuration.IP2.MBus.IP2MBusDeviceResource, Model.Configuration.IP.MBus.MBusDeviceResource)()

			ruleHandlers.AddHandler("FixPointsProperties", Sub(fromRes, toRes)
															   Dim fromPoints = fromRes.Points.Value.ToList()
															   toRes.Points.Value.Clear()

															   For Each fromPoint In fromPoints
																   Dim toPoint As Model.Configuration.IP.MBus.MBusPoint = New Model.Configuration.IP.MBus.MBusPoint(fromPoint)

																   ' This reverses the IP-to-IP2 case. When the IP
																   ' point has standard VIF selected and the IP2 source
																   ' does not support it, the unit held in VifeUnit is
																   ' looked up by its numeric value and moved into
																   ' Unit. VifeUnit goes back to NoUnits and Multiplier
																   ' to 1, while AdditionalInfo stays as copied.
																   If toPoint.IsStandardVifSelected AndAlso fromPoint.IsStandardVifSupported = False Then
																	   Dim toPointEngUnit As Braretix.Network.Data.Units.EngineeringUnits = Braretix.Network.Data.Units.EngineeringUnits.NoUnits
																	   Dim toPointUnitInfo = Model.Configuration.IP.MBus.MBusPointUnitManager.GetUnitInfo(CInt(fromPoint.VifeUnit.Value))

																	   If toPointUnitInfo IsNot Nothing Then
																		   toPointEngUnit = toPointUnitInfo.EngineeringUnitId
																	   End If

																	   toPoint.VifeUnit.FastSetValue(Braretix.Network.Data.Units.EngineeringUnits.NoUnits)
																	   toPoint.Unit.FastSetValue(toPointEngUnit)
																	   toPoint.Multiplier.FastSetValue(1)
																   End If

																   If toPoint.IsVifeAvailable = False Then
																	   toPoint.Vife.FastSetValue(String.Empty)
																   End If

																   toPoint.Index.ResetToDefault()
																   toRes.Points.Value.Add(toPoint)
															   Next
															   toRes.Points.Value.Save()
														   End Sub)

			AdvancedResourceCopyRule.CopyResource(fromResource, MBusDeviceResource, False, ruleHandlers)
			Return MBusDeviceResource
		End Function

#End Region

	End Class
End Namespace
