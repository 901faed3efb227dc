Imports Braretix.Gpl.Model.Shapes

Namespace UIPlatforms

    ''' <summary>
    ''' Raised after the change, so unlike the cancellable variant there is nothing to veto.
    ''' </summary>
    Public Delegate Sub ShapeManagementCallback(ByVal sender As Object, ByVal e As ShapeEventArgs)

	''' <summary>
	''' Represents a shape management event type.
	''' </summary>
	Public Enum ShapeManagementEventType
		''' <summary>
		''' Indicates that a new shape was added to the object tree.
		''' </summary>
		ShapeAdded

		''' <summary>
		''' Indicates that a shape was removed from the object tree.
		''' </summary>
		ShapeRemoved
	End Enum

End Namespace
