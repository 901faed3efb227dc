''' <summary>
''' Callback run through an object server's synchronizer to raise an event on the owner's thread.
''' </summary>
Public Delegate Sub EventHandlerCallback(e As EventArgs)
