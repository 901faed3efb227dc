' Supplies type-level and per-property attribute sets for types assignable to
' AdvancedConfigurableResource, limited to attribute types assignable to the generic parameter T.
' Each Provide method first rejects a null argument or a type that CanProvide refuses. It then
' creates an empty collection bound to AttributeTypeSupported and passes it to an overridable Get
' hook that subclasses fill in. The base hooks add nothing, so without an override both Provide
' methods return empty collections.
Imports Braretix.Shared.Properties

Namespace Configuration
	Public MustInherit Class AdvancedConfigurableResourceAttributeProvider(Of T)
		Implements IObjectPropertyContainerAttributeProvider

#Region "Helper methods"

		''' <summary>
		''' Predicate handed to every collection this class creates; for example, with T =
		''' IJsonAttribute, a type implementing IJsonAttribute gives True and a type implementing
		''' only IXmlAttribute gives False.
		''' </summary>
		Private Shared Function AttributeTypeSupported(ByVal attributeType As Type) As Boolean
			Return GetType(T).IsAssignableFrom(attributeType)
		End Function

#End Region

		Public Overridable Function CanProvide(ByVal objectType As Type) As Boolean Implements IObjectPropertyContainerAttributeProvider.CanProvide
			Return GetType(AdvancedConfigurableResource).IsAssignableFrom(objectType)
		End Function

		Public Function ProvideTypeAttributes(ByVal objectType As Type) As DynamicAttributeCollection Implements IObjectPropertyContainerAttributeProvider.ProvideTypeAttributes
			If (objectType Is Nothing) Then Throw New ArgumentNullException(String.Format("{0}", NameOf(objectType)), String.Format("{0} argument cannot be null.", NameOf(objectType)))
			' CanProvide is overridable, so a subclass that narrows it also narrows which types
			' this method accepts.
			If (Not Me.CanProvide(objectType)) Then Throw New InvalidOperationException(String.Format("{0} cannot be used to provide attributes for an object type of {1}", Me.GetType.FullName, objectType.FullName))

			' The collection is bound to AttributeTypeSupported before the subclass hook sees it,
			' so the hook always works on a collection tied to T.
			Dim typeAttributes As New DynamicAttributeCollection(AddressOf AttributeTypeSupported)

			Me.GetTypeAttributes(objectType, typeAttributes)

			Return typeAttributes
		End Function

		Public Function ProvidePropertiesAttributes(ByVal container As IObjectPropertyContainer) As DynamicAttributesDictionary(Of ObjectProperty) Implements IObjectPropertyContainerAttributeProvider.ProvidePropertiesAttributes
			If (container Is Nothing) Then Throw New ArgumentNullException(String.Format("{0}", NameOf(container)), String.Format("{0} argument cannot be null.", NameOf(container)))
			' The check uses the container's runtime type, not the declared interface type.
			If (Not Me.CanProvide(container.GetType)) Then Throw New InvalidOperationException(String.Format("{0} cannot be used to provide attributes for an object of type {1}", Me.GetType.FullName, container.GetType.FullName))

			Dim propertiesAttributes As New DynamicAttributesDictionary(Of ObjectProperty)(AddressOf AttributeTypeSupported)

			' The subclass fills the dictionary in place; the same instance is returned
			' afterwards.
			Me.GetPropertiesAttributes(container, propertiesAttributes)

			Return propertiesAttributes
		End Function

		''' <summary>
		''' Extension point for type-level attributes; objectType has already passed the null and
		''' CanProvide checks when ProvideTypeAttributes calls it.
		''' </summary>
		Public Overridable Sub GetTypeAttributes(ByVal objectType As Type, ByVal typeAttributes As DynamicAttributeCollection)
		End Sub

		''' <summary>
		''' Extension point for per-property attributes, reached only through
		''' ProvidePropertiesAttributes after its checks.
		''' </summary>
		Public Overridable Sub GetPropertiesAttributes(ByVal container As IObjectPropertyContainer, ByVal propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
		End Sub
	End Class
End Namespace
