' Returns a variable's present value as a Single, selected by an integer index.
Namespace Platforms
	Public Interface IInternalVariablesHolder
    Function GetPresentValue(index As Integer) As Single

	End Interface
End Namespace
