''' <summary>
''' Declares a lookup that reads the requested properties of one object on a remote device instance
''' and returns their values keyed by property identifier.
''' </summary>
Public Interface IReadRemotePropertyHelper
	Function ReadRemoteObjectProperties(deviceInstance As Integer, bacnetObjectIdentifier As ObjectIdentifier, ParamArray properties As PropertyIdentifier()) As Dictionary(Of PropertyIdentifier, Object)
End Interface
