Namespace Properties

	''' <summary>
	''' Represents an object owner.
	''' </summary>	
	Public Interface IOwnedObject

		''' <summary>
		''' Gets the owner.
		''' </summary>	
		ReadOnly Property Owner As Object

	End Interface

End Namespace
