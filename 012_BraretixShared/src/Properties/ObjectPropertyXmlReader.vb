' Reads one ObjectProperty from XML in two steps. First it locates the node holding the property
' according to its XmlRepresentationAttribute: an XML attribute, the given node itself, or a child
' element, optionally below a path. Then it fills the property in one of four ways: a nested
' container through ObjectXmlHelper, child properties recursively, a list rebuilt from elements
' typed by XmlTypeNameResolver, or inner text converted to the value type. When no node is found
' the property keeps its current value. Scalar and list results are committed with Save.
Option Strict On
Option Explicit On
Imports Braretix.Shared.Properties
Imports Braretix.Shared.ObjectRead.Xml
Imports System.Globalization
Imports Braretix.Shared.Xml

Namespace Properties

  Public Class ObjectPropertyXmlReader
    Inherits GenericXmlReader(Of ObjectProperty)

    Private m_XmlAttributeResolver As XmlAttributeResolver
    ''' <summary>
    ''' Lazily shared with the Tree in the same way as the component reader and writer, so
    ''' attributes registered there apply to property lookups here.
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

    Protected Overrides Sub InternalReadFromXmlNode(node As System.Xml.XmlNode, inContainerNode As Boolean)
      ' Nothing here means the property's node is absent, so the value is left unchanged rather
      ' than reset.
      Dim xmlNode As System.Xml.XmlNode = GetNodeForReading(node)
      If Not xmlNode Is Nothing Then
        ' The checks run in a fixed order: a container value wins even if the property has
        ' children, and a list is handled only when there are no child properties.
        If TypeOf ObjectToRead.Value Is IObjectPropertyContainer Then
          Properties.ObjectXmlHelper.ReadFromXmlNode(ObjectToRead.Value, xmlNode, False, ReaderResolver)
        ElseIf ObjectToRead.HasChildren Then
          ReadChildProperties(xmlNode)
        ElseIf TypeOf ObjectToRead.Value Is IList Then
          ReadCollection(xmlNode)
        Else
          ' For an attribute node InnerText is the attribute's value; for an element it is all
          ' descendant text concatenated.
          SetStringValueFromXml(xmlNode.InnerText)
        End If
      End If
    End Sub

    Public Function GetNodeForReading(node As System.Xml.XmlNode) As System.Xml.XmlNode
      ' With no representation attribute a property is read as an element; an unrecognised
      ' representation returns Nothing, so nothing is read.
      Dim representationAttribute As XmlRepresentationAttribute = XmlAttributeResolver.GetPropertyAttribute(Of XmlRepresentationAttribute)(ObjectToRead)
      If Not representationAttribute Is Nothing Then
        If representationAttribute.Representation = XmlRepresentation.AsAttribute Then
          Return GetAttributeNodeForReading(node)
        ElseIf representationAttribute.Representation = XmlRepresentation.AsValue Then
          Return GetValueNodeForReading(node)
        ElseIf representationAttribute.Representation = XmlRepresentation.AsElement Then
          Return GetElementNodeForReading(node)
        Else
          Return Nothing
        End If
      Else
        Return GetElementNodeForReading(node)
      End If
    End Function

    Private Function GetValueNodeForReading(node As System.Xml.XmlNode) As System.Xml.XmlNode
      Return node
    End Function

    Private Function GetAttributeNodeForReading(node As System.Xml.XmlNode) As System.Xml.XmlNode
      Dim xmlElement As XmlElementPathAttribute = XmlAttributeResolver.GetPropertyAttribute(Of XmlElementPathAttribute)(ObjectToRead)
      If Not xmlElement Is Nothing Then
        ' Paths use backslashes, which become XPath slashes, so "Drive\Limits" selects
        ' Drive/Limits; a missing path element means the property is not read.
        node = node.SelectSingleNode(xmlElement.Path.Replace("\", "/"))
        If node Is Nothing Then Return Nothing
      End If
      ' The attribute name is the element name normalised by XmlTools.NormalizeAttributeName,
      ' prefixed with @ for XPath.
      Dim xmlAttributeName As String = XmlTools.NormalizeAttributeName(GetXmlElementName())
      Return node.SelectSingleNode("@" + xmlAttributeName)
    End Function

    Private Function GetElementNodeForReading(node As System.Xml.XmlNode) As System.Xml.XmlNode
      Dim xmlElement As XmlElementPathAttribute = XmlAttributeResolver.GetPropertyAttribute(Of XmlElementPathAttribute)(ObjectToRead)
      ' An owner type's DefaultXmlElementPathAttribute applies only to properties without their
      ' own XmlElementPathAttribute, and only if the property has an owner.
      If xmlElement Is Nothing AndAlso Not ObjectToRead.Owner Is Nothing Then
        Dim justPath As DefaultXmlElementPathAttribute = XmlAttributeResolver.GetTypeAttribute(Of DefaultXmlElementPathAttribute)(ObjectToRead.Owner.GetType)
        If Not justPath Is Nothing AndAlso Not String.IsNullOrEmpty(justPath.Path) Then
          node = node.SelectSingleNode(justPath.Path.Replace("\", "/"))
          If node Is Nothing Then Return Nothing
        End If
      End If
      ' A property carrying MergeInParentAttribute has no element of its own, so its content is
      ' read from the current node.
      If ObjectToRead.HasAttribute(Of MergeInParentAttribute)(True, True) Then
        Return node
      ElseIf Not xmlElement Is Nothing Then
        ' An explicit path is combined with the element name, so path "Drive\Limits" and name
        ' "MaxSpeed" select Drive/Limits/MaxSpeed.
        Return node.SelectSingleNode(xmlElement.Path.Replace("\", "/") & "/" + GetXmlElementName())
      Else
        Return node.SelectSingleNode(GetXmlElementName())
      End If
    End Function

    Private Sub ReadChildProperties(node As System.Xml.XmlNode)
      For Each child As ObjectProperty In ObjectToRead.Properties
        ' Children use the same browsable-and-visible filter as components.
        If XmlAttributeResolver.IsPropertyBrowsable(child) AndAlso XmlAttributeResolver.IsPropertyVisible(child) Then
          Properties.ObjectPropertyXmlHelper.ReadFromXmlNode(child, node, False, ReaderResolver)
        End If
      Next
    End Sub

    Private Sub ReadCollection(node As System.Xml.XmlNode)
      ' The list is cleared first, so stored items replace existing ones and an empty element
      ' leaves an empty list.
      DirectCast(ObjectToRead.Value, IList).Clear()
      ' ChildNodes includes every child node type; each is passed on, and only those for which
      ' CreateObjectFromElement succeeds are added.
      For Each elementNode As System.Xml.XmlNode In node.ChildNodes
        ReadCollectionElement(elementNode)
      Next
      ObjectToRead.Save()
    End Sub

    Private Sub ReadCollectionElement(elementNode As System.Xml.XmlNode)
      Dim element As Object = Nothing
      ' The element's type is taken from the XML element; containers then have their own
      ' properties read from that same element before being added in document order.
      If Properties.XmlTypeNameResolver.CreateObjectFromElement(elementNode, element) Then
        If TypeOf element Is IObjectPropertyContainer Then
          Properties.ObjectXmlHelper.ReadFromXmlNode(element, elementNode, ReaderResolver)
        End If
        DirectCast(ObjectToRead.Value, IList).Add(element)
      End If
    End Sub

    Protected Overridable Sub SetStringValueFromXml(value As String)
      If ObjectToRead.ValueType.IsEnum Then
        ' Enum.Parse is case-insensitive and accepts both member names and numeric strings, so
        ' either "Red" or "2" round-trips with the writer's enum output.
        ObjectToRead.FastSetValue([Enum].Parse(ObjectToRead.ValueType, value, True))
      ElseIf GetType(System.IConvertible).IsAssignableFrom(ObjectToRead.ValueType) Then
        ' Parsing uses the invariant culture, so "1.5" reads the same on any machine. Text that
        ' does not parse makes ChangeType throw.
        ObjectToRead.FastSetValue(System.Convert.ChangeType(value, ObjectToRead.ValueType, CultureInfo.InvariantCulture))
      Else
        ObjectToRead.FastSetValue(value)
      End If
      ' Save runs only after a successful conversion; a throw above leaves the property unsaved.
      ObjectToRead.Save()
    End Sub

    ''' <summary>
    ''' Used for both element and attribute lookups: XmlElementNameAttribute.Name if present,
    ''' otherwise the property's Name.
    ''' </summary>
    Public Function GetXmlElementName() As String
      Dim xmlElementNameAttribute As XmlElementNameAttribute = XmlAttributeResolver.GetPropertyAttribute(Of XmlElementNameAttribute)(ObjectToRead)
      If xmlElementNameAttribute Is Nothing Then
        Return ObjectToRead.Name
      Else
        Return xmlElementNameAttribute.Name
      End If
    End Function

  End Class

End Namespace
