' Two modes, Silence = 0 and ShowErrorMessage = 1, so an uninitialised value is Silence.
Namespace Configuration.Common
	Public Enum ValidationMode
		Silence
		ShowErrorMessage
	End Enum
End Namespace
