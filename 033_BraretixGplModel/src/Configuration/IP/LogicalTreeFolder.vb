' Represents a folder in the logical tree. A folder holds further folders or BACnet objects under
' "subElement" and writes only its type tag and name as extra JSON keys. Writing first notifies
' the owning LogicalTree. Reading restores only the name, because children come back through
' ChildNodes.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Serialization.Json
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties

Namespace Configuration.IP

	<JsonObject(MemberSerialization:=MemberSerialization.OptIn)> _
	<JsonCanRead("JsonCanRead")> _
	<ObjectXmlWriter(GetType(ComponentXmlWriter))> _
	Public Class LogicalTreeFolder
		Inherits TreeNodeComponent(Of ILogicalTreeNode)
		Implements ILogicalTreeNode

		#Region " Constants "

		Private Const JsonNodeType As String = "folder"

		#End Region
		
		#Region " Members "
		
		<JsonExtensionData> _
		Private m_ExtraJsonData As IDictionary(Of String, JToken)
		
		#End Region
		
		#Region " Construction "

		#End Region
		
		#Region " Properties "

		''' <summary>
		''' Narrows the base Tree to LogicalTree. The DirectCast throws if the node sits in a tree
		''' of another type.
		''' </summary>
		Public Shadows ReadOnly Property Tree() As LogicalTree Implements ILogicalTreeNode.Tree
			Get
				Return DirectCast(MyBase.Tree, LogicalTree)
			End Get
		End Property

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
			' The node must belong to a tree, because Tree is used before the keys are built.
			Me.Tree.NotifyNodeSerializing(Me)
			Me.m_ExtraJsonData = New Dictionary(Of String, JToken)
			Me.m_ExtraJsonData.Add("type", JsonNodeType)
			Me.m_ExtraJsonData.Add("name", Me.Name.Value)
		End Sub

		<OnDeserialized> _
		Private Sub OnDeserialized(ByVal context As StreamingContext)
			' Only "name" is read back, and a missing key throws.
			Me.Name.Value = Me.m_ExtraJsonData("name").ToObject(Of String)()
		End Sub

		#End Region
		
		#Region " Methods "

		Public Shared Function JsonCanRead(ByVal jObject As JObject) As Boolean
			Return String.Equals(CStr(jObject("type")), JsonNodeType)
		End Function

		#End Region
		
    End Class

End Namespace
