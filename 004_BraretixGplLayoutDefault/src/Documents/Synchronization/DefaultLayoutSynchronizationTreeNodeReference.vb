' A serializable pointer to one layout tree node, stored inside a scheme as two strings: the
' node's full runtime type name and its Id. The scheme manager creates these references and
' resolves them back by requiring both strings to match.
Imports Braretix.Shared.Properties

Namespace Documents.Synchronization
	<XmlElementName("NodeReference")>
	Public Class DefaultLayoutSynchronizationTreeNodeReference
		Inherits Component

		''' <summary>
		''' The inherited name is hidden from property browsing and left out of the XML. Only the
		''' two fields below identify the node.
		''' </summary>
		<ComponentModel.Browsable(False)>
		<XmlVisible(False)>
		Public Overrides ReadOnly Property Name As GenericProperty(Of String)
			Get
				Return MyBase.Name
			End Get
		End Property

		Public ReadOnly Property NodeTypeName As GenericProperty(Of String)
			Get
				Return Properties("NodeTypeName")
			End Get
		End Property

		Public ReadOnly Property NodeId As GenericProperty(Of String)
			Get
				Return Properties("NodeId")
			End Get
		End Property

		Public Sub New()
		End Sub

		Public Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
		End Sub

		Protected Overrides Sub InitializeProperties()
			MyBase.InitializeProperties()
			AddProperty(New GenericProperty(Of String)(Me, "NodeTypeName"))
			AddProperty(New GenericProperty(Of String)(Me, "NodeId"))
			Save()
		End Sub

	End Class
End Namespace
