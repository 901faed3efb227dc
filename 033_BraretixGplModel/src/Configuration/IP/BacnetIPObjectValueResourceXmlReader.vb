' Reads object value resources from XML using the attribute provider named in its
' ObjectAttributeProvider attribute. After the base reader handles its virtual properties, it
' looks for the ControllerSpecific value below the General element.
Imports Braretix.Gpl.Model.Shapes.Blocks

Namespace Configuration.IP
    <[Shared].Properties.ObjectAttributeProvider(GetType(BacnetIPObjectValueResourceXmlAttributeProvider))>
    Public Class BacnetIPObjectValueResourceXmlReader
        Inherits BacnetIPObjectResourceXmlReader

        Public Shadows Property ObjectToRead As BacnetIPObjectValueResource
            Get
                Return MyBase.ObjectToRead
            End Get
            Set(value As BacnetIPObjectValueResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(BacnetIPObjectValueResource).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub ReadVirtualPropertiesFromXmlNode(node As Xml.XmlNode)
            MyBase.ReadVirtualPropertiesFromXmlNode(node)

            Dim controllerSpecificNode As Xml.XmlNode = node.SelectSingleNode("General/" &
                                                                          XmlAttributeResolver.GetXmlPropertyName(ObjectToRead.ControllerSpecific))
            If controllerSpecificNode IsNot Nothing Then
                ' CBool accepts text such as "True" or "False" and throws InvalidCastException on
                ' text it cannot convert; a missing node leaves the current value unchanged.
                ObjectToRead.ControllerSpecific.Value = CBool(controllerSpecificNode.InnerText)
            End If
        End Sub
    End Class
End Namespace
