Namespace Bindings
''' <summary>
''' The side of a binding the value goes to; it holds at most one binding.
''' </summary>
Public Interface IBindingTarget

    ReadOnly Property ValueType As Type
    Property Value As Object
    ReadOnly Property IsBound As Boolean
    ReadOnly Property Binding As IBinding

    Event ValueChanged As EventHandler(Of BindingTargetValueChangedEventArgs)
    Event BindingChanged(ByVal sender As Object, ByVal e As BindingTargetEventArgs)

    Sub SetBinding(ByVal binding As IBinding, ByVal force As Boolean)
End Interface
End Namespace
