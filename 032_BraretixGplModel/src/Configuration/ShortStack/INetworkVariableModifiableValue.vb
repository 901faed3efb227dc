' A value is written as a Double with a manual flag, and it is read, or checked for manual mode,
' with an optional forced refresh.
Namespace Configuration.ShortStack
	Public Interface INetworkVariableModifiableValue
		ReadOnly Property ValueType As ModifiableValueType

		Sub Write(value As Double, modeIsManual As Boolean)
		Function Read(forceRefresh As Boolean) As Object
		Function IsManual(forceRefresh As Boolean) As Boolean
	End Interface
End Namespace
