''' <summary>
''' Extends the network object contract with an access key, a communication flag and a compatibility
''' check.
''' </summary>
Public Interface IDevice
  Inherits INetworkObject

  ReadOnly Property AccessKeyValue() As String

  ReadOnly Property IsEnabledForCommunication() As Boolean

  Function IsCompatibleWith(ByVal device As IDevice) As Boolean

End Interface
