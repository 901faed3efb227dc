Imports System.Reflection
Imports System.Globalization
Imports Braretix.Gpl.SmartSense.Layout.Model
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense.[Default]
Imports Braretix.Gpl.Model.Configuration.Common.BLE
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units
Imports Braretix.[Shared].Properties
Imports Braretix.[Shared].Tools
Imports Braretix.[Shared].Collections

Namespace Model.Configuration.IP.SmartSense.Compilation.Default

	''' <summary>
	''' The DefaultSmartSenseConfigurationCompilerExtension class is responsible to compile the default SmartSense configurations
	''' </summary>
	Public Class DefaultSmartSenseConfigurationCompilerExtension
		Implements ISmartSenseConfigurationCompilerExtension

#Region "Constants"

		''' <summary>
		''' These are member values that the referenced enumerations must contain, and the error
		''' messages quote the same constants. Changing one changes both the check and the message.
		''' </summary>
		Private Const FanSpeedOnOffAutoMemberValue As Integer = 1
		Private Const FanSpeedLevelAutoMemberValue As Integer = 1
		''' <summary>
		''' Compared with the HVAC enumeration value's default, not with its members.
		''' </summary>
		Private Const HvacModeEcoMemberValue As Integer = 5
		Private Const CustomActionStatusInactiveMemberValue As Integer = 0
		Private Const CustomActionStatusActiveMemberValue As Integer = 1

#End Region

#Region "Fields"

		''' <summary>
		''' Set once in the constructor, and every delegated call goes through it.
		''' </summary>
		Private m_Compiler As SmartSenseConfigurationCompiler
		Private m_CompilableConfigurationTypes As New List(Of Type)

#End Region

#Region "Public Properties"

		''' <summary>
		''' Gets the compiler
		''' </summary>
		Public ReadOnly Property Compiler As SmartSenseConfigurationCompiler Implements ISmartSenseConfigurationCompilerExtension.Compiler
			Get
				Return Me.m_Compiler
			End Get
		End Property

		''' <summary>
		''' Gets a list of the compilable configuration types
		''' </summary>
		Public ReadOnly Property CompilableConfigurationTypes As List(Of Type) Implements ISmartSenseConfigurationCompilerExtension.CompilableConfigurationTypes
			Get
				' Returns the live list, so callers can add or remove compilable types after
				' construction.
				Return Me.m_CompilableConfigurationTypes
			End Get
		End Property

#End Region

#Region "Constructor"

		''' <summary>
		''' Creates a new instance of the DefaultSmartSenseConfigurationCompilerExtension class
		''' </summary>
		''' <param name="compiler">The owner compiler</param>
		Public Sub New(ByVal compiler As SmartSenseConfigurationCompiler)

			' Keep the compiler
			Me.m_Compiler = compiler

			' Register the compilable configuration types
			Me.RegisterCompilableConfigurationTypes()

		End Sub

#End Region

#Region "Management"

#Region "Registration"

		''' <summary>
		''' Registers the configuration types that can be compiled using this extension
		''' </summary>
		Protected Overridable Sub RegisterCompilableConfigurationTypes()
			' This method is Overridable and called from the constructor. An override runs before
			' a derived class's constructor body, so fields set in that body are not yet assigned.
			Me.m_CompilableConfigurationTypes.Add(GetType(SmartSenseSimpleConfigurationResource))
			Me.m_CompilableConfigurationTypes.Add(GetType(SmartSenseAdvancedConfigurationResource))
		End Sub

#End Region

#End Region

#Region "Analyse"

		''' <summary>
		''' Analyses the configuration of a module
		''' </summary>
		''' <param name="compilationData">The compilation data being processed</param>
		''' <param name="module">The module to analyse</param>
		''' <param name="config">The configuration to analyse</param>
		Public Sub AnalyseModuleConfiguration(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal [module] As SmartSenseModuleResource, ByVal config As SmartSenseConfigurationResource) Implements ISmartSenseConfigurationCompilerExtension.AnalyseModuleConfiguration

			Select Case True

				Case TypeOf config Is SmartSenseSimpleConfigurationResource
					' TryCast cannot return Nothing here, because the TypeOf test on the same case
					' has already passed.
					Me.AnalyseModuleSimpleConfiguration(compilationData, [module], TryCast(config, SmartSenseSimpleConfigurationResource))

				Case TypeOf config Is SmartSenseAdvancedConfigurationResource
					Me.AnalyseModuleAdvancedConfiguration(compilationData, [module], TryCast(config, SmartSenseAdvancedConfigurationResource))

				Case Else
					' Any other configuration type throws before dependencies are gathered. These
					' cases must stay in step with RegisterCompilableConfigurationTypes.
					Throw New InvalidConfigurationException(String.Format("Unsupported module configuration of type {0}", config.GetType().FullName))

			End Select

			' Gather the module configuration dependencies
			Me.GatherModuleConfigurationDependencies(compilationData, [module], config)

		End Sub

		''' <summary>
		''' Gathers all the possible dependencies used by a module configuration
		''' </summary>
		''' <param name="compilationData">The compilation data being processed</param>
		''' <param name="module">The module to analyse</param>
		''' <param name="config">The configuration to analyse</param>
		Private Sub GatherModuleConfigurationDependencies(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal [module] As SmartSenseModuleResource, ByVal config As SmartSenseConfigurationResource)

			' Gather the configuration languages
			For Each language As SmartSenseLanguageInfo In Me.GatherModuleConfigurationLanguages(compilationData, [module], config)
				' Each dependency is added to the shared output together with the owning module.
				' Definitions are gathered last, and some of them look up register indexes in the
				' module output.
				compilationData.Output.AddLanguage(language, [module])
			Next

			' Gather the configuration images
			For Each image As SmartSenseCustomImage In Me.GatherModuleConfigurationImages(compilationData, [module], config)
				compilationData.Output.AddCustomImage(image, [module])
			Next

			' Gather the configuration enumerations (values also provide their value enumeration)
			For Each enumeration As Enumeration In Me.GatherModuleConfigurationEnumerations(compilationData, [module], config)
				compilationData.Output.AddEnumeration(enumeration, [module])
			Next

			' Gather the configuration user values
			For Each value As SmartSenseValue In Me.GatherModuleConfigurationValues(compilationData, [module], config)
				compilationData.Output.AddValue(value, [module])
			Next

			' Gather the configuration definitions
			For Each definition As SmartSenseCompilationDefinition In Me.GatherModuleConfigurationDefinitions(compilationData, [module], config)
				compilationData.Output.AddDefinition(definition, [module])
			Next

		End Sub

		''' <summary>
		''' Gathers the module configuration definitions
		''' </summary>
		''' <param name="compilationData">The compilation data being processed</param>
		''' <param name="module">The module for which to gather the configuration dependencies</param>
		''' <param name="config">The configuration for which to gather the dependencies</param>
		Private Function GatherModuleConfigurationDefinitions(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal [module] As SmartSenseModuleResource, ByVal config As SmartSenseConfigurationResource) As IEnumerable(Of SmartSenseCompilationDefinition)

			Select Case True

				Case TypeOf config Is SmartSenseSimpleConfigurationResource
					Return Me.GatherModuleSimpleConfigurationDefinitions(compilationData, [module], TryCast(config, SmartSenseSimpleConfigurationResource))

				Case TypeOf config Is SmartSenseAdvancedConfigurationResource
					Return Me.GatherModuleAdvancedConfigurationDefinitions(compilationData, [module], TryCast(config, SmartSenseAdvancedConfigurationResource))

				Case Else
					' Same dispatch as in AnalyseModuleConfiguration; an unregistered type throws
					' here as well.
					Throw New InvalidConfigurationException(String.Format("Unsupported module configuration of type {0}", config.GetType().FullName))

			End Select

		End Function

		''' <summary>
		''' Gathers the module configuration languages
		''' </summary>
		''' <param name="compilationData">The compilation data being processed</param>
		''' <param name="module">The module for which to gather the configuration dependencies</param>
		''' <param name="config">The configuration for which to gather the dependencies</param>
		Private Function GatherModuleConfigurationLanguages(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal [module] As SmartSenseModuleResource, ByVal config As SmartSenseConfigurationResource) As IEnumerable(Of SmartSenseLanguageInfo)
			' Languages are gathered entirely by the compiler, the same way for simple and
			' advanced configurations.
			Return Me.Compiler.GatherModuleConfigurationLanguages(compilationData, [module], config)
		End Function

		''' <summary>
		''' Gathers the module configuration images
		''' </summary>
		''' <param name="compilationData">The compilation data being processed</param>
		''' <param name="module">The module for which to gather the configuration dependencies</param>
		''' <param name="config">The configuration for which to gather the dependencies</param>
		Private Function GatherModuleConfigurationImages(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal [module] As SmartSenseModuleResource, ByVal config As SmartSenseConfigurationResource) As IEnumerable(Of SmartSenseCustomImage)

			Select Case True

				Case TypeOf config Is SmartSenseSimpleConfigurationResource
					Return Me.GatherModuleSimpleConfigurationImages(compilationData, [module], TryCast(config, SmartSenseSimpleConfigurationResource))

				Case TypeOf config Is SmartSenseAdvancedConfigurationResource
					Return Me.GatherModuleAdvancedConfigurationImages(compilationData, [module], TryCast(config, SmartSenseAdvancedConfigurationResource))

				Case Else
					' Same dispatch rule as for definitions.
					Throw New InvalidConfigurationException(String.Format("Unsupported module configuration of type {0}", config.GetType().FullName))

			End Select

		End Function

		''' <summary>
		''' Gathers the module configuration enumerations
		''' </summary>
		''' <param name="compilationData">The compilation data being processed</param>
		''' <param name="module">The module for which to gather the configuration dependencies</param>
		''' <param name="config">The configuration for which to gather the dependencies</param>
		Private Function GatherModuleConfigurationEnumerations(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal [module] As SmartSenseModuleResource, ByVal config As SmartSenseConfigurationResource) As IEnumerable(Of Enumeration)

			' A HashSet, so an enumeration referenced both as a system enumeration and by several
			' values is returned once.
			Dim referencedEnumerations As New HashSet(Of Enumeration)

			' Gather the system enumerations
			For Each referencedEnumeration As SmartSenseEnumeration In Me.Compiler.GatherSystemEnumerations(compilationData, [module])

				referencedEnumerations.Add(referencedEnumeration.GetEnumeration())

			Next

			' Gather the configuration user values enumerations
			For Each referencedEnumerationValue As SmartSenseEnumerationValue In Me.GatherModuleConfigurationValues(compilationData, [module], config).OfType(Of SmartSenseEnumerationValue)()

				Dim referencedEnumeration As Enumeration = referencedEnumerationValue.GetEnumeration()

				' Enumeration values without an enumeration are skipped rather than adding Nothing
				' to the set.
				If Not referencedEnumeration Is Nothing Then
					referencedEnumerations.Add(referencedEnumeration)
				End If

			Next

			' Returned as IEnumerable, with the HashSet's order and deduplication.
			Return referencedEnumerations

		End Function

		''' <summary>
		''' Gathers the module configuration user values
		''' </summary>
		''' <param name="compilationData">The compilation data being processed</param>
		''' <param name="module">The module for which to gather the configuration dependencies</param>
		''' <param name="config">The configuration for which to gather the dependencies</param>
		Private Function GatherModuleConfigurationValues(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal [module] As SmartSenseModuleResource, ByVal config As SmartSenseConfigurationResource) As IEnumerable(Of SmartSenseValue)

			Dim configurationValues As New HashSet(Of SmartSenseValue)

			For Each moduleValue As SmartSenseValue In Me.Compiler.GatherModuleConfigurationValues(compilationData, [module], config)

				' By default, just use the module value
				Dim configValue As SmartSenseValue = moduleValue

				Select Case moduleValue.Index

					' Only values at indices 94 to 99 are replaced by an adjusted copy. Every
					' other module value is kept as the same instance the compiler returned.
					Case 94, 95, 96, 97, 98, 99

						' Use an updated copy of the module value for the concerned values
						configValue = Me.GetModuleConfigurationValueUpdatedCopy(moduleValue, compilationData, [module], config)

				End Select

				' Keep the value
				configurationValues.Add(configValue)

			Next

			' The HashSet drops duplicates according to SmartSenseValue equality, and its
			' enumeration order is not guaranteed to follow the compiler's order.
			Return configurationValues

		End Function

