' Extends the component entity JSON attributes for SmartSense values. Access type, category,
' update mode and timeout flag get the hyphenated JSON names listed below.
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense

Namespace Configuration.IP2.Synchronization.SmartSense

	Public Class IP2SmartSenseValueJsonAttributeProvider
		Inherits IP2SmartSenseComponentEntityJsonAttributeProvider

		Public Overrides Function CanProvide(objectType As Type) As Boolean
			Return GetType(SmartSenseValue).IsAssignableFrom(objectType)
		End Function

		Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
			' Base attributes are collected first, so these names add to the shared component
			' entity attributes.
			MyBase.GetPropertiesAttributes(container, propertyAttributes)

			Dim value = TryCast(container, SmartSenseValue)
			' Containers that are not SmartSense values get only the base attributes.
			If value IsNot Nothing Then
				propertyAttributes.AddAttribute(value.AccessType, New JsonPropertyNameAttribute("access-type"))
				propertyAttributes.AddAttribute(value.Category, New JsonPropertyNameAttribute("category"))
				propertyAttributes.AddAttribute(value.UpdateMode, New JsonPropertyNameAttribute("update-mode"))
				propertyAttributes.AddAttribute(value.TimeoutEnabled, New JsonPropertyNameAttribute("ble-timeout-enabled"))
			End If
		End Sub
	End Class
End Namespace
