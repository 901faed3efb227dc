' Binds a remote BACnet device template to a file on disk whose root element is
' RemoteDeviceTemplate. Load parses that root into a RemoteDeviceTemplateInfo. Save reloads the
' existing document, clears the root and writes the info back into it.
Namespace Configuration.IP
    Public Class RemoteDeviceTemplateFile
        Inherits TemplateXmlFile

        Protected Overrides ReadOnly Property TemplateRootNodeName As String
            Get
                Return "RemoteDeviceTemplate"
            End Get
        End Property

        Public Sub New(ByVal templatePath As String)
            MyBase.New(templatePath)
        End Sub

        Public Overrides Function Load() As TemplateInfo
            Return RemoteDeviceTemplateInfo.ReadFromXmlNode(LoadNode(Filename))
        End Function

        Public Overrides Sub Save(ByVal info As TemplateInfo)
            ' DirectCast throws InvalidCastException if any other TemplateInfo subtype is passed
            ' in.
            Dim registry As RemoteDeviceTemplateInfo = DirectCast(info, RemoteDeviceTemplateInfo)

            Dim document As Xml.XmlDocument = LoadDocument(Filename)
            Dim rootNode As Xml.XmlNode = document.SelectSingleNode(TemplateRootNodeName)
            ' RemoveAll drops both the children and the attributes of the root, so no stale
            ' objects or old name survive the rewrite.
            rootNode.RemoveAll()

            registry.SaveToNode(rootNode)

            SaveDocument(document)
        End Sub

    End Class

End Namespace
