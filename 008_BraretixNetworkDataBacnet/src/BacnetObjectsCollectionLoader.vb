' Fills a BacnetDevice's object collection by reading the device's ObjectList property and
' creating one standard object per listed identifier. For remote devices that support
' ReadPropertyMultiple, it then fetches all object names in batched requests. How ObjectList is
' read depends on the device. A device that can send segmented replies returns the whole list in
' one read. Other devices are read element by element: in batches sized from the maximum APDU
' length when ReadPropertyMultiple is supported, otherwise one read per element.
' ReinitializeCollection removes every entry except DeviceObject instances.
Imports Braretix.Network.Data.BcpProtocol.v3
Imports Braretix.Network.Data.Bacnet.BcpProtocol.FieldBus
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Collections
Public Class BacnetObjectsCollectionLoader
    Implements INetworkObjectCollectionManager

    Public Property Enabled() As Boolean = True Implements INetworkObjectCollectionLoader.Enabled

    ''' <summary>
    ''' When set, identifiers of type Device in the object list produce no collection entry.
    ''' </summary>
    Public Property SkipDeviceObject() As Boolean

    Public Sub LoadCollection(Of T As INetworkObject)(entityCollection As GenericNetworkObjectCollection(Of T)) Implements INetworkObjectCollectionLoader.LoadCollection
        ' The collection owner must be a BacnetDevice; its DeviceObject's segmentation and
        ' supported services choose the read strategy below.
        Dim device As BacnetDevice = DirectCast(entityCollection.Owner, BacnetDevice)
        Dim server As BacnetObjectServer = DirectCast(device.ObjectServer, BacnetObjectServer)
        Dim objectList As New ObjectPropertyCollection(Of ObjectIdentifier)

        ' A device that can transmit segmented replies can return the whole ObjectList in one
        ' response, so it is read as a single sequence.
        If device.DeviceObject.SegmentationSupported = SegmentationType.SegmentedTransmit OrElse
           device.DeviceObject.SegmentationSupported = SegmentationType.SegmentedBoth Then
            objectList = DirectCast(device.ReadObjectProperty(New ObjectIdentifier(ObjectType.Device, device.DeviceInstance), PropertyIdentifier.ObjectList, GetType(Asn.SequenceOfWrapper(Of ObjectIdentifier))), ObjectPropertyCollection(Of ObjectIdentifier))
        Else
            objectList = ReadObjectListUsingArray(device)
        End If

        For Each identifier As ObjectIdentifier In objectList
            If _SkipDeviceObject AndAlso identifier.ObjectType = ObjectType.Device Then Continue For

            Dim associatedType As Type = identifier.GetAssociatedStandardObjectType()
            ' Identifiers with no associated standard object type are skipped. The created type
            ' needs a constructor taking (device, identifier).
            If associatedType Is Nothing Then Continue For

            Dim entry As T = CType(Activator.CreateInstance(associatedType, device, identifier), T)
            entityCollection.FastAdd(entry)
        Next

        'Non local devices supporting read property multiple provide their name via ReadPropertyMultiple. Much faster than the array.
        If Not device.IsLocalDevice AndAlso device.DeviceObject.ProtocolServicesSupported.Contains(ServiceType.ReadPropertyMultiple) Then
            ReadObjectNames(device)
        End If
    End Sub

    Private Function ReadObjectListUsingArray(device As BacnetDevice) As ObjectPropertyCollection(Of ObjectIdentifier)
        ' Without segmentation, ReadPropertyMultiple lets several array elements share one
        ' request; otherwise each element needs its own ReadProperty.
        If device.DeviceObject.ProtocolServicesSupported.Contains(ServiceType.ReadPropertyMultiple) Then
            Return ReadObjectListUsingMultipleRead(device)
        Else
            Return ReadObjectListUsingSingleRead(device)
        End If

    End Function

    Private Function ReadObjectListUsingMultipleRead(device As BacnetDevice) As ObjectPropertyCollection(Of ObjectIdentifier)
        Dim retval As New ObjectPropertyCollection(Of ObjectIdentifier)

        ' For example, a maximum APDU length of 480 gives (480 - 10) \ 12 = 39 elements per
        ' request.
        Dim maxObjects As Integer = (CLng(device.DeviceObject.MaxAPDULengthSupported) - 10) \ 12
        Dim readSpec As New ReadPropertyMultipleSpecification
        Dim itemSpec As New ReadAccessSpecification
        Dim request As New ReadPropertyMultipleRequest
        request.MacAddress = device.MacAddress
        request.NetworkNumber = device.NetworkNumber
        request.ReadSpecification = readSpec
        readSpec.ListOfReadAccessSpecifications.Add(itemSpec)
        ' The same request, specification and item objects are reused for every batch; only the
        ' item's property references are replaced each round.
        itemSpec.ObjectIdentifier = device.DeviceObject.ObjectIdentifier

        ' Array index 0 of ObjectList holds the element count, as in the BACnet standard, so the
        ' elements themselves are indexes 1 to that count.
        Dim numberOfObjects As Integer = CInt(device.ReadObjectProperty(New ObjectIdentifier(ObjectType.Device, device.DeviceInstance), PropertyIdentifier.ObjectList, GetType(Integer), 0))
        Dim i As Integer = 1
        ' With 100 objects and 39 per batch, the requests cover indexes 1-39, 40-78 and 79-100.
        ' The index i advances inside the inner loop, so each batch starts where the previous one
        ' stopped.
        Do While i <= numberOfObjects
            itemSpec.ListOfPropertyReferences.Clear()

            For j As Integer = 0 To maxObjects - 1
                itemSpec.ListOfPropertyReferences.Add(New PropertyReference(PropertyIdentifier.ObjectList, i))
                i += 1
                If i > numberOfObjects Then Exit For
            Next

            Dim transaction As BcpTransaction = DirectCast(device.ObjectServer, BacnetObjectServer).CommunicationManager.CreateTransaction(request)
            transaction.Execute()
            Dim response As ReadPropertyMultipleSuccessResponse = DirectCast(transaction.ResponseObject, ReadPropertyMultipleSuccessResponse)

            ' Only the first access result is read because the request holds a single access
            ' specification for the device object; each value is cast to ObjectIdentifier.
            For Each readResult As ReadPropertyResult In response.ReadResult.ListOfReadAccessResults(0).ListOfResults
                retval.Add(DirectCast(readResult.ReadResult.PropertyValue.Value, ObjectIdentifier))
            Next

        Loop
        Return retval

    End Function
    ''' <summary>
    ''' One ReadProperty per element, so a device with n objects costs n + 1 reads including the
    ''' count.
    ''' </summary>
    Private Function ReadObjectListUsingSingleRead(device As BacnetDevice) As ObjectPropertyCollection(Of ObjectIdentifier)
        Dim retval As New ObjectPropertyCollection(Of ObjectIdentifier)
        Dim numberOfObjects As Integer = CInt(device.ReadObjectProperty(New ObjectIdentifier(ObjectType.Device, device.DeviceInstance), PropertyIdentifier.ObjectList, GetType(Integer), 0))
        For i As Integer = 1 To numberOfObjects
            Dim objId As ObjectIdentifier = DirectCast(device.ReadObjectProperty(New ObjectIdentifier(ObjectType.Device, device.DeviceInstance), PropertyIdentifier.ObjectList, GetType(ObjectIdentifier), i), ObjectIdentifier)
            retval.Add(objId)
        Next

        Return retval
    End Function

    Private Sub ReadObjectNames(device As BacnetDevice)
        'Create a list of objects for which we want to read the name
        Dim maxApduLength As Integer = CInt(device.DeviceObject.MaxAPDULengthSupported)
        Dim specs As List(Of ReadAccessSpecification) = CreateReadAccessSpecifications(device)

        'If segmentation is supported just ask the other device for all readings at once
        'Otherwise, read the objects in chunks.
        '46 bytes come from experimenting with packet captures.
        Dim itemCount As Integer

        If device.DeviceObject.SegmentationSupported = SegmentationType.SegmentedTransmit OrElse
           device.DeviceObject.SegmentationSupported = SegmentationType.SegmentedBoth Then
            itemCount = specs.Count
        Else
            itemCount = maxApduLength \ 46
        End If

        ' A FieldBusTransactionException ends the loop. Names set by earlier batches are kept, and
        ' the remaining objects are left unnamed by this pass.
        Try
            While specs.Count > 0
                ProcessReadingSpecifications(device, specs, itemCount)
            End While
        Catch ex As FieldBusTransactionException
            'ignore it
        End Try
    End Sub

    ''' <summary>
    ''' Builds one access specification per non-device object in device.Objects, each requesting
    ''' only ObjectName.
    ''' </summary>
    Private Function CreateReadAccessSpecifications(device As BacnetDevice) As List(Of ReadAccessSpecification)
        Dim retVal As New List(Of ReadAccessSpecification)
        For Each item As StandardBacnetObject In device.Objects
            If TypeOf item Is DeviceObject Then Continue For

            Dim readAccessSpecs As New ReadAccessSpecification
            readAccessSpecs.ObjectIdentifier = item.ObjectIdentifier
            Dim reference As New PropertyReference
            reference.PropertyIdentifier = PropertyIdentifier.ObjectName
            readAccessSpecs.ListOfPropertyReferences.Add(reference)
            retVal.Add(readAccessSpecs)
        Next

        Return retVal
    End Function
    Private Sub ProcessReadingSpecifications(device As BacnetDevice, specs As List(Of ReadAccessSpecification), count As Integer)
        Dim readSpec As New ReadPropertyMultipleSpecification
        ' Takes at most count specifications from the front and removes them before sending, so
        ' each call consumes its batch whatever the reply contains.
        count = Math.Min(specs.Count, count)
        For i As Integer = 0 To count - 1
            readSpec.ListOfReadAccessSpecifications.Add(specs(i))
        Next
        specs.RemoveRange(0, count)

        Dim request As New ReadPropertyMultipleRequest
        request.MacAddress = device.MacAddress
        request.NetworkNumber = device.NetworkNumber
        request.ReadSpecification = readSpec
        Dim transaction As BcpTransaction = DirectCast(device.ObjectServer, BacnetObjectServer).CommunicationManager.CreateTransaction(request)
        transaction.Execute()
        Dim response As ReadPropertyMultipleSuccessResponse = DirectCast(transaction.ResponseObject, ReadPropertyMultipleSuccessResponse)
        For Each readResults As ReadAccessResult In response.ReadResult.ListOfReadAccessResults
            ' Results for objects the device does not know, and properties returned with an access
            ' error, are skipped without failing the batch.
            Dim obj As StandardBacnetObject = device.GetObject(readResults.ObjectIdentifier)
            If obj Is Nothing Then Continue For
            For Each result As ReadPropertyResult In readResults.ListOfResults
                If result.ReadResult.PropertyAccessError IsNot Nothing Then Continue For
                ' Only ObjectName results are applied; any other property in the reply is ignored.
                Select Case result.PropertyIdentifier
                    Case PropertyIdentifier.ObjectName
                        obj.Properties("ObjectName").FastSetValue(result.ReadResult.PropertyValue.Value)
                End Select
            Next
        Next
    End Sub

    ''' <summary>
    ''' Walks from the end so that removing an entry never shifts indexes still to be visited.
    ''' DeviceObject entries stay, everything else is removed, and True is always returned.
    ''' </summary>
    Public Function ReinitializeCollection(Of T As INetworkObject)(entityCollection As GenericNetworkObjectCollection(Of T)) As Boolean Implements INetworkObjectCollectionManager.ReinitializeCollection
        'remove everything else from the collection
        For i As Integer = entityCollection.Count - 1 To 0 Step -1
            If Not TypeOf entityCollection.Item(i) Is DeviceObject Then
                entityCollection.RemoveAt(i)
            End If
        Next

        Return True
    End Function

End Class
