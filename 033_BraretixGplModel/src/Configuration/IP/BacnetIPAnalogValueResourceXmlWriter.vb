' Supplies XML naming for analog value resources and declares the writer that serializes them. The
' provider first applies every attribute of its base provider, then, only when the container is an
' analog value resource, renames the unit and default value elements. The writer is tied to that
' provider through its ObjectAttributeProvider attribute and only narrows the type of the object
' it writes.
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Shared.Properties

Namespace Configuration.IP
    Public Class BacnetIPAnalogValueResourceXmlAttributeProvider
        Inherits BacnetIPObjectValueResourceXmlAttributeProvider

        Public Overrides Sub GetPropertiesAttributes(container As [Shared].Properties.IObjectPropertyContainer, propertyAttributes As [Shared].Properties.DynamicAttributesDictionary(Of [Shared].Properties.ObjectProperty))
            MyBase.GetPropertiesAttributes(container, propertyAttributes)

            ' TryCast yields Nothing for any other container, so such containers keep just the
            ' base attributes.
            Dim resource As BacnetIPAnalogValueResource = TryCast(container, BacnetIPAnalogValueResource)
            If resource IsNot Nothing Then
                propertyAttributes.AddAttribute(resource.ObjectUnit, New XmlElementNameAttribute("Units"))
                propertyAttributes.AddAttribute(resource.DefaultValue, New XmlElementNameAttribute("RelinquishDefault"))
            End If
        End Sub
    End Class

    <[Shared].Properties.ObjectAttributeProvider(GetType(BacnetIPAnalogValueResourceXmlAttributeProvider))>
    Public Class BacnetIPAnalogValueResourceXmlWriter
        Inherits BacnetIPObjectResourceXmlWriter

        Public Shadows Property ObjectToWrite As BacnetIPAnalogValueResource
            Get
                Return MyBase.ObjectToWrite
            End Get
            Set(value As BacnetIPAnalogValueResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(BacnetIPAnalogValueResource).IsAssignableFrom(objectType)
        End Function
    End Class
End Namespace
