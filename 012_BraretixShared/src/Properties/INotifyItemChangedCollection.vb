' Declares a non-generic IList that also raises three item-level property events: before a value
' changes, after it has changed, and when a change is cancelled. Each event has its own delegate
' and its own event-argument type. Subscribers must match each signature exactly.
Namespace Properties

	Public Interface INotifyItemChangedCollection
		Inherits System.Collections.IList


		Delegate Sub ItemPropertyValueChangingEventHandler(ByVal sender As Object, _
																											  ByVal e As ItemPropertyValueChangingEventArgs)
		Event ItemPropertyValueChanging As ItemPropertyValueChangingEventHandler

		Delegate Sub ItemPropertyChangedEventHandler(ByVal sender As Object, _
																								ByVal e As ItemPropertyValueChangedEventArgs)
		Event ItemPropertyChanged As ItemPropertyChangedEventHandler

		Delegate Sub ItemPropertyChangeCancelledEventHandler(ByVal sender As Object,
																												ByVal e As ItemPropertyValueChangeCancelledEventArgs)
		Event ItemPropertyChangeCancelled As ItemPropertyChangeCancelledEventHandler

	End Interface
End Namespace
