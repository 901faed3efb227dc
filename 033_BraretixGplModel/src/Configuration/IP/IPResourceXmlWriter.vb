' Writes an IPResource to XML and is the counterpart of IPResourceXmlReader. After the base
' writer's virtual properties, it adds the resource type name, resource number and description
' under Configuration, resolving type names against the executing assembly.
Imports System.Reflection
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml
Imports System.Xml
Imports Braretix.Gpl.Model.Properties

Namespace Configuration.IP
    <ObjectAttributeProvider(GetType(IPResourceXmlAttributeProvider))>
    Public Class IPResourceXmlWriter
        Inherits AdvancedConfigurableResourceXmlWriter

#Region "Public Properties"

        Public Shadows Property ObjectToWrite As IPResource
            Get
                Return CType(MyBase.ObjectToWrite, IPResource)
            End Get
            Set(ByVal value As IPResource)
                MyBase.ObjectToWrite = value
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

        ''' <summary>
        ''' Accepts IPResource and any type derived from it.
        ''' </summary>
        Public Overrides Function CanWrite(objectType As System.Type) As Boolean
            Return GetType(IPResource).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub WriteVirtualPropertiesToXmlNode(ByVal node As System.Xml.XmlNode)

            MyBase.WriteVirtualPropertiesToXmlNode(node)
            XmlTools.WriteElementValueFromPath(node, "Configuration\ResourceType", ObjectToWrite.GetDeviceResourceName(), 0)
            ' The stored Index is zero-based while the written number is one-based, so Index 0 is
            ' written as "1".
            XmlTools.WriteElementValueFromPath(node, "Configuration\ResourceNumber", (ObjectToWrite.Index + 1).ToString(), 1)
            ' IPResourceXmlReader reads this element back into Description.
            XmlTools.WriteElementValueFromPath(node, "Configuration\Description", ObjectToWrite.Description)
        End Sub

    End Class
End Namespace
