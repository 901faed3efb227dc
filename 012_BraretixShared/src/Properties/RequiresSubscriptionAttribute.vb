Namespace Properties
	''' <summary>
	''' Defines that to access to a property, we need to subscribe to a special subscriptionManager.
	''' </summary>
	<AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field, AllowMultiple:=False)> _
	Public NotInheritable Class RequiresSubscriptionAttribute
		Inherits Attribute
		Implements IBooleanAttribute

		Private m_RequiresSubscription As Boolean
		''' <summary>
		''' Holds whatever manager was passed in. Nothing here subscribes to it.
		''' </summary>
		Private m_SubscriptionManager As IPropertySubscriptionManager

		''' <summary>
		''' Gets a <see cref="Boolean"/> value specifying whether the property requires a subscribe to a subscriptionManager.
		''' </summary>
		Public ReadOnly Property RequiresSubscription() As Boolean
			Get
				Return m_RequiresSubscription
			End Get
		End Property

		''' <summary>
		''' Gets the special subscriptionManager that we need in order to provide the property.
		''' </summary>
		Public ReadOnly Property SubscriptionManager() As IPropertySubscriptionManager
			Get
				Return m_SubscriptionManager
			End Get
		End Property

		''' <summary>
		''' Creates a new instance of the <see cref="RequiresSubscriptionAttribute"/> class, with the specified RequiresSubscription and SubscriptionManager
		''' values.
		''' </summary>
		''' <param name="requiresSubscription">True if the property requires a subscribe to a subscriptionManager, False otherwise.</param>
		''' <param name="subscriptionManager">The subscriptionManager that we need to subscribe in order to get the property value.</param>
		Public Sub New(requiresSubscription As Boolean, subscriptionManager As IPropertySubscriptionManager)
			' Both values are stored as given. A True flag with a Nothing manager is not rejected.
			m_RequiresSubscription = requiresSubscription
			m_SubscriptionManager = subscriptionManager
		End Sub

		''' <summary>
		''' IsTrue reports only the flag, whether or not a manager is present.
		''' </summary>
		Private ReadOnly Property IBooleanAttribute_IsTrue As Boolean Implements IBooleanAttribute.IsTrue
			Get
				Return RequiresSubscription
			End Get
		End Property
	End Class
End Namespace
