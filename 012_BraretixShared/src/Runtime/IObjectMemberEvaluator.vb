' Declares a Boolean test of whether an object's member value equals a given item.
Namespace Runtime

	Public Interface IObjectMemberEvaluator

		Function IsObjectMemberValueEqualTo(ByVal item As Object) As Boolean

	End Interface

End Namespace
