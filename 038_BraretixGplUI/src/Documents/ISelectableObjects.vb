' A document whose selection can be read, replaced, selected entirely or deleted, with a
' selection-change event.
Imports Braretix.Gpl.Model.Shapes

Namespace Documents
Public Interface ISelectableObjects
    Sub DeleteSelectedObjects()
    Sub SelectAll()
    Property SelectedObjects As Object()
    Event SelectedObjectsChanged As SelectedObjectsChangedEventHandler
    ''' <summary>
    ''' The handler of SelectedObjectsChanged.
    ''' </summary>
    Delegate Sub SelectedObjectsChangedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
End Interface
End Namespace
