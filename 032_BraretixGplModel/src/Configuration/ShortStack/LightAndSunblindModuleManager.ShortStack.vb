Imports Braretix.Gpl.Model.Configuration.ShortStack

Namespace Configuration.Common
	Partial Public NotInheritable Class LightAndSunblindModuleManager
		''' <summary>
		''' Returns the first ShortStack light and sunblind module of the resources (inactive ones
		''' included) with this identifier, or Nothing when none matches.
		''' </summary>
		Public Shared Function GetLightAndSunblindModuleResource(moduleIdentifier As Integer, resourceManager As ResourceManager) As ShortStackLightAndSunblindModuleResource
			For Each m As ShortStackLightAndSunblindModuleResource In resourceManager.GetResources(Of ShortStackLightAndSunblindModuleResource)(True)
				If CInt(m.ModuleIdentifier.Value) = moduleIdentifier Then
					Return m
				End If
			Next m

			Return Nothing
		End Function
	End Class
End Namespace
