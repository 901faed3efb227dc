' Reads and writes one M-Bus device template stored as XML under an MbusTemplate root element.
' Load parses that root into an MBusDeviceTemplateInfo. Save reloads the file, empties the root
' and writes the info back into it.
Imports System.Xml

Namespace Model.Configuration.IP.MBus
    Public Class MBusDeviceTemplateFile
        Inherits TemplateXmlFile

        Protected Overrides ReadOnly Property TemplateRootNodeName As String
            Get
                Return "MbusTemplate"
            End Get
        End Property

        Public Sub New(templatePath As String)
            MyBase.New(templatePath)
        End Sub

        Public Overrides Function Load() As TemplateInfo
            Return New MBusDeviceTemplateInfo(LoadNode(Filename))
        End Function

        Public Overrides Sub Save(info As TemplateInfo)
            Dim templateInfo As MBusDeviceTemplateInfo = DirectCast(info, MBusDeviceTemplateInfo)
            Dim document As XmlDocument = LoadDocument(Filename)

            Dim templateRootNode As XmlNode = document.SelectSingleNode(TemplateRootNodeName)
            ' RemoveAll clears the root's attributes as well as its children, leaving SaveToNode
            ' an empty node.
            templateRootNode.RemoveAll()

            templateInfo.SaveToNode(templateRootNode)

            SaveDocument(document)
        End Sub
    End Class
End Namespace
