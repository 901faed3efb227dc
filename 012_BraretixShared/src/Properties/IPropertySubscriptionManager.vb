Namespace Properties
	''' <summary>
	''' Keeps which subscribers want live values of which properties.
	''' </summary>
	Public Interface IPropertySubscriptionManager

		Property Enabled As Boolean

		''' <summary> Called once by the creator, after Enabled is set. </summary>
		Sub Initialize()

		Sub Subscribe(ByVal prop As ObjectProperty, ByVal subscriber As ISubscriber)
		Sub Unsubscribe(ByVal prop As ObjectProperty, ByVal subscriber As ISubscriber)
		Function HasSubscribers(ByVal prop As ObjectProperty) As Object
		Function IsSubscribed(ByVal prop As ObjectProperty, ByVal subscriber As ISubscriber) As Object

	End Interface

	''' <summary>
	''' Marks an object that subscribes to property values.
	''' </summary>
	Public Interface ISubscriber
	End Interface

	''' <summary>
	''' An object that checks itself and throws when it is not valid.
	''' </summary>
	Public Interface IValidatable

		Sub Validate()

	End Interface

	''' <summary>
	''' When and how the editors check the items of a collection property.
	''' </summary>
	Public Enum CollectionValidationMode
		Items
		BeforeAdd
		RangeCheck
		ShowEdit
		OnSectionCollapsing
		RemoveErroneousElements
	End Enum
End Namespace
