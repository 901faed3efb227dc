' Declares a listener for unconfirmed private transfer messages: callers start and stop it, and it
' raises an event per message, optionally filtered by a list of service numbers.
Imports System
Imports System.Collections.Generic

Public Interface IUnconfirmedPrivateTransferManager
	ReadOnly Property ServiceNumbersFilter() As List(Of Integer)
	Property FilterMessages() As Boolean

	Sub Start()
	Sub [Stop]()

	Event PrivateTransferMessageReceived As PrivateTransferMessageReceivedEventHandler

	Delegate Sub PrivateTransferMessageReceivedEventHandler(sender As Object, e As PrivateTransferMessageReceivedEventArgs)
End Interface