#Region "Simple Configuration"

		''' <summary>
		''' Analyzes a module simple configuration
		''' </summary>
		''' <param name="compilationData">The compilation data being processed</param>
		''' <param name="module">The module to analyze</param>
		''' <param name="simpleConfig">The simple module configuration</param>
		Public Sub AnalyseModuleSimpleConfiguration(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal [module] As SmartSenseModuleResource, ByVal simpleConfig As SmartSenseSimpleConfigurationResource)

			' Validate the module simple configuration
			Me.ValidateModuleSimpleConfiguration(compilationData, [module], simpleConfig)

		End Sub

		''' <summary>
		''' Validates a module simple configuration
		''' </summary>
		''' <param name="compilationData">The compilation data being processed</param>
		''' <param name="module">The module to validate</param>
		''' <param name="simpleConfig">The simple module configuration</param>
		Private Sub ValidateModuleSimpleConfiguration(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal [module] As SmartSenseModuleResource, ByVal simpleConfig As SmartSenseSimpleConfigurationResource)

			' Avoid multiple validations
			If compilationData.ValidatedEntities.Contains(simpleConfig) Then
				' A configuration shared by several modules is validated once per compilation, so
				' its warnings and errors are not repeated for each module.
				Return
			End If

			' Check that the data required to compile the module has been filled
			compilationData.Compiler.ValidateEntity(compilationData, simpleConfig)

			' Check that the simple configuration is coherent
			Me.ValidateSimpleConfiguration(compilationData, simpleConfig)

			' Check that the simple configuration is coherent according to the module model type
			Me.ValidateModelTypeSimpleConfiguration(compilationData, [module].ModelType.Value, simpleConfig)

			' Check that the simple configuration lights is coherent
			Me.ValidateLightsConfigurations(compilationData, simpleConfig)

			' Check that the simple configuration temperature is coherent
			Me.ValidateTemperatureConfigurations(compilationData, simpleConfig)

			' Check that the simple configuration temperature setpoint is coherent
			Me.ValidateTemperatureSetpointConfigurations(compilationData, simpleConfig)

			' Check that the simple configuration fans is coherent
			Me.ValidateFanConfigurations(compilationData, simpleConfig)

			' Check that the simple configuration HVAC modes is coherent
			Me.ValidateHvacModeConfigurations(compilationData, simpleConfig)

			' Check that the simple configuration sunblinds is coherent
			Me.ValidateSunblindsConfigurations(compilationData, simpleConfig)

			' Check that the simple configuration custom actions are coherent
			Me.ValidateCustomActionsConfigurations(compilationData, simpleConfig)

			' Check that the simple configuration humidity is coherent
			Me.ValidateHumidityConfigurations(compilationData, simpleConfig)

			' Check that the simple configuration CO2 is coherent
			Me.ValidateCO2Configurations(compilationData, simpleConfig)

			' Check that the simple configuration schedules are coherent
			Me.ValidateSchedulesConfigurations(compilationData, simpleConfig)

			' Ensure that the simple configuration is not validated again
			compilationData.ValidatedEntities.Add(simpleConfig)

		End Sub

		''' <summary>
		''' Validates a simple module configuration
		''' </summary>
		''' <param name="compilationData">The compilation data being processed</param>
		''' <param name="simpleConfig">The simple module configuration to validate</param>
		Private Sub ValidateSimpleConfiguration(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal simpleConfig As SmartSenseSimpleConfigurationResource)

			' Check that the simple configuration has at least one component
			If Not simpleConfig.ShowLight.Value _
				AndAlso Not simpleConfig.ShowTemperature.Value _
				AndAlso Not simpleConfig.ShowTemperatureSetpoint.Value _
				AndAlso Not simpleConfig.ShowFanSpeed.Value _
				AndAlso Not simpleConfig.GetEffectiveShowHvacModeValue() _
				AndAlso Not simpleConfig.ShowSunblind.Value _
				AndAlso Not simpleConfig.ShowScenes.Value _
				AndAlso Not simpleConfig.GetEffectiveShowCustomActionsValue() _
				AndAlso Not simpleConfig.ShowHumidity.Value _
				AndAlso Not simpleConfig.ShowCo2.Value _
				AndAlso Not simpleConfig.ShowCustomImage.Value _
				AndAlso Not simpleConfig.ShowWeather.Value _
				AndAlso Not simpleConfig.ShowLogo.Value _
				AndAlso Not simpleConfig.ShowPcaInfo.Value _
				AndAlso Not simpleConfig.ShowSettings.Value _
				AndAlso Not simpleConfig.GetEffectiveShowTechnicianMenuValue() _
				AndAlso Not simpleConfig.GetEffectiveShowSchedulesValue() _
				AndAlso Not simpleConfig.ShowEcoVue.Value _
				AndAlso Not simpleConfig.ShowOccupancy.Value Then

				' Warning: there is nothing of interest showing
				compilationData.Output.Errors.AddWarning("There are no features enabled in the configuration", simpleConfig)

			End If

		End Sub

		''' <summary>
		''' Validates a simple module configuration according to its model type
		''' </summary>
		''' <param name="compilationData">The compilation data being processed</param>
		''' <param name="modelType">The module configuration model type</param>
		''' <param name="simpleConfig">The simple module configuration to validate</param>
		Private Sub ValidateModelTypeSimpleConfiguration(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal modelType As SmartSenseModelType, ByVal simpleConfig As SmartSenseSimpleConfigurationResource)

			' Environmental sensors skip the view checks entirely.
			Select Case modelType

				Case SmartSenseModelType.ECMultiSensorBLE
					' Nothing to validate

				Case Else

					' The summary view counts only temperature, setpoint, fan speed, humidity and
					' CO2. Lights, sunblinds and custom images do not fill it.
					If simpleConfig.ShowSummary.Value Then

						If Not simpleConfig.ShowTemperature.Value _
							AndAlso Not simpleConfig.ShowTemperatureSetpoint.Value _
							AndAlso Not simpleConfig.ShowFanSpeed.Value _
							AndAlso Not simpleConfig.ShowHumidity.Value _
							AndAlso Not simpleConfig.ShowCo2.Value Then

							' Warning: there is nothing to display in the summary view
							compilationData.Output.Errors.AddWarning("There are nothing to display in the summary view", simpleConfig)

						End If

					Else

						' Without the summary, rolling pages come from these eight components.
						' HVAC mode, scenes and custom actions do not count toward them.
						If Not simpleConfig.ShowLight.Value _
							AndAlso Not simpleConfig.ShowTemperature.Value _
							AndAlso Not simpleConfig.ShowTemperatureSetpoint.Value _
							AndAlso Not simpleConfig.ShowFanSpeed.Value _
							AndAlso Not simpleConfig.ShowSunblind.Value _
							AndAlso Not simpleConfig.ShowHumidity.Value _
							AndAlso Not simpleConfig.ShowCo2.Value _
							AndAlso Not simpleConfig.ShowCustomImage.Value Then

							' Warning: there is no rolling page to display
							compilationData.Output.Errors.AddWarning("There are no rolling page to display", simpleConfig)

						End If

					End If

			End Select

		End Sub

		''' <summary>
		''' Validates a simple module configuration lights
		''' </summary>
		''' <param name="compilationData">The compilation data being processed</param>
		''' <param name="simpleConfig">The simple module configuration to validate</param>
		Private Sub ValidateLightsConfigurations(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal simpleConfig As SmartSenseSimpleConfigurationResource)

			' Hidden features are not checked at all, so a hidden light with incomplete settings
			' produces no error here.
			If simpleConfig.ShowLight.Value Then

				' Gather the light group definition
				Dim lightGroupDefinition As SmartSenseLightGroupDefinition = DirectCast(TryCast(simpleConfig.LightGroupDefinition.Value, SmartSenseGroupDefinitionHolder).GetGroupDefinition(), SmartSenseLightGroupDefinition)
				' Without a group definition there is nothing to validate, and no error is added
				' for its absence.
				If Not lightGroupDefinition Is Nothing Then

					' Validate the light group definition
					Me.Compiler.ValidateLightGroupDefinition(compilationData, lightGroupDefinition)

				End If

			End If

		End Sub

		''' <summary>
		''' Validates a simple module configuration temperature
		''' </summary>
		''' <param name="compilationData">The compilation data being processed</param>
		''' <param name="simpleConfig">The simple module configuration to validate</param>
		Private Sub ValidateTemperatureConfigurations(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal simpleConfig As SmartSenseSimpleConfigurationResource)

			If simpleConfig.ShowTemperature.Value Then

				' Gather the temperature numeric value
				Dim temperatureNumericValue As SmartSenseNumericValue = TryCast(simpleConfig.TemperatureValue.Value, SmartSenseValueHolder).GetValue(Of SmartSenseNumericValue)()
				If Not temperatureNumericValue Is Nothing Then

					' Only Imperial and Metric are checked, and the unit must be exactly degrees
					' Fahrenheit or degrees Celsius respectively.
					Select Case simpleConfig.Project.MeasurementSystem

						Case MeasurementSystem.Imperial
							' Make sure the temperature uses a imperial unit
							If temperatureNumericValue.Unit.Value <> EngineeringUnits.DegreeFahrenheit Then
								' The error is attached to the numeric value rather than to the
								' configuration, so it points at the value that has to be edited.
								compilationData.Output.Errors.AddCritical(String.Format("The property '{0}' needs to be set to '{1}' to allow the value to be used as {2} by the configuration '{3}'", temperatureNumericValue.Unit.DisplayName, UnitsManager.GetUnit(EngineeringUnits.DegreeFahrenheit).ShortName, simpleConfig.TemperatureValue.DisplayName, simpleConfig.Name), temperatureNumericValue)
							End If

						Case MeasurementSystem.Metric
							' Make sure the temperature uses a metric unit
							If temperatureNumericValue.Unit.Value <> EngineeringUnits.DegreeCelsius Then
								compilationData.Output.Errors.AddCritical(String.Format("The property '{0}' needs to be set to '{1}' to allow the value to be used as {2} by the configuration '{3}'", temperatureNumericValue.Unit.DisplayName, UnitsManager.GetUnit(EngineeringUnits.DegreeCelsius).ShortName, simpleConfig.TemperatureValue.DisplayName, simpleConfig.Name), temperatureNumericValue)
							End If

					End Select

				End If

			End If

		End Sub

		''' <summary>
		''' Validates a simple module configuration temperature setpoint
		''' </summary>
		''' <param name="compilationData">The compilation data being processed</param>
		''' <param name="simpleConfig">The simple module configuration to validate</param>
		Private Sub ValidateTemperatureSetpointConfigurations(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal simpleConfig As SmartSenseSimpleConfigurationResource)

			If simpleConfig.ShowTemperatureSetpoint.Value Then

				' Gather the temperature setpoint numeric value
				Dim temperatureSetpointNumericValue As SmartSenseNumericValue = TryCast(simpleConfig.TemperatureSetpointValue.Value, SmartSenseValueHolder).GetValue(Of SmartSenseNumericValue)()
				If Not temperatureSetpointNumericValue Is Nothing Then

					' SupportNullValue is compared only when the auto mode option is available for
					' this configuration.
					If simpleConfig.IsTemperatureSetpointSupportAutoModeAvailable() Then

						' Make sure the temperature setpoint support null value setting matches the one of the temperature setpoint
						If simpleConfig.TemperatureSetpointSupportAutoMode.Value <> temperatureSetpointNumericValue.SupportNullValue.Value Then
							compilationData.Output.Errors.AddCritical(String.Format("The property '{0}' needs to match the property '{1}' of the configuration '{2}' to allow the value to be used as {3}", temperatureSetpointNumericValue.SupportNullValue.DisplayName, simpleConfig.TemperatureSetpointSupportAutoMode.DisplayName, simpleConfig.Name, simpleConfig.TemperatureSetpointValue.DisplayName), temperatureSetpointNumericValue)
						End If

					End If

					' Make sure the temperature setpoint values use range settings matches the one of the temperature setpoint
					If Not temperatureSetpointNumericValue.UseRange.Value Then
						' The limit checks below also require UseRange, so a value without a range
						' gets only this one error instead of several.
						compilationData.Output.Errors.AddCritical(String.Format("The property '{0}' needs to be enabled to allow the value to be used as {1} by the configuration '{2}'", temperatureSetpointNumericValue.UseRange.DisplayName, simpleConfig.TemperatureSetpointValue.DisplayName, simpleConfig.Name), temperatureSetpointNumericValue)
					End If

					' Range mode compares absolute limits and the default. Offset mode compares
					' symmetric relative limits and the default. Any other mode checks no limits.
					Select Case simpleConfig.TemperatureSetpointLimitMode.Value

						Case SmartSenseLimitMode.Absolute

							' Make sure the temperature setpoint value range details matches the one of the temperature setpoint
							If temperatureSetpointNumericValue.UseRange.Value _
								AndAlso simpleConfig.TemperatureSetpointLimitRangeMinValue.Value <> temperatureSetpointNumericValue.Minimum.Value Then
								compilationData.Output.Errors.AddCritical(String.Format("The property '{0}' needs to match the property '{1}' of the configuration '{2}' to allow the value to be used as {3}", temperatureSetpointNumericValue.Minimum.DisplayName, simpleConfig.TemperatureSetpointLimitRangeMinValue.DisplayName, simpleConfig.Name, simpleConfig.TemperatureSetpointValue.DisplayName), temperatureSetpointNumericValue)
							End If

							' Make sure the temperature setpoint value range details matches the one of the temperature setpoint
							If temperatureSetpointNumericValue.UseRange.Value _
								AndAlso simpleConfig.TemperatureSetpointLimitRangeMaxValue.Value <> temperatureSetpointNumericValue.Maximum.Value Then
								compilationData.Output.Errors.AddCritical(String.Format("The property '{0}' needs to match the property '{1}' of the configuration '{2}' to allow the value to be used as {3}", temperatureSetpointNumericValue.Maximum.DisplayName, simpleConfig.TemperatureSetpointLimitRangeMaxValue.DisplayName, simpleConfig.Name, simpleConfig.TemperatureSetpointValue.DisplayName), temperatureSetpointNumericValue)
							End If

							' Make sure the temperature setpoint value default value matches the one of the temperature setpoint
							Dim defaultTemperatureSetpointValue As Double = simpleConfig.GetTemperatureSetpointDefaultValue()
							' A NaN default means no default is set. When both sides are NaN the
							' comparison is skipped, because NaN <> NaN evaluates to True and
							' would report a mismatch between two empty defaults. When only one
							' side is NaN, the inequality below is True and a critical error is
							' added.
							If Not Double.IsNaN(defaultTemperatureSetpointValue) OrElse Not Double.IsNaN(temperatureSetpointNumericValue.DefaultValue.Value) Then

								If defaultTemperatureSetpointValue <> temperatureSetpointNumericValue.DefaultValue.Value Then
									compilationData.Output.Errors.AddCritical(String.Format("The property '{0}' needs to match the property '{1}' of the configuration '{2}' to allow the value to be used as {3}", temperatureSetpointNumericValue.DefaultValue.DisplayName, simpleConfig.TemperatureSetpointDefault.DisplayName, simpleConfig.Name, simpleConfig.TemperatureSetpointValue.DisplayName), temperatureSetpointNumericValue)
								End If

							End If

						' In offset mode the limit is symmetric around zero. A relative value of 3
						' requires Minimum -3 and Maximum 3 on the setpoint value, and the
						' messages quote those numbers as text.
						Case SmartSenseLimitMode.Relative

							' Make sure the temperature setpoint value range details matches the one of the temperature setpoint
							If temperatureSetpointNumericValue.UseRange.Value _
								AndAlso simpleConfig.TemperatureSetpointLimitRelativeValue.Value * -1 <> temperatureSetpointNumericValue.Minimum.Value Then
								compilationData.Output.Errors.AddCritical(String.Format("The property '{0}' needs to be set to '{1}' to match the property '{2}' of the configuration '{3}' to allow the value to be used as {4}", temperatureSetpointNumericValue.Minimum.DisplayName, CStr(simpleConfig.TemperatureSetpointLimitRelativeValue.Value * -1), simpleConfig.TemperatureSetpointLimitRelativeValue.DisplayName, simpleConfig.Name, simpleConfig.TemperatureSetpointValue.DisplayName), temperatureSetpointNumericValue)
							End If

							' Make sure the temperature setpoint value range details matches the one of the temperature setpoint
							If temperatureSetpointNumericValue.UseRange.Value _
								AndAlso simpleConfig.TemperatureSetpointLimitRelativeValue.Value <> temperatureSetpointNumericValue.Maximum.Value Then
								compilationData.Output.Errors.AddCritical(String.Format("The property '{0}' needs to be set to '{1}' to match the property '{2}' of the configuration '{3}' to allow the value to be used as {4}", temperatureSetpointNumericValue.Maximum.DisplayName, CStr(simpleConfig.TemperatureSetpointLimitRelativeValue.Value), simpleConfig.TemperatureSetpointLimitRelativeValue.DisplayName, simpleConfig.Name, simpleConfig.TemperatureSetpointValue.DisplayName), temperatureSetpointNumericValue)
							End If

							' Make sure the temperature setpoint value default value matches the one of the temperature setpoint
							Dim defaultTemperatureSetpointValue As Double = simpleConfig.GetTemperatureSetpointDefaultValue()
							' The expected default comes from the configuration and is quoted in
							' the message as a number.
							If defaultTemperatureSetpointValue <> temperatureSetpointNumericValue.DefaultValue.Value Then
								compilationData.Output.Errors.AddCritical(String.Format("The property '{0}' needs to be set to '{1}' to allow the value to be used as {2} by the configuration '{3}'", temperatureSetpointNumericValue.DefaultValue.DisplayName, CStr(defaultTemperatureSetpointValue), simpleConfig.TemperatureSetpointValue.DisplayName, simpleConfig.Name), temperatureSetpointNumericValue)
							End If

					End Select

					' Units are checked after the limits and regardless of the limit mode.
					Select Case simpleConfig.Project.MeasurementSystem

						Case MeasurementSystem.Imperial

							' Make sure the temperature setpoint uses a imperial unit
							If temperatureSetpointNumericValue.Unit.Value <> EngineeringUnits.DegreeFahrenheit Then
								compilationData.Output.Errors.AddCritical(String.Format("The property '{0}' needs to be set to '{1}' to allow the value to be used as {2} by the configuration '{3}'", temperatureSetpointNumericValue.Unit.DisplayName, UnitsManager.GetUnit(EngineeringUnits.DegreeFahrenheit).ShortName, simpleConfig.TemperatureSetpointValue.DisplayName, simpleConfig.Name), temperatureSetpointNumericValue)
							End If

						Case MeasurementSystem.Metric

							' Make sure the temperature setpoint uses a metric unit
							If temperatureSetpointNumericValue.Unit.Value <> EngineeringUnits.DegreeCelsius Then
								compilationData.Output.Errors.AddCritical(String.Format("The property '{0}' needs to be set to '{1}' to allow the value to be used as {2} by the configuration '{3}'", temperatureSetpointNumericValue.Unit.DisplayName, UnitsManager.GetUnit(EngineeringUnits.DegreeCelsius).ShortName, simpleConfig.TemperatureSetpointValue.DisplayName, simpleConfig.Name), temperatureSetpointNumericValue)
							End If

					End Select

					' Gather the temperature setpoint feedback numeric value
					temperatureSetpointNumericValue = TryCast(simpleConfig.TemperatureSetpointFeedbackValue.Value, SmartSenseValueHolder).GetValue(Of SmartSenseNumericValue)()
					' The variable now holds the feedback value. The feedback is checked only when
					' the setpoint value itself is set, and its SupportNullValue is not compared
					' with the auto mode.
					If Not temperatureSetpointNumericValue Is Nothing Then

						' Make sure the temperature setpoint feedback values use range settings matches the one of the temperature setpoint feedback
						If Not temperatureSetpointNumericValue.UseRange.Value Then
							compilationData.Output.Errors.AddCritical(String.Format("The property '{0}' needs to be enabled to allow the value to be used as {1} by the configuration '{2}'", temperatureSetpointNumericValue.UseRange.DisplayName, simpleConfig.TemperatureSetpointFeedbackValue.DisplayName, simpleConfig.Name), temperatureSetpointNumericValue)
						End If

						Select Case simpleConfig.TemperatureSetpointLimitMode.Value

							Case SmartSenseLimitMode.Absolute

								' Make sure the temperature setpoint feedback value range details matches the one of the temperature setpoint
								If temperatureSetpointNumericValue.UseRange.Value _
									AndAlso simpleConfig.TemperatureSetpointLimitRangeMinValue.Value <> temperatureSetpointNumericValue.Minimum.Value Then
									compilationData.Output.Errors.AddCritical(String.Format("The property '{0}' needs to match the property '{1}' of the configuration '{2}' to allow the value to be used as {3}", temperatureSetpointNumericValue.Minimum.DisplayName, simpleConfig.TemperatureSetpointLimitRangeMinValue.DisplayName, simpleConfig.Name, simpleConfig.TemperatureSetpointFeedbackValue.DisplayName), temperatureSetpointNumericValue)
								End If

								' Make sure the temperature setpoint feedback value range details matches the one of the temperature setpoint
								If temperatureSetpointNumericValue.UseRange.Value _
									AndAlso simpleConfig.TemperatureSetpointLimitRangeMaxValue.Value <> temperatureSetpointNumericValue.Maximum.Value Then
									compilationData.Output.Errors.AddCritical(String.Format("The property '{0}' needs to match the property '{1}' of the configuration '{2}' to allow the value to be used as {3}", temperatureSetpointNumericValue.Maximum.DisplayName, simpleConfig.TemperatureSetpointLimitRangeMaxValue.DisplayName, simpleConfig.Name, simpleConfig.TemperatureSetpointFeedbackValue.DisplayName), temperatureSetpointNumericValue)
								End If

								' Make sure the temperature setpoint feedback value default value matches the one of the temperature setpoint
								Dim defaultTemperatureSetpointValue As Double = simpleConfig.GetTemperatureSetpointDefaultValue()
								' Same rule as for the setpoint value: both NaN means neither side
								' defines a default.
								If Not Double.IsNaN(defaultTemperatureSetpointValue) OrElse Not Double.IsNaN(temperatureSetpointNumericValue.DefaultValue.Value) Then

									If defaultTemperatureSetpointValue <> temperatureSetpointNumericValue.DefaultValue.Value Then
										compilationData.Output.Errors.AddCritical(String.Format("The property '{0}' needs to match the property '{1}' of the configuration '{2}' to allow the value to be used as {3}", temperatureSetpointNumericValue.DefaultValue.DisplayName, simpleConfig.TemperatureSetpointDefault.DisplayName, simpleConfig.Name, simpleConfig.TemperatureSetpointFeedbackValue.DisplayName), temperatureSetpointNumericValue)
									End If

								End If

							' Same symmetric rule as for the setpoint. A relative value of 2
							' requires the feedback range to be -2 to 2.
							Case SmartSenseLimitMode.Relative

								' Make sure the temperature setpoint feedback value range details matches the one of the temperature setpoint
								If temperatureSetpointNumericValue.UseRange.Value _
									AndAlso simpleConfig.TemperatureSetpointLimitRelativeValue.Value * -1 <> temperatureSetpointNumericValue.Minimum.Value Then
									compilationData.Output.Errors.AddCritical(String.Format("The property '{0}' needs to be set to '{1}' to match the property '{2}' of the configuration '{3}' to allow the value to be used as {4}", temperatureSetpointNumericValue.Minimum.DisplayName, CStr(simpleConfig.TemperatureSetpointLimitRelativeValue.Value * -1), simpleConfig.TemperatureSetpointLimitRelativeValue.DisplayName, simpleConfig.Name, simpleConfig.TemperatureSetpointFeedbackValue.DisplayName), temperatureSetpointNumericValue)
								End If

								' Make sure the temperature setpoint feedback value range details matches the one of the temperature setpoint
								If temperatureSetpointNumericValue.UseRange.Value _
									AndAlso simpleConfig.TemperatureSetpointLimitRelativeValue.Value <> temperatureSetpointNumericValue.Maximum.Value Then
									compilationData.Output.Errors.AddCritical(String.Format("The property '{0}' needs to be set to '{1}' to match the property '{2}' of the configuration '{3}' to allow the value to be used as {4}", temperatureSetpointNumericValue.Maximum.DisplayName, CStr(simpleConfig.TemperatureSetpointLimitRelativeValue.Value), simpleConfig.TemperatureSetpointLimitRelativeValue.DisplayName, simpleConfig.Name, simpleConfig.TemperatureSetpointFeedbackValue.DisplayName), temperatureSetpointNumericValue)
								End If

								' Make sure the temperature setpoint feedback value default value matches the one of the temperature setpoint
								Dim defaultTemperatureSetpointValue As Double = simpleConfig.GetTemperatureSetpointDefaultValue()
								If defaultTemperatureSetpointValue <> temperatureSetpointNumericValue.DefaultValue.Value Then
									compilationData.Output.Errors.AddCritical(String.Format("The property '{0}' needs to be set to '{1}' to allow the value to be used as {2} by the configuration '{3}'", temperatureSetpointNumericValue.DefaultValue.DisplayName, CStr(defaultTemperatureSetpointValue), simpleConfig.TemperatureSetpointFeedbackValue.DisplayName, simpleConfig.Name), temperatureSetpointNumericValue)
								End If

						End Select

						' The feedback value must use the same unit as the setpoint for the
						' project's measurement system.
						Select Case simpleConfig.Project.MeasurementSystem

							Case MeasurementSystem.Imperial

								' Make sure the temperature setpoint uses a imperial unit
								If temperatureSetpointNumericValue.Unit.Value <> EngineeringUnits.DegreeFahrenheit Then
									compilationData.Output.Errors.AddCritical(String.Format("The property '{0}' needs to be set to '{1}' to allow the value to be used as {2} by the configuration '{3}'", temperatureSetpointNumericValue.Unit.DisplayName, UnitsManager.GetUnit(EngineeringUnits.DegreeFahrenheit).ShortName, simpleConfig.TemperatureSetpointFeedbackValue.DisplayName, simpleConfig.Name), temperatureSetpointNumericValue)
								End If

							Case MeasurementSystem.Metric

								' Make sure the temperature setpoint uses a metric unit
								If temperatureSetpointNumericValue.Unit.Value <> EngineeringUnits.DegreeCelsius Then
									compilationData.Output.Errors.AddCritical(String.Format("The property '{0}' needs to be set to '{1}' to allow the value to be used as {2} by the configuration '{3}'", temperatureSetpointNumericValue.Unit.DisplayName, UnitsManager.GetUnit(EngineeringUnits.DegreeCelsius).ShortName, simpleConfig.TemperatureSetpointFeedbackValue.DisplayName, simpleConfig.Name), temperatureSetpointNumericValue)
								End If

						End Select

					End If

				End If

			End If

		End Sub

		''' <summary>
		''' Validates a simple module configuration fan
		''' </summary>
		''' <param name="compilationData">The compilation data being processed</param>
		''' <param name="simpleConfig">The simple module configuration to validate</param>
		Private Sub ValidateFanConfigurations(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal simpleConfig As SmartSenseSimpleConfigurationResource)

			If simpleConfig.ShowFanSpeed.Value Then

				' Only the OnOff, Level and Analog fan modes are checked. Any other mode adds no
				' error.
				Select Case simpleConfig.FanSpeedMode.Value

					Case SmartSenseFanSpeedMode.OnOff

						' Gather the fan speed value
						Dim fanSpeedEnumerationValue As SmartSenseEnumerationValue = TryCast(simpleConfig.FanSpeedOnOffValue.Value, SmartSenseValueHolder).GetValue(Of SmartSenseEnumerationValue)()

						If Not fanSpeedEnumerationValue Is Nothing Then

							' Gather the enumeration
							Dim enumeration As Braretix.Gpl.Model.CustomEnumerations.Enumeration = fanSpeedEnumerationValue.GetEnumeration()
							' Without an enumeration there is nothing to check. Exit Sub ends the
							' method, which is also where the checks for this mode would end.
							If enumeration Is Nothing Then
								Exit Sub
							End If

							' Make sure supporting the fan speed auto mode, the enumeration contains an Auto member with a value of 1
							If simpleConfig.FanSpeedSupportAutoMode.Value AndAlso Not enumeration.Members.Any(Function(member)
																												  ' Any member whose values include 1 satisfies the
																												  ' check. The member name is not examined, so 'Auto'
																												  ' in the message is only how the member is
																												  ' described.
																												  Return member.ContainsValue(FanSpeedOnOffAutoMemberValue)
																											  End Function) Then
								compilationData.Output.Errors.AddCritical(String.Format("The enumeration '{0}' needs to include an 'Auto' member with a value of '{1}' to support the property '{2}' of the configuration '{3}' to allow the value to be used as {4}", enumeration.Name, CStr(FanSpeedOnOffAutoMemberValue), simpleConfig.FanSpeedSupportAutoMode.DisplayName, simpleConfig.Name, simpleConfig.FanSpeedOnOffValue.DisplayName), fanSpeedEnumerationValue)
							End If

						End If

					Case SmartSenseFanSpeedMode.Level

						' Gather the fan speed value
						Dim fanSpeedEnumerationValue As SmartSenseEnumerationValue = TryCast(simpleConfig.FanSpeedLevelValue.Value, SmartSenseValueHolder).GetValue(Of SmartSenseEnumerationValue)()

						If Not fanSpeedEnumerationValue Is Nothing Then

							' Gather the enumeration
							Dim enumeration As Braretix.Gpl.Model.CustomEnumerations.Enumeration = fanSpeedEnumerationValue.GetEnumeration()
							If enumeration Is Nothing Then
								Exit Sub
							End If

							' Make sure supporting the fan speed auto mode, the enumeration contains an Auto member with a value of 1
							If simpleConfig.FanSpeedSupportAutoMode.Value AndAlso Not enumeration.Members.Any(Function(member)
																												   ' Same rule as OnOff, using the Level constant,
																												   ' which currently has the same value.
																												   Return member.ContainsValue(FanSpeedLevelAutoMemberValue)
																											   End Function) Then
								compilationData.Output.Errors.AddCritical(String.Format("The enumeration '{0}' needs to include an 'Auto' member with a value of '{1}' to support the property '{2}' of the configuration '{3}' to allow the value to be used as {4}", enumeration.Name, CStr(FanSpeedLevelAutoMemberValue), simpleConfig.FanSpeedSupportAutoMode.DisplayName, simpleConfig.Name, simpleConfig.FanSpeedLevelValue.DisplayName), fanSpeedEnumerationValue)
							End If

						End If

					Case SmartSenseFanSpeedMode.Analog

						' Gather the fan speed value
						Dim fanSpeedNumericValue As SmartSenseNumericValue = TryCast(simpleConfig.FanSpeedAnalogValue.Value, SmartSenseValueHolder).GetValue(Of SmartSenseNumericValue)()

						' The analog fan speed must be a 0 to 100 range in percent. A value that
						' does not resolve to a numeric value is skipped.
						If Not fanSpeedNumericValue Is Nothing Then

							' Make sure the fan speed value use range settings matches the one of the fan speed
							If Not fanSpeedNumericValue.UseRange.Value Then
								compilationData.Output.Errors.AddCritical(String.Format("The property '{0}' needs to be enabled to allow the value to be used as {1} by the configuration '{2}'", fanSpeedNumericValue.UseRange.DisplayName, simpleConfig.FanSpeedAnalogValue.DisplayName, simpleConfig.Name), fanSpeedNumericValue)
							End If

							' Make sure the fan speed value range details matches the one of the fan speed
							If fanSpeedNumericValue.UseRange.Value _
								AndAlso fanSpeedNumericValue.Minimum.Value <> 0 Then
								compilationData.Output.Errors.AddCritical(String.Format("The property '{0}' needs to be set to '{1}' to allow the value to be used as {2} by the configuration '{3}'", fanSpeedNumericValue.Minimum.DisplayName, "0", simpleConfig.FanSpeedAnalogValue.DisplayName, simpleConfig.Name), fanSpeedNumericValue)
							End If

							' Make sure the fan speed value range details matches the one of the fan speed
							If fanSpeedNumericValue.UseRange.Value _
								AndAlso fanSpeedNumericValue.Maximum.Value <> 100 Then
								compilationData.Output.Errors.AddCritical(String.Format("The property '{0}' needs to be set to '{1}' to allow the value to be used as {2} by the configuration '{3}'", fanSpeedNumericValue.Maximum.DisplayName, "100", simpleConfig.FanSpeedAnalogValue.DisplayName, simpleConfig.Name), fanSpeedNumericValue)
							End If

							' Make sure the fan speed value support null value setting matches the one of the fan speed
							If simpleConfig.FanSpeedSupportAutoMode.Value <> fanSpeedNumericValue.SupportNullValue.Value Then
								compilationData.Output.Errors.AddCritical(String.Format("The property '{0}' needs to match the property '{1}' of the configuration '{2}' to allow the value to be used as {3}", fanSpeedNumericValue.SupportNullValue.DisplayName, simpleConfig.FanSpeedSupportAutoMode.DisplayName, simpleConfig.Name, simpleConfig.FanSpeedAnalogValue.DisplayName), fanSpeedNumericValue)
							End If

							' Make sure the fan speed uses a percent unit
							If fanSpeedNumericValue.Unit.Value <> EngineeringUnits.Percent Then
								compilationData.Output.Errors.AddCritical(String.Format("The property '{0}' needs to be set to '{1}' to allow the value to be used as {2} by the configuration '{3}'", fanSpeedNumericValue.Unit.DisplayName, UnitsManager.GetUnit(EngineeringUnits.Percent).ShortName, simpleConfig.FanSpeedAnalogValue.DisplayName, simpleConfig.Name), fanSpeedNumericValue)
							End If

						End If

						' Gather the fan speed feedback value
						fanSpeedNumericValue = TryCast(simpleConfig.FanSpeedAnalogFeedbackValue.Value, SmartSenseValueHolder).GetValue(Of SmartSenseNumericValue)()

						' The feedback value is checked even when the command value is not set.
						' Its SupportNullValue is not compared.
						If Not fanSpeedNumericValue Is Nothing Then

							' Make sure the fan speed value use range settings matches the one of the fan speed
							If Not fanSpeedNumericValue.UseRange.Value Then
								compilationData.Output.Errors.AddCritical(String.Format("The property '{0}' needs to be enabled to allow the value to be used as {1} by the configuration '{2}'", fanSpeedNumericValue.UseRange.DisplayName, simpleConfig.FanSpeedAnalogFeedbackValue.DisplayName, simpleConfig.Name), fanSpeedNumericValue)
							End If

							' Make sure the fan speed value range details matches the one of the fan speed
							If fanSpeedNumericValue.UseRange.Value _
								AndAlso fanSpeedNumericValue.Minimum.Value <> 0 Then
								compilationData.Output.Errors.AddCritical(String.Format("The property '{0}' needs to be set to '{1}' to allow the value to be used as {2} by the configuration '{3}'", fanSpeedNumericValue.Minimum.DisplayName, "0", simpleConfig.FanSpeedAnalogFeedbackValue.DisplayName, simpleConfig.Name), fanSpeedNumericValue)
							End If

							' Make sure the fan speed value range details matches the one of the fan speed
							If fanSpeedNumericValue.UseRange.Value _
								AndAlso fanSpeedNumericValue.Maximum.Value <> 100 Then
								compilationData.Output.Errors.AddCritical(String.Format("The property '{0}' needs to be set to '{1}' to allow the value to be used as {2} by the configuration '{3}'", fanSpeedNumericValue.Maximum.DisplayName, "100", simpleConfig.FanSpeedAnalogFeedbackValue.DisplayName, simpleConfig.Name), fanSpeedNumericValue)
							End If

							' Make sure the fan speed uses a percent unit
							If fanSpeedNumericValue.Unit.Value <> EngineeringUnits.Percent Then
								compilationData.Output.Errors.AddCritical(String.Format("The property '{0}' needs to be set to '{1}' to allow the value to be used as {2} by the configuration '{3}'", fanSpeedNumericValue.Unit.DisplayName, UnitsManager.GetUnit(EngineeringUnits.Percent).ShortName, simpleConfig.FanSpeedAnalogFeedbackValue.DisplayName, simpleConfig.Name), fanSpeedNumericValue)
							End If

						End If

				End Select

			End If

		End Sub

		''' <summary>
		''' Validates a simple module configuration HVAC Mode
		''' </summary>
		''' <param name="compilationData">The compilation data being processed</param>
		''' <param name="simpleConfig">The simple module configuration to validate</param>
		Private Sub ValidateHvacModeConfigurations(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal simpleConfig As SmartSenseSimpleConfigurationResource)

			' Uses the effective show value, as the no-feature check in
			' ValidateSimpleConfiguration does.
			If simpleConfig.GetEffectiveShowHvacModeValue() Then

				' Gather the HVAC value
				Dim hvacEnumerationValue As SmartSenseEnumerationValue = TryCast(simpleConfig.HvacModeValue.Value, SmartSenseValueHolder).GetValue(Of SmartSenseEnumerationValue)()

				If Not hvacEnumerationValue Is Nothing Then

					' Gather the enumeration
					Dim enumeration As Enumeration = hvacEnumerationValue.GetEnumeration()

					' Gather the built-in HVAC mode enumeration
					Dim hvacModeBuiltInEnumeration As Enumeration = EnumerationHelper.GetEnumeration(simpleConfig.Project, "GE", "General.SmartSense.HvacMode")

					' Enumeration keys are compared ignoring case, so a copy of the built-in
					' enumeration under another key is rejected.
					If enumeration Is Nothing OrElse Not String.Equals(enumeration.FullKey, hvacModeBuiltInEnumeration.FullKey, StringComparison.InvariantCultureIgnoreCase) Then
						compilationData.Output.Errors.AddCritical(String.Format("The property '{0}' needs to be set to the built-in '{1}' enumeration to allow the value to be used as {2} by the configuration '{3}'", hvacEnumerationValue.Enumeration.DisplayName, hvacModeBuiltInEnumeration.Name, simpleConfig.HvacModeValue.DisplayName, simpleConfig.Name), hvacEnumerationValue)
					End If

					' An Eco default is rejected only when eco support is off. Any other default
					' value passes.
					If Not simpleConfig.HvacModeSupportEcoMode.Value AndAlso hvacEnumerationValue.DefaultValue.Value = HvacModeEcoMemberValue Then
						compilationData.Output.Errors.AddCritical(String.Format("The property '{0}' cannot be set to 'Eco' to allow the value to be used as {1} by the configuration '{2}' when the '{3}' is disabled", hvacEnumerationValue.DefaultValue.DisplayName, simpleConfig.HvacModeValue.DisplayName, simpleConfig.Name, simpleConfig.HvacModeSupportEcoMode.DisplayName), hvacEnumerationValue)
					End If

				End If

			End If

		End Sub

		''' <summary>
		''' Validates a simple module configuration sunblinds
		''' </summary>
		''' <param name="compilationData">The compilation data being processed</param>
		''' <param name="simpleConfig">The simple module configuration to validate</param>
		Private Sub ValidateSunblindsConfigurations(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal simpleConfig As SmartSenseSimpleConfigurationResource)

			If simpleConfig.ShowSunblind.Value Then

				' Gather the sunblind group definition
				Dim sunblindGroupDefinition As SmartSenseSunblindGroupDefinition = DirectCast(TryCast(simpleConfig.SunblindGroupDefinition.Value, SmartSenseGroupDefinitionHolder).GetGroupDefinition(), SmartSenseSunblindGroupDefinition)
				If Not sunblindGroupDefinition Is Nothing Then

					' Validate the sunblind group definition
					Me.Compiler.ValidateSunblindGroupDefinition(compilationData, sunblindGroupDefinition)

				End If

			End If

		End Sub

		''' <summary>
		''' Validates a simple module configuration humidity
		''' </summary>
		''' <param name="compilationData">The compilation data being processed</param>
		''' <param name="simpleConfig">The simple module configuration to validate</param>
		Private Sub ValidateHumidityConfigurations(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal simpleConfig As SmartSenseSimpleConfigurationResource)

			If simpleConfig.ShowHumidity.Value Then

				' Gather the humidity numeric value
				Dim humidityNumericValue As SmartSenseNumericValue = TryCast(simpleConfig.HumidityValue.Value, SmartSenseValueHolder).GetValue(Of SmartSenseNumericValue)()
				If Not humidityNumericValue Is Nothing Then

					' Make sure the humidity uses a percent unit
					If humidityNumericValue.Unit.Value <> EngineeringUnits.Percent Then
						compilationData.Output.Errors.AddCritical(String.Format("The property '{0}' needs to be set to '{1}' to allow the value to be used as {2} by the configuration '{3}'", humidityNumericValue.Unit.DisplayName, UnitsManager.GetUnit(EngineeringUnits.Percent).ShortName, simpleConfig.HumidityValue.DisplayName, simpleConfig.Name), humidityNumericValue)
					End If

				End If

			End If

		End Sub

		''' <summary>
		''' Validates a simple module configuration CO2
		''' </summary>
		''' <param name="compilationData">The compilation data being processed</param>
		''' <param name="simpleConfig">The simple module configuration to validate</param>
		Private Sub ValidateCO2Configurations(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal simpleConfig As SmartSenseSimpleConfigurationResource)

			If simpleConfig.ShowCo2.Value Then

				' Gather the CO2 numeric value
				Dim co2NumericValue As SmartSenseNumericValue = TryCast(simpleConfig.Co2Value.Value, SmartSenseValueHolder).GetValue(Of SmartSenseNumericValue)()
				If Not co2NumericValue Is Nothing Then

					' Make sure the CO2 uses a parts per million unit
					If co2NumericValue.Unit.Value <> EngineeringUnits.PartsPerMillion Then
						compilationData.Output.Errors.AddCritical(String.Format("The property '{0}' needs to be set to '{1}' to allow the value to be used as {2} by the configuration '{3}'", co2NumericValue.Unit.DisplayName, UnitsManager.GetUnit(EngineeringUnits.PartsPerMillion).ShortName, simpleConfig.Co2Value.DisplayName, simpleConfig.Name), co2NumericValue)
					End If

				End If

			End If

		End Sub

		''' <summary>
		''' Validates a simple module configuration custom actions
		''' </summary>
		''' <param name="compilationData">The compilation data being processed</param>
		''' <param name="simpleConfig">The simple module configuration to validate</param>
		Private Sub ValidateCustomActionsConfigurations(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal simpleConfig As SmartSenseSimpleConfigurationResource)

			If simpleConfig.GetEffectiveShowCustomActionsValue() Then

				' Every holder in the custom action component is visited. A holder, action value
				' or enumeration that resolves to Nothing is skipped without an error.
				For Each customActionHolder As SmartSenseEntityCustomActionHolder In simpleConfig.CustomActionComponent.Value.CustomActions.Value

					' Gather the custom action
					Dim customAction As SmartSenseCustomAction = customActionHolder.GetCustomAction()
					If Not customAction Is Nothing Then

						' Gather the custom action value
						Dim customActionEnumerationValue As SmartSenseEnumerationValue = TryCast(customAction.ActionValue.Value, SmartSenseValueHolder).GetValue(Of SmartSenseEnumerationValue)()
						If Not customActionEnumerationValue Is Nothing Then

							' Gather the enumeration
							Dim enumeration As Braretix.Gpl.Model.CustomEnumerations.Enumeration = customActionEnumerationValue.GetEnumeration()
							If Not enumeration Is Nothing Then

								' Make sure the enumeration contains an Inactive member with a value of 0
								If Not enumeration.Members.Any(Function(member)
																   ' Inactive and Active are checked separately, so an
																   ' enumeration missing both gets two errors.
																   Return member.ContainsValue(CustomActionStatusInactiveMemberValue)
															   End Function) Then
									compilationData.Output.Errors.AddCritical(String.Format("The enumeration '{0}' needs to include an 'Inactive' member with a value of '{1}' to allow the value '{2}' to be use as {3} in the custom action '{4}' of the configuration '{5}'", enumeration.Name, CStr(CustomActionStatusInactiveMemberValue), customActionEnumerationValue.Name.Value, customAction.ActionValue.DisplayName, customAction.Name.Value, simpleConfig.Name), customActionEnumerationValue)
								End If

								' Make sure the enumeration contains an Active member with a value of 1
								If Not enumeration.Members.Any(Function(member)
																   Return member.ContainsValue(CustomActionStatusActiveMemberValue)
															   End Function) Then
									compilationData.Output.Errors.AddCritical(String.Format("The enumeration '{0}' needs to include an 'Active' member with a value of '{1}' to allow the value '{2}' to be use as {3} in the custom action '{4}' of the configuration '{5}'", enumeration.Name, CStr(CustomActionStatusActiveMemberValue), customActionEnumerationValue.Name.Value, customAction.ActionValue.DisplayName, customAction.Name.Value, simpleConfig.Name), customActionEnumerationValue)
								End If

							End If

						End If

					End If

				Next

			End If

		End Sub

		''' <summary>
		''' Validates a simple module configuration schedules
		''' </summary>
		''' <param name="compilationData">The compilation data being processed</param>
		''' <param name="simpleConfig">The simple module configuration to validate</param>
		Private Sub ValidateSchedulesConfigurations(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal simpleConfig As SmartSenseSimpleConfigurationResource)

			' Uses the effective show value, as the no-feature check in
			' ValidateSimpleConfiguration does.
			If simpleConfig.GetEffectiveShowSchedulesValue() Then

				For Each scheduleEntityValueHolder As SmartSenseSchedule In simpleConfig.ScheduleComponent.Value.Schedules.Value

					' Check that the schedule value type matches the one of the schedule
					Dim scheduleHolder As SmartSenseScheduleHolder = scheduleEntityValueHolder.GetScheduleHolder()
					If Not scheduleHolder Is Nothing Then

						Dim scheduleResource As BacnetIPScheduleResource = scheduleHolder.GetScheduleResource()
						If Not scheduleResource Is Nothing Then

							' A value type mismatch is reported first. The enumeration name is
							' compared only when the types match and are Enumeration.
							If scheduleHolder.ScheduleValueType.Value <> scheduleResource.GetScheduleValueType() Then
								' Schedule errors are attached to the configuration, not to the
								' schedule resource.
								compilationData.Output.Errors.AddCritical(String.Format("The schedule '{0}' needs to be '{1}' to be use as {2} in the configuration '{3}'", scheduleResource.Name, EnumTools.GetEnumMemberDescription(scheduleHolder.ScheduleValueType.ValueType, scheduleHolder.ScheduleValueType.Value), scheduleHolder.Name.Value, simpleConfig.Name), simpleConfig)
							ElseIf scheduleHolder.ScheduleValueType.Value = Common.ScheduleValueType.Enumeration Then
								' Enumeration names are compared ignoring case.
								If Not String.Equals(scheduleResource.GetScheduleEnumerationName(), scheduleHolder.ScheduleEnumerationName.Value, StringComparison.InvariantCultureIgnoreCase) Then
									compilationData.Output.Errors.AddCritical(String.Format("The schedule '{0}' enumeration needs to be '{1}' to be use as {2} in the configuration '{3}'", scheduleResource.Name, scheduleHolder.ScheduleEnumerationName.Value, scheduleHolder.Name.Value, simpleConfig.Name), simpleConfig)
								End If
							End If

							' Check that the occupancy setpoint are not set to NULL value if used as an entity
							If scheduleEntityValueHolder.AreOccupancySetpointsAvailable Then

								' For all entity value holders
								For Each entityValueHolder As SmartSenseEntityValueHolder In scheduleEntityValueHolder.GetValueHolders(False).OfType(Of SmartSenseEntityValueHolder)()

									' Gather the entity property
									Dim entityProperty As GenericProperty(Of SmartSenseEntityValueHolder) = TryCast(entityValueHolder.Owner, GenericProperty(Of SmartSenseEntityValueHolder))

									' Check if the value is an occupancy setpoint
									If scheduleEntityValueHolder.IsOccupancyCoolingSetpoint(entityProperty) OrElse scheduleEntityValueHolder.IsOccupancyHeatingSetpoint(entityProperty) Then

										' Make sure the property support NULL values is disabled
										Dim numericValue As SmartSenseNumericValue = entityValueHolder.GetValue(Of SmartSenseNumericValue)()

										' Occupancy heating and cooling setpoints must not allow
										' null. Holders without a numeric value are skipped.
										If Not numericValue Is Nothing _
											AndAlso numericValue.SupportNullValue.Value Then
											compilationData.Output.Errors.AddCritical(String.Format("The property '{0}' needs to be disabled to allow the value to be used as an {1} in an '{2}' by the configuration '{3}'", numericValue.SupportNullValue.DisplayName, entityProperty.DisplayName, EnumTools.GetEnumMemberDescription(GetType(SmartSenseScheduleMode), scheduleEntityValueHolder.ScheduleMode.Value), simpleConfig.Name), numericValue)
										End If

									End If

								Next

							End If

						End If

					End If

				Next

			End If

		End Sub

		''' <summary>
		''' Gathers the simple module configuration definitions
		''' </summary>
		''' <param name="compilationData">The compilation data being processed</param>
		''' <param name="module">The module for which to gather the configuration dependencies</param>
		''' <param name="simpleConfig">The configuration for which to gather the dependencies</param>
		Private Function GatherModuleSimpleConfigurationDefinitions(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal [module] As SmartSenseModuleResource, ByVal simpleConfig As SmartSenseSimpleConfigurationResource) As IEnumerable(Of SmartSenseCompilationDefinition)

			' The compiler's own definitions come first, followed by the schedule definitions.
			' Only the first schedule of the schedule component is used, and an empty list passes
			' Nothing, which leaves only the schedule type definitions.
			Dim definitions As New List(Of SmartSenseCompilationDefinition)(Me.Compiler.GatherModuleConfigurationDefinitions(compilationData, [module], simpleConfig))

			' Gather the simple configuration schedule definitions
			definitions.AddRange(Me.GatherSimpleConfigurationScheduleDefinitions(compilationData, [module], simpleConfig, simpleConfig.ScheduleComponent.Value.Schedules.Value.FirstOrDefault()))

			Return definitions

		End Function

		''' <summary>
		''' Gathers the simple module configuration schedule definitions
		''' </summary>
		''' <param name="compilationData">The compilation data being processed</param>
		''' <param name="module">The module for which to gather the configuration dependencies</param>
		''' <param name="simpleConfig">The configuration for which to gather the dependencies</param>
		''' <param name="schedule">The schedule for which to gather the configuration dependencies</param>
		Private Function GatherSimpleConfigurationScheduleDefinitions(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal [module] As SmartSenseModuleResource, ByVal simpleConfig As SmartSenseSimpleConfigurationResource, ByVal schedule As SmartSenseSchedule) As IEnumerable(Of SmartSenseCompilationDefinition)

			Dim definitions As New List(Of SmartSenseCompilationDefinition)

			' Determine whether the schedule should be enabled
			Dim enableSchedule As Boolean = Not schedule Is Nothing AndAlso simpleConfig.GetEffectiveShowSchedulesValue()

			' Gather the schedule type definitions
			Dim definitionKeyBase As String = "Cfg.Schedule.Type"

			' Add the current default schedule type definition
			Dim currentScheduleType As SmartSenseCompilationScheduleType = SmartSenseCompilationScheduleType.Time

			If enableSchedule Then

				' The compilation schedule type comes from the
				' SupportedSmartSenseCompilationScheduleTypeAttribute on the
				' SmartSenseScheduleMode member. A mode without that attribute keeps Time.
				Dim supportedCompilationScheduleType As SupportedSmartSenseCompilationScheduleTypeAttribute = EnumTools.GetEnumMemberAttributes(Of SupportedSmartSenseCompilationScheduleTypeAttribute)(GetType(SmartSenseScheduleMode), schedule.ScheduleMode.Value).FirstOrDefault()
				If Not supportedCompilationScheduleType Is Nothing Then
					currentScheduleType = supportedCompilationScheduleType.ScheduleType
				End If

			End If

			' The doubled braces in the format string give literal braces. With the Time type, the
			' value is "{Cfg.Schedule.Type.Time}", which refers to a per-type definition added in
			' the loop below rather than holding a number.
			definitions.Add(New SmartSenseCompilationDefinition(definitionKeyBase, String.Format("{{{0}.{1}}}", definitionKeyBase, currentScheduleType)))

			' Add all schedule types definition
			For Each scheduleType As SmartSenseCompilationScheduleType In [Enum].GetValues(GetType(SmartSenseCompilationScheduleType))

				' One definition is added per SmartSenseCompilationScheduleType member, keyed
				' "Cfg.Schedule.Type.<member name>" and valued with the member's underlying
				' integer as text. These are emitted even when the schedule is disabled, so the
				' reference added above has a matching key whenever the current type is a defined
				' member.
				definitions.Add(New SmartSenseCompilationDefinition(String.Format("{0}.{1}", definitionKeyBase, scheduleType), CInt(scheduleType).ToString()))

			Next

			' Gather the input definitions only
			If Not enableSchedule Then
				' A disabled schedule stops here. The read-only, setpoint, filter and occupancy
				' definitions are absent rather than set to default values.
				Return definitions
			End If

			' Add the schedule read-only definition
			definitionKeyBase = "Cfg.Schedule.ReadOnly"
			' Read-only is written as "1" or "0", the same encoding used for the occupancy
			' setpoint Enabled flags.
			definitions.Add(New SmartSenseCompilationDefinition(definitionKeyBase, If(simpleConfig.ScheduleComponent.Value.AccessReadOnly.Value, "1", "0")))

			' Check if the schedule calendar is used
			If schedule.ScheduleMode.Value = SmartSenseScheduleMode.Calendar Then

				' Define the schedule setpoints
				definitions.AddRange(Me.GatherScheduleSetpointDefinitions(compilationData, [module], schedule))

			End If

			' Add the schedule occupancy filter definition
			definitionKeyBase = "Cfg.Schedule.Occupancy.Filter"
			' The occupancy filter is emitted for every enabled schedule, whatever its mode.
			definitions.Add(New SmartSenseCompilationDefinition(definitionKeyBase, schedule.GetOccupancyEnumFilter().ToString()))

			' Check if the schedule occupancy setpoints are used
			If schedule.ScheduleMode.Value = SmartSenseScheduleMode.OccupancySetpointCalendar _
				OrElse schedule.ScheduleMode.Value = SmartSenseScheduleMode.DatePeriodOccupancySetpointCalendar _
				OrElse schedule.ScheduleMode.Value = SmartSenseScheduleMode.WeeklyTimeAndCalendarOccupancySetpointCalendar Then

				' Define the schedule occupancy setpoints
				definitions.AddRange(Me.GatherScheduleOccupancySetpointsDefinitions(compilationData, [module], schedule))

			End If

			' For the schedule each occupancy setpoints entity value
			For Each valueHolder As SmartSenseValueHolder In schedule.GetValueHolders(False)

				' Gather all schedule occupancy setpoints definitions
				definitions.AddRange(Me.GatherScheduleOccupancySetpointDefinitions(compilationData, [module], schedule, valueHolder))

			Next

			Return definitions

		End Function

		''' <summary>
		''' Gathers the schedule setpoint definitions
		''' </summary>
		''' <param name="compilationData">The compilation data being processed</param>
		''' <param name="module">The module for which to gather the configuration dependencies</param>
		''' <param name="schedule">The schedule for which to gather the configuration dependencies</param>
		Private Function GatherScheduleSetpointDefinitions(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal [module] As SmartSenseModuleResource, ByVal schedule As SmartSenseSchedule) As IEnumerable(Of SmartSenseCompilationDefinition)

			Dim definitions As New List(Of SmartSenseCompilationDefinition)

			Dim definitionKeyBase As String = "Cfg.Schedule.Setpoint"

			' InvariantCulture keeps '.' as the decimal separator. A limit of 21.5 is written
			' "21.5" even where the current culture would write "21,5".
			definitions.Add(New SmartSenseCompilationDefinition(String.Format("{0}.LowLimit", definitionKeyBase), schedule.ScheduleValueMinValue.Value.ToString(CultureInfo.InvariantCulture)))
			definitions.Add(New SmartSenseCompilationDefinition(String.Format("{0}.HighLimit", definitionKeyBase), schedule.ScheduleValueMaxValue.Value.ToString(CultureInfo.InvariantCulture)))
			definitions.Add(New SmartSenseCompilationDefinition(String.Format("{0}.Increment", definitionKeyBase), schedule.GetScheduleValueIncrementValue().ToString(CultureInfo.InvariantCulture)))
			definitions.Add(New SmartSenseCompilationDefinition(String.Format("{0}.Decimals", definitionKeyBase), schedule.GetScheduleValueIncrementDecimalsValue().ToString(CultureInfo.InvariantCulture)))
			definitions.Add(New SmartSenseCompilationDefinition(String.Format("{0}.Unit", definitionKeyBase), schedule.ScheduleValueUnit.Value.ToString()))

			Return definitions

		End Function

		''' <summary>
		''' Gathers the schedule occupancy setpoints definitions
		''' </summary>
		''' <param name="compilationData">The compilation data being processed</param>
		''' <param name="module">The module for which to gather the configuration dependencies</param>
		''' <param name="schedule">The schedule for which to gather the configuration dependencies</param>
		Private Function GatherScheduleOccupancySetpointsDefinitions(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal [module] As SmartSenseModuleResource, ByVal schedule As SmartSenseSchedule) As IEnumerable(Of SmartSenseCompilationDefinition)

			Dim definitions As New List(Of SmartSenseCompilationDefinition)

			Dim definitionKeyBase As String = "Cfg.Schedule.Occupancy"

			' Occupancy setpoints use the same increment and decimals as the calendar setpoints,
			' both read from the schedule.
			definitions.Add(New SmartSenseCompilationDefinition(String.Format("{0}.Increment", definitionKeyBase), schedule.GetScheduleValueIncrementValue().ToString(CultureInfo.InvariantCulture)))
			definitions.Add(New SmartSenseCompilationDefinition(String.Format("{0}.Decimals", definitionKeyBase), schedule.GetScheduleValueIncrementDecimalsValue().ToString(CultureInfo.InvariantCulture)))

			Return definitions

		End Function

		''' <summary>
		''' Gathers the schedule occupancy setpoint definitions
		''' </summary>
		''' <param name="compilationData">The compilation data being processed</param>
		''' <param name="module">The module for which to gather the configuration dependencies</param>
		''' <param name="schedule">The schedule for which to gather the configuration dependencies</param>
		''' <param name="valueHolder">The value holder for which to gather the configuration dependencies</param>
		Private Function GatherScheduleOccupancySetpointDefinitions(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal [module] As SmartSenseModuleResource, ByVal schedule As SmartSenseSchedule, ByVal valueHolder As SmartSenseValueHolder) As IEnumerable(Of SmartSenseCompilationDefinition)

			' GetOrAddModuleCompilationOutput creates the module's output on first use, so this
			' lookup does not depend on the build steps having run.
			Dim moduleOutput As SmartSenseModuleCompilationOutput = compilationData.Output.ModuleOutputs.GetOrAddModuleCompilationOutput([module])

			Dim definitions As New List(Of SmartSenseCompilationDefinition)

			' Determine the schedule occupancy setpoint key base
			Dim definitionKeyBase As String = String.Empty

			Select Case True

				' Each case compares references against one of the eight occupancy setpoint
				' holders, and the first match sets the key base. Any other value holder of the
				' schedule leaves the key base empty and yields no definitions.
				Case valueHolder Is schedule.OccupancySetpointsOccupiedHeatingSetpointValue.Value
					definitionKeyBase = "Cfg.Occupied.HeatSetpoint"
				Case valueHolder Is schedule.OccupancySetpointsOccupiedCoolingSetpointValue.Value
					definitionKeyBase = "Cfg.Occupied.CoolSetpoint"
				Case valueHolder Is schedule.OccupancySetpointsUnoccupiedHeatingSetpointValue.Value
					definitionKeyBase = "Cfg.Unoccupied.HeatSetpoint"
				Case valueHolder Is schedule.OccupancySetpointsUnoccupiedCoolingSetpointValue.Value
					definitionKeyBase = "Cfg.Unoccupied.CoolSetpoint"
				Case valueHolder Is schedule.OccupancySetpointsBypassHeatingSetpointValue.Value
					definitionKeyBase = "Cfg.Bypass.HeatSetpoint"
				Case valueHolder Is schedule.OccupancySetpointsBypassCoolingSetpointValue.Value
					definitionKeyBase = "Cfg.Bypass.CoolSetpoint"
				Case valueHolder Is schedule.OccupancySetpointsStandbyHeatingSetpointValue.Value
					definitionKeyBase = "Cfg.Standby.HeatSetpoint"
				Case valueHolder Is schedule.OccupancySetpointsStandbyCoolingSetpointValue.Value
					definitionKeyBase = "Cfg.Standby.CoolSetpoint"

			End Select

			' It is an occupancy setpoint
			If Not String.IsNullOrEmpty(definitionKeyBase) Then

				' Add the enable definition
				definitions.Add(New SmartSenseCompilationDefinition(String.Format("{0}.Enabled", definitionKeyBase), If(valueHolder.ValueManagementEnabled.Value, "1", "0")))

				' Check if the schedule occupancy setpoint is managed
				If valueHolder.ValueManagementEnabled.Value Then

					' Add the schedule occupancy setpoint value definitions
					definitions.Add(New SmartSenseCompilationDefinition(String.Format("{0}.DataSource", definitionKeyBase), SmartSenseCompilationDefinitionDataSource.UiValue.ToString()))
					' The register index is looked up for the holder's current value in this
					' module's value registers. DataSource and RegisterIndex are only written for
					' managed setpoints, while Enabled is always written.
					definitions.Add(New SmartSenseCompilationDefinition(String.Format("{0}.RegisterIndex", definitionKeyBase), CStr(moduleOutput.ValueRegisters.GetValueRegisterIndex(valueHolder.GetValue()))))

				End If

			End If

			Return definitions

		End Function

		''' <summary>
		''' Gathers the module simple configuration images
		''' </summary>
		''' <param name="compilationData">The compilation data being processed</param>
		''' <param name="module">The module for which to gather the configuration dependencies</param>
		''' <param name="simpleConfig">The configuration for which to gather the dependencies</param>
		Private Function GatherModuleSimpleConfigurationImages(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal [module] As SmartSenseModuleResource, ByVal simpleConfig As SmartSenseSimpleConfigurationResource) As IEnumerable(Of SmartSenseCustomImage)

			' The compiler's images come first, and the default logo is appended after them.
			Dim customImages As New List(Of SmartSenseCustomImage)(Me.Compiler.GatherModuleConfigurationImages(compilationData, [module], simpleConfig))

			' Check whether the logo should not be shown
			If Not simpleConfig.ShowLogo.Value Then

				' Gather the default logo (if it exists)
				Dim defaultLogo As SmartSenseCustomImage = simpleConfig.GetOrCreateDefaultLogo()
				' When the logo is hidden, the default logo is still gathered, so it is part of
				' the module's images in that case.
				If Not defaultLogo Is Nothing Then

					' Add it to the gather custom images
					customImages.Add(defaultLogo)

				End If

			End If

			Return customImages

		End Function

#End Region

#Region "Advanced Configuration"

		''' <summary>
		''' Analyzes a module advanced configuration
		''' </summary>
		''' <param name="compilationData">The compilation data being processed</param>
		''' <param name="module">The module to analyze</param>
		''' <param name="advancedConfig">The advanced module configuration</param>
		Public Sub AnalyseModuleAdvancedConfiguration(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal [module] As SmartSenseModuleResource, ByVal advancedConfig As SmartSenseAdvancedConfigurationResource)

			' Check that the data required to compile the module has been filled
			compilationData.Compiler.ValidateEntity(compilationData, advancedConfig)

		End Sub

		''' <summary>
		''' Gets a module configuration value updated copy
		''' </summary>
		''' <param name="moduleValue">The module value to clone</param>
		''' <param name="compilationData">The compilation data being processed</param>
		''' <param name="module">The module to analyze</param>
		''' <param name="config">The configuration for which to update the value</param>
		Private Function GetModuleConfigurationValueUpdatedCopy(ByVal moduleValue As SmartSenseValue, ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal [module] As SmartSenseModuleResource, ByVal config As SmartSenseConfigurationResource) As SmartSenseValue

			' Create a copy of the module value
			Dim configValue As SmartSenseValue = moduleValue.Copy()
			' All adjustments below change only the copy, so the module value itself keeps its own
			' settings. The copy is given the module value's name explicitly.
			configValue.Name.Value = moduleValue.Name.Value

			' Update the value properties to match the expected behavior (since the same values are used for configuration in a more accurate way than for the module value)
			Select Case True

				' Only simple configurations adjust the copy. For any other configuration the copy
				' is returned with the module value's settings.
				Case TypeOf config Is SmartSenseSimpleConfigurationResource
					Dim simpleConfig As SmartSenseSimpleConfigurationResource = TryCast(config, SmartSenseSimpleConfigurationResource)

					' Get the light group definition
					Dim lightGroupDefinition As SmartSenseLightGroupDefinition = DirectCast(simpleConfig.LightGroupDefinition.Value.GetGroupDefinition(), SmartSenseLightGroupDefinition)

					' Gather the sunblind group definition
					Dim sunblindGroupDefinition As SmartSenseSunblindGroupDefinition = DirectCast(simpleConfig.SunblindGroupDefinition.Value.GetGroupDefinition(), SmartSenseSunblindGroupDefinition)

					' Gather the numeric configuration value
					Dim configNumericValue As SmartSenseNumericValue = TryCast(configValue, SmartSenseNumericValue)

					' Make sure the configuration is a light component
					If Not lightGroupDefinition Is Nothing _
						AndAlso Not configNumericValue Is Nothing Then

						Select Case True

							' These are identity comparisons, so only the exact value object held
							' by the group definition matches. The first match returns
							' immediately, so a value adjusted for lights never reaches the
							' sunblind checks.
							Case moduleValue Is DirectCast(lightGroupDefinition.GlobalLightValue.Value, SmartSenseValueHolder).GetValue()
								' The configuration light group global light value must support null value if the group itself supports auto mode
								configNumericValue.SupportNullValue.Value = lightGroupDefinition.SupportAutoMode.Value
								' A light group that supports auto mode gives its global light
								' value null support; one that does not removes it.
								Return configValue

							' The feedback value is returned unchanged. Returning here keeps it
							' out of the sunblind checks.
							Case moduleValue Is DirectCast(lightGroupDefinition.GlobalLightFeedbackValue.Value, SmartSenseValueHolder).GetValue()
								Return configValue

						End Select

					End If

					' Make sure the configuration is a sunblind component
					If Not sunblindGroupDefinition Is Nothing _
						AndAlso Not configNumericValue Is Nothing Then

						' Make sure the configuration supports sunblind translation
						If sunblindGroupDefinition.SupportSunblindTranslation() Then

							Select Case True

								' Translation values are only matched when the sunblind group
								' supports translation. Otherwise the same object falls through to
								' the rotation checks.
								Case moduleValue Is DirectCast(sunblindGroupDefinition.GlobalSunblindTranslationValue.Value, SmartSenseValueHolder).GetValue()
									' The configuration sunblind group global translation value must support null value if the group itself supports auto mode
									configNumericValue.SupportNullValue.Value = sunblindGroupDefinition.SupportAutoMode.Value
									' Null support follows the sunblind group's auto mode, as for
									' the light value.
									Return configValue

								Case moduleValue Is DirectCast(sunblindGroupDefinition.GlobalSunblindTranslationFeedbackValue.Value, SmartSenseValueHolder).GetValue()
									Return configValue

							End Select

						End If

						' Make sure the configuration supports sunblind rotation
						If sunblindGroupDefinition.SupportSunblindRotation() Then

							Select Case True

								Case moduleValue Is DirectCast(sunblindGroupDefinition.GlobalSunblindRotationValue.Value, SmartSenseValueHolder).GetValue()
									' The configuration sunblind group global rotation value must support null value if the group itself supports auto mode
									configNumericValue.SupportNullValue.Value = sunblindGroupDefinition.SupportAutoMode.Value

									' The configuration sunblind group global rotation angle uses the group rotation angle range
									configNumericValue.Minimum.Value = sunblindGroupDefinition.GetGlobalSunblindRotationMinimumAngle()
									' The rotation command and feedback values both take the
									' group's angle range. Only the command value also gets null
									' support.
									configNumericValue.Maximum.Value = sunblindGroupDefinition.GetGlobalSunblindRotationMaximumAngle()

									Return configValue

								Case moduleValue Is DirectCast(sunblindGroupDefinition.GlobalSunblindRotationFeedbackValue.Value, SmartSenseValueHolder).GetValue()
									' The configuration sunblind group global rotation angle uses the group rotation angle range
									configNumericValue.Minimum.Value = sunblindGroupDefinition.GetGlobalSunblindRotationMinimumAngle()
									configNumericValue.Maximum.Value = sunblindGroupDefinition.GetGlobalSunblindRotationMaximumAngle()
									' The feedback takes the same angle range as the command, so
									' both report within identical limits.
									Return configValue

							End Select

						End If

					End If

				Case Else
					' The configured value is still the default module one because it is unchanged

			End Select

			' When nothing matched, the copy is still returned, never the original moduleValue
			' instance.
			Return configValue

		End Function

		''' <summary>
		''' Gathers the module advanced configuration definitions
		''' </summary>
		''' <param name="compilationData">The compilation data being processed</param>
		''' <param name="module">The module for which to gather the configuration definitions</param>
		''' <param name="advancedConfig">The configuration for which to gather the definitions dependencies</param>
		Private Function GatherModuleAdvancedConfigurationDefinitions(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal [module] As SmartSenseModuleResource, ByVal advancedConfig As SmartSenseAdvancedConfigurationResource) As IEnumerable(Of SmartSenseCompilationDefinition)
			' Advanced configurations add no definitions of their own beyond the compiler's.
			Return Me.Compiler.GatherModuleConfigurationDefinitions(compilationData, [module], advancedConfig)
		End Function

		''' <summary>
		''' Gathers the module advanced configuration images
		''' </summary>
		''' <param name="compilationData">The compilation data being processed</param>
		''' <param name="module">The module for which to gather the configuration dependencies</param>
		''' <param name="advancedConfig">The configuration for which to gather the dependencies</param>
		Private Function GatherModuleAdvancedConfigurationImages(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal [module] As SmartSenseModuleResource, ByVal advancedConfig As SmartSenseAdvancedConfigurationResource) As IEnumerable(Of SmartSenseCustomImage)
			' Advanced configurations add no images of their own, not even the default logo.
			Return Me.Compiler.GatherModuleConfigurationImages(compilationData, [module], advancedConfig)
		End Function

