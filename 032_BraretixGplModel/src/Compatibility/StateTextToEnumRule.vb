' Turns state-text enumerations into project custom enumerations and points resources or block
' output ports at them. InternalRun uses the first StateTextResource from the resource manager.
' Depending on the parent output it converts resource pairs, converts the blocks in the pairs, or
' scans every block in the project. Both paths go through CreateEnumFromStateText, which reuses a
' same-named custom enumeration or adds a clone shifted by the configured offset. The result is
' always a BlockConversionRuleOutput chained to the parent.
Imports System.Xml
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Shared.Xml

Namespace Compatibility
Public Class StateTextToEnumRule
	Inherits ProjectConversionRule

	Private m_Offset As Double

	Public ReadOnly Property Offset As Double
		Get
			Return m_Offset
		End Get
	End Property

	''' <summary>
	''' Create a new instance of the <see cref="StateTextToEnumRule">StateTextToEnumRule</see> class.
	''' </summary>
	Public Sub New()
	End Sub

	''' <summary>
	''' Create a new instance of the <see cref="StateTextToEnumRule">StateTextToEnumRule</see> class.
	''' </summary>
	''' <param name="xmlNode">The <see cref="XmlNode">XmlNode</see> from which information will be loaded.</param>
	Public Sub New(ByVal xmlNode As XmlNode)
		MyBase.New(xmlNode)

		Dim offsetText As String = XmlTools.GetAttributeValue("offset", xmlNode, 0.0)
		' The offset defaults to 0 and is parsed with the invariant culture, so "1.5" reads the
		' same on any locale.
		m_Offset = Double.Parse(offsetText, Globalization.CultureInfo.InvariantCulture)
	End Sub

	Protected Overrides Function InternalRun(ByVal project As Project, ByVal platform As Platforms.Platform, ByVal parentOutput As ConversionRuleOutput) As ConversionRuleOutput
		Dim stateTextResources As List(Of ResourceUsageInfo) = project.ResourceManager.GetResources(GetType(StateTextResource), True, True)
		' Without a state-text resource there is nothing to convert, and the same output type is
		' returned early.
		If stateTextResources.Count = 0 Then Return New BlockConversionRuleOutput(Me, parentOutput)

		Dim stateTextResource As StateTextResource = CType(stateTextResources(0), StateTextResource)

		If TypeOf parentOutput Is IObjectPairsProvider Then
			Dim pairs As List(Of KeyValuePair(Of Object, Object)) = CType(parentOutput, IObjectPairsProvider).GetObjectPairs()
			' The first pair's key decides how the whole list is treated; an empty list changes
			' nothing, and keys of any other kind throw.
			If pairs.Count > 0 AndAlso TypeOf pairs(0).Key Is ResourceUsageInfo Then
				ConvertResources(stateTextResource, project, pairs)
			ElseIf pairs.Count > 0 AndAlso TypeOf pairs(0).Key Is Block Then
				ConvertBlocks(stateTextResource, project, pairs)
			ElseIf pairs.Count > 0 Then
				Throw New InvalidOperationException("The StateTextToEnum rule only supports resources and blocks conversion.")
			End If
		Else
			' Without a pair provider, every block in the project is examined.
			ConvertBlocks(stateTextResource, project, Nothing)
		End If

		Return New BlockConversionRuleOutput(Me, parentOutput)
	End Function

	Private Sub ConvertResources(ByVal stateTextResource As StateTextResource, ByVal project As Project, ByVal pairs As List(Of KeyValuePair(Of Object, Object)))
		For Each pair As KeyValuePair(Of Object, Object) In pairs
			If EvaluateConditionOnObject(pair.Key) Then
				If TypeOf pair.Key Is Common.IEnumerationResource Then
					' Resources whose enumeration property holds UInt16.MaxValue are skipped.
					If pair.Key.EnumerationProperty.Value = UInt16.MaxValue Then Continue For

					Dim enumeration As Enumeration = stateTextResource.GetEnumerationFromKey(CType(pair.Key, Common.IEnumerationResource).EnumerationProperty.Value)
					If enumeration IsNot Nothing Then
						enumeration = CreateEnumFromStateText(enumeration, project)
						If enumeration IsNot Nothing Then
							' The state-text key is read from the pair's key, but the new format
							' is set on the pair's value, so source and target can be different
							' resources.
							CType(pair.Value, ResourceUsageInfo).ResourceFormat = New EnumFormat(enumeration.ManagerKey, enumeration.Key)
						End If
					End If
				Else
					Throw New InvalidOperationException("The StateTextToEnum rule only supports IEnumerationResource resources.")
				End If
			End If
		Next
	End Sub

	Private Sub ConvertBlocks(ByVal stateTextResource As StateTextResource, ByVal project As Project, ByVal pairs As List(Of KeyValuePair(Of Object, Object)))
		Dim blocks As List(Of Shapes.Shape)
		If pairs Is Nothing Then
			blocks = project.GetShapesOfType(GetType(Block), True, False)
		Else
			blocks = New List(Of Shapes.Shape)
			For Each pair As KeyValuePair(Of Object, Object) In pairs
				' In pair mode, the blocks are taken from the pair values; the keys are only used
				' for the type test in InternalRun.
				blocks.Add(CType(pair.Value, Shapes.Shape))
			Next
		End If

		For Each block As Block In blocks
			For Each outputPort As IOutputPort In block.OutputPorts
				If TypeOf outputPort.Format Is EnumFormat Then
					Dim enumFormat As EnumFormat = CType(outputPort.Format, EnumFormat)
					' Only ports whose enumeration does not resolve in the project and whose
					' manager key is "ST" are converted; ports with a resolvable enumeration are
					' left as they are.
					If enumFormat.GetEnumeration(project) Is Nothing AndAlso enumFormat.ManagerKey = "ST" Then
						' An unknown key yields Nothing, which CreateEnumFromStateText passes
						' through, so the port keeps its format.
						Dim enumeration As Enumeration = CreateEnumFromStateText(stateTextResource.GetEnumerationFromKey(enumFormat.EnumerationKey), project)
						If enumeration IsNot Nothing Then outputPort.Format = New EnumFormat(enumeration.ManagerKey, enumeration.Key)
					End If
				End If
			Next
		Next
	End Sub

	Private Function CreateEnumFromStateText(ByVal stateTextEnumeration As Enumeration, ByVal project As Project) As Enumeration
		If stateTextEnumeration Is Nothing Then Return Nothing

		' Because an existing same-named enumeration is returned unchanged, the offset is applied
		' only when the clone is created, and running the rule again does not shift the values
		' twice.
		Dim enumeration As Enumeration = project.CustomEnumerations.GetEnumerationFromName(stateTextEnumeration.Name)
		If enumeration Is Nothing Then
			enumeration = stateTextEnumeration.Clone()
			' Apply the enumeration offset.
			ApplyFixedValueEnumerationOffset(enumeration, Offset)
			project.CustomEnumerations.Enumerations.Add(enumeration)
		End If

		Return enumeration
	End Function

	Private Sub ApplyFixedValueEnumerationOffset(ByVal [enum] As Enumeration, ByVal offset As Double)
		' If the offset is zero nothing need to be done.
		If offset = 0 Then Return

		For Each member As IEnumerationMember In [enum].Members
			If TypeOf member Is FixedValueEnumerationMember Then
				' Example: with an offset of 1, members valued 0, 1 and 2 become 1, 2 and 3;
				' members of other kinds are not shifted.
				CType(member, FixedValueEnumerationMember).NumericValue += offset
			End If
		Next
	End Sub

End Class
End Namespace
