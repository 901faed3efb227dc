' Supplies the JSON attributes for SmartSense enumerations. It keeps the component attributes from
' the base provider and then gives the enumeration's Name property the JSON name "name".
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.UI
Imports Braretix.Shared
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization.SmartSense


Public Class IP2SmartSenseEnumerationJsonAttributeProvider
    Inherits ComponentJsonAttributeProvider

    Public Overrides Function CanProvide(objectType As System.Type) As Boolean
        Return GetType(SmartSenseEnumeration).IsAssignableFrom(objectType)
    End Function

    Public Overrides Sub GetPropertiesAttributes(container As Braretix.Shared.Properties.IObjectPropertyContainer, propertyAttributes As Braretix.Shared.Properties.DynamicAttributesDictionary(Of Braretix.Shared.Properties.ObjectProperty))
        MyBase.GetPropertiesAttributes(container, propertyAttributes)
        ' Containers that are not SmartSense enumerations get only the base attributes.
        Dim enumeration = TryCast(container, SmartSenseEnumeration)
        If enumeration IsNot Nothing Then
            propertyAttributes.AddAttribute(enumeration.Name, New JsonPropertyNameAttribute("name"))
        End If
    End Sub
End Class
End Namespace
