' Supplies the JSON attributes for the properties of a SmartSense common resource.
' IP2SmartSenseCommonResourceJsonWriter points to this provider through
' ObjectAttributeProviderAttribute. The provider keeps the base attributes and then hides the
' description and the four compilation data properties from JSON output.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP2.SmartSense
Imports Braretix.Gpl.Model.UI
Imports Braretix.Shared
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization.SmartSense


Public Class IP2SmartSenseCommonResourceJsonAttributeProvider
    Inherits IPResourceJsonAttributeProvider

    Public Overrides Function CanProvide(objectType As System.Type) As Boolean
        Return GetType(IP2SmartSenseCommonResource).IsAssignableFrom(objectType)
    End Function

    Public Overrides Sub GetPropertiesAttributes(container As Braretix.Shared.Properties.IObjectPropertyContainer, propertyAttributes As Braretix.Shared.Properties.DynamicAttributesDictionary(Of Braretix.Shared.Properties.ObjectProperty))
        ' Base attributes are gathered first, so the hiding attributes added below are layered on
        ' top of them.
        MyBase.GetPropertiesAttributes(container, propertyAttributes)

        ' Containers that are not common resources get only the base attributes.
        Dim resource = TryCast(container, IP2SmartSenseCommonResource)
        If resource IsNot Nothing Then
            propertyAttributes.AddAttribute(resource.ObjectDescription, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.CompilationCustomImagesData, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.CompilationEnumerationsData, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.CompilationLanguagesData, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.CompilationValuesData, New JsonVisibleAttribute(False))

        End If
    End Sub
End Class
End Namespace
