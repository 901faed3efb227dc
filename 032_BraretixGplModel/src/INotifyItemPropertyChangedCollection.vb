''' <summary>
''' An IList that also exposes an ItemPropertyChanged event with ItemPropertyChangedEventArgs.
''' </summary>
Public Interface INotifyItemPropertyChangedCollection
    Inherits IList
    Event ItemPropertyChanged(
        ByVal sender As Object, ByVal e As ItemPropertyChangedEventArgs)
End Interface
