' Supplies XML attributes for IP resources on top of the advanced configurable resource provider.
' Each handled type gets the default element path Configuration, and the ObjectDescription
' property of an IPResource is hidden from XML.
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Properties

Namespace Configuration.IP
    Public Class IPResourceXmlAttributeProvider
        Inherits AdvancedConfigurableResourceXmlAttributeProvider

        Public Overrides Sub GetTypeAttributes(objectType As Type, typeAttributes As DynamicAttributeCollection)
            MyBase.GetTypeAttributes(objectType, typeAttributes)

            typeAttributes.AddAttribute(New DefaultXmlElementPathAttribute("Configuration"))
        End Sub

        Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, _
                                                     propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            MyBase.GetPropertiesAttributes(container, propertyAttributes)

            Dim bacnetResource As IPResource = TryCast(container, IPResource)
            ' Containers that are not IPResource, and resources without an ObjectDescription, keep
            ' only the base attributes.
            If bacnetResource Is Nothing OrElse bacnetResource.ObjectDescription Is Nothing Then Return

            propertyAttributes.AddAttribute(bacnetResource.ObjectDescription, New XmlVisibleAttribute(False))

        End Sub

    End Class


End Namespace
