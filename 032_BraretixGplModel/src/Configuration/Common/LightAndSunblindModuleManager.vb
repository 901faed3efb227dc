' Loads module definitions and shared enumerations once from the XML file named in
' GeneralSettings, inside the type's static constructor, and serves them through shared lookups.
' Modules that report themselves unsupported are dropped at load time. Enumerations are handed out
' as clones. ConfigureResourceProperties applies a module's property definitions (units, unit
' freezing and default values) to a resource's properties, logging and skipping any property that
' fails.
Imports System.Xml
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Xml

Namespace Configuration.Common
	''' <summary>
	''' Provide tools to manage the list of available modules.
	''' </summary>
	Public NotInheritable Class LightAndSunblindModuleManager
		Private Sub New()
		End Sub

		''' <summary>
		''' Runs once, before the first use of any shared member, so every lookup sees the file as
		''' read at that moment.
		''' </summary>
		Shared Sub New()
			ReadLightAndSunblindModulesDefinition(GeneralSettings.LightAndSunblindModulesFilePath)
		End Sub

		Private Shared Sub ReadLightAndSunblindModulesDefinition(ByVal filePath As String)
			' Any load failure is logged and swallowed, leaving the lists with whatever was added
			' before the error, possibly empty.
			Try
				Dim doc As New XmlDocument()
				doc.Load(filePath)

				' A root without a fileVersion attribute gives version 0.0.0.
				_FileVersion = New Version(XmlTools.GetAttributeValue("fileVersion", doc.SelectSingleNode("LightAndSunblindModules"), "0.0.0"))

				Dim devices As XmlNodeList = doc.SelectNodes("/LightAndSunblindModules/LightAndSunblindModule")
				For Each device As XmlNode In devices
					Dim deviceInfo As New LightAndSunblindModuleInfo(device)
					If deviceInfo.IsSupported Then
						_LightAndSunblindModules.Add(deviceInfo)
					End If
				Next device

				Dim enumerations As XmlNodeList = doc.SelectNodes("/LightAndSunblindModules/Enumerations/Enumeration")
				For Each enumerationNode As XmlNode In enumerations
					Dim enumeration1 As New Enumeration(enumerationNode, True)
					_LightAndSunblindEnumerations.Add(enumeration1)
				Next enumerationNode
			Catch e As Exception
				ErrorManager.LogError(e)

			End Try
		End Sub

		Private Shared _LightAndSunblindModules As New List(Of LightAndSunblindModuleInfo)

		Public Shared ReadOnly Property LightAndSunblindModules As List(Of LightAndSunblindModuleInfo)
			Get
				Return _LightAndSunblindModules
			End Get
		End Property

		Private Shared _LightAndSunblindEnumerations As New List(Of Enumeration)

		Private Shared _FileVersion As Version

		Public Shared ReadOnly Property FileVersion As Version
			Get
				Return _FileVersion
			End Get
		End Property

		Public Shared Function GetLightAndSunblindModule(moduleIdentifier As Integer) As LightAndSunblindModuleInfo
			' Linear scan that returns the first module with a matching identifier, or Nothing.
			For Each m In _LightAndSunblindModules
				If m.Identifier = moduleIdentifier Then
					Return m
				End If
			Next m

			Return Nothing
		End Function

		Public Shared Function GetLightAndSunblindEnumeration(key As String) As Enumeration
			For Each e In _LightAndSunblindEnumerations
				' Keys match case-insensitively, and a clone is returned so callers cannot change
				' the cached enumeration.
				If (String.Equals(e.Key, key, StringComparison.InvariantCultureIgnoreCase)) Then
					Return e.Clone()
				End If
			Next e

			Return Nothing
		End Function

		Public Shared Sub ConfigureResourceProperties(ByVal resource As ResourceUsageInfo, props As List(Of LightAndSunblindPropertyInfo), ByVal isNewResource As Boolean)
			For Each p In props
				Try
					' BoundProperty is a query path on the resource; failure to resolve it is
					' handled by the catch.
					Dim pvalue = ObjectTools.GetObjectFromQuery(resource, p.BoundProperty, False)

					If TypeOf pvalue Is IPropertyWithUnits Then
						' Unit ids are stored as integers, turned into text and parsed back into
						' EngineeringUnits members before the unit lookup.
						DirectCast(pvalue, ScalarWithUnitsProperty).SetBaseUnits(UnitsManager.GetUnit([Enum].Parse(GetType(EngineeringUnits), CStr(p.BaseUnitId))))
						DirectCast(pvalue, ScalarWithUnitsProperty).Units = UnitsManager.GetUnit([Enum].Parse(GetType(EngineeringUnits), CStr(p.UnitId)))
						DirectCast(pvalue, ScalarWithUnitsProperty).FreezeUnits = True
						DirectCast(pvalue, ScalarWithUnitsProperty).AutoConvert = p.SyncWithProjectUnit
					End If

					If Not p.DefaultValue Is Nothing Then
						' The default overwrites the current value when forced, when the property
						' is hidden (a SystemProperty), or when the resource is new; otherwise a
						' visible property keeps its value.
						If p.ForceDefaultValue OrElse Not p.Visible OrElse isNewResource Then
							DirectCast(pvalue, ResourceProperty).Value = p.DefaultValue
						End If
					End If
				Catch e As Exception
					' A failure affects only this property; the loop continues with the next one.
					ErrorManager.LogError(e)
				End Try
			Next p
		End Sub

		Public Shared Function GetSupportedLightAndSunblindModules(platform As Platform) As List(Of LightAndSunblindModuleInfo)
			' Copies the list and keeps only modules compatible with the given platform.
			Return LightAndSunblindModules.ToList().FindAll(Function(m) m.IsPlatformCompatible(platform))
		End Function
	End Class
End Namespace
