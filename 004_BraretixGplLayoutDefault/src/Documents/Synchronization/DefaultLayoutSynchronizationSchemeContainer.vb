' Holds the document's list of synchronization schemes and is read from and written to XML through
' its dedicated reader and writer classes. The synchronization manager reads Schemes once, when it
' is built. With an empty list it offers a single, pre-checked download of the entire
' configuration. Otherwise it offers one unchecked download per scheme, named from the scheme's
' position in this list, so reordering schemes changes which parameter name maps to which scheme.
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Collections.Trees
Imports Braretix.Shared.Collections
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Layout.Default.Documents.LayoutTree

Namespace Documents.Synchronization
	<ObjectXmlReader(GetType(DefaultLayoutSynchronizationSchemeContainerXmlReader))>
	<ObjectXmlWriter(GetType(DefaultLayoutSynchronizationSchemeContainerXmlWriter))>
	Public Class DefaultLayoutSynchronizationSchemeContainer
		Inherits Component

		<ComponentModel.Browsable(False)>
		<XmlVisible(False)>
		Public Overrides ReadOnly Property Name As GenericProperty(Of String)
			Get
				Return MyBase.Name
			End Get
		End Property

		Public ReadOnly Property Schemes As GenericProperty(Of ObjectPropertyContainerCollection(Of DefaultLayoutSynchronizationScheme))
			Get
				Return Properties("Schemes")
			End Get
		End Property

		Public Sub New()
		End Sub

		Public Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
		End Sub

		Protected Overrides Sub InitializeProperties()
			MyBase.InitializeProperties()

			' Scheme names double as download parameter labels, so the collection is set to keep
			' names unique, to refuse null entries and to disallow multiple instances.
			Dim schemesCollection As New ObjectPropertyContainerCollection(Of DefaultLayoutSynchronizationScheme) With {.EnsureNamesUnique = True}
			schemesCollection.AllowMultipleInstances = False
			schemesCollection.AllowNullValues = False
			AddProperty(New GenericProperty(Of ObjectPropertyContainerCollection(Of DefaultLayoutSynchronizationScheme))(Me, "Schemes", schemesCollection))

			Save()
		End Sub

	End Class
End Namespace
