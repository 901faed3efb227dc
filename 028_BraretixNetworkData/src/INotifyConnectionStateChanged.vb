''' <summary> Represents an object that should provide notifications when connection state changed. </summary>
Public Interface INotifyConnectionStateChanged

  ''' <summary> Raised when the connection state changed. </summary>
  Event ConnectionStateChanged As ConnectionStateChangedEventHandler

  ''' <summary> Use this method to raise the ConnectionStateChanged event. </summary>
  ''' <param name="connected"> New connection state. </param>
  Sub NotifyConnectionStateChanged(ByVal connected As Boolean)

  ''' <summary> Handler for Connection State Changed events. </summary>
  Delegate Sub ConnectionStateChangedEventHandler(ByVal sender As Object, ByVal e As ConnectionStateChangedEventArgs)

End Interface
