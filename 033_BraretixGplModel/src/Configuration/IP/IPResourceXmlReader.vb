' Reads an IPResource from XML, using the IP attribute provider and resolving type names against
' the executing assembly. After the base reader loads the virtual properties, the resource's
' Description is taken from the Configuration/Description element.
Imports System.Reflection
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml
Imports System.Xml
Imports Braretix.Gpl.Model.Properties

Namespace Configuration.IP

    <ObjectAttributeProvider(GetType(IPResourceXmlAttributeProvider))>
    Public Class IPResourceXmlReader
        Inherits AdvancedConfigurableResourceXmlReader

#Region "Public Properties"

        ''' <summary>
        ''' Gives a typed view of the base object; the cast in the getter fails if the base holds
        ''' something other than an IPResource.
        ''' </summary>
        Public Shadows Property ObjectToRead As IPResource
            Get
                Return CType(MyBase.ObjectToRead, IPResource)
            End Get
            Set(ByVal value As IPResource)
                MyBase.ObjectToRead = value
            End Set
        End Property


#End Region

#Region " Protected Properties "

        Protected Overrides ReadOnly Property DefaultXmlTypeNameResolver As XmlTypeNameResolver
            Get
                Return New XmlTypeNameResolver(Assembly.GetExecutingAssembly)
            End Get
        End Property

#End Region

        Public Overrides Function CanRead(objectType As System.Type) As Boolean
            Return GetType(IPResource).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub ReadVirtualPropertiesFromXmlNode(ByVal node As System.Xml.XmlNode)

            MyBase.ReadVirtualPropertiesFromXmlNode(node)

            Dim descriptionNode As XmlNode = node.SelectSingleNode("Configuration/Description")
            ' If the Description element is missing, the existing Description is left unchanged.
            If descriptionNode IsNot Nothing Then
                ObjectToRead.Description = descriptionNode.InnerText
            End If

        End Sub

    End Class

End Namespace
