' Describes a service over a BACnet device that exposes the device's state, its device object, its
' standard-object collection, its identifiers and its MAC bytes. Its calls read and write object
' properties one at a time or in batches, exchange private data, read and write device files,
' request program changes, reinitialize the device and handle the device clock. Wider overloads
' add array index, priority, timeout or retry arguments.
Namespace Services
Public Interface IBacnetService

    Inherits Braretix.Network.Data.Services.IService

    ReadOnly Property State As DeviceStatus

    ReadOnly Property DeviceObject As DeviceObject

    ReadOnly Property Objects As GenericNetworkObjectCollection(Of StandardBacnetObject)

    ReadOnly Property LocalDeviceId As Integer

    ReadOnly Property DeviceInstance As Integer

    ReadOnly Property MacAddress As Byte()

    ''' <summary>
    ''' T must be StandardBacnetObject or a subclass, so the object comes back typed; the overload
    ''' below takes an ObjectIdentifier and returns the base type.
    ''' </summary>
    Function GetObject(Of T As StandardBacnetObject)(instanceId As Integer) As T

    Function GetObject(identifier As ObjectIdentifier) As StandardBacnetObject

    Sub RefreshState()

    ''' <summary>
    ''' Synchronizes the device's date and time with the server's.
    ''' </summary>
    Sub SynchronizeDateTime(useCurrentTime As Boolean)

    Function GetDateTime() As Date

    Function ReadObjectProperty(objectIdentifier As ObjectIdentifier, prop As PropertyIdentifier, valueType As Type) As Object

    Function ReadObjectProperty(objectIdentifier As ObjectIdentifier,
                     prop As PropertyIdentifier,
                     valueType As Type,
                     propertyArrayIndex As Int32,
                     timeOut As Int32) As Object

    ''' <summary>
    ''' ParamArray lets one call list any number of properties of a single object, and the result is
    ''' keyed by PropertyIdentifier.
    ''' </summary>
    Function ReadObjectProperties(bacnetObjectIdentifier As ObjectIdentifier,
                                  ParamArray properties As PropertyIdentifier()) As Dictionary(Of PropertyIdentifier, Object)

    ''' <summary>
    ''' No separate object identifier is passed, so the references alone name what to read, and the
    ''' results are keyed by reference.
    ''' </summary>
    Function ReadObjectProperties(properties As IEnumerable(Of ObjectPropertyReference)) As Dictionary(Of ObjectPropertyReference, Object)

    Sub WriteObjectProperty(objectIdentifier As ObjectIdentifier, prop As PropertyIdentifier, value As Object)

    Sub WriteObjectProperty(objectIdentifier As ObjectIdentifier,
                     prop As PropertyIdentifier,
                     value As Object,
                     priority As Int32,
                     propertyArrayIndex As Int32,
                     timeOut As Int32)

    ''' <summary>
    ''' Properties Item1 -> ObjectPropertyReference
    ''' Item2 -> Priority, Item3 -> Value
    ''' </summary>
    ''' <param name="properties"></param>
    Sub WriteObjectProperties(properties As IEnumerable(Of Tuple(Of ObjectPropertyReference, Integer, Object)))

    Function SendPrivateData(serviceNumber As Int32, data As Byte()) As Byte()

    ''' <summary>
    ''' This overload adds a retry count and a retry timer to the plain form above; both forms take
    ''' a service number and raw bytes and return bytes.
    ''' </summary>
    Function SendPrivateData(serviceNumber As Int32, data As Byte(), retryCount As Int32, retryTimer As Int32) As Byte()

    Function ReadDeviceFile(fileInstanceId As Int32, startPosition As Int32, count As Int32, streamAccess As Boolean) As Byte()

    Sub WriteDeviceFile(fileInstanceId As Int32, startPosition As Int32, streamAccess As Boolean, data As Byte())

    Sub SendProgramChangeRequest(programInstanceId As Int32, request As ProgramRequest, pollInterval As Int32, timeOut As Int32)

    Sub Reinitialize(state As ReinitializationState, password As String)

    Function CreateReadPropertyHelper() As ReadPropertyHelper

    Function CreateUnconfirmedPrivateTransferManager() As IUnconfirmedPrivateTransferManager

End Interface

End Namespace
