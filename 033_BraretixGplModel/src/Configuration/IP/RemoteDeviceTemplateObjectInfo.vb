' Holds one template object entry, identified by an index, with its object XML and optional trend
' log XML. SaveToNode writes the entry under a parent node as a BacnetObject element with an index
' attribute. ReadFromXmlNode parses such an element back and checks that the index is an integer
' from 0 to 999.
Imports System.Xml
Imports Braretix.Shared.Xml

Namespace Configuration.IP
    Public Class RemoteDeviceTemplateObjectInfo
        Inherits TemplateInfo

        Public Const ObjectInfoNodeName As String = "BacnetObject"

        Public ReadOnly Property Index As Integer
        Public ReadOnly Property ObjectData As String
        Public ReadOnly Property TrendLogData As String

        Public Sub New(ByVal index As Integer, ByVal data As String)
            Me.New(index, data, Nothing)
        End Sub

        Public Sub New(ByVal index As Integer, ByVal data As String, ByVal trendLogData As String)
            Me.Index = index
            Me.ObjectData = data
            Me.TrendLogData = trendLogData
        End Sub

        Public Sub SaveToNode(ByVal objectsNode As XmlNode)
            ' If an element with the same index already exists, nothing is written, so the
            ' existing content is kept and is not updated.
            Dim objectNode As XmlNode = objectsNode.SelectSingleNode(String.Format("{0}[@index=""{1}""]", ObjectInfoNodeName, Index))
            If objectNode Is Nothing Then
                objectNode = XmlTools.AppendElement(objectsNode, ObjectInfoNodeName)
                XmlTools.SetAttributeValue("index", objectNode, Index)

                Dim objectDataNode As XmlElement = XmlTools.CreateXmlElementFromPath(objectNode, "ObjectData")
                ' InnerXml parses the string as XML markup, so ObjectData must be a well-formed
                ' fragment.
                objectDataNode.InnerXml = ObjectData

                ' The TrendLogData child is written only when there is trend log text, and
                ' ReadFromXmlNode then leaves that value Nothing.
                If Not String.IsNullOrEmpty(TrendLogData) Then
                    Dim trendLogDataNode As XmlElement = XmlTools.CreateXmlElementFromPath(objectNode, "TrendLogData")
                    trendLogDataNode.InnerXml = TrendLogData
                End If
            End If
        End Sub

        Public Shared Function ReadFromXmlNode(ByVal node As XmlNode) As RemoteDeviceTemplateObjectInfo
            Dim indexStr As String = XmlTools.GetAttributeValue("index", node, String.Empty)
            Dim objectDataNode As XmlNode = node.SelectSingleNode("ObjectData")
            Dim trendLogDataNode As XmlNode = node.SelectSingleNode("TrendLogData")

            Dim parsedIndex As Integer
            ' A missing index attribute yields an empty string, which fails parsing just like
            ' "abc". A parsed index must lie in the range 0 to 999, so "1000" and "-1" are
            ' rejected.
            If Not Integer.TryParse(indexStr, parsedIndex) Then
                Throw New Exception(String.Format("Index '{0}' is not valid.", indexStr))
            End If
            If parsedIndex > 999 Or parsedIndex < 0 Then
                Throw New Exception(String.Format("Index '{0}' must be in range '0:{1}'.", indexStr, 999))
            End If

            ' An ObjectData child is expected in every case, while TrendLogData is optional.
            If trendLogDataNode IsNot Nothing Then
                Return New RemoteDeviceTemplateObjectInfo(parsedIndex, objectDataNode.InnerXml, trendLogDataNode.InnerXml)
            Else
                Return New RemoteDeviceTemplateObjectInfo(parsedIndex, objectDataNode.InnerXml)
            End If

        End Function

    End Class
End Namespace
