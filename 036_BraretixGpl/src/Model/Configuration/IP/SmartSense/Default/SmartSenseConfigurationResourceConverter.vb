' Turns a simple SmartSense configuration resource into an advanced one built from separate
' display and edit components. The public entry point checks the project and its resource manager,
' then creates the advanced resource either through that manager or as a detached object. It adds
' one component for each Show flag that is set and saves the result. When replacement is
' requested, it repoints SmartSense module resources from the simple resource to the new one and
' then deletes the simple resource. The project given to the constructor is the only shared state
' and supplies the resource manager used for creation and relinking.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.SmartSense
Imports Braretix.Network.Data.SmartSense
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Properties


Namespace Model.Configuration.IP.SmartSense.Default

	Friend Class SmartSenseConfigurationResourceConverter

		''' <summary>
		''' Supplies the resource manager; if this or its ResourceManager is Nothing, every
		''' conversion returns Nothing without creating anything.
		''' </summary>
		Private m_Project As Project

		Public Sub New(ByVal project As Project)
			m_Project = project
		End Sub

		''' <summary>
		''' Converts without changing the project: the advanced resource is created detached with
		''' index -1, no module is relinked and the simple resource is kept.
		''' </summary>
		Public Function ConvertToAdvancedConfigurationResource(ByVal fromResource As SmartSenseSimpleConfigurationResource) As SmartSenseAdvancedConfigurationResource
			Return ConvertToAdvancedConfigurationResource(fromResource, False)
		End Function

		''' <summary>
		''' Returns Nothing when the project, its resource manager or the input is missing, or when
		''' no advanced resource could be created; with replaceInProject True the new resource is
		''' registered through the project's resource manager and takes the simple resource's place.
		''' </summary>
		Public Function ConvertToAdvancedConfigurationResource(ByVal fromResource As SmartSenseSimpleConfigurationResource, _
																										 ByVal replaceInProject As Boolean) As SmartSenseAdvancedConfigurationResource

			If m_Project Is Nothing OrElse m_Project.ResourceManager Is Nothing Then Return Nothing

			If fromResource Is Nothing Then Return Nothing

			Dim toResource = CreateAdvancedConfigurationResource(fromResource, replaceInProject)

			If toResource Is Nothing Then Return Nothing

			' Create display components
			If fromResource.ShowTemperature.Value Then

				' Display components are appended in a fixed order of temperature, humidity, then
				' CO2; with ShowTemperature and ShowCo2 set but not ShowHumidity,
				' DisplayComponents ends with two entries, temperature first.
				Dim spaceTempDisplayComponent = CreateSpaceTempDisplayComponent(fromResource)

				If Not spaceTempDisplayComponent Is Nothing Then
					toResource.DisplayComponents.Value.Add(spaceTempDisplayComponent)
				End If

			End If


			If fromResource.ShowHumidity.Value Then

				Dim relativeHumidityDisplayComponent = CreateRelativeHumidityDisplayComponent(fromResource)

				If Not relativeHumidityDisplayComponent Is Nothing Then
					toResource.DisplayComponents.Value.Add(relativeHumidityDisplayComponent)
				End If

			End If

			If fromResource.ShowCo2.Value Then

				Dim co2LevelDisplayComponent = CreateCO2LevelDisplayComponent(fromResource)

				If Not co2LevelDisplayComponent Is Nothing Then
					toResource.DisplayComponents.Value.Add(co2LevelDisplayComponent)
				End If

			End If

			' Create edit components
			If fromResource.ShowTemperatureSetpoint.Value Then

				' Only one edit component is ever created, and it also carries humidity and CO2
				' values when those flags are set, so those values can appear both here and in the
				' display components.
				Dim spaceTempEditComponent = CreateSpaceTempEditComponent(fromResource)

				If Not spaceTempEditComponent Is Nothing Then
					toResource.EditComponents.Value.Add(spaceTempEditComponent)
				End If

			End If

			' The advanced resource is saved with all its components before any module is pointed
			' at it and before the simple resource is deleted.
			toResource.Save()

			' Relinking runs before deletion because it finds the modules through their relations
			' to the simple resource, which no longer exists afterwards.
			If replaceInProject Then

				' Relink modules referencing the simple configuration resource to the advanced configuration resource
				UpdateSimpleConfigurationResourceReference(fromResource, toResource)

				' Remove the simple configuration resource from the project
				RemoveSimpleConfigurationResource(fromResource)

			End If


			Return toResource

		End Function

		''' <summary>
		''' With createInProject True the resource manager allocates the next resource of the
		''' advanced type, and a result of another type makes DirectCast throw; otherwise a detached
		''' resource with index -1 is made. Only the object name is copied here, and the components
		''' are added by the caller.
		''' </summary>
		Private Function CreateAdvancedConfigurationResource(ByVal fromResource As SmartSenseSimpleConfigurationResource, _
																												 ByVal createInProject As Boolean) As SmartSenseAdvancedConfigurationResource

			Dim res As SmartSenseAdvancedConfigurationResource

			If createInProject Then
				res = DirectCast(m_Project.ResourceManager.CreateNextResource(GetType(SmartSenseAdvancedConfigurationResource), Nothing, String.Empty, _
																												 True, 0, 0), SmartSenseAdvancedConfigurationResource)
			Else
				res = New SmartSenseAdvancedConfigurationResource(-1)
			End If

			If res Is Nothing Then Return Nothing

			res.ObjectName.Value = fromResource.ObjectName.Value

			Return res

		End Function

#Region "Display Component Creation"

		''' <summary>
		''' Copies the temperature value reference (its index) and the precision from the simple
		''' resource, then saves the component.
		''' </summary>
		Private Function CreateSpaceTempDisplayComponent(ByVal fromResource As SmartSenseSimpleConfigurationResource) As SmartSenseSpaceTempDisplayComponent

			Dim spaceTempDisplayComponent As New SmartSenseSpaceTempDisplayComponent()

			If spaceTempDisplayComponent Is Nothing Then Return Nothing

			spaceTempDisplayComponent.DisplayValue.Value.ValueIndex.Value = fromResource.TemperatureValue.Value.ValueIndex.Value
			spaceTempDisplayComponent.Precision.Value = fromResource.TemperaturePrecision.Value
			spaceTempDisplayComponent.Save()

			Return spaceTempDisplayComponent

		End Function

		Private Function CreateRelativeHumidityDisplayComponent(ByVal fromResource As SmartSenseSimpleConfigurationResource) As SmartSenseRelativeHumidityDisplayComponent

			Dim relativeHumidityDisplayComponent As New SmartSenseRelativeHumidityDisplayComponent()

			If relativeHumidityDisplayComponent Is Nothing Then Return Nothing

			relativeHumidityDisplayComponent.DisplayValue.Value.ValueIndex.Value = fromResource.HumidityValue.Value.ValueIndex.Value
			relativeHumidityDisplayComponent.Precision.Value = fromResource.HumidityPrecision.Value
			relativeHumidityDisplayComponent.Save()

			Return relativeHumidityDisplayComponent

		End Function

		''' <summary>
		''' Copies only the CO2 value index; the simple resource's Co2Precision is used only by the
		''' edit component.
		''' </summary>
		Private Function CreateCO2LevelDisplayComponent(ByVal fromResource As SmartSenseSimpleConfigurationResource) As SmartSenseCO2LevelDisplayComponent

			Dim co2LevelDisplayComponent As New SmartSenseCO2LevelDisplayComponent()

			If co2LevelDisplayComponent Is Nothing Then Return Nothing

			co2LevelDisplayComponent.DisplayValue.Value.ValueIndex.Value = fromResource.Co2Value.Value.ValueIndex.Value
			co2LevelDisplayComponent.Save()

			Return co2LevelDisplayComponent

		End Function

#End Region

#Region "Edit Component Creation"

		''' <summary>
		''' Builds the setpoint editor from the simple resource's setpoint, precision, increment,
		''' limit mode and limits, and turns on the optional temperature, humidity and CO2 readouts
		''' to match the simple resource's Show flags.
		''' </summary>
		Private Function CreateSpaceTempEditComponent(ByVal fromResource As SmartSenseSimpleConfigurationResource) As SmartSenseSpaceTempEditComponent

			Dim spaceTempEditComponent As New SmartSenseSpaceTempEditComponent()

			If spaceTempEditComponent Is Nothing Then Return Nothing

			' Setting the ShowTemperature property enables the display of temperature information.
			spaceTempEditComponent.ShowTemperature.Value = fromResource.ShowTemperature.Value

			' Without ShowTemperature the display value index is left at the component's default.
			If fromResource.ShowTemperature.Value Then
				spaceTempEditComponent.DisplayValue.Value.ValueIndex.Value = fromResource.TemperatureValue.Value.ValueIndex.Value
			End If

			spaceTempEditComponent.EditValue.Value.ValueIndex.Value = fromResource.TemperatureSetpointValue.Value.ValueIndex.Value

			spaceTempEditComponent.Precision.Value = fromResource.TemperaturePrecision.Value
			spaceTempEditComponent.Increment.Value = fromResource.TemperatureSetpointIncrement.Value
			spaceTempEditComponent.LimitMode.Value = fromResource.TemperatureSetpointLimitMode.Value

			' Setup limits
			Select Case spaceTempEditComponent.LimitMode.Value

				Case SmartSenseLimitMode.Absolute

					Dim thisAbsLimits As SmartSenseAbsoluteLimits = DirectCast(spaceTempEditComponent.LimitsProperty.Value, SmartSenseAbsoluteLimits)
					thisAbsLimits.LimitEnable.Value.LowLimit.Value = True

					thisAbsLimits.LowLimitType.Value = SmartSenseLimitType.Static
					thisAbsLimits.LowLimitStaticValue.Value = CDbl(fromResource.TemperatureSetpointLimitRangeMinValue.Value)

					thisAbsLimits.LimitEnable.Value.HighLimit.Value = True
					thisAbsLimits.HighLimitType.Value = SmartSenseLimitType.Static
					thisAbsLimits.HighLimitStaticValue.Value = CDbl(fromResource.TemperatureSetpointLimitRangeMaxValue.Value)

				Case SmartSenseLimitMode.Relative

					Dim thisRelLimits As SmartSenseRelativeLimits = DirectCast(spaceTempEditComponent.LimitsProperty.Value, SmartSenseRelativeLimits)
					thisRelLimits.LimitEnable.Value = True

					thisRelLimits.LimitType.Value = SmartSenseLimitType.Static
					thisRelLimits.LimitStaticValue.Value = CDbl(fromResource.TemperatureSetpointLimitRelativeValue.Value)

			End Select

			' Heating/cooling display is turned on in every case, whatever flags the simple
			' resource has.
			spaceTempEditComponent.ShowHeatingCooling.Value = True
			spaceTempEditComponent.HeatingCoolingValue.Value.ValueIndex.Value = fromResource.HeatingCoolingValue.Value.ValueIndex.Value

			' Setting the ShowHumidity property enables display/editing of humidity information.
			spaceTempEditComponent.ShowHumidity.Value = fromResource.ShowHumidity.Value

			If fromResource.ShowHumidity.Value Then
				spaceTempEditComponent.HumidityDisplayValue.Value.ValueIndex.Value = fromResource.HumidityValue.Value.ValueIndex.Value
				spaceTempEditComponent.HumidityPrecision.Value = fromResource.HumidityPrecision.Value
			End If

			' Setting the ShowCo2 property enables display/editing of CO2 information.
			spaceTempEditComponent.ShowCo2.Value = fromResource.ShowCo2.Value

			If fromResource.ShowCo2.Value Then
				spaceTempEditComponent.Co2DisplayValue.Value.ValueIndex.Value = fromResource.Co2Value.Value.ValueIndex.Value
				spaceTempEditComponent.Co2Precision.Value = fromResource.Co2Precision.Value
			End If


			spaceTempEditComponent.Save()

			Return spaceTempEditComponent

		End Function

