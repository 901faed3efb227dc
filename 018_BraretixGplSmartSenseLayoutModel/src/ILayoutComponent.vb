' Contract for a layout component: an integer id, a settable name, its parent container, the
' manager it came from, and events for disposal and for property changes.
Imports Braretix.Shared.Properties

Public Interface ILayoutComponent
    Inherits IDisposable
    Inherits Model.ILayoutOwnedObject

    ReadOnly Property ComponentManager As ILayoutComponentManager
    ReadOnly Property Id As Integer
    Property Name As String
    ReadOnly Property Parent As ILayoutContainer

    Event Disposing(sender As Object, e As EventArgs)
    Event Disposed(sender As Object, e As EventArgs)
    Event PropertyChanged(sender As Object, e As LayoutComponentPropertyChangedEventArgs)

End Interface
