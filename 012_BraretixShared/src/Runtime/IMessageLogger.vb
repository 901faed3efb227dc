' Extends ILogger with logging a titled message at a MessageSeverity.
Namespace Runtime

	Public Interface IMessageLogger

		Inherits ILogger

		Sub LogMessage(ByVal message As String,
						 ByVal title As String,
						 ByVal severity As MessageSeverity)

	End Interface
End Namespace
