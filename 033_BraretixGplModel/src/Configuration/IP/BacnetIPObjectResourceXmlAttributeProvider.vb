' Adds BACnet-specific XML attributes to those of IPResourceXmlAttributeProvider for
' BacnetIPObjectResource containers. It hides the object instance and object type properties and
' places the trend log property in the General element.
Imports Braretix.Shared.Properties

Namespace Configuration.IP

    Public Class BacnetIPObjectResourceXmlAttributeProvider

        Inherits IPResourceXmlAttributeProvider

        Public Overrides Sub GetPropertiesAttributes(ByVal container As IObjectPropertyContainer, ByVal propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            MyBase.GetPropertiesAttributes(container, propertyAttributes)

            Dim BACnetResource As BacnetIPObjectResource = TryCast(container, BacnetIPObjectResource)
            If BACnetResource IsNot Nothing Then

                'The property is managed from UI but is not managed by BACstudio
                propertyAttributes.AddAttribute(BACnetResource.BacnetObjectInstanceProperty, New XmlVisibleAttribute(False))
                propertyAttributes.AddAttribute(BACnetResource.BacnetObjectTypeProperty, New XmlVisibleAttribute(False))

                ' The trend log property can be Nothing on a resource, so its attribute is added
                ' only when the property exists.
                If (BACnetResource.GenerateTrendLogProperty IsNot Nothing) Then
                    propertyAttributes.AddAttribute(BACnetResource.GenerateTrendLogProperty, New XmlElementPathAttribute("General"))
                End If

            End If

        End Sub

    End Class

End Namespace
