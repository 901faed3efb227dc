' Declares a source that returns a list of untyped objects.
Namespace Rules

	Public Interface IObjectListProvider

		Function GetObjectList() As List(Of Object)

	End Interface
End Namespace
