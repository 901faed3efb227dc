' Moves enumeration resources onto enumerations held by a state-text resource. InternalRun takes
' each resource of the configured type that passes the condition and whose enumeration property
' holds UInt16.MaxValue. If its format is an EnumFormat, it hands it to CreateStateTextFromEnum.
' That method finds or adds a same-named enumeration in the state-text resource, points the
' resource's enumeration property and format at it, and saves. Before that save, SetDefaultValue
' carries the default value across by matching member text.
Imports System.Xml
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Xml
Imports Braretix.Gpl.Model.Configuration.Common

Namespace Compatibility
Public Class EnumToStateTextRule
	Inherits ProjectConversionRule

	Private m_Type As Type
	Private m_EnumLookupMethod As EnumLookupMethod

	''' <summary>
	''' Get/set the searched type.
	''' </summary>
	Public Property Type As Type
		Get
			Return m_Type
		End Get
		Set(ByVal value As Type)
			m_Type = value
		End Set
	End Property

	''' <summary>
	''' Create a new instance of the <see cref="EnumToStateTextRule">EnumToStateTextRule</see> class.
	''' </summary>
	Public Sub New()
	End Sub

	''' <summary>
	''' Create a new instance of the <see cref="EnumToStateTextRule">EnumToStateTextRule</see> class.
	''' </summary>
	''' <param name="xmlNode">The <see cref="XmlNode">XmlNode</see> from which information will be loaded.</param>
	Public Sub New(ByVal xmlNode As XmlNode)
		MyBase.New(xmlNode)

		Dim typeName As String = XmlTools.GetAttributeValue("type", xmlNode)
		If typeName.StartsWith(".") Then
			typeName = "Braretix.Gpl.Model.Configuration" & typeName
		End If
		m_Type = System.Type.GetType(typeName)
		' The lookup method defaults to ByMemberValue and is parsed ignoring case; only
		' SetDefaultValue uses it, to read the old default value.
		m_EnumLookupMethod = [Enum].Parse(GetType(EnumLookupMethod), XmlTools.GetAttributeValue("enumLookupMethod", xmlNode, "ByMemberValue"), True)
	End Sub

	Protected Overrides Function InternalRun(ByVal project As Project, ByVal platform As Platforms.Platform, ByVal parentOutput As ConversionRuleOutput) As ConversionRuleOutput
		Dim enumResources As List(Of ResourceUsageInfo) = project.ResourceManager.GetResources(m_Type, True)
		For Each resource As Common.IEnumerationResource In enumResources
			If EvaluateConditionOnObject(resource) Then
				Dim enumerationResource As IEnumerationResource = TryCast(resource, IEnumerationResource)
				If enumerationResource Is Nothing Then
					Throw New InvalidOperationException("The EnumToStateText conversion rule only supports IEnumerationResource resources.")
				End If
				' Resources whose enumeration property holds any other value keep their current
				' enumeration.
				If enumerationResource.EnumerationProperty.Value <> UInt16.MaxValue Then
					Continue For
				End If
				' Resources with any other format are skipped without error.
				If TypeOf CType(resource, ConfigurableResource).ResourceFormat Is EnumFormat Then
					' A state-text resource is requested from the resource manager for each
					' matching resource and passed in with the original format and the target
					' resource.
					CreateStateTextFromEnum(CType(CType(resource, ConfigurableResource).ResourceFormat, EnumFormat), CType(project.ResourceManager.CreateInactiveResource(GetType(StateTextResource), 0), StateTextResource), enumerationResource)
				End If
			End If
		Next
		Return New BlockConversionRuleOutput(Me, parentOutput)
	End Function

	Private Sub CreateStateTextFromEnum(ByVal enumFormat As EnumFormat, ByVal stateText As StateTextResource, ByVal targetResource As Common.IEnumerationResource)
		' If the original enumeration does not resolve in the state-text resource's project,
		' nothing is changed.
		Dim originalEnum As Enumeration = enumFormat.GetEnumeration(stateText.Project)
		If originalEnum IsNot Nothing Then
			' Matching by name means several resources using the same enumeration share one
			' state-text entry instead of each adding a copy.
			Dim stateTextEnumeration = stateText.GetEnumerationFromName(originalEnum.Name)
			If stateTextEnumeration Is Nothing Then
				' A clone is added to the state-text resource rather than the project's own
				' enumeration object.
				stateTextEnumeration = enumFormat.GetEnumeration(stateText.Project).Clone()
				Try
					stateText.Enumerations.Add(stateTextEnumeration)
					' Save the new enumeration.
					stateText.Save()
				Catch ex As Exception
					' Any exception from Add or Save is logged as critical. Clearing the variable
					' leaves this resource unchanged and lets the loop continue with the next one.
					ErrorManager.LogMessage($"Unable to add the state text enumeration '{stateTextEnumeration.Name}'. The maximum number of enumerations has been reached.", "StateText Enumerations", Braretix.Shared.Runtime.MessageSeverity.Critical)
					stateTextEnumeration = Nothing
				End Try
			End If

			If stateTextEnumeration IsNot Nothing Then
				' The enumeration property and the new EnumFormat both carry the state-text key,
				' so they describe the same enumeration.
				targetResource.EnumerationProperty.Value = stateTextEnumeration.Key
				Dim rui As ResourceUsageInfo = TryCast(targetResource, ResourceUsageInfo)
				rui.ResourceFormat = New EnumFormat(stateTextEnumeration.ManagerKey, stateTextEnumeration.Key)
				' The default is converted before Save so that its change is saved together with
				' the new key and format.
				SetDefaultValue(originalEnum, stateTextEnumeration, targetResource)
				DirectCast(targetResource, ConfigurableResource).Save()
			End If
		End If
	End Sub

	Private Sub SetDefaultValue(originalEnum As Enumeration, stateTextEnum As Enumeration, targetResource As Common.IEnumerationResource)

		Dim defaultMember As IEnumerationMember = Nothing
		Dim memberText As String = String.Empty

		' The old default is read against the original enumeration, using the configured lookup
		' method.
		defaultMember = originalEnum.GetMemberFromNumericValue(targetResource.DefaultValueProperty.Value, m_EnumLookupMethod)
		If defaultMember IsNot Nothing Then
			memberText = defaultMember.TextValue
		End If

		If Not String.IsNullOrEmpty(memberText) Then
			' A value of -1 marks that no member has matched yet.
			Dim newDefaultValue As Integer = -1
			For Each member As FixedValueEnumerationMember In stateTextEnum.Members
				' Matching ignores case. An exact text match wins; otherwise the first member whose
				' text starts with the default text is used.
				If String.Equals(member.TextValue, memberText, StringComparison.InvariantCultureIgnoreCase) Then
					newDefaultValue = member.NumericValue
					Exit For
				ElseIf newDefaultValue = -1 AndAlso member.TextValue.StartsWith(memberText, StringComparison.InvariantCultureIgnoreCase) Then
					newDefaultValue = member.NumericValue
				End If
			Next
			' Example: with default text "On" and members "Off", "On Delay" and "On", the prefix
			' match first picks "On Delay" and the exact match on "On" then replaces it; if
			' nothing matches, the old default stays.
			If newDefaultValue <> -1 Then
				targetResource.DefaultValueProperty.Value = newDefaultValue
			End If
		End If

	End Sub

End Class
End Namespace
