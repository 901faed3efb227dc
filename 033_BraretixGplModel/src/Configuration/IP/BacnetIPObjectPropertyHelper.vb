Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.Services

Namespace Configuration.IP
    ''' <summary>
    ''' This class provides object properties read/write supports for bacnet objects.
    ''' </summary>
    Public NotInheritable Class BacnetIPObjectPropertyHelper

        ''' <summary>
        ''' Holds only shared members, so it cannot be instantiated.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Reads one or more object properties. 
        ''' </summary>
        ''' <exception cref="PropertyReadFailureException">Thrown when at least one to the property reading result in an Error.</exception>   
        Public Shared Function ReadObjectProperties(ByVal resource As IBacnetObjectInfoProvider, ByVal ParamArray properties() As PropertyIdentifier) As Dictionary(Of PropertyIdentifier, Object)
            ' Defaults to ThrowException, so any property read error throws.
            Return ReadObjectProperties(resource, ReadPropertyErrorMode.ThrowIfAnyFailed, properties)
        End Function

        ''' <summary>
        ''' Reads one or more object properties. 
        ''' </summary>
        ''' <param name="exceptionOption">Configures which type of error will led to reading failure and thows exception.</param>
        ''' <exception cref="PropertyReadFailureException">Thrown when reading property result the property is not supported by the device or 
        ''' in case of a read error and when the exceptionoption is set to ThrowException.</exception>   
        Public Shared Function ReadObjectProperties(ByVal resource As IBacnetObjectInfoProvider, ByVal exceptionOption As ReadPropertyErrorMode, ByVal ParamArray properties() As PropertyIdentifier) As Dictionary(Of PropertyIdentifier, Object)

            ' The helper comes from the device's IBacnetService, and its error mode must be set
            ' before the read.
            Dim readProperty As ReadPropertyHelper = resource.GetDevicePlatform().Device.GetService(Of IBacnetService)().CreateReadPropertyHelper()

            readProperty.ThrowErrorMode = exceptionOption

            If resource.IsRemote Then
                ' A remote resource is addressed by device instance as well as object identifier.
                ' The DirectCast throws InvalidCastException if the helper does not implement
                ' IReadRemotePropertyHelper.
                Return DirectCast(readProperty, IReadRemotePropertyHelper).ReadRemoteObjectProperties(resource.DeviceInstance, resource.GetObjectIdentifier, properties)
            Else
                Return readProperty.ReadObjectProperties(resource.GetObjectIdentifier, properties)
            End If

        End Function

        ''' <summary>
        ''' Writes one or more object properties value.
        ''' </summary>
        Public Shared Sub WriteObjectProperties(ByVal resource As IBacnetObjectInfoProvider, ByVal properties As Dictionary(Of PropertyIdentifier, Tuple(Of Object, Integer, Integer)))

            'Creates tuple list
            Dim tupleList As New List(Of Tuple(Of ObjectPropertyReference, Integer, Object))()

            ' In each input tuple, Item1 is the value and Item2 the priority. Item3 is not used
            ' here. Output tuples are ordered as reference, priority, value.
            For Each kvp In properties
                Dim prop As New ObjectPropertyReference(resource.GetObjectIdentifier(), kvp.Key)
                Select Case kvp.Key
                    Case PropertyIdentifier.PresentValue
                        ' Only Present_Value keeps the given priority and converts the value
                        ' through GetPresentValueToWrite. Every other property is written with
                        ' priority -1.
                        tupleList.Add(New Tuple(Of ObjectPropertyReference, Integer, Object)(prop, kvp.Value.Item2, BacnetObjectPropertyHelper.GetPresentValueToWrite(resource.GetObjectIdentifier(), kvp.Value.Item1)))
                    Case Else
                        tupleList.Add(New Tuple(Of ObjectPropertyReference, Integer, Object)(prop, -1, kvp.Value.Item1))
                End Select
            Next

            ' The whole list goes to the service in one call. A remote resource is routed by its
            ' device instance.
            If resource.IsRemote Then
                resource.GetDevicePlatform().Device.GetService(Of IRemoteBacnetService)().WriteRemoteObjectProperties(resource.DeviceInstance, tupleList)
            Else
                resource.GetDevicePlatform().Device.GetService(Of IBacnetService)().WriteObjectProperties(tupleList)
            End If

        End Sub

        ''' <summary>
        ''' Writes one property. Unlike WriteObjectProperties, this does not convert Present_Value,
        ''' so the value is passed exactly as given.
        ''' </summary>
        Public Shared Sub WriteObjectProperty(ByVal resource As IBacnetObjectInfoProvider, ByVal prop As PropertyIdentifier, ByVal value As Object, ByVal priority As Integer, ByVal propertyArrayIndex As Integer, ByVal timeOut As Integer)
            If resource.IsRemote Then
                resource.GetDevicePlatform().Device.GetService(Of IRemoteBacnetService)().WriteRemoteObjectProperty(resource.DeviceInstance, resource.GetObjectIdentifier(), prop, value, priority, propertyArrayIndex, timeOut)
            Else
                resource.GetDevicePlatform().Device.GetService(Of IBacnetService)().WriteObjectProperty(resource.GetObjectIdentifier(), prop, value, priority, propertyArrayIndex, timeOut)
            End If
        End Sub
    End Class

End Namespace
