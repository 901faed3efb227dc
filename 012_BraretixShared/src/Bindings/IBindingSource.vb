Namespace Bindings
''' <summary>
''' The side of a binding the value comes from; it may feed several bindings.
''' </summary>
Public Interface IBindingSource

    ReadOnly Property ValueType As Type
    Property Value As Object
    ReadOnly Property IsBound As Boolean
    ReadOnly Property IsInSync As Boolean
    ReadOnly Property Bindings As IEnumerable(Of IBinding)

    Event ValueChanged As EventHandler(Of BindingSourceValueChangedEventArgs)
    Event BindingAdded(ByVal sender As Object, ByVal e As BindingCollectionElementEventArgs)
    Event BindingRemoved(ByVal sender As Object, ByVal e As BindingCollectionElementEventArgs)
    Event IsInSyncChanged(ByVal sender As Object, ByVal e As BindingSourceEventArgs)

    Sub AddBinding(ByVal binding As IBinding)
    Function RemoveBinding(ByVal binding As IBinding) As Boolean
End Interface
End Namespace