#End Region

#End Region

#Region "Build"

		''' <summary>
		''' Builds the compilation output for a module
		''' </summary>
		''' <param name="compilationData">The compilation data to build</param>
		''' <param name="module">The module to build</param>
		''' <param name="config">The configuration from which to build the module compilation data</param>
		Public Sub BuildModuleOutput(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal [module] As SmartSenseModuleResource, ByVal config As SmartSenseConfigurationResource) Implements ISmartSenseConfigurationCompilerExtension.BuildModuleOutput

			Select Case True

				Case TypeOf config Is SmartSenseSimpleConfigurationResource
					' Groups, custom actions, layout and BLE profile are all built from the simple
					' configuration only.
					Me.BuildModuleSimpleConfigurationOutput(compilationData, [module], TryCast(config, SmartSenseSimpleConfigurationResource))

				Case Else
					' Only simple configurations are built. An advanced configuration passes
					' analysis but reaches this branch and throws.
					Throw New InvalidConfigurationException(String.Format("Unsupported module configuration of type {0}", config.GetType().FullName))

			End Select

		End Sub

		''' <summary>
		''' Builds the compilation output for a module
		''' </summary>
		''' <param name="compilationData">The compilation data to build</param>
		''' <param name="module">The module to build</param>
		''' <param name="simpleConfig">The simple configuration from which to build the module compilation data</param>
		Public Sub BuildModuleSimpleConfigurationOutput(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal [module] As SmartSenseModuleResource, ByVal simpleConfig As SmartSenseSimpleConfigurationResource)

			' Each build step gets or creates the same module output and adds to it.
			Me.BuildModuleSimpleConfigurationGroups(compilationData, [module], simpleConfig)
			' The custom actions list is cleared before being rebuilt, so it holds only this
			' configuration's actions.
			Me.BuildModuleSimpleConfigurationCustomActions(compilationData, [module], simpleConfig)
			Me.BuildModuleSimpleConfigurationLayouts(compilationData, [module], simpleConfig)
			Me.BuildModuleSimpleConfigurationBLEProfile(compilationData, [module], simpleConfig)

		End Sub

