Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Platforms
Imports CommonConfig = Braretix.Gpl.Model.Configuration.Common
Imports IPConfig = Braretix.Gpl.Model.Configuration.IP

Namespace Compatibility.IP
Public Class IPLcdConverter
	Implements IResourceConverter
	Public Function ConvertResourceTo(fromResource As AdvancedConfigurableResource, toRessourceType As System.Type, project As Project, platform As Platform) As AdvancedConfigurableResource Implements IResourceConverter.ConvertResourceTo
		If TypeOf fromResource Is IPLcdScreenResource AndAlso GetType(BacnetLcdScreenResource).IsAssignableFrom(toRessourceType) Then
			Return ConvertIPLcdScreenToBacnet(CType(fromResource, IPLcdScreenResource), project, platform)
		ElseIf TypeOf fromResource Is IPLcdScreenResource AndAlso GetType(BacnetLcdScreenCustomizableResource).IsAssignableFrom(toRessourceType) Then
			Return ConvertIPLcdScreenCustomizationToBacnet(CType(fromResource, IPLcdScreenResource), project, platform)
		ElseIf TypeOf fromResource Is BacnetLcdScreenCustomizableResource AndAlso GetType(IPLcdScreenResource).IsAssignableFrom(toRessourceType) Then
			Return ConvertBacnetLcdScreenCustomizationToIP(CType(fromResource, BacnetLcdScreenCustomizableResource), project, platform)
		ElseIf TypeOf fromResource Is BacnetLcdScreenResource AndAlso GetType(IPLcdScreenResource).IsAssignableFrom(toRessourceType) Then
			Return ConvertBacnetLcdScreenToIP(CType(fromResource, BacnetLcdScreenResource), project, platform)
		ElseIf TypeOf fromResource Is IPLcdScreenResource AndAlso GetType(ShortStackLcdScreenResource).IsAssignableFrom(toRessourceType) Then
			Return ConvertIPLcdScreenToShortStack(CType(fromResource, IPLcdScreenResource), project, platform)
		ElseIf TypeOf fromResource Is IPLcdScreenResource AndAlso GetType(ShortStackLcdScreenCustomizableResource).IsAssignableFrom(toRessourceType) Then
			Return ConvertIPLcdScreenCustomizationToShortStack(CType(fromResource, IPLcdScreenResource), project, platform)
		ElseIf TypeOf fromResource Is ShortStackLcdScreenCustomizableResource AndAlso GetType(IPLcdScreenResource).IsAssignableFrom(toRessourceType) Then
			Return ConvertShortStackLcdScreenCustomizationToIP(CType(fromResource, ShortStackLcdScreenCustomizableResource), project, platform)
		ElseIf TypeOf fromResource Is ShortStackLcdScreenResource AndAlso GetType(IPLcdScreenResource).IsAssignableFrom(toRessourceType) Then
			Return ConvertShortStackLcdScreenToIP(CType(fromResource, ShortStackLcdScreenResource), project, platform)
		Else
			Throw New System.Exception($"Unsupported conversion from {fromResource.[GetType]().FullName} to {toRessourceType.FullName}")
		End If
	End Function

	Public Function ConvertIPLcdScreenToBacnet(fromResource As IPLcdScreenResource, project As Project, platform As Platform) As BacnetLcdScreenResource
		Dim toResource As BacnetLcdScreenResource = project.ResourceManager.CreateInactiveResource(GetType(BacnetLcdScreenResource), 0)
		If toResource Is Nothing Then
			Return Nothing
		End If

		toResource.SuspendEvents()

		NLog.LogManager.GetLogger("PlatformTraceSource").Info("Copying resource 'IP LCD' into Bacnet project.")

		Try
			toResource.Description = fromResource.Description
		Catch ex As Exception
			NLog.LogManager.GetLogger("PlatformTraceSource").Error($"Unable to copy resource 'IP LCD' into resource Bacnet project.", ex)
		End Try

		toResource.Save()
		toResource.ResumeEvents()

		Return toResource
	End Function

	Public Function ConvertIPLcdScreenCustomizationToBacnet(fromResource As IPLcdScreenResource, project As Project, platform As Platform) As BacnetLcdScreenCustomizableResource
		Dim toResource As BacnetLcdScreenCustomizableResource = project.ResourceManager.CreateInactiveResource(GetType(BacnetLcdScreenCustomizableResource), 0)
		If toResource Is Nothing Then
			Return Nothing
		End If

		toResource.SuspendEvents()

		NLog.LogManager.GetLogger("PlatformTraceSource").Info("Copying resource 'IP LCD Customization' into project.")

		Try
			FromIpLcdResourceToConfigurationHolder(fromResource, toResource.ConfigHolder)
		Catch ex As Exception
			NLog.LogManager.GetLogger("PlatformTraceSource").Error($"Unable to copy resource 'Bacnet LCD Customization' into project.", ex)
		End Try

		toResource.Save()
		toResource.ResumeEvents()

		Return toResource
	End Function

	Public Function ConvertBacnetLcdScreenToIP(fromResource As BacnetLcdScreenResource, project As Project, platform As Platform) As IPLcdScreenResource
		Dim toResource As IPLcdScreenResource = project.ResourceManager.CreateInactiveResource(GetType(IPLcdScreenResource), 0)
		If toResource Is Nothing Then
			Return Nothing
		End If

		toResource.SuspendEvents()

		NLog.LogManager.GetLogger("PlatformTraceSource").Info("Copying resource 'Bacnet LCD' into project.")

		Try
			toResource.Name = fromResource.Name
			toResource.Description = fromResource.Description
		Catch ex As Exception
			NLog.LogManager.GetLogger("PlatformTraceSource").Error($"Unable to copy resource 'Bacnet LCD' into project.", ex)
		End Try

		toResource.Save()
		toResource.ResumeEvents()

		Return toResource
	End Function

	Public Function ConvertBacnetLcdScreenCustomizationToIP(fromResource As BacnetLcdScreenCustomizableResource, project As Project, platform As Platform) As IPLcdScreenResource
		Dim toResource As IPLcdScreenResource = project.ResourceManager.CreateInactiveResource(GetType(IPLcdScreenResource), 0)
		If toResource Is Nothing Then
			Return Nothing
		End If

		toResource.SuspendEvents()

		NLog.LogManager.GetLogger("PlatformTraceSource").Info("Copying resource 'Bacnet LCD Customization' into project.")

		Try
			FromConfigurationHolderToIpLcdResource(fromResource.ConfigHolder, toResource)
		Catch ex As Exception
			NLog.LogManager.GetLogger("PlatformTraceSource").Error($"Unable to copy resource 'Bacnet LCD Customization' into project.", ex)
		End Try

		toResource.Save()
		toResource.ResumeEvents()

		Return toResource
	End Function

	Public Function ConvertIPLcdScreenToShortStack(fromResource As IPLcdScreenResource, project As Project, platform As Platform) As ShortStackLcdScreenResource
		Dim toResource As ShortStackLcdScreenResource = project.ResourceManager.CreateInactiveResource(GetType(ShortStackLcdScreenResource), 0)
		If toResource Is Nothing Then
			Return Nothing
		End If

		toResource.SuspendEvents()

		NLog.LogManager.GetLogger("PlatformTraceSource").Info("Copying resource 'IP LCD' into ShortStack project.")

		Try
			toResource.Description = fromResource.Description
		Catch ex As Exception
			NLog.LogManager.GetLogger("PlatformTraceSource").Error($"Unable to copy resource 'IP LCD' into resource ShortStack project.", ex)
		End Try

		toResource.Save()
		toResource.ResumeEvents()

		Return toResource
	End Function

	Public Function ConvertIPLcdScreenCustomizationToShortStack(fromResource As IPLcdScreenResource, project As Project, platform As Platform) As ShortStackLcdScreenCustomizableResource
		Dim toResource As ShortStackLcdScreenCustomizableResource = project.ResourceManager.CreateInactiveResource(GetType(ShortStackLcdScreenCustomizableResource), 0)
		If toResource Is Nothing Then
			Return Nothing
		End If

		toResource.SuspendEvents()

		NLog.LogManager.GetLogger("PlatformTraceSource").Info("Copying resource 'IP LCD Customization' into project.")

		Try
			FromIpLcdResourceToConfigurationHolder(fromResource, toResource.ConfigHolder)
		Catch ex As Exception
			NLog.LogManager.GetLogger("PlatformTraceSource").Error($"Unable to copy resource 'ShortStack LCD Customization' into project.", ex)
		End Try

		toResource.Save()
		toResource.ResumeEvents()

		Return toResource
	End Function

	Public Function ConvertShortStackLcdScreenToIP(fromResource As ShortStackLcdScreenResource, project As Project, platform As Platform) As IPLcdScreenResource
		Dim toResource As IPLcdScreenResource = project.ResourceManager.CreateInactiveResource(GetType(IPLcdScreenResource), 0)
		If toResource Is Nothing Then
			Return Nothing
		End If

		toResource.SuspendEvents()

		NLog.LogManager.GetLogger("PlatformTraceSource").Info("Copying resource 'ShortStack LCD' into project.")

		Try
			toResource.Name = fromResource.Name
			toResource.Description = fromResource.Description
		Catch ex As Exception
			NLog.LogManager.GetLogger("PlatformTraceSource").Error($"Unable to copy resource 'ShortStack LCD' into project.", ex)
		End Try

		toResource.Save()
		toResource.ResumeEvents()

		Return toResource
	End Function

	Public Function ConvertShortStackLcdScreenCustomizationToIP(fromResource As ShortStackLcdScreenCustomizableResource, project As Project, platform As Platform) As IPLcdScreenResource
		Dim toResource As IPLcdScreenResource = project.ResourceManager.CreateInactiveResource(GetType(IPLcdScreenResource), 0)
		If toResource Is Nothing Then
			Return Nothing
		End If

		toResource.SuspendEvents()

		NLog.LogManager.GetLogger("PlatformTraceSource").Info("Copying resource 'ShortStack LCD Customization' into project.")

		Try
			FromConfigurationHolderToIpLcdResource(fromResource.ConfigHolder, toResource)
		Catch ex As Exception
			NLog.LogManager.GetLogger("PlatformTraceSource").Error($"Unable to copy resource 'ShortStack LCD Customization' into project.", ex)
		End Try

		toResource.Save()
		toResource.ResumeEvents()

		Return toResource
	End Function

	Private Sub FromIpLcdResourceToConfigurationHolder(fromResource As IPLcdScreenResource, commonConfigHolder As LcdScreenCustomizableConfigHolder)
		commonConfigHolder.MainPageStrings.Clear()
		For Each [current] As IPConfig.LcdScreenTextLineInfo In fromResource.MainScreenLines.Value
			Dim def As LcdScreenColorDefinition = LcdScreenColorHelper.GetColorDefinitionByColorCode([current].ColorIndex.Value)
			commonConfigHolder.MainPageStrings.Add(New CommonConfig.LcdScreenTextLineInfo([current].Text.Value, If(def Is Nothing, "Black", def.ColorName), [current].IsBold.Value))
		Next
		commonConfigHolder.AboutPageDisplayStyle = fromResource.AboutScreenStyle.Value
		commonConfigHolder.AboutPageImage = fromResource.AboutImage.Value
		commonConfigHolder.AboutPageImagePadding = fromResource.AboutImagePadding.Value
		commonConfigHolder.AboutPageStrings.Clear()
		For Each [current] As IPConfig.LcdScreenTextLineInfo In fromResource.AboutScreenLines.Value
			Dim def As LcdScreenColorDefinition = LcdScreenColorHelper.GetColorDefinitionByColorCode([current].ColorIndex.Value)
			commonConfigHolder.AboutPageStrings.Add(New CommonConfig.LcdScreenTextLineInfo([current].Text.Value, If(def Is Nothing, "Black", def.ColorName), [current].IsBold.Value))
		Next
		For Each [current] As LcdScreenUserInfo In fromResource.Users.Value
			commonConfigHolder.UsePasswords = True
			If [String].Equals([current].AccessRight.Value, LcdScreenUserInfo.GetAccessRightName(LcdUserAccessRight.Administrator), StringComparison.InvariantCultureIgnoreCase) Then
				commonConfigHolder.AdministratorPassword = [current].Password.Value
			ElseIf [String].Equals([current].AccessRight.Value, LcdScreenUserInfo.GetAccessRightName(LcdUserAccessRight.Manager), StringComparison.InvariantCultureIgnoreCase) Then
				commonConfigHolder.UseManagerPassword = True
				commonConfigHolder.ManagerPassword = [current].Password.Value
			ElseIf [String].Equals([current].AccessRight.Value, LcdScreenUserInfo.GetAccessRightName(LcdUserAccessRight.Operator), StringComparison.InvariantCultureIgnoreCase) Then
				commonConfigHolder.UseOperatorPassword = True
				commonConfigHolder.OperatorPassword = [current].Password.Value
			ElseIf [String].Equals([current].AccessRight.Value, LcdScreenUserInfo.GetAccessRightName(LcdUserAccessRight.Guest), StringComparison.InvariantCultureIgnoreCase) Then
				commonConfigHolder.UseGuestPassword = True
				commonConfigHolder.GuestPassword = [current].Password.Value
			End If
		Next
		For Each [current] As IPConfig.LcdScreenFavoriteGroupInfo In fromResource.FavoritesGroups.Value
			Dim groupInfo As New CommonConfig.LcdScreenFavoriteGroupInfo([current].Name.Value)
			groupInfo.GuestReadAccess = CInt([current].ReadOnlyAccess.Value) <= CInt(LcdUserAccessRight.Guest)
			groupInfo.GuestWriteAccess = CInt([current].ReadWriteAccess.Value) <= CInt(LcdUserAccessRight.Guest)
			groupInfo.OperatorReadAccess = CInt([current].ReadOnlyAccess.Value) <= CInt(LcdUserAccessRight.Operator)
			groupInfo.OperatorWriteAccess = CInt([current].ReadWriteAccess.Value) <= CInt(LcdUserAccessRight.Operator)
			commonConfigHolder.FavoriteGroups.Add(groupInfo)
		Next
		For Each [current] As LcdScreenLanguageInfo In fromResource.Languages.Value
			If [String].Equals([current].DisplayName.Value, "English", StringComparison.InvariantCultureIgnoreCase) Then
				commonConfigHolder.UseBuiltInEnglish = True
			ElseIf [String].Equals([current].DisplayName.Value, "Français", StringComparison.InvariantCultureIgnoreCase) Then
				commonConfigHolder.UseBuiltInFrench = True
			Else
				Dim languageFileInfo As LcdScreenLanguageFileInfo = LcdScreenLanguageHelper.GetLcdScreenLanguageFileInfo([current].DisplayName.Value)
				If languageFileInfo IsNot Nothing Then
					commonConfigHolder.UseOptionalLanguage = True
					commonConfigHolder.OptionalLanguageFileKey = languageFileInfo.Key
				Else
					NLog.LogManager.GetLogger("PlatformTraceSource").Warn($"Language information can't be found for language '{[current].DisplayName.Value}'.")
				End If
			End If
		Next
		Dim defaultLanguage As LcdScreenLanguageFileInfo = LcdScreenLanguageHelper.GetLcdScreenLanguageFileInfo(fromResource.DefaultLanguage.Value)
		If defaultLanguage Is Nothing Then
			NLog.LogManager.GetLogger("PlatformTraceSource").Warn($"Default language information can't be found for language '{fromResource.DefaultLanguage.Value}'.")
			commonConfigHolder.DefaultLanguageId = 0
			Return
		End If
		If [String].Equals(defaultLanguage.Name, "English", StringComparison.InvariantCultureIgnoreCase) Then
			commonConfigHolder.DefaultLanguageId = 0
		ElseIf [String].Equals(defaultLanguage.DisplayName, "Français", StringComparison.InvariantCultureIgnoreCase) Then
			commonConfigHolder.DefaultLanguageId = 1
		Else
			commonConfigHolder.DefaultLanguageId = 2
		End If
	End Sub

	Private Sub FromConfigurationHolderToIpLcdResource(fromConfigHolder As LcdScreenCustomizableConfigHolder, toResource As IPLcdScreenResource)
		toResource.MainScreenLines.Value.Clear()
		For Each [current] As CommonConfig.LcdScreenTextLineInfo In fromConfigHolder.MainPageStrings
			Dim def As LcdScreenColorDefinition = LcdScreenColorHelper.GetColorDefinitionByColorName([current].ColorName)
			toResource.MainScreenLines.Value.Add(New IPConfig.LcdScreenTextLineInfo([current].Text, [current].IsBold, If(def Is Nothing, 0, def.ColorCodeValue)))
		Next
		toResource.AboutScreenStyle.Value = GetAboutScreenStyleFromAboutPageDisplayStyle(fromConfigHolder.AboutPageDisplayStyle)
		toResource.AboutImage.Value = fromConfigHolder.AboutPageImage
		toResource.AboutImagePadding.Value = fromConfigHolder.AboutPageImagePadding
		toResource.AboutScreenLines.Value.Clear()
		For Each [current] As CommonConfig.LcdScreenTextLineInfo In fromConfigHolder.AboutPageStrings
			Dim def As LcdScreenColorDefinition = LcdScreenColorHelper.GetColorDefinitionByColorName([current].ColorName)
			toResource.AboutScreenLines.Value.Add(New IPConfig.LcdScreenTextLineInfo([current].Text, [current].IsBold, If(def Is Nothing, 0, def.ColorCodeValue)))
		Next
		toResource.Users.Value.Clear()
		If fromConfigHolder.UsePasswords Then
			toResource.Users.Value.Add(New LcdScreenUserInfo(LcdScreenUserInfo.GetAccessRightName(LcdUserAccessRight.Administrator), LcdUserAccessRight.Administrator, fromConfigHolder.AdministratorPassword))
			If fromConfigHolder.UseManagerPassword Then
				toResource.Users.Value.Add(New LcdScreenUserInfo(LcdScreenUserInfo.GetAccessRightName(LcdUserAccessRight.Manager), LcdUserAccessRight.Manager, fromConfigHolder.ManagerPassword))
			End If
			If fromConfigHolder.UseOperatorPassword Then
				toResource.Users.Value.Add(New LcdScreenUserInfo(LcdScreenUserInfo.GetAccessRightName(LcdUserAccessRight.Operator), LcdUserAccessRight.Operator, fromConfigHolder.OperatorPassword))
			End If
			If fromConfigHolder.UseGuestPassword Then
				toResource.Users.Value.Add(New LcdScreenUserInfo(LcdScreenUserInfo.GetAccessRightName(LcdUserAccessRight.Guest), LcdUserAccessRight.Guest, fromConfigHolder.GuestPassword))
			End If
		End If
		For Each [current] As CommonConfig.LcdScreenFavoriteGroupInfo In fromConfigHolder.FavoriteGroups
			toResource.FavoritesGroups.Value.Add(New IPConfig.LcdScreenFavoriteGroupInfo([current].GroupName, CType(If(Not [current].OperatorReadAccess, 1, 0) + If(Not [current].GuestReadAccess, 1, 0), LcdUserAccessRight), CType(If(Not [current].OperatorWriteAccess, 1, 0) + If(Not [current].GuestWriteAccess, 1, 0), LcdUserAccessRight)))
		Next
		toResource.Languages.Value.Clear()
		If fromConfigHolder.UseBuiltInEnglish Then
			toResource.Languages.Value.Add(New LcdScreenLanguageInfo("English", True))
		End If
		If fromConfigHolder.UseBuiltInFrench Then
			toResource.Languages.Value.Add(New LcdScreenLanguageInfo("Français", True))
		End If
		If fromConfigHolder.UseOptionalLanguage Then
			Dim languageString As String = LcdScreenLanguageHelper.GetLanguageFileDisplayName(fromConfigHolder.OptionalLanguageFileKey)
			If Not [String].IsNullOrEmpty(languageString) Then
				toResource.Languages.Value.Add(New LcdScreenLanguageInfo(languageString, False))
			End If
		End If
		Dim defaultLanguage As LcdScreenLanguageFileInfo = If(fromConfigHolder.DefaultLanguageId = 2, LcdScreenLanguageHelper.GetLcdScreenLanguageFileInfo(fromConfigHolder.GetOptionalLanguageFileDisplayName()), Nothing)
		If defaultLanguage IsNot Nothing Then
			toResource.DefaultLanguage.Value = defaultLanguage.DisplayName
		ElseIf fromConfigHolder.DefaultLanguageId = 0 AndAlso fromConfigHolder.UseBuiltInEnglish Then
			toResource.DefaultLanguage.Value = "English"
		ElseIf fromConfigHolder.DefaultLanguageId = 1 AndAlso fromConfigHolder.UseBuiltInFrench Then
			toResource.DefaultLanguage.Value = "Français"
		ElseIf toResource.Languages.Value.Count > 0 Then
			toResource.DefaultLanguage.Value = toResource.Languages.Value(0).DisplayName.Value
		End If
	End Sub

	''' <summary>
	''' Gives the about screen style the IP LCD screen takes for a common about page style: the same style here.
	''' </summary>
	Protected Overridable Function GetAboutScreenStyleFromAboutPageDisplayStyle(aboutPageDisplayStyle As LcdScreenAboutPageDisplayStyle) As LcdScreenAboutPageDisplayStyle
		Return aboutPageDisplayStyle
	End Function

End Class
End Namespace
