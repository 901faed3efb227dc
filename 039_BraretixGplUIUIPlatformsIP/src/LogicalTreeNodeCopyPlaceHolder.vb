Imports Newtonsoft.Json
Imports Braretix.Shared.Serialization.Json
Imports Braretix.Gpl.Model.Configuration.IP

''' <summary>
''' This is a pseudo node that is used as a temporary container to achieve copy/paste of node or subtree of a logicalTree.
''' </summary>
<JsonObject(MemberSerialization:=MemberSerialization.OptIn)>
Public Class LogicalTreeNodeCopyPlaceHolder
    Public Sub New()
        m_Nodes = New List(Of ILogicalTreeNode)
    End Sub

    Private m_Nodes As List(Of ILogicalTreeNode)

    ''' <summary>
    ''' With OptIn serialization, only this property is written, under the name "subElement".
    ''' Each item is read with JsonAmbiguousTypeReader given ILogicalTreeNode, because the list
    ''' holds interface-typed nodes.
    ''' </summary>
    <JsonProperty(PropertyName:="subElement", ItemConverterType:=GetType(JsonAmbiguousTypeReader), ItemConverterParameters:={GetType(ILogicalTreeNode)})>
    Public ReadOnly Property Nodes() As List(Of ILogicalTreeNode)
        Get
            Return m_Nodes
        End Get
    End Property

    Public Function ToJson() As String
        Dim json As String = String.Empty
        Dim seserializer As New JsonSeserializer() With {.Formatting = Newtonsoft.Json.Formatting.Indented}
        seserializer.Serialize(Me, json)
        Return json
    End Function

    ''' <summary>
    ''' Nodes is read-only, so the JSON is read into a separate instance and its nodes are
    ''' copied over. Existing nodes are replaced. A deserialization failure throws before Clear,
    ''' leaving Nodes unchanged.
    ''' </summary>
    Public Sub FromJson(json As String)
        Dim deserializer As New JsonSeserializer()
        Dim placeHolder = deserializer.Deserialize(Of LogicalTreeNodeCopyPlaceHolder)(json)
        Nodes.Clear()
        Nodes.AddRange(placeHolder.Nodes)
    End Sub
End Class
