' Extends the general service contract with remote device operations: checking whether a device
' instance is valid, and writing one or several object properties, with priority, array index and
' timeout for single writes.
Imports System.Collections.Generic
Imports Braretix.Network.Data.Services

Namespace Services
	Public Interface IRemoteBacnetService
		Inherits IService
		Function IsRemoteDeviceInstanceValid(deviceInstance As Integer) As Boolean

		Sub WriteRemoteObjectProperties(deviceInstance As Integer, properties As IEnumerable(Of Tuple(Of ObjectPropertyReference, Integer, Object)))


		Sub WriteRemoteObjectProperty(deviceInstance As Integer, objectIdentifier As ObjectIdentifier, prop As PropertyIdentifier, value As Object, priority As Integer, propertyArrayIndex As Integer, timeOut As Integer)

	End Interface
End Namespace
