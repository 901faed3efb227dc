' Holds the root of a logical tree of folders and BACnet object nodes and converts it to and from
' JSON text or streams. Loading deserializes a separate LogicalTree and moves its top-level nodes
' into this instance, so the object callers already hold is the one that ends up filled. During
' writing, each node's own serialization hook calls NotifyNodeSerializing, which lets listeners of
' NodeSerializing see each node as it is written.
Imports System.IO
Imports System.Runtime.Serialization
Imports Braretix.Shared
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Collections.Trees
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization.Json
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP
    
    <JsonObject(MemberSerialization:=MemberSerialization.OptIn)> _
    <ObjectXmlWriter(GetType(ComponentXmlWriter))> _
    Public Class LogicalTree
        Inherits TreeComponent(Of ILogicalTreeNode)
		
		#Region " Members "
		
		''' <summary>
		''' Newtonsoft writes these keys beside the opted-in members and collects any unmatched keys
		''' into this field when reading.
		''' </summary>
		<JsonExtensionData> _
		Private m_ExtraJsonData As IDictionary(Of String, JToken)
		
		#End Region
		
		#Region " Construction "

		#End Region
		
		#Region " Properties "

		''' <summary>
		''' Children are written under "subElement". Each item goes through JsonAmbiguousTypeReader
		''' bound to ILogicalTreeNode, and the node classes mark JsonCanRead functions that test the
		''' "type" key.
		''' </summary>
		<JsonProperty(PropertyName:="subElement", ItemConverterType:=GetType(JsonAmbiguousTypeReader), ItemConverterParameters:={GetType(ILogicalTreeNode)})> _
		Public Overrides ReadOnly Property ChildNodes() As ITreeNodeCollection(Of ILogicalTreeNode)
			Get
				Return MyBase.ChildNodes
			End Get
		End Property

		#End Region

		#Region " Event Handlers "

		<OnSerializing> _
		Private Sub OnSerializing(ByVal context As StreamingContext)
			' This is rebuilt on every write, so the root appears as a folder named "Data", in the
			' same shape that folder nodes write.
			Me.m_ExtraJsonData = New Dictionary(Of String, JToken)
			Me.m_ExtraJsonData.Add("type", "folder")
			Me.m_ExtraJsonData.Add("name", "Data")
		End Sub

		Public Sub NotifyNodeSerializing(ByVal node As ILogicalTreeNode)
			Me.OnNodeSerializing(node)
		End Sub

		Private Sub OnNodeSerializing(ByVal node As ILogicalTreeNode)
			' The cast requires the node to implement ITreeNode(Of ILogicalTreeNode). The node's
			' parent container goes into the event args.
			RaiseEvent NodeSerializing(Me, New TreeNodeEventArgs(Of ILogicalTreeNode)(node, DirectCast(node, ITreeNode(Of ILogicalTreeNode)).ParentContainer))
		End Sub

		Public Event NodeSerializing(ByVal sender As Object, ByVal e As TreeNodeEventArgs(Of ILogicalTreeNode))

		#End Region

		#Region " Methods "

		Public Sub FromJson(ByVal json As String)

			Dim jsonSeserializer As JsonSeserializer = New JsonSeserializer()
			Dim loadedTree As LogicalTree = Nothing

			loadedTree = jsonSeserializer.Deserialize(Of LogicalTree)(json)

			' Children are cleared before the result is checked, so a Nothing result leaves this
			' tree empty rather than unchanged.
			Me.ChildNodes.Clear()
			If loadedTree IsNot Nothing Then

				For Each node As ILogicalTreeNode In loadedTree.ChildNodes
					Me.ChildNodes.Add(node)
				Next

			End If

		End Sub

		Public Sub ReadJson(ByVal stream As Stream)

			' Read as the serializer reads a stream, leaving it open, and loaded as FromJson loads.
			Using reader As New StreamReader(stream, System.Text.Encoding.UTF8, True, 1024, True)
				Me.FromJson(reader.ReadToEnd())
			End Using

		End Sub

		Public Function ToJson() As String

			Dim text As String = String.Empty
			Dim jsonSeserializer As JsonSeserializer = New JsonSeserializer()
			jsonSeserializer.Serialize(Me, text)
			Return text

		End Function

		Public Sub WriteJson(ByVal stream As Stream, Optional ByVal leaveOpen As Boolean = False)
			Dim jsonSeserializer As JsonSeserializer = New JsonSeserializer()
			jsonSeserializer.Serialize(Me, stream, leaveOpen)
		End Sub

		#End Region
		
    End Class

End Namespace
