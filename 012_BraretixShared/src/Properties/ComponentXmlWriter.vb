' Writes a Component's properties into XML, mirroring the component reader. OnBeginWrite first
' registers provider-supplied type and property attributes with the resolver shared through the
' Tree. Unlike the reader, no XmlVisibleAttribute entries are filtered out. InternalWriteToXmlNode
' optionally appends the component's own element, then runs BeginWriteToXmlNode, the property
' writes, the virtual-properties hook and EndWriteToXmlNode in that order. Each browsable and
' visible property is written through ObjectPropertyXmlHelper with a callback that ignores every
' attribute.
Option Strict On
Option Explicit On
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml

Namespace Properties

  Public Class ComponentXmlWriter
    Inherits GenericXmlWriter(Of Component)

    ''' <summary>
    ''' Cached resolver; once set, it is kept for the lifetime of this writer even if Tree changes
    ''' later.
    ''' </summary>
    Private m_XmlAttributeResolver As XmlAttributeResolver
    ''' <summary>
    ''' On first access it reuses the Tree's resolver, or creates and registers one so other readers
    ''' and writers on that Tree see the same attributes; without a Tree the resolver stays private
    ''' to this writer.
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

    Private Function GetXmlAttributeProvider() As IObjectPropertyContainerAttributeProvider
      ' Only the first ObjectAttributeProviderAttribute on the writer's runtime class counts,
      ' inherited ones included; without one, or without a provider, no external attributes are
      ' added.
      Dim attributedescriptor As ObjectAttributeProviderAttribute = DirectCast(Me.GetType().GetCustomAttributes(GetType(ObjectAttributeProviderAttribute), True).FirstOrDefault(), ObjectAttributeProviderAttribute)
      If Not attributedescriptor Is Nothing AndAlso attributedescriptor.HasProvider Then
        If attributedescriptor.HasProviderContext Then
          ' ProviderContext becomes the only constructor argument; a provider type lacking that
          ' constructor or the interface makes this throw.
          Return DirectCast(Activator.CreateInstance(attributedescriptor.ProviderType, attributedescriptor.ProviderContext), IObjectPropertyContainerAttributeProvider)
        Else
          Return DirectCast(Activator.CreateInstance(attributedescriptor.ProviderType), IObjectPropertyContainerAttributeProvider)
        End If
      End If
      Return Nothing
    End Function

    Private Sub SetupXmlAttributes()
      Dim provider As IObjectPropertyContainerAttributeProvider = GetXmlAttributeProvider()
      If Not provider Is Nothing Then
        ' ObjectToWrite must be set before OnBeginWrite, since its runtime type keys the type
        ' attributes.
        Dim type As Type = ObjectToWrite.GetType()
        If Not provider.CanProvide(type) Then
          ' Thrown before any attribute is registered.
          Throw New InvalidOperationException(String.Format("{0} cannot provide xml attributes for objects of type {1}.", provider.GetType().FullName, type.FullName))
        End If
        Dim attributes As DynamicAttributeCollection = provider.ProvideTypeAttributes(type)
        XmlAttributeResolver.TypeExternalAttributes.AddAttributes(type, attributes, False)
        Dim ContainerProperties As DynamicAttributesDictionary(Of ObjectProperty) = provider.ProvidePropertiesAttributes(ObjectToWrite)
        For Each item As KeyValuePair(Of ObjectProperty, DynamicAttributeCollection) In ContainerProperties
          ' Every provided property attribute is registered, XmlVisibleAttribute included, so a
          ' provider can hide properties from writing.
          XmlAttributeResolver.PropertyExternalAttributes.AddAttributes(item.Key, item.Value, False)
        Next
      End If
    End Sub

    Protected Overrides Sub OnBeginWrite()
      MyBase.OnBeginWrite()
      ' Registration happens before InternalWriteToXmlNode, so the root element name and property
      ' visibility already reflect provider attributes.
      SetupXmlAttributes()
    End Sub

    Protected Overrides Function InternalWriteToXmlNode(node As System.Xml.XmlNode, createContainerNode As Boolean) As System.Xml.XmlNode
      ' With createContainerNode the component gets a new child element under the given node;
      ' otherwise its properties go directly into the given node.
      Dim xmlNode As System.Xml.XmlNode = If(createContainerNode, WriteRootXmlElementNode(node), node)
      BeginWriteToXmlNode(xmlNode)
      ' The Finally makes EndWriteToXmlNode run even when a property write throws; the exception
      ' still propagates and nothing is returned.
      Try
        WritePropertiesToXmlNode(xmlNode)
        WriteVirtualPropertiesToXmlNode(xmlNode)
      Finally
        EndWriteToXmlNode(xmlNode)
      End Try
      ' The returned node is the one holding the properties: the new container element, or the
      ' given node.
      Return xmlNode
    End Function

    Protected Overridable Sub BeginWriteToXmlNode(rootNode As System.Xml.XmlNode)
    End Sub

    Protected Overridable Sub EndWriteToXmlNode(rootNode As System.Xml.XmlNode)
    End Sub

    Protected Overridable Sub WritePropertiesToXmlNode(node As System.Xml.XmlNode)
      For Each prop As ObjectProperty In ObjectToWrite.Properties
        WritePropertyToXmlNode(prop, node)
      Next
    End Sub

    Protected Overridable Sub WritePropertyToXmlNode(prop As ObjectProperty, node As System.Xml.XmlNode)
      If ShouldWritePropertyToXml(prop) Then
        ' The empty callback receives each property attribute and writes nothing for it, so no
        ' custom XML attributes are emitted at this level.
        Properties.ObjectPropertyXmlHelper.WriteToXmlNode(prop, node, Sub(p As ObjectProperty, attr As Attribute, n As System.Xml.XmlNode)
                                                                      End Sub, WriterResolver)
      End If
    End Sub

    Protected Overridable Function ShouldWritePropertyToXml(prop As ObjectProperty) As Boolean
      ' Same filter as the reader: both browsable and visible, so what is written is what the
      ' reader will try to read.
      Return XmlAttributeResolver.IsPropertyBrowsable(prop) AndAlso XmlAttributeResolver.IsPropertyVisible(prop)
    End Function

    Protected Overridable Sub WriteVirtualPropertiesToXmlNode(node As System.Xml.XmlNode)
    End Sub

    Protected Overridable Function WriteRootXmlElementNode(parentNode As System.Xml.XmlNode) As System.Xml.XmlNode
      ' Uses the same naming rule as the reader's GetRootXmlElementNode. An
      ' XmlElementNameAttribute on the type gives the element name; otherwise it is "Root". That
      ' keeps written output findable when read back.
      Dim rootNodeNameAttribute As XmlElementNameAttribute = XmlAttributeResolver.GetTypeAttribute(Of XmlElementNameAttribute)(ObjectToWrite.GetType)
      If Not rootNodeNameAttribute Is Nothing Then
        Return XmlTools.AppendElement(parentNode, rootNodeNameAttribute.Name)
      Else
        Return XmlTools.AppendElement(parentNode, "Root")
      End If
    End Function

  End Class

End Namespace