#Region "Groups"

		''' <summary>
		''' Builds the compilation output groups for a module
		''' </summary>
		''' <param name="compilationData">The compilation data to build</param>
		''' <param name="module">The module to build</param>
		''' <param name="simpleConfig">The simple configuration from which to build the module compilation data</param>
		Public Sub BuildModuleSimpleConfigurationGroups(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal [module] As SmartSenseModuleResource, ByVal simpleConfig As SmartSenseSimpleConfigurationResource)

			' Build the lights groups ouput
			Me.BuildModuleSimpleConfigurationLightGroups(compilationData, [module], simpleConfig)

			' Build the sunblinds groups ouput
			Me.BuildModuleSimpleConfigurationSunblindGroups(compilationData, [module], simpleConfig)

			' Build the schedules groups
			Me.BuildModuleSimpleConfigurationScheduleGroups(compilationData, [module], simpleConfig)

		End Sub

		''' <summary>
		''' Builds the compilation output light groups for a module
		''' </summary>
		''' <param name="compilationData">The compilation data to build</param>
		''' <param name="module">The module to build</param>
		''' <param name="simpleConfig">The simple configuration from which to build the module compilation data</param>
		Private Sub BuildModuleSimpleConfigurationLightGroups(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal [module] As SmartSenseModuleResource, ByVal simpleConfig As SmartSenseSimpleConfigurationResource)

			' Gather the module compilation output
			Dim moduleOutput As SmartSenseModuleCompilationOutput = compilationData.Output.ModuleOutputs.GetOrAddModuleCompilationOutput([module])

			' Create a light group definition
			Dim groupDefinition As New SmartSenseCompilationLightGroupDefinition()

			' Build the group definition
			Dim builder As New SmartSenseCompilationLightGroupDefinitionBuilder(moduleOutput, simpleConfig)
			' The light group definition is added whether or not lights are shown; the builder
			' decides its content.
			builder.BuildGroupDefinition(groupDefinition)

			' Add the group definition to the module output
			moduleOutput.GroupDefinitions.Add(groupDefinition)

		End Sub

		''' <summary>
		''' Builds the compilation output sunblind groups for a module
		''' </summary>
		''' <param name="compilationData">The compilation data to build</param>
		''' <param name="module">The module to build</param>
		''' <param name="simpleConfig">The simple configuration from which to build the module compilation data</param>
		Private Sub BuildModuleSimpleConfigurationSunblindGroups(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal [module] As SmartSenseModuleResource, ByVal simpleConfig As SmartSenseSimpleConfigurationResource)

			' Gather the module compilation output
			Dim moduleOutput As SmartSenseModuleCompilationOutput = compilationData.Output.ModuleOutputs.GetOrAddModuleCompilationOutput([module])

			' Create a sunblind group definition
			Dim groupDefinition As New SmartSenseCompilationSunblindGroupDefinition()

			' Build the group definition
			Dim builder As New SmartSenseCompilationSunblindGroupDefinitionBuilder(moduleOutput, simpleConfig)
			' The sunblind group definition is added whether or not sunblinds are shown.
			builder.BuildGroupDefinition(groupDefinition)

			' Add the group definition to the module output
			moduleOutput.GroupDefinitions.Add(groupDefinition)

		End Sub

		''' <summary>
		''' Builds the compilation output schedule groups for a module
		''' </summary>
		''' <param name="compilationData">The compilation data to build</param>
		''' <param name="module">The module to build</param>
		''' <param name="simpleConfig">The simple configuration from which to build the module compilation data</param>
		Private Sub BuildModuleSimpleConfigurationScheduleGroups(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal [module] As SmartSenseModuleResource, ByVal simpleConfig As SmartSenseSimpleConfigurationResource)

			' Gather the module compilation output
			Dim moduleOutput As SmartSenseModuleCompilationOutput = compilationData.Output.ModuleOutputs.GetOrAddModuleCompilationOutput([module])

			' Create a schedule group definition
			Dim groupDefinition As New SmartSenseCompilationScheduleGroupDefinition()

			' Build the group definition
			Dim builder As New SmartSenseCompilationScheduleGroupDefinitionBuilder(moduleOutput, simpleConfig)
			' The schedule group definition is added whether or not schedules are shown.
			builder.BuildGroupDefinition(groupDefinition)

			' Add the group definition to the module output
			moduleOutput.GroupDefinitions.Add(groupDefinition)

		End Sub

