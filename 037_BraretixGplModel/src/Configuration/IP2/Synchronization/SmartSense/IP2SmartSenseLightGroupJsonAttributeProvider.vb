' Names the JSON fields of a SmartSense light group: mode, command value and feedback value,
' layered on top of the group provider's attributes. The light group writer declares this provider
' and uses these names.
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization.SmartSense
Public Class IP2SmartSenseLightGroupJsonAttributeProvider
    Inherits IP2SmartSenseGroupJsonAttributeProvider

    Public Overrides Function CanProvide(objectType As Type) As Boolean

        Return GetType(SmartSenseLightGroup).IsAssignableFrom(objectType)

    End Function

    Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))

        MyBase.GetPropertiesAttributes(container, propertyAttributes)

        ' TryCast leaves light as Nothing for any other container, so only the base attributes are
        ' added then.
        Dim light As SmartSenseLightGroup = TryCast(container, SmartSenseLightGroup)

        If light IsNot Nothing Then
            propertyAttributes.AddAttribute(light.LightMode, New JsonPropertyNameAttribute("mode"))

            ' The writer emits both value holders under these names as one-based indexes.
            propertyAttributes.AddAttribute(light.LightValue, New JsonPropertyNameAttribute("command-value"))
            propertyAttributes.AddAttribute(light.LightFeedbackValue, New JsonPropertyNameAttribute("feedback-value"))
        End If

    End Sub

End Class
End Namespace
