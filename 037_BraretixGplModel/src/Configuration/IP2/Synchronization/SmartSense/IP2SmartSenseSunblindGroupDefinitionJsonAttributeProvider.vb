' Sets the JSON shape of a SmartSense sunblind group definition. The four global rotation and
' translation values are hidden, while the groups, mode and auto-mode support get JSON names. It
' extends the group definition provider's attributes and is used by the matching writer.
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization.SmartSense
Public Class IP2SmartSenseSunblindGroupDefinitionJsonAttributeProvider
    Inherits IP2SmartSenseGroupDefinitionJsonAttributeProvider
    Public Overrides Function CanProvide(objectType As Type) As Boolean

        Return GetType(SmartSenseSunblindGroupDefinition).IsAssignableFrom(objectType)

    End Function

    Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))

        MyBase.GetPropertiesAttributes(container, propertyAttributes)

        Dim definition As SmartSenseSunblindGroupDefinition = TryCast(container, SmartSenseSunblindGroupDefinition)

        If definition IsNot Nothing Then
            ' These global values are marked not visible; per-group values are named by the
            ' sunblind group provider instead.
            propertyAttributes.AddAttribute(definition.GlobalSunblindRotationValue, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(definition.GlobalSunblindRotationFeedbackValue, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(definition.GlobalSunblindTranslationValue, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(definition.GlobalSunblindTranslationFeedbackValue, New JsonVisibleAttribute(False))

            ' The writer builds this groups property itself, with one child per group keyed by its
            ' one-based id.
            propertyAttributes.AddAttribute(definition.SunblindGroups, New JsonPropertyNameAttribute("groups"))
            propertyAttributes.AddAttribute(definition.SunblindMode, New JsonPropertyNameAttribute("mode"))
            propertyAttributes.AddAttribute(definition.SupportAutoMode, New JsonPropertyNameAttribute("supports-auto"))
        End If

    End Sub
End Class
End Namespace
