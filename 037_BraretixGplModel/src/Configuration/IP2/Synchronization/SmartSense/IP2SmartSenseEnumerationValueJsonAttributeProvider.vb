' Supplies JSON metadata for enumeration-valued SmartSense settings. After the base provider's
' attributes are added, it names the default value "default-value" and the enumeration
' "enumeration". The writer that declares this provider reads those names when it emits the
' properties.
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization.SmartSense
Public Class IP2SmartSenseEnumerationValueJsonAttributeProvider
    Inherits IP2SmartSenseValueJsonAttributeProvider

    Public Overrides Function CanProvide(objectType As Type) As Boolean

        Return GetType(SmartSenseEnumerationValue).IsAssignableFrom(objectType)

    End Function

    Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))

        ' Base attributes are added first, so the shared ones sit alongside the two added here.
        MyBase.GetPropertiesAttributes(container, propertyAttributes)

        Dim enumerationValue As SmartSenseEnumerationValue = TryCast(container, SmartSenseEnumerationValue)

        If enumerationValue IsNot Nothing Then
            propertyAttributes.AddAttribute(enumerationValue.DefaultValue, New JsonPropertyNameAttribute("default-value"))
            propertyAttributes.AddAttribute(enumerationValue.Enumeration, New JsonPropertyNameAttribute("enumeration"))
        End If

    End Sub


End Class
End Namespace
