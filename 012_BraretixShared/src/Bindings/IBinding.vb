' A binding joins one source and one target and belongs to a manager. It reports sync changes,
' value updates and errors through events. Bind and Unbind attach or detach it. UpdateValue copies
' values in a chosen direction, while TryUpdateValue reports success as a Boolean. UpdateMode
' holds combinable BindingUpdateMode flags.
Namespace Bindings
''' <summary>
''' A link between an <see cref="IBindingSource"/> and an <see cref="IBindingTarget"/> that keeps their values in sync.
''' </summary>
Public Interface IBinding
    Inherits IDisposable

    ReadOnly Property Manager As IBindingManager
    ReadOnly Property Source As IBindingSource
    ReadOnly Property Target As IBindingTarget
    ReadOnly Property IsBound As Boolean
    ReadOnly Property IsInSync As Boolean
    ReadOnly Property Disposed As Boolean
    ReadOnly Property Disposing As Boolean
    Property UpdateMode As BindingUpdateMode
    ''' <summary>
    ''' Exposes the BindingError the binding holds as its last error.
    ''' </summary>
    ReadOnly Property LastError As BindingError

    Event IsInSyncChanged(ByVal sender As Object, ByVal e As BindingEventArgs)
    Event ValueUpdated(ByVal sender As Object, ByVal e As BindingUpdateEventArgs)
    Event [Error](ByVal sender As Object, ByVal e As BindingErrorEventArgs)

    Sub Bind(ByVal force As Boolean)
    Sub Unbind()
    Function AreValuesInSync() As Boolean
    Function TryUpdateValue(ByVal direction As BindingUpdateDirection) As Boolean
    Sub UpdateValue(ByVal direction As BindingUpdateDirection)
End Interface
End Namespace