#End Region

#Region "Modules Relinking"

		''' <summary>
		''' Only relations whose source is a SmartSenseModuleResource are changed: the module's
		''' Configuration takes the advanced resource's index and the module is saved. Sources of
		''' other types keep their references.
		''' </summary>
		Private Sub UpdateSimpleConfigurationResourceReference(ByVal fromResource As SmartSenseSimpleConfigurationResource, _
																													 ByVal toResource As SmartSenseAdvancedConfigurationResource)

			' All these resources should be modules that use the simple configuration resource. We only update the modules
			' "configuration" property to the new advanced configuration resource.
			For Each resRel As ResourceRelationship In m_Project.ResourceManager.GetRelationsAsTarget(DirectCast(fromResource, _
					ResourceUsageInfo))

				If TypeOf resRel.FromResource Is SmartSenseModuleResource Then
					Dim res = DirectCast(resRel.FromResource, SmartSenseModuleResource)
					res.Configuration.Value = DirectCast(toResource, ResourceUsageInfo).Index
					res.Save()
				End If

			Next

		End Sub

		''' <summary>
		''' Called only after relinking, so modules found through relations no longer point at this
		''' resource.
		''' </summary>
		Private Sub RemoveSimpleConfigurationResource(ByVal resource As SmartSenseSimpleConfigurationResource)
			resource.Delete()
		End Sub

#End Region

	End Class

End Namespace
