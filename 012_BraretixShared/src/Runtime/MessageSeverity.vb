Namespace Runtime

	Public Enum MessageSeverity

		''' <summary>
		''' Information is 0, so it is the default severity.
		''' </summary>
		Information
		Important
		Critical

	End Enum
End Namespace
