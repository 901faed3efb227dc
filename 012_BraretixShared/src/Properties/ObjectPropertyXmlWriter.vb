' Writes one ObjectProperty into XML, mirroring the property reader. GetNodeForWriting creates the
' target for the property's XmlRepresentationAttribute: an XML attribute, the parent node itself,
' or a new element, possibly nested under a path. For element targets, each of the property's
' attributes is passed to a callback together with the new element. The value is then written as a
' nested container, as child properties, as a list of typed elements, or as a string.
' GetStringValueForXml applies conversion attributes, enum representation and numeric precision.
' The public WriteToXmlNode lets callers supply their own attribute callback; the base-class path
' uses OnDefaultWriteXmlAttributes.
Option Strict On
Option Explicit On
Imports Braretix.Shared.Properties
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Xml

Namespace Properties

  Public Class ObjectPropertyXmlWriter
    Inherits GenericXmlWriter(Of ObjectProperty)

    Private m_XmlAttributeResolver As XmlAttributeResolver
    ''' <summary>
    ''' Lazily shared with the Tree like the other readers and writers, so names, paths and
    ''' visibility come from the same attribute registrations.
    ''' </summary>
    Public ReadOnly Property XmlAttributeResolver As XmlAttributeResolver
      Get
        If m_XmlAttributeResolver Is Nothing Then
          If Tree IsNot Nothing Then
            m_XmlAttributeResolver = Tree.GetService(Of XmlAttributeResolver)()
            If m_XmlAttributeResolver Is Nothing Then
              m_XmlAttributeResolver = New XmlAttributeResolver
              Tree.RegisterService(m_XmlAttributeResolver)
            End If
          Else
            m_XmlAttributeResolver = New XmlAttributeResolver
          End If
        End If
        Return m_XmlAttributeResolver
      End Get
    End Property

    ''' <summary>
    ''' Entry point for callers choosing their own attribute callback, such as the component
    ''' writer's no-op. The result is captured through a closure because InvokeWrite takes a Sub.
    ''' </summary>
    Public Function WriteToXmlNode(node As System.Xml.XmlNode, customAttributesWriterCallback As Action(Of ObjectProperty, Attribute, System.Xml.XmlNode)) As System.Xml.XmlNode
      If ObjectToWrite Is Nothing Then Throw New InvalidOperationException("Missing object to write from.")
      Dim result As System.Xml.XmlNode = Nothing
      InvokeWrite(Sub() result = InternalWriteToXmlNode(node, customAttributesWriterCallback))
      Return result
    End Function

    Protected Overloads Overrides Function InternalWriteToXmlNode(node As System.Xml.XmlNode, createContainerNode As Boolean) As System.Xml.XmlNode
      ' The container flag is ignored because a property always creates or selects its own node;
      ' the default callback writes IXmlWritableAttribute attributes.
      Return InternalWriteToXmlNode(node, AddressOf OnDefaultWriteXmlAttributes)
    End Function

    Protected Overloads Overridable Function InternalWriteToXmlNode(node As System.Xml.XmlNode, customAttributesWriterCallback As Action(Of ObjectProperty, Attribute, System.Xml.XmlNode)) As System.Xml.XmlNode
      Dim xmlNode As System.Xml.XmlNode = GetNodeForWriting(node, customAttributesWriterCallback)
      ' Branch order matches the reader: container value first, then child properties, then lists,
      ' then scalar text.
      If TypeOf ObjectToWrite.Value Is IObjectPropertyContainer Then
        Properties.ObjectXmlHelper.WriteToXmlNode(ObjectToWrite.Value, xmlNode, False, WriterResolver)
      ElseIf ObjectToWrite.HasChildren Then
        WriteChildProperties(xmlNode, customAttributesWriterCallback)
      ElseIf TypeOf ObjectToWrite.Value Is IList Then
        WriteCollection(xmlNode, customAttributesWriterCallback)
      Else
        ' Setting InnerText would replace existing children. A node that already has content, such
        ' as a shared parent under AsValue, keeps it and gets no value text.
        If Not xmlNode.HasChildNodes Then
          xmlNode.InnerText = GetStringValueForXml()
        End If
      End If
      Return xmlNode
    End Function

    Private Function GetNodeForWriting(node As System.Xml.XmlNode, customAttributesWriterCallback As Action(Of ObjectProperty, Attribute, System.Xml.XmlNode)) As System.Xml.XmlNode
      Dim representationAttribute As XmlRepresentationAttribute = XmlAttributeResolver.GetPropertyAttribute(Of XmlRepresentationAttribute)(ObjectToWrite)
      If Not representationAttribute Is Nothing Then
        If representationAttribute.Representation = XmlRepresentation.AsAttribute Then
          Return CreateAttributeNodeForWriting(node)
        ElseIf representationAttribute.Representation = XmlRepresentation.AsValue Then
          Return CreateValueNodeForWriting(node)
        ElseIf representationAttribute.Representation = XmlRepresentation.AsElement Then
          Return CreateElementNodeForWriting(node, customAttributesWriterCallback)
        Else
          Return Nothing
        End If
      Else
        Return CreateElementNodeForWriting(node, customAttributesWriterCallback)
      End If
    End Function

    Private Function CreateAttributeNodeForWriting(node As System.Xml.XmlNode) As System.Xml.XmlNode
      Dim xmlElement As XmlElementPathAttribute = XmlAttributeResolver.GetPropertyAttribute(Of XmlElementPathAttribute)(ObjectToWrite)
      If Not xmlElement Is Nothing Then
        ' With an XmlElementPathAttribute, the attribute goes on the node that
        ' XmlTools.CreateXmlElementFromPath returns for that path, not on the given node.
        node = XmlTools.CreateXmlElementFromPath(node, xmlElement.Path)
      End If
      Dim xmlAttributeName As String = XmlAttributeResolver.GetXmlPropertyName(ObjectToWrite)
      xmlAttributeName = XmlTools.NormalizeAttributeName(xmlAttributeName)
      ' XmlAttributeCollection.Append replaces any existing attribute with the same name, so
      ' writing twice does not duplicate it.
      Dim att As System.Xml.XmlAttribute = node.OwnerDocument.CreateAttribute(xmlAttributeName)
      node.Attributes.Append(att)
      Return att
    End Function

    Private Function CreateValueNodeForWriting(node As System.Xml.XmlNode) As System.Xml.XmlNode
      Return node
    End Function

    Private Function GetElementNameForWriting() As String
      ' The resolver's path and name are joined with a backslash. Path "Drive\Limits" and name
      ' "MaxSpeed" give "Drive\Limits\MaxSpeed"; an empty path gives just "MaxSpeed".
      Dim path As String = XmlAttributeResolver.GetXmlPropertyPath(ObjectToWrite)
      Dim name As String = XmlAttributeResolver.GetXmlPropertyName(ObjectToWrite)
      If String.IsNullOrEmpty(path) Then
        Return name
      Else
        Return path & "\" & name
      End If
    End Function

    Private Function CreateElementNodeForWriting(node As System.Xml.XmlNode, customAttributesWriterCallback As Action(Of ObjectProperty, Attribute, System.Xml.XmlNode)) As System.Xml.XmlNode
      ' Create element to write to
      Dim xmlNode As System.Xml.XmlNode = XmlTools.CreateXmlElementFromPath(node, GetElementNameForWriting())
      ' Write custom Attributes (Xml Attributes)
      If Not customAttributesWriterCallback Is Nothing Then
        ' Every attribute of the property is offered to the callback with the new element; the
        ' callback decides what to write. Attribute and value representations never reach this
        ' loop.
        For Each att As Attribute In ObjectToWrite.Attributes
          customAttributesWriterCallback.Invoke(ObjectToWrite, att, xmlNode)
        Next
      End If
      ' Return Node so that it can be filled.
      Return xmlNode
    End Function

    Private Sub WriteChildProperties(node As System.Xml.XmlNode, customAttributesWriterCallback As Action(Of ObjectProperty, Attribute, System.Xml.XmlNode))
      For Each child As ObjectProperty In ObjectToWrite.Properties
        If XmlAttributeResolver.IsPropertyBrowsable(child) AndAlso XmlAttributeResolver.IsPropertyVisible(child) Then
          ' The same callback is passed down, so custom attribute writing applies to every nested
          ' child property.
          Properties.ObjectPropertyXmlHelper.WriteToXmlNode(child, node, customAttributesWriterCallback, WriterResolver)
        End If
      Next
    End Sub

    Private Sub WriteCollection(node As System.Xml.XmlNode, customAttributesWriterCallback As Action(Of ObjectProperty, Attribute, System.Xml.XmlNode))
      Dim collection As IList = CType(ObjectToWrite.Value, IList)
      ' Elements are written in list order, which is the order the reader adds them back.
      For Each element As Object In collection
        WriteCollectionElement(node, customAttributesWriterCallback, element)
      Next
    End Sub

    Private Sub WriteCollectionElement(node As System.Xml.XmlNode, customAttributesWriterCallback As Action(Of ObjectProperty, Attribute, System.Xml.XmlNode), element As Object)
      ' XmlTypeNameResolver creates the element that records the object's type, the counterpart of
      ' CreateObjectFromElement used when reading.
      Dim xmlNode As System.Xml.XmlNode = XmlTypeNameResolver.CreateElementForObject(node, element)
      If TypeOf element Is IObjectPropertyContainer Then
        Properties.ObjectXmlHelper.WriteToXmlNode(element, xmlNode, False, WriterResolver)
      ElseIf TypeOf element Is IConvertible Then
        ' Invariant culture keeps numbers like 1.5 culture-independent, matching the reader's
        ' invariant parsing; a Nothing element produces an empty element.
        xmlNode.InnerText = Convert.ToString(element, System.Globalization.CultureInfo.InvariantCulture)
      ElseIf Not element Is Nothing Then
        xmlNode.InnerText = element.ToString()
      End If
    End Sub

    Private Sub OnDefaultWriteXmlAttributes(prop As ObjectProperty, attr As [Attribute], node As System.Xml.XmlNode)
      ' Attributes that do not implement IXmlWritableAttribute are skipped silently.
      If TypeOf attr Is IXmlWritableAttribute Then
        DirectCast(attr, IXmlWritableAttribute).WriteToXml(node)
      End If
    End Sub

    Protected Overridable Function GetStringValueForXml() As String
      Dim value As Object = ObjectToWrite.Value
      ' Conversion attributes are tried in order, and only the first whose CanConvert to String
      ' returns True is applied.
      Dim converters As IEnumerable(Of PropertyValueConversionAttribute) = ObjectToWrite.GetAttributes(GetType(PropertyValueConversionAttribute), True).OfType(Of PropertyValueConversionAttribute)()
      For Each converter As PropertyValueConversionAttribute In converters
        If converter.CanConvert(ObjectToWrite, value, GetType(String)) Then
          value = converter.Convert(ObjectToWrite, value, GetType(String))
          Exit For
        End If
      Next
      ' The enum test uses the declared ValueType, not the converted value. Without
      ' ValueRepresentation.AsString an enum whose underlying value is 2 is written as "2"; with
      ' it, the member name is written.
      If ObjectToWrite.ValueType.IsEnum Then
        Dim representation As ValueRepresentationAttribute = CType(ObjectToWrite.GetAttribute(GetType(ValueRepresentationAttribute)), ValueRepresentationAttribute)
        If representation IsNot Nothing AndAlso representation.Representation = ValueRepresentation.AsString Then
          Return value.ToString
        Else
          Return CStr(Convert.ToInt32(value))
        End If
      ElseIf value Is Nothing Then
        Return String.Empty
      ElseIf TypeOf value Is IConvertible Then
        Dim representation As ValueRepresentationAttribute = CType(ObjectToWrite.GetAttribute(GetType(ValueRepresentationAttribute)), ValueRepresentationAttribute)
        If representation IsNot Nothing AndAlso representation.Representation = ValueRepresentation.AsHex Then
          Return CStr(DirectCast(value, IConvertible).ToInt32(System.Globalization.CultureInfo.InvariantCulture))
        Else
          Dim NumericPrecision As NumericPrecisionAttribute = CType(ObjectToWrite.GetAttribute(GetType(NumericPrecisionAttribute)), NumericPrecisionAttribute)
          If Not NumericPrecision Is Nothing Then
            ' Zero decimals goes through ToInt32, which rounds doubles to the nearest even
            ' integer, so 2.5 becomes "2" and 3.7 becomes "4"; other counts write the full
            ' invariant string.
            If NumericPrecision.NumberOfDecimals = 0 Then
              Return CStr(DirectCast(value, IConvertible).ToInt32(System.Globalization.CultureInfo.InvariantCulture))
            Else
              Return DirectCast(value, IConvertible).ToString(System.Globalization.CultureInfo.InvariantCulture)
            End If
          Else
            Return DirectCast(value, IConvertible).ToString(System.Globalization.CultureInfo.InvariantCulture)
          End If
        End If
      Else
        ' Values that are not IConvertible fall back to their own ToString.
        Return value.ToString
      End If
    End Function

  End Class

End Namespace
