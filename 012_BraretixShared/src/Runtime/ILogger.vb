' Base logger contract: an enable switch and a read-only flag marking a background logger.
Namespace Runtime

	Public Interface ILogger

		ReadOnly Property IsBackgroundLogger() As Boolean

		Property Enabled() As Boolean

	End Interface
End Namespace
