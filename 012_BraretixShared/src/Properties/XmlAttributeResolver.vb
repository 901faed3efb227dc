' Answers XML serialization questions about an ObjectProperty using the inherited attribute
' lookups, with defaults when no attribute is present. Browsable and visible default to True, the
' element name defaults to the property's own Name, and the path falls back to the owner type's
' default or an empty string.
Namespace Properties
   Public Class XmlAttributeResolver
      Inherits AttributeResolver(Of IXmlAttribute)

      Public Function IsPropertyBrowsable(ByVal prop As ObjectProperty) As Boolean

         Dim att As XmlBrowsableAttribute = Me.GetPropertyAttribute(Of XmlBrowsableAttribute)(prop)
         Return If(att?.Browsable, True)

      End Function

      Public Function IsPropertyVisible(ByVal prop As ObjectProperty) As Boolean

         Dim att As XmlVisibleAttribute = Me.GetPropertyAttribute(Of XmlVisibleAttribute)(prop)
         Return If(att?.Visible, True)

      End Function

      Public Function GetXmlPropertyName(ByVal prop As ObjectProperty) As String

         Dim elemAttr As XmlElementNameAttribute = Me.GetPropertyAttribute(Of XmlElementNameAttribute)(prop)
         Return If(elemAttr?.Name, prop.Name)

      End Function

      Public Function GetXmlPropertyPath(ByVal prop As ObjectProperty) As String

         Dim pathAttr As XmlElementPathAttribute = Me.GetPropertyAttribute(Of XmlElementPathAttribute)(prop)
         ' A path on the property wins over the owner type's default. With no owner or no default
         ' attribute, the empty string means no path.
         If pathAttr IsNot Nothing Then
            Return pathAttr.Path
         Else
            If prop.Owner IsNot Nothing Then
               Dim defaultAttr As DefaultXmlElementPathAttribute = Me.GetTypeAttribute(Of DefaultXmlElementPathAttribute)(prop.Owner.GetType())
               If defaultAttr IsNot Nothing Then
                  Return defaultAttr.Path
               End If
            End If

            Return String.Empty
         End If

      End Function

   End Class
End Namespace
