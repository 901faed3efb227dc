' Describes a named synchronization scheme made of references to layout tree nodes. The
' synchronization manager turns each scheme into its own download parameter, using the scheme's
' Name value as that parameter's label, so a scheme without a set name shows the "NewScheme"
' default.
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Layout.Default.Documents.LayoutTree
Imports Braretix.Shared.Collections.Trees

Namespace Documents.Synchronization
	<XmlElementName("Scheme")>
	Public Class DefaultLayoutSynchronizationScheme
		Inherits Component

		<ComponentModel.DefaultValue("NewScheme")>
		Public Overrides ReadOnly Property Name As GenericProperty(Of String)
			Get
				Return MyBase.Name
			End Get
		End Property

		''' <summary>
		''' Nodes are kept as a type name and id pair rather than live objects; the scheme manager
		''' resolves them back into tree nodes.
		''' </summary>
		Public ReadOnly Property NodeReferences As GenericProperty(Of ObjectPropertyContainerCollection(Of DefaultLayoutSynchronizationTreeNodeReference))
			Get
				Return Properties("NodeReferences")
			End Get
		End Property

		Public Sub New()
		End Sub

		Public Sub New(name As String)
			MyBase.New(name)
		End Sub

		Public Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
		End Sub

		Protected Overrides Sub InitializeProperties()
			MyBase.InitializeProperties()
			' Each scheme gets its own empty reference collection.
			AddProperty(New GenericProperty(Of ObjectPropertyContainerCollection(Of DefaultLayoutSynchronizationTreeNodeReference))(Me, "NodeReferences", New ObjectPropertyContainerCollection(Of DefaultLayoutSynchronizationTreeNodeReference)))
			Save()
		End Sub
	End Class
End Namespace
