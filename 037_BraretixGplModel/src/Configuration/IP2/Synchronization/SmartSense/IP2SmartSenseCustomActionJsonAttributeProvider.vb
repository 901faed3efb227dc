' Extends the component entity JSON attributes for SmartSense custom actions. The action name is
' hidden from JSON, and the action value appears under "command-value".
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.Configuration

Namespace Configuration.IP2.Synchronization.SmartSense

	Public Class IP2SmartSenseCustomActionJsonAttributeProvider
		Inherits IP2SmartSenseComponentEntityJsonAttributeProvider

		Public Overrides Function CanProvide(objectType As Type) As Boolean
			Return GetType(SmartSenseCustomAction).IsAssignableFrom(objectType)
		End Function

		Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
			' Base attributes are collected before the custom action ones.
			MyBase.GetPropertiesAttributes(container, propertyAttributes)

			Dim action = TryCast(container, SmartSenseCustomAction)
			' Containers that are not custom actions get only the base attributes.
			If action IsNot Nothing Then
				propertyAttributes.AddAttribute(action.Name, New JsonVisibleAttribute(False))
				propertyAttributes.AddAttribute(action.ActionValue, New JsonPropertyNameAttribute("command-value"))
			End If
		End Sub
	End Class
End Namespace
