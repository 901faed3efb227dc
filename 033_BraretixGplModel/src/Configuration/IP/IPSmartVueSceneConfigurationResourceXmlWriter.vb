' Writes Smart Vue scene configuration resources to XML by reusing the generic IP resource writer.
' After the inherited virtual properties are written, the resource's scene manager serialises
' itself into the Configuration child of the same node.
#Region " Imports "

Imports System.Xml

Imports Braretix.Shared.Xml

#End Region

Namespace Configuration.IP

    Public Class IPSmartVueSceneConfigurationResourceXmlWriter
        Inherits IPResourceXmlWriter

        Public Overloads Property ObjectToWrite As IPSmartVueSceneConfigurationResource
            Get
                Return MyBase.ObjectToWrite
            End Get
            Set(value As IPSmartVueSceneConfigurationResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

#Region " Overriden methods "

        Public Overrides Function CanWrite(ByVal objectType As System.Type) As Boolean
            Return GetType(IPSmartVueSceneConfigurationResource).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub WriteVirtualPropertiesToXmlNode(ByVal node As XmlNode)
            MyBase.WriteVirtualPropertiesToXmlNode(node)
            ' The lookup runs after the base call, so a Configuration child written by the base
            ' call is found. SelectSingleNode returns Nothing when no such child exists.
            Dim configurationNode As XmlNode = node.SelectSingleNode("Configuration")
            ' The scene manager owns the layout of its own XML; this writer only chooses the
            ' parent node.
            ObjectToWrite.SceneManager.WriteToXmlNode(configurationNode)
        End Sub

#End Region

    End Class

End Namespace
