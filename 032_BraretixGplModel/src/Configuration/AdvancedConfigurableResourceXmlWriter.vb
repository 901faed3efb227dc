' Writes an AdvancedConfigurableResource to XML, mirroring the matching reader. OnBeginWrite
' merges the attributes of an optional provider, declared on the writer class, into an
' XmlAttributeResolver shared through the Tree's services. InternalWriteToXmlNode can first append
' a container element named after the resource. It then writes the format, the classic properties
' and the virtual properties between the BeginWriteToXmlNode and EndWriteToXmlNode hooks, and
' returns the node written into.
Option Strict On
Option Explicit On

Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml


Namespace Configuration
    ''' <summary>
    ''' Describes an xml writer specific for objects implementing <see cref="AdvancedConfigurableResource"/>
    ''' </summary>
    Public Class AdvancedConfigurableResourceXmlWriter
        Inherits GenericXmlWriter(Of AdvancedConfigurableResource)

#Region "xml element names definition"

        ''' <summary>
        ''' Public so that other code can find the General/Format value the writer produces.
        ''' </summary>
        Public Const GeneralElementName As String = "General"
        Public Const FormatElementName As String = "Format"

#End Region

#Region "XML Attquired Attribute"

        ''' <summary>
        ''' Filled lazily by the XmlAttributeResolver property.
        ''' </summary>
        Private m_XmlAttributeResolver As XmlAttributeResolver

        Public ReadOnly Property XmlAttributeResolver() As XmlAttributeResolver
            Get
                ' Shares the resolver through the Tree's services in the same way as the reader,
                ' so attributes registered by one side are seen by the other on the same Tree.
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
            ' Looked up on the writer's runtime type, with inheritance; no attribute means no
            ' provider.
            Dim xmlProviderAttribute As ObjectAttributeProviderAttribute = CType(Me.GetType().GetCustomAttributes(GetType(Braretix.Shared.Properties.ObjectAttributeProviderAttribute), True).FirstOrDefault(), ObjectAttributeProviderAttribute)

            Dim provider As IObjectPropertyContainerAttributeProvider
            If xmlProviderAttribute IsNot Nothing AndAlso xmlProviderAttribute.HasProvider Then
                If xmlProviderAttribute.HasProviderContext Then
                    provider = CType(Activator.CreateInstance(xmlProviderAttribute.ProviderType, xmlProviderAttribute.ProviderContext), IObjectPropertyContainerAttributeProvider)
                Else
                    provider = CType(Activator.CreateInstance(xmlProviderAttribute.ProviderType), IObjectPropertyContainerAttributeProvider)
                End If
            Else
                provider = Nothing
            End If
            Return provider
        End Function

        Private Sub SetupXmlAttributes()
            Dim provider As IObjectPropertyContainerAttributeProvider = GetXmlAttributeProvider()
            If provider IsNot Nothing Then
                Dim objectType As Type = ObjectToWrite.GetType()

                ' A provider that cannot handle the resource's runtime type aborts the write
                ' before anything is written.
                If Not provider.CanProvide(objectType) Then
                    Throw New InvalidOperationException(String.Format("{0} cannot provide xml attributes for objects of type {1}.", provider.GetType().FullName, objectType.FullName))
                End If

                Dim typeAttributes As DynamicAttributeCollection = provider.ProvideTypeAttributes(objectType)
                XmlAttributeResolver.TypeExternalAttributes.AddAttributes(objectType, typeAttributes, False)

                Dim propertiesAttributes As DynamicAttributesDictionary(Of ObjectProperty) = provider.ProvidePropertiesAttributes(ObjectToWrite)
                ' Unlike the reader, every provider attribute is registered without filtering,
                ' XmlVisibleAttribute included.
                For Each kvp As KeyValuePair(Of ObjectProperty, Braretix.Shared.Properties.DynamicAttributeCollection) In propertiesAttributes
                    XmlAttributeResolver.PropertyExternalAttributes.AddAttributes(kvp.Key, kvp.Value, False)
                Next
            End If
        End Sub

#End Region

        Protected Overrides Sub OnBeginWrite()
            MyBase.OnBeginWrite()

            ' Registration happens after the base begin-write handling, so
            ' ShouldWritePropertyToXml sees the merged attributes.
            SetupXmlAttributes()
        End Sub

        Protected Overrides Function InternalWriteToXmlNode(node As System.Xml.XmlNode, createContainerNode As Boolean) As System.Xml.XmlNode
            Dim rootNode As System.Xml.XmlNode
            ' When True, a new child element is appended and everything goes into it; otherwise
            ' the given node itself receives the content.
            If createContainerNode Then
                rootNode = WriteRootXmlElementNode(node)
            Else
                rootNode = node
            End If

            ' Begin and End bracket the three writes, and End runs in Finally, so a derived
            ' writer's closing step still happens when a write throws.
            BeginWriteToXmlNode(rootNode)
            Try
                WriteFormatToXmlNode(rootNode)
                WritePropertiesToXmlNode(rootNode)
                WriteVirtualPropertiesToXmlNode(rootNode)
            Finally
                EndWriteToXmlNode(rootNode)
            End Try

            Return rootNode
        End Function

        ''' <summary>
        ''' Empty here; a derived class can use the pair to wrap its own content around the base
        ''' content.
        ''' </summary>
        Protected Overridable Sub BeginWriteToXmlNode(rootNode As System.Xml.XmlNode)
            ' IMPORTANT for derived classes: must also be overriden to support
            ' continuous chain XML encapsulation for derived classes.
        End Sub

        Protected Overridable Sub EndWriteToXmlNode(rootNode As System.Xml.XmlNode)
            ' IMPORTANT for derived classes: must also be overriden to support
            ' continuous chain XML encapsulation for derived classes.
        End Sub

        Private Sub WriteFormatToXmlNode(node As System.Xml.XmlNode)
            ' With no format, nothing is written, and the reader then clears the format on load.
            If ObjectToWrite.ResourceFormat IsNot Nothing Then
                Dim formatType As String = ObjectToWrite.ResourceFormat.GetType().FullName()
                Dim formatString As String = ObjectToWrite.ResourceFormat.GetTextToSerialize()

                ' The value is the format's full type name, a '|' and its serialized text, for
                ' example "My.Format|abc"; the reader splits it at the first '|'.
                XmlTools.WriteElementValueFromPath(node, GeneralElementName & "\" & FormatElementName, formatType & "|" & formatString)
            End If
        End Sub

#Region "Classic properties handling"

        Protected Overridable Sub WritePropertiesToXmlNode(node As System.Xml.XmlNode)
            For Each prop As ObjectProperty In ObjectToWrite.Properties
                WritePropertyToXmlNode(prop, node)
            Next
        End Sub

        Protected Overridable Sub WritePropertyToXmlNode(prop As ObjectProperty, node As System.Xml.XmlNode)
            If ShouldWritePropertyToXml(prop) Then
                ' The third argument is a callback that does nothing here; WriterResolver is
                ' passed on for writing the value.
                ObjectPropertyXmlHelper.WriteToXmlNode(prop, node, Sub(a, b, c) Return, WriterResolver)
            End If
        End Sub

        Protected Overridable Function ShouldWritePropertyToXml(prop As ObjectProperty) As Boolean
            ' The same browsable-and-visible test the reader uses for deciding which properties to
            ' read.
            Return XmlAttributeResolver.IsPropertyBrowsable(prop) AndAlso XmlAttributeResolver.IsPropertyVisible(prop)
        End Function

#End Region

        Protected Overridable Sub WriteVirtualPropertiesToXmlNode(node As System.Xml.XmlNode)
            ' Do nothing here. To be overriden by implementors.
        End Sub

        Protected Overridable Function WriteRootXmlElementNode(node As System.Xml.XmlNode) As System.Xml.XmlNode
            ' The container element is named by the resource's GetDeviceResourceName.
            Return XmlTools.AppendElement(node, ObjectToWrite.GetDeviceResourceName())
        End Function

    End Class

End Namespace
