' Reads an AdvancedConfigurableResource back from XML. OnBeginRead first asks an optional
' provider, declared by an attribute on the reader class, for extra type and property attributes
' and merges them into an XmlAttributeResolver, which is shared through the Tree's services when a
' Tree exists. InternalReadFromXmlNode then finds the element holding the resource and reads three
' parts in order: the port format stored as "type|text" under General/Format, the classic
' properties, and the virtual properties. The resolver state set up beforehand decides which
' classic properties are read and which element name marks the root. The whole read runs between
' BeginUpdate and EndUpdate on the resource.
Option Strict On
Option Explicit On

Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Shared.Runtime

Namespace Configuration
    ''' <summary>
    ''' Describes an xml reader specific for objects implementing <see cref="AdvancedConfigurableResource"/>.
    ''' </summary>
    Public Class AdvancedConfigurableResourceXmlReader
        Inherits GenericXmlReader(Of AdvancedConfigurableResource)

#Region "XML elements definitions"

        ''' <summary>
        ''' Combined with FormatElementName into the relative path General/Format, which is searched
        ''' under the resource element; the names are the same as the writer's constants.
        ''' </summary>
        Protected Const GeneralElementName As String = "General"
        Private Const FormatElementName As String = "Format"

#End Region

#Region "XML Attquired Attribute"

        ''' <summary>
        ''' Filled lazily by the XmlAttributeResolver property and kept for the reader's lifetime.
        ''' </summary>
        Private m_XmlAttributeResolver As XmlAttributeResolver

        Public ReadOnly Property XmlAttributeResolver() As XmlAttributeResolver
            Get
                ' With a Tree, the resolver comes from its service registry, and the first reader
                ' or writer to ask registers a new one, so all of them on that Tree add to and
                ' query the same attributes. Without a Tree, the reader gets a resolver of its
                ' own.
                If m_XmlAttributeResolver Is Nothing Then
                    Dim resolver As XmlAttributeResolver
                    If Tree IsNot Nothing Then
                        resolver = Tree.GetService(Of XmlAttributeResolver)()
                        If resolver Is Nothing Then
                            resolver = New XmlAttributeResolver()
                            Tree.RegisterService(resolver)
                        End If
                    Else
                        resolver = New XmlAttributeResolver()
                    End If
                    m_XmlAttributeResolver = resolver
                End If
                Return m_XmlAttributeResolver
            End Get
        End Property

        Private Function GetXmlAttributeProvider() As IObjectPropertyContainerAttributeProvider
            ' The attribute is looked up on the runtime type of the reader, with inheritance, so a
            ' derived reader class can declare the provider; FirstOrDefault gives Nothing when
            ' none is declared.
            Dim xmlProviderAttribute As ObjectAttributeProviderAttribute = CType(Me.GetType().GetCustomAttributes(GetType(Braretix.Shared.Properties.ObjectAttributeProviderAttribute), True).FirstOrDefault(), ObjectAttributeProviderAttribute)

            Dim provider As IObjectPropertyContainerAttributeProvider
            If xmlProviderAttribute IsNot Nothing AndAlso xmlProviderAttribute.HasProvider Then
                If xmlProviderAttribute.HasProviderContext Then
                    ' When the attribute carries a context, it is passed as the provider's single
                    ' constructor argument.
                    provider = CType(Activator.CreateInstance(xmlProviderAttribute.ProviderType, xmlProviderAttribute.ProviderContext), IObjectPropertyContainerAttributeProvider)
                Else
                    provider = CType(Activator.CreateInstance(xmlProviderAttribute.ProviderType), IObjectPropertyContainerAttributeProvider)
                End If
            Else
                ' No provider means no external attributes are registered, and the resolver
                ' answers only from what it already holds.
                provider = Nothing
            End If
            Return provider
        End Function

        Private Sub SetupXmlAttributes()
            Dim provider As IObjectPropertyContainerAttributeProvider = GetXmlAttributeProvider()
            If provider IsNot Nothing Then
                Dim objectType As Type = ObjectToRead.GetType()

                ' A provider that rejects the runtime type of the resource stops the read with
                ' InvalidOperationException before any XML is touched.
                If Not provider.CanProvide(objectType) Then
                    Throw New InvalidOperationException(String.Format("{0} cannot provide xml attributes for objects of type {1}.", provider.GetType().FullName, objectType.FullName))
                End If

                Dim typeAttributes As DynamicAttributeCollection = provider.ProvideTypeAttributes(objectType)
                XmlAttributeResolver.TypeExternalAttributes.AddAttributes(objectType, typeAttributes, False)

                Dim propertiesAttributes As DynamicAttributesDictionary(Of ObjectProperty) = provider.ProvidePropertiesAttributes(ObjectToRead)
                For Each kvp As KeyValuePair(Of ObjectProperty, DynamicAttributeCollection) In propertiesAttributes
                    Dim prop As ObjectProperty = kvp.Key
                    Dim attributes As IEnumerable(Of Attribute) = kvp.Value
                    ' A derived reader can return False for a property to drop the provider's
                    ' XmlVisibleAttribute for it, so the IsPropertyVisible test in
                    ' ShouldReadPropertyFromXml does not see that attribute from this provider.
                    If Not ShouldPropertyConsiderXmlVisibleAttribute(prop) Then
                        attributes = From a In kvp.Value Where Not GetType(Braretix.Shared.Properties.XmlVisibleAttribute).IsInstanceOfType(a)
                    End If
                    XmlAttributeResolver.PropertyExternalAttributes.AddAttributes(prop, attributes, False)
                Next
            End If
        End Sub

        ''' <summary>
        ''' The default keeps every provider-supplied XmlVisibleAttribute.
        ''' </summary>
        Protected Overridable Function ShouldPropertyConsiderXmlVisibleAttribute(prop As ObjectProperty) As Boolean
            Return True
        End Function

#End Region

        Protected Overrides Sub OnBeginRead()
            MyBase.OnBeginRead()

            ' Attribute registration runs after the base begin-read handling, so the resolver
            ' holds the external attributes that ShouldReadPropertyFromXml and
            ' GetRootXmlElementNode consult later.
            SetupXmlAttributes()
        End Sub

        Protected Overrides Sub InternalReadFromXmlNode(node As System.Xml.XmlNode, inContainerNode As Boolean)
            ' The Finally block makes EndUpdate run even when the read throws, for example the
            ' FormatException below, so the resource is never left in update mode.
            ObjectToRead.BeginUpdate()
            Try
                Dim n As System.Xml.XmlNode
                ' When True, the node given is the parent and the resource's own element must be
                ' found under it.
                If inContainerNode Then
                    ' The container node must hold the root element. If it does not, the read fails.
                    n = GetRootXmlElementNode(node)
                    If n Is Nothing Then
                        Throw New FormatException(String.Format("The container node '{0}' does not hold the root element for {1}.", node.Name, ObjectToRead.GetType().FullName))
                    End If
                Else
                    n = node
                End If

                ' Format comes first, then classic properties, then the virtual properties hook.
                ReadFormatFromXmlNode(n)
                ReadPropertiesFromXmlNode(n)
                ReadVirtualPropertiesFromXmlNode(n)
            Finally
                ObjectToRead.EndUpdate()
            End Try
        End Sub

        Private Sub ReadFormatFromXmlNode(node As System.Xml.XmlNode)
            Dim formatNode As System.Xml.XmlNode = node.SelectSingleNode(GeneralElementName & "/" & FormatElementName)
            If formatNode IsNot Nothing Then
                ' Only the first '|' splits the text, so the payload may contain further pipes:
                ' "A.B|x|y" gives type "A.B" and text "x|y".
                Dim idx As Integer = formatNode.InnerText.IndexOf("|")
                If idx <> -1 Then
                    Dim formatType As String = formatNode.InnerText.Substring(0, idx)
                    Dim formatString As String = formatNode.InnerText.Substring(idx + 1)

                    Try
                        Dim resolvedType As Type = Type.GetType(formatType)
                        ' The type must resolve and be a PortFormat; otherwise the
                        ' InvalidCastException goes to the Catch below like any other failure.
                        If resolvedType Is Nothing OrElse Not GetType(PortFormat).IsAssignableFrom(resolvedType) Then
                            Throw New InvalidCastException(String.Format("Type '{0}' is not a {1}.", formatType, GetType(PortFormat).FullName))
                        End If
                        Dim format As PortFormat = CType(Activator.CreateInstance(resolvedType), PortFormat)
                        format.SetSerializedText(formatString)
                        ObjectToRead.ResourceFormat = format
                    Catch ex As Exception
                        ObjectToRead.ResourceFormat = Nothing
                        ErrorManager.LogErrorBackgroundOnly(New FormatException(String.Format("Invalid format for resource '{0}': {{{1}}}", ObjectToRead.SummarizedObjectIdentification, formatType), ex))
                    End Try
                Else
                    ' A missing pipe or a missing element also clears the format, so a format from
                    ' earlier does not survive a reload.
                    ObjectToRead.ResourceFormat = Nothing
                End If
            Else
                ObjectToRead.ResourceFormat = Nothing
            End If
        End Sub

#Region "Classic properties parsing"

        Protected Overridable Sub ReadPropertiesFromXmlNode(node As System.Xml.XmlNode)
            For Each prop As ObjectProperty In ObjectToRead.Properties
                ReadPropertyFromXmlNode(prop, node)
            Next
        End Sub

        Protected Overridable Sub ReadPropertyFromXmlNode(prop As ObjectProperty, node As System.Xml.XmlNode)
            If ShouldReadPropertyFromXml(prop) Then
                ' ReaderResolver is passed on for the property's value to be read.
                ObjectPropertyXmlHelper.ReadFromXmlNode(prop, node, False, ReaderResolver)
            End If
        End Sub

        Protected Overridable Function ShouldReadPropertyFromXml(prop As ObjectProperty) As Boolean
            ' A property is read only if the resolver, external attributes included, reports it
            ' both browsable and visible.
            Return XmlAttributeResolver.IsPropertyBrowsable(prop) AndAlso XmlAttributeResolver.IsPropertyVisible(prop)
        End Function

#End Region

        ''' <summary>
        ''' Runs after the classic properties, so overrides see them already loaded.
        ''' </summary>
        Protected Overridable Sub ReadVirtualPropertiesFromXmlNode(node As System.Xml.XmlNode)
            ' Do nothing here. To be overriden by implementors.
        End Sub

        Protected Overridable Function GetRootXmlElementNode(node As System.Xml.XmlNode) As System.Xml.XmlNode
            ' The element name comes from an XmlElementNameAttribute known to the resolver for the
            ' resource's runtime type, provider-supplied ones included; without it, the child
            ' named "Root" is searched.
            Dim cvStorageAttribute As XmlElementNameAttribute = XmlAttributeResolver.GetTypeAttribute(Of XmlElementNameAttribute)(ObjectToRead.GetType())
            If cvStorageAttribute IsNot Nothing Then
                Return node.SelectSingleNode(cvStorageAttribute.Name)
            Else
                Return node.SelectSingleNode("Root")
            End If
        End Function

    End Class

End Namespace
