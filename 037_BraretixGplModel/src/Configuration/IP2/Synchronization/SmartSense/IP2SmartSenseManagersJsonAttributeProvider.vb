' Declares the JSON attribute providers for SmartSense group definitions. The generic group
' definition provider adds nothing to its component entity base. The light group definition
' provider hides the two global light values. It also renames three properties, and
' IP2SmartSenseLightGroupDefinitionJsonWriter looks those names up through its attribute resolver.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.UI
Imports Braretix.Shared
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization.SmartSense


''' <summary>
''' Has no members, so group definitions get exactly the attributes of the component entity
''' provider.
''' </summary>
Public Class IP2SmartSenseGroupDefinitionJsonAttributeProvider
    Inherits IP2SmartSenseComponentEntityJsonAttributeProvider

End Class

Public Class IP2SmartSenseLightGroupDefinitionJsonAttributeProvider
    Inherits IP2SmartSenseGroupDefinitionJsonAttributeProvider

    Public Overrides Function CanProvide(objectType As System.Type) As Boolean
        ' Matches light group definitions and derived types only.
        Return GetType(SmartSenseLightGroupDefinition).IsAssignableFrom(objectType)
    End Function

    Public Overrides Sub GetPropertiesAttributes(container As Braretix.Shared.Properties.IObjectPropertyContainer, propertyAttributes As Braretix.Shared.Properties.DynamicAttributesDictionary(Of Braretix.Shared.Properties.ObjectProperty))
        ' Base attributes come first; the hiding and renaming below are added on top of them.
        MyBase.GetPropertiesAttributes(container, propertyAttributes)
        Dim ld = TryCast(container, SmartSenseLightGroupDefinition)
        If ld IsNot Nothing Then
            propertyAttributes.AddAttribute(ld.GlobalLightValue, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(ld.GlobalLightFeedbackValue, New JsonVisibleAttribute(False))

            ' "groups" and "mode" are the names the light group definition writer reads back when
            ' it writes these two properties.
            propertyAttributes.AddAttribute(ld.LightGroups, New JsonPropertyNameAttribute("groups"))
            propertyAttributes.AddAttribute(ld.LightMode, New JsonPropertyNameAttribute("mode"))
            propertyAttributes.AddAttribute(ld.SupportAutoMode, New JsonPropertyNameAttribute("supports-auto"))

        End If
    End Sub
End Class
End Namespace
