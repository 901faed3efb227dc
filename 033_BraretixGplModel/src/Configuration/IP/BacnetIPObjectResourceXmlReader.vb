' Reads BACnet IP object resources with the IP resource reader. It adds the trend log generation
' flag, which is read after the base virtual properties. The class is tagged with
' BacnetIPObjectResourceXmlAttributeProvider as its object attribute provider.
Namespace Configuration.IP

''' <summary>
'''     The <see cref="BacnetIPObjectResource"/> xml reader
''' </summary>
<[Shared].Properties.ObjectAttributeProvider(GetType(BacnetIPObjectResourceXmlAttributeProvider))>
Public Class BacnetIPObjectResourceXmlReader
    Inherits IPResourceXmlReader

    Public Overloads Property ObjectToRead As BacnetIPObjectResource
        Get
            Return MyBase.ObjectToRead
        End Get
        Set(value As BacnetIPObjectResource)
            MyBase.ObjectToRead = value
        End Set
    End Property

    Public Overrides Function CanRead(objectType As Type) As Boolean
        Return GetType(BacnetIPObjectResource).IsAssignableFrom(objectType)
    End Function

    ''' <summary>
    '''     Reads the properties from <paramref name="node" /> and store their values.
    ''' </summary>
    ''' <param name="node">The <see cref="System.Xml.XmlNode" /> to read from.</param>
    Protected Overrides Sub ReadVirtualPropertiesFromXmlNode(node As System.Xml.XmlNode)
        MyBase.ReadVirtualPropertiesFromXmlNode(node)
        ' Resources without this property skip the step. A document that lacks the element under
        ' General also skips it, which leaves the current value unchanged.
        If ObjectToRead.GenerateTrendLogProperty IsNot Nothing Then
            Dim xmlGenerateTrendLogProperty As System.Xml.XmlNode = node.SelectSingleNode("General/" & XmlAttributeResolver.GetXmlPropertyName(ObjectToRead.GenerateTrendLogProperty))
            If xmlGenerateTrendLogProperty IsNot Nothing Then
                ' CBool accepts True/False text and numeric text, where 0 is False. Any other text
                ' throws InvalidCastException.
                ObjectToRead.GenerateTrendLogProperty.Value = CBool(xmlGenerateTrendLogProperty.InnerText)
            End If
        End If
    End Sub
End Class
End Namespace
