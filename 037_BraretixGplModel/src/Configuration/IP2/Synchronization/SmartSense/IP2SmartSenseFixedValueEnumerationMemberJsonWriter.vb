' Writes a fixed-value enumeration member as a JSON object with type "SingleValue" and its numeric
' value, optionally under a new property named after its text value.
Imports System.Linq
Imports Newtonsoft.Json.Linq
Imports Braretix.Shared.Json
Imports Braretix.Gpl.Model.CustomEnumerations

Namespace Configuration.IP2.Synchronization.SmartSense

	Public Class IP2SmartSenseFixedValueEnumerationMemberJsonWriter
		Inherits [Shared].ObjectWrite.Json.GenericJsonWriter(Of FixedValueEnumerationMember)

		Protected Overrides Function InternalWriteToJToken(node As JToken, createContainerNode As Boolean) As JToken
			' With createContainerNode false, the fields go straight into the given node and no
			' property is appended.
			Dim memberNode As JToken = If(createContainerNode, CreateMemberNode(node, ObjectToWrite.TextValue), node)
			JsonTools.WriteElementValueFromPath(memberNode, "type", "SingleValue")
			JsonTools.WriteElementValueFromPath(memberNode, "value", ObjectToWrite.NumericValue)
			Return memberNode
		End Function

		Private Function CreateMemberNode(node As JToken, memberName As String) As JProperty
			Dim propertyName As String = memberName
			Dim count = 0
			' The node must be a JProperty whose value is a container; otherwise the DirectCast
			' throws.
			Dim container As JContainer = DirectCast(DirectCast(node, JProperty).Value, JContainer)
			If container IsNot Nothing Then
				' Appends a counter until the name is unused, ignoring case; for example, with
				' "Low" and "low 1" already present, member "Low" becomes "Low 2".
				While container.Children(Of JProperty)().Any(Function(p) String.Equals(p.Name, propertyName, StringComparison.CurrentCultureIgnoreCase))
					count += 1
					propertyName = $"{memberName} {count}"
				End While
			End If
			Return JsonTools.AppendProperty(node, propertyName)
		End Function
	End Class
End Namespace