#End Region

		''' <summary>
		''' Builds the compilation output custom actions for a module
		''' </summary>
		''' <param name="compilationData">The compilation data to build</param>
		''' <param name="module">The module to build</param>
		''' <param name="simpleConfig">The simple configuration from which to build the module compilation data</param>
		Private Sub BuildModuleSimpleConfigurationCustomActions(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal [module] As SmartSenseModuleResource, ByVal simpleConfig As SmartSenseSimpleConfigurationResource)

			' Gather the module compilation output
			Dim moduleOutput As SmartSenseModuleCompilationOutput = compilationData.Output.ModuleOutputs.GetOrAddModuleCompilationOutput([module])

			' Create a custom actions builder
			Dim builder As New SmartSenseCompilationCustomActionsBuilder(moduleOutput, simpleConfig)

			' Clear the current custom actions
			moduleOutput.CustomActions.Clear()

			' Build the custom actions
			builder.BuildCustomActions(moduleOutput.CustomActions)

		End Sub

		''' <summary>
		''' Builds the compilation output layouts for a module
		''' </summary>
		''' <param name="compilationData">The compilation data to build</param>
		''' <param name="module">The module to build</param>
		''' <param name="simpleConfig">The simple configuration from which to build the module compilation data</param>
		Public Overridable Sub BuildModuleSimpleConfigurationLayouts(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal [module] As SmartSenseModuleResource, ByVal simpleConfig As SmartSenseSimpleConfigurationResource)

			' Build the simple layout
			Me.BuildModuleSimpleConfigurationSimpleLayout(compilationData, [module], simpleConfig)

		End Sub

		''' <summary>
		''' Builds the compilation output simple layout for a module
		''' </summary>
		''' <param name="compilationData">The compilation data to build</param>
		''' <param name="module">The module to build</param>
		''' <param name="simpleConfig">The simple configuration from which to build the module compilation data</param>
		Public Sub BuildModuleSimpleConfigurationSimpleLayout(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal [module] As SmartSenseModuleResource, ByVal simpleConfig As SmartSenseSimpleConfigurationResource)

			' Gather the module compilation output
			Dim moduleOutput As SmartSenseModuleCompilationOutput = compilationData.Output.ModuleOutputs.GetOrAddModuleCompilationOutput([module])

			' Create the component manager
			Dim componentManager As New SmartSenseLayoutComponentManager()
			' Only component types found in the assembly containing this class are registered.
			' Types defined in other assemblies are not available to the layout.
			componentManager.SupportedComponentTypes.AddFromAssembly(Assembly.GetExecutingAssembly())

			' Create the layout
			Dim layout As New Braretix.Gpl.SmartSense.Layout.Model.[Default].Simple.SmartSenseSimpleLayout(componentManager)

			' Name the layout
			layout.Name.Value = "simple"

			' Configure the layout parameters
			layout.Parameters.Value.Width.Value = 320
			' The layout is 320 by 480, portrait. It shares the name "simple" with the BLE profile
			' built for the same configuration.
			layout.Parameters.Value.Height.Value = 480

			' Create a layout builder
			Dim builder As New SmartSenseCompilationSimpleLayoutBuilder(moduleOutput, componentManager, simpleConfig)

			' Build the layout
			builder.BuildLayout(layout)

			' Keep the layout
			moduleOutput.Layouts.Add(layout)

		End Sub

		''' <summary>
		''' Builds the compilation output BLE profile for a module
		''' </summary>
		''' <param name="compilationData">The compilation data to build</param>
		''' <param name="module">The module to build</param>
		''' <param name="simpleConfig">The simple configuration from which to build the module compilation data</param>
		Public Overridable Sub BuildModuleSimpleConfigurationBLEProfile(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal [module] As SmartSenseModuleResource, ByVal simpleConfig As SmartSenseSimpleConfigurationResource)

			' Build the simple BLE profile
			Me.BuildModuleSimpleConfigurationSimpleBLEProfile(compilationData, [module], simpleConfig)

		End Sub

		''' <summary>
		''' Builds the compilation output simple BLE profile for a module
		''' </summary>
		''' <param name="compilationData">The compilation data to build</param>
		''' <param name="module">The module to build</param>
		''' <param name="simpleConfig">The simple configuration from which to build the module compilation data</param>
		Public Sub BuildModuleSimpleConfigurationSimpleBLEProfile(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal [module] As SmartSenseModuleResource, ByVal simpleConfig As SmartSenseSimpleConfigurationResource)

			' Gather the module compilation output
			Dim moduleOutput As SmartSenseModuleCompilationOutput = compilationData.Output.ModuleOutputs.GetOrAddModuleCompilationOutput([module])

			' Create the BLE profile
			Dim profile As New DefaultSmartSenseBLEProfile()

			' Name the profile
			profile.Name.Value = "simple"

			' Create a profile builder
			Dim builder As New SmartSenseCompilationSimpleBLEProfileBuilder(moduleOutput, simpleConfig)

			' Build the profile
			builder.BuildProfile(profile)

			' Keep the profile
			moduleOutput.BLEProfiles.Add(profile)

		End Sub

#End Region

	End Class

End Namespace
