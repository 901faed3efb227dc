' Names the JSON fields of a single SmartSense sunblind group: its mode plus the translation and
' rotation command and feedback values, added after the group provider's attributes. The sunblind
' group writer declares this provider.
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization.SmartSense
Public Class IP2SmartSenseSunblindGroupJsonAttributeProvider
    Inherits IP2SmartSenseGroupJsonAttributeProvider
    Public Overrides Function CanProvide(objectType As Type) As Boolean

        Return GetType(SmartSenseSunblindGroup).IsAssignableFrom(objectType)

    End Function

    Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))

        MyBase.GetPropertiesAttributes(container, propertyAttributes)

        ' Any container that is not a sunblind group gets only the base attributes.
        Dim sunblind As SmartSenseSunblindGroup = TryCast(container, SmartSenseSunblindGroup)

        If sunblind IsNot Nothing Then
            ' The writer emits mode as the enum member name.
            propertyAttributes.AddAttribute(sunblind.SunblindMode, New JsonPropertyNameAttribute("mode"))

            ' These four fields hold value holders, which the writer emits under these names as
            ' one-based indexes.
            propertyAttributes.AddAttribute(sunblind.SunblindTranslationValue, New JsonPropertyNameAttribute("translation-command-value"))
            propertyAttributes.AddAttribute(sunblind.SunblindTranslationFeedbackValue, New JsonPropertyNameAttribute("translation-feedback-value"))

            propertyAttributes.AddAttribute(sunblind.SunblindRotationValue, New JsonPropertyNameAttribute("rotation-command-value"))
            propertyAttributes.AddAttribute(sunblind.SunblindRotationFeedbackValue, New JsonPropertyNameAttribute("rotation-feedback-value"))

        End If

    End Sub
End Class
End Namespace
