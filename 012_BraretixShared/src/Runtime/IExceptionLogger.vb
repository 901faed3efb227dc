' Extends ILogger with exception logging, which flags unhandled and terminating errors and adds an
' extra message.
Namespace Runtime

	Public Interface IExceptionLogger
		Inherits ILogger

		Sub LogError(ByVal ex As Exception,
								 ByVal isUnhandled As Boolean,
								 ByVal isTerminating As Boolean,
								 ByVal extraMessage As String)

	End Interface
End Namespace
