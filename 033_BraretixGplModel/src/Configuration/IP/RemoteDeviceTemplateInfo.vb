' Models a remote BACnet device template as a model name plus a list of object descriptions, with
' XML round-tripping. Reading takes the name attribute and the objects under an optional
' BacnetObjects element. Saving writes the name and appends a new BacnetObjects element that each
' object fills in. Validate adds a separate check that parsing does not make: the name must be
' present and at least one object must exist.
Imports Braretix.Shared.Xml

Namespace Configuration.IP

    Public Class RemoteDeviceTemplateObjectInfoCollection
        Inherits List(Of RemoteDeviceTemplateObjectInfo)

        ''' <summary>
        ''' The element name is shared by reading and saving, so both sides agree on the container
        ''' name.
        ''' </summary>
        Public Const ObjectsInfoNodeName As String = "BacnetObjects"

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Each BacnetObject child is read in document order. A container with no such children
        ''' gives an empty collection, not an error.
        ''' </summary>
        Public Shared Function ReadFromXmlNode(ByVal node As Xml.XmlNode) As RemoteDeviceTemplateObjectInfoCollection
            Dim result As RemoteDeviceTemplateObjectInfoCollection = New RemoteDeviceTemplateObjectInfoCollection

            ' SelectNodes matches direct children only, so BacnetObject elements nested deeper are
            ' ignored.
            For Each objectNode As Xml.XmlNode In node.SelectNodes("BacnetObject")
                Dim objectInfo As RemoteDeviceTemplateObjectInfo = RemoteDeviceTemplateObjectInfo.ReadFromXmlNode(objectNode)
                result.Add(objectInfo)
            Next

            Return result
        End Function

    End Class

    Public Class RemoteDeviceTemplateInfo
        Inherits TemplateInfo

        Private m_ModelName As String
        Private m_RemoteObjects As RemoteDeviceTemplateObjectInfoCollection

        Public Sub New(ByVal modelName As String)
            m_ModelName = modelName
            m_RemoteObjects = New RemoteDeviceTemplateObjectInfoCollection
        End Sub

        Public ReadOnly Property ModelName As String
            Get
                Return m_ModelName
            End Get
        End Property

        Public ReadOnly Property RemoteObjects As RemoteDeviceTemplateObjectInfoCollection
            Get
                Return m_RemoteObjects
            End Get
        End Property

        Public Shared Function ReadFromXmlNode(ByVal node As Xml.XmlNode) As RemoteDeviceTemplateInfo
            ' Uses String.Empty as the default when the attribute is missing, so a missing name
            ' and an empty name both hit the check below.
            Dim name As String = XmlTools.GetAttributeValue("name", node, String.Empty)

            If String.IsNullOrEmpty(name) Then
                Throw New Exception("No template name!")
            End If

            Dim importRegistry As RemoteDeviceTemplateInfo = New RemoteDeviceTemplateInfo(name)

            Dim objectsNode As Xml.XmlNode = node.SelectSingleNode(RemoteDeviceTemplateObjectInfoCollection.ObjectsInfoNodeName)
            ' The objects container is optional here. Without it the template loads with zero
            ' objects, and only Validate rejects that case.
            If objectsNode IsNot Nothing Then
                Dim objects As RemoteDeviceTemplateObjectInfoCollection = RemoteDeviceTemplateObjectInfoCollection.ReadFromXmlNode(objectsNode)
                importRegistry.RemoteObjects.AddRange(objects)
            End If

            Return importRegistry
        End Function

        ''' <summary>
        ''' Expects a node with no BacnetObjects child yet, because AppendElement always adds a new
        ''' container. RemoteDeviceTemplateFile.Save clears the root before calling this.
        ''' </summary>
        Public Sub SaveToNode(ByVal templateNode As Xml.XmlNode)
            XmlTools.SetAttributeValue("name", templateNode, m_ModelName)

            Dim objectsInfoNode As Xml.XmlNode = XmlTools.AppendElement(templateNode, RemoteDeviceTemplateObjectInfoCollection.ObjectsInfoNodeName)

            For Each objectInfo As RemoteDeviceTemplateObjectInfo In RemoteObjects
                objectInfo.SaveToNode(objectsInfoNode)
            Next

        End Sub

        ''' <summary>
        ''' Both checks throw plain Exceptions; the name check runs first, so a template missing
        ''' both reports the name problem.
        ''' </summary>
        Public Overrides Sub Validate()
            If String.IsNullOrEmpty(m_ModelName) Then
                Throw New Exception("No template name!")
            End If

            If RemoteObjects.Count = 0 Then
                Throw New Exception("Template contains no remote objects!")
            End If
        End Sub

    End Class

End Namespace
