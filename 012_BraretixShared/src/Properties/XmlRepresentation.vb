Namespace Properties

#Region "Indicates the possible representation of the property in XML"
''' <summary>
''' AsElement is 0, so an unset field writes the item as an element.
''' </summary>
Public Enum XmlRepresentation
    ''' <summary>
    ''' Indicates that the item must be represented as an element in the xml stream
    ''' </summary>
  AsElement
    ''' <summary>
    ''' Indicates that the xml stream shall include a reference to the item or data as an attribute of the references owner
    ''' </summary>
  AsAttribute
  AsValue
    ''' <summary>
    ''' The names some parts use for AsAttribute and AsElement.
    ''' </summary>
  Attribute = AsAttribute
  Element = AsElement
  InnerText
    ''' <summary>
    ''' The names the SmartSense parts use for AsElement and AsAttribute.
    ''' </summary>
  Value = AsElement
  Content = AsElement
  XmlAttributeMember = AsAttribute
  XmlAttribute = AsAttribute
  ElementValue = AsElement
  AsNodeElement = AsElement
  Node = AsElement
  FullXml = AsElement
  Always = AsElement
End Enum
#End Region

End Namespace
