Imports Braretix.Gpl.Model.Shapes

Namespace UIPlatforms

    ''' <summary>
    ''' Handlers receive CancelShapeEventArgs so the pending add or remove can be stopped before the
    ''' tree changes.
    ''' </summary>
    Public Delegate Sub CancellableShapeManagementCallback(ByVal sender As Object, ByVal e As CancelShapeEventArgs)

	''' <summary>
	''' Represents a shape management event.
	''' </summary>
	Public Enum CancellableShapeManagementEventType
		''' <summary>
		''' Indicates that a new shape will added to the object tree.
		''' </summary>
		ShapeAdding

		''' <summary>
		''' Indicates that a shape will removed from the object tree.
		''' </summary>
		ShapeRemoving
	End Enum

End Namespace
