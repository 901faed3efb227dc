' Reads a Component's properties from an XML node after loading externally supplied XML attributes
' into a resolver that is shared through the Tree. OnBeginRead calls SetupXmlAttributes, which
' creates the provider named by an ObjectAttributeProviderAttribute on the reader's own class. It
' registers that provider's type-level and property-level attributes with XmlAttributeResolver.
' InternalReadFromXmlNode then finds the component's own element if needed and reads each
' browsable and visible property through ObjectPropertyXmlHelper. After that it calls a
' virtual-properties hook, which is empty here. Because the resolver is registered with the Tree,
' readers that fetch it from the same Tree work with the same registered attributes.
Option Strict On
Option Explicit On
Imports Braretix.Shared.Properties
Imports Braretix.Shared.ObjectRead.Xml

Namespace Properties

  Public Class ComponentXmlReader
    Inherits GenericXmlReader(Of Component)

    ''' <summary>
    ''' Cached resolver; once set, it is kept for the lifetime of this reader even if Tree changes
    ''' later.
    ''' </summary>
    Private m_XmlAttributeResolver As XmlAttributeResolver
    ''' <summary>
    ''' On first access it takes the resolver the Tree already holds, or creates one and registers
    ''' it so later readers and writers on that Tree reuse it; with no Tree it creates a private
    ''' resolver.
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
      ' Only the first ObjectAttributeProviderAttribute on the reader's runtime class is used, and
      ' inherited ones count. A missing attribute or one without a provider yields Nothing, and
      ' SetupXmlAttributes then registers nothing.
      Dim attributedescriptor As ObjectAttributeProviderAttribute = DirectCast(Me.GetType().GetCustomAttributes(GetType(ObjectAttributeProviderAttribute), True).FirstOrDefault(), ObjectAttributeProviderAttribute)
      If Not attributedescriptor Is Nothing AndAlso attributedescriptor.HasProvider Then
        If attributedescriptor.HasProviderContext Then
          ' ProviderContext is passed as the single constructor argument, so the provider type
          ' needs a matching constructor, and DirectCast throws if it does not implement
          ' IObjectPropertyContainerAttributeProvider.
          Return DirectCast(Activator.CreateInstance(attributedescriptor.ProviderType, attributedescriptor.ProviderContext), IObjectPropertyContainerAttributeProvider)
        Else
          Return DirectCast(Activator.CreateInstance(attributedescriptor.ProviderType), IObjectPropertyContainerAttributeProvider)
        End If
      End If
      Return Nothing
    End Function

    Private Sub SetupXmlAttributes()
      Dim reader As IObjectPropertyContainerAttributeProvider = GetXmlAttributeProvider()
      If Not reader Is Nothing Then
        ' Attributes are keyed by the runtime type of ObjectToRead, so ObjectToRead must already
        ' be set when OnBeginRead runs.
        Dim type As Type = ObjectToRead.GetType()
        If Not reader.CanProvide(type) Then
          ' Fails before anything is registered, so a mismatched provider leaves the resolver
          ' untouched.
          Throw New InvalidOperationException(String.Format("{0} cannot provide xml attributes for objects of type {1}.", reader.GetType.FullName, type.FullName))
        End If
        Dim attributes As DynamicAttributeCollection = reader.ProvideTypeAttributes(type)
        XmlAttributeResolver.TypeExternalAttributes.AddAttributes(type, attributes, False)
        Dim ContainerProperties As DynamicAttributesDictionary(Of ObjectProperty) = reader.ProvidePropertiesAttributes(ObjectToRead)
        For Each item As KeyValuePair(Of ObjectProperty, DynamicAttributeCollection) In ContainerProperties
          ' When the hook returns False, XmlVisibleAttribute entries are stripped from that
          ' property's provided attributes, so the provider cannot hide it from reading; the base
          ' hook keeps them all.
          If Not ShouldPropertyConsiderXmlVisibleAttribute(item.Key) Then
            XmlAttributeResolver.PropertyExternalAttributes.AddAttributes(item.Key, item.Value.Where(Function(a) Not TypeOf (a) Is XmlVisibleAttribute), False)
          Else
            XmlAttributeResolver.PropertyExternalAttributes.AddAttributes(item.Key, item.Value, False)
          End If
        Next
      End If
    End Sub

    ''' <summary>
    ''' Subclasses override this per property to ignore provider-supplied XmlVisibleAttribute.
    ''' </summary>
    Protected Overridable Function ShouldPropertyConsiderXmlVisibleAttribute(prop As ObjectProperty) As Boolean
      Return True
    End Function

    Protected Overrides Sub OnBeginRead()
      MyBase.OnBeginRead()
      ' Runs after the base setup and before any InternalReadFromXmlNode call, so visibility and
      ' element names already include provider attributes when properties are read.
      SetupXmlAttributes()
    End Sub

    Protected Overrides Sub InternalReadFromXmlNode(node As System.Xml.XmlNode, inContainerNode As Boolean)
      ' When the node is the container, the component's own element is looked up beneath it;
      ' otherwise the node itself holds the properties.
      Dim xmlNode As System.Xml.XmlNode = If(inContainerNode, GetRootXmlElementNode(node), node)
      ReadPropertiesFromXmlNode(xmlNode)
      ReadVirtualPropertiesFromXmlNode(xmlNode)
    End Sub

    Protected Overridable Sub ReadPropertiesFromXmlNode(node As System.Xml.XmlNode)
      For Each prop As ObjectProperty In ObjectToRead.Properties
        ReadPropertyFromXmlNode(prop, node)
      Next
    End Sub

    Protected Overridable Sub ReadPropertyFromXmlNode(prop As ObjectProperty, node As System.Xml.XmlNode)
      If ShouldReadPropertyFromXml(prop) Then
        Properties.ObjectPropertyXmlHelper.ReadFromXmlNode(prop, node, False, ReaderResolver)
      End If
    End Sub

    ''' <summary>
    ''' A property is read only if the resolver reports it both browsable and visible.
    ''' </summary>
    Protected Overridable Function ShouldReadPropertyFromXml(prop As ObjectProperty) As Boolean
      Return XmlAttributeResolver.IsPropertyBrowsable(prop) AndAlso XmlAttributeResolver.IsPropertyVisible(prop)
    End Function

    Protected Overridable Sub ReadVirtualPropertiesFromXmlNode(node As System.Xml.XmlNode)
    End Sub

    Protected Overridable Function GetRootXmlElementNode(node As System.Xml.XmlNode) As System.Xml.XmlNode
      ' The element name comes from an XmlElementNameAttribute on the object's type, including one
      ' registered by a provider. Without it the name is "Root". The name is used as a relative
      ' XPath, so a Name of "Motor" selects the first child element <Motor>.
      Dim rootNodeNameAttribute As XmlElementNameAttribute = XmlAttributeResolver.GetTypeAttribute(Of XmlElementNameAttribute)(ObjectToRead.GetType)
      If Not rootNodeNameAttribute Is Nothing Then
        Return node.SelectSingleNode(rootNodeNameAttribute.Name)
      Else
        Return node.SelectSingleNode("Root")
      End If
    End Function

  End Class

End Namespace
