Imports Braretix.Gpl.Model.Shapes

Namespace Documents
''' <summary>
''' Operations shared by documents that have a selection.
''' </summary>
Public Interface ISelectableObjects
    Sub DeleteSelectedObjects()
    Sub SelectAll()
    ''' <summary>
    ''' Only the handler signature is declared; the interface declares no event.
    ''' </summary>
    Delegate Sub SelectedObjectsChangedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
End Interface
End Namespace
