' Finds devices on a BACnet network that hold a given object, named either by object identifier or
' by object name, and reports each one through the DeviceDiscovered event. Starting registers an
' I-Have listener for the network handle and sends a Who-Has request only if that registration
' succeeds. Stopping unregisters the listener using the same handle. Each incoming message is
' decoded as an I-Have response, and its device instance, MAC address and network number are
' copied into event arguments. A blocking ReadPropertyMultiple then fills in the device's name,
' model, APDU limit, segmentation, vendor and object count before the event is raised, on the
' server's synchronizer thread when one is set.
Imports Braretix.Network.Data.BcpProtocol.v3
Imports Braretix.Network.Data.BcpProtocol.v3.Database
Imports Braretix.Network.Data.Bacnet.BcpProtocol.FieldBus
Imports Braretix.Network.Data.BcpProtocol.v3.FieldBus
Imports Braretix.Network.Data.Common.BacnetProtocol
Imports Braretix.Network.Data.Common.BacnetProtocol.v1.Application
Imports Braretix.Network.Data.Common.BacnetProtocol.v1.Network

''' <summary>
''' This class is used to discover the devices currently present on a bus that hold a given object.
''' </summary>
Public Class ObjectDiscoveryManager
    Inherits AsynchronousOperationManager

    ''' <summary>
    ''' Kept for the manager's lifetime: InternalStart sends it, and InternalStop reuses its
    ''' NetworkHandle so that the unregistration targets the same listener.
    ''' </summary>
    Private m_RegistrationRequest As New RegisterListenerRequest()
    ''' <summary>
    ''' Carries either an object type and instance or an object name, depending on the constructor,
    ''' together with the device instance range.
    ''' </summary>
    Private m_WhoHasRequest As New Braretix.Network.Data.Bacnet.BcpProtocol.FieldBus.WhoHasRequest()

    ''' <summary>
    ''' Matches the signature of OnDeviceDiscovered so that method can post itself through the
    ''' synchronizer.
    ''' </summary>
    Private Delegate Sub DeviceDiscoveredCallback(e As DeviceDiscoveredEventArgs)

#Region "Events"
    Public Event DeviceDiscovered(sender As Object, e As DeviceDiscoveredEventArgs)
#End Region

    Public Sub New(server As BacnetObjectServer, timeOut As Integer, networkHandle As String, identifier As ObjectIdentifier)
        ' Without a device instance range, both limits are passed as -1.
        Me.New(server, timeOut, networkHandle, identifier, -1, -1)
    End Sub

    Public Sub New(server As BacnetObjectServer, timeOut As Integer, networkHandle As String, identifier As ObjectIdentifier, lowInstance As Integer, highInstance As Integer)
        ' The same timeout goes both to the base manager and to the listener registration.
        MyBase.New(server, timeOut)

        m_RegistrationRequest.NetworkHandle = networkHandle
        m_RegistrationRequest.ListenType = BcpProtocol.Database.DatabaseListenType.IHave
        m_RegistrationRequest.TimeOut = timeOut

        m_WhoHasRequest.DeviceLowInstance = lowInstance
        m_WhoHasRequest.DeviceHighInstance = highInstance
        ' Only the identifier fields are assigned here, and ObjectName is never set in this
        ' constructor.
        m_WhoHasRequest.ObjectType = identifier.ObjectType
        m_WhoHasRequest.ObjectInstance = identifier.InstanceId
    End Sub

    Public Sub New(server As BacnetObjectServer, timeOut As Integer, networkHandle As String, objectName As String)
        Me.New(server, timeOut, networkHandle, objectName, -1, -1)
    End Sub

    Public Sub New(server As BacnetObjectServer, timeOut As Integer, networkHandle As String, objectName As String, lowInstance As Integer, highInstance As Integer)
        MyBase.New(server, timeOut)

        m_RegistrationRequest.NetworkHandle = networkHandle
        m_RegistrationRequest.ListenType = BcpProtocol.Database.DatabaseListenType.IHave
        m_RegistrationRequest.TimeOut = timeOut

        m_WhoHasRequest.DeviceLowInstance = lowInstance
        m_WhoHasRequest.DeviceHighInstance = highInstance
        ' Only the name is assigned here, and the object type and instance are never set in this
        ' constructor.
        m_WhoHasRequest.ObjectName = objectName
    End Sub

    Protected Overrides Sub InternalStart()
        ' The listener is registered before the Who-Has goes out, so I-Have replies have a
        ' listener in place when they arrive; if registration fails, no request is sent.
        Dim trans As BcpTransaction = Server.CommunicationManager.CreateTransaction(m_RegistrationRequest)

        If trans.Execute() Then
            trans = Server.CommunicationManager.CreateTransaction(m_WhoHasRequest)

            trans.Execute()
        End If
    End Sub

    Protected Overrides Sub InternalStop()
        ' A new request is built here, and only the listen type and network handle are needed to
        ' undo the registration made in InternalStart.
        Dim reg As New UnregisterListenerRequest()

        reg.ListenType = BcpProtocol.Database.DatabaseListenType.IHave
        reg.NetworkHandle = m_RegistrationRequest.NetworkHandle

        Dim unregTrans As BcpTransaction = Server.CommunicationManager.CreateTransaction(reg)
        unregTrans.Execute()
    End Sub

    Protected Overrides Function DecodeMessage(messageBytes As Byte()) As Object
        ' Every asynchronous message is decoded as an I-Have response, the same type that
        ' OnAsynchronousMessageReceived casts its message to.
        Dim ihave As Braretix.Network.Data.Bacnet.BcpProtocol.FieldBus.IHaveResponse = DirectCast(Braretix.Network.Data.Bacnet.BcpProtocol.BacnetBcpTransaction.BcpDecoderInstance.DecodeObject(GetType(Braretix.Network.Data.Bacnet.BcpProtocol.FieldBus.IHaveResponse), messageBytes), Braretix.Network.Data.Bacnet.BcpProtocol.FieldBus.IHaveResponse)

        Return ihave
    End Function

    ''' <summary>
    ''' Fills the remaining fields of args by reading six properties of the device's Device object
    ''' in one ReadPropertyMultiple, addressed to the MAC address and network number taken from the
    ''' I-Have. The call blocks until the transaction completes. If the transaction fails, args
    ''' keeps only the three fields the caller set. A property that returns an access error is
    ''' skipped, so its field keeps its default; for example, ObjectsCount stays 0 and DeviceName
    ''' stays Nothing.
    ''' </summary>
    Private Sub ReadDeviceProperties(args As DeviceDiscoveredEventArgs)
        Dim readReq As New Braretix.Network.Data.Bacnet.BcpProtocol.FieldBus.ReadPropertyMultipleRequest()

        readReq.MacAddress = args.MacAddress
        readReq.NetworkNumber = args.NetworkNumber

        Dim readspec As New ReadAccessSpecification()
        ' The Device object's instance is the device instance reported in the I-Have.
        readspec.ObjectIdentifier = New ObjectIdentifier(ObjectType.Device, args.DeviceObjectInstance)

        Dim propref As New PropertyReference()
        propref.PropertyIdentifier = PropertyIdentifier.ObjectName
        readspec.ListOfPropertyReferences.Add(propref)

        propref = New PropertyReference()
        propref.PropertyIdentifier = PropertyIdentifier.ModelName
        readspec.ListOfPropertyReferences.Add(propref)

        propref = New PropertyReference()
        propref.PropertyIdentifier = PropertyIdentifier.MaxApduLengthAccepted
        readspec.ListOfPropertyReferences.Add(propref)

        propref = New PropertyReference()
        propref.PropertyIdentifier = PropertyIdentifier.SegmentationSupported
        readspec.ListOfPropertyReferences.Add(propref)

        propref = New PropertyReference()
        propref.PropertyIdentifier = PropertyIdentifier.VendorIdentifier
        readspec.ListOfPropertyReferences.Add(propref)

        propref = New PropertyReference()
        propref.PropertyIdentifier = PropertyIdentifier.ObjectList
        ' Reading array index 0 of a BACnet array property returns its element count, so this
        ' yields the number of objects rather than the list itself.
        propref.PropertyArrayIndex = 0
        readspec.ListOfPropertyReferences.Add(propref)

        Dim AllProperties As New ReadPropertyMultipleSpecification()
        AllProperties.ListOfReadAccessSpecifications.Add(readspec)

        readReq.ReadSpecification = AllProperties

        Dim readPropertyTrans As BcpTransaction = Server.CommunicationManager.CreateTransaction(readReq)
        If readPropertyTrans.Execute() Then
            Dim response As Braretix.Network.Data.Bacnet.BcpProtocol.FieldBus.ReadPropertyMultipleSuccessResponse = DirectCast(readPropertyTrans.ResponseObject, Braretix.Network.Data.Bacnet.BcpProtocol.FieldBus.ReadPropertyMultipleSuccessResponse)


            ' Results are matched by property identifier rather than by position, so the order of
            ' the references above does not matter.
            For Each access As ReadAccessResult In response.ReadResult.ListOfReadAccessResults
                For Each result As ReadPropertyResult In access.ListOfResults
                    If result.ReadResult.PropertyAccessError IsNot Nothing Then
                        Continue For
                    Else
                        Select Case result.PropertyIdentifier
                            Case PropertyIdentifier.ObjectName
                                args.DeviceName = CStr(result.ReadResult.PropertyValue.Value)
                            Case PropertyIdentifier.ObjectList
                                args.ObjectsCount = CInt(result.ReadResult.PropertyValue.Value)
                            Case PropertyIdentifier.ModelName
                                args.ModelName = CStr(result.ReadResult.PropertyValue.Value)
                            Case PropertyIdentifier.MaxApduLengthAccepted
                                args.MaxApduLengthAccepted = CInt(result.ReadResult.PropertyValue.Value)
                            Case PropertyIdentifier.SegmentationSupported
                                ' Both enumerated values arrive as integers and are converted to
                                ' enum types; an unknown number still converts, to a value with no
                                ' named member.
                                args.SegmentationSupported = CType(CInt(result.ReadResult.PropertyValue.Value), SegmentationType)
                            Case PropertyIdentifier.VendorIdentifier
                                args.VendorIdentifier = CType(CInt(result.ReadResult.PropertyValue.Value), VendorIdentifier)
                        End Select
                    End If
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Runs once for each decoded I-Have. The property read finishes before the event is raised, so
    ''' a slow device delays its own event on this thread.
    ''' </summary>
    Protected Overrides Sub OnAsynchronousMessageReceived(message As Object)
        Dim ihave As Braretix.Network.Data.Bacnet.BcpProtocol.FieldBus.IHaveResponse = DirectCast(message, Braretix.Network.Data.Bacnet.BcpProtocol.FieldBus.IHaveResponse)

        Dim args As New DeviceDiscoveredEventArgs()

        args.DeviceObjectInstance = ihave.DeviceObjectInstance
        args.MacAddress = ihave.MacAddress
        args.NetworkNumber = ihave.NetworkNumber

        ReadDeviceProperties(args)

        OnDeviceDiscovered(args)
    End Sub

    Protected Overridable Sub OnDeviceDiscovered(e As DeviceDiscoveredEventArgs)
        ' When a synchronizer exists and the current thread is not its thread, the method posts
        ' itself there and returns at once; on that thread InvokeRequired is false, so the event
        ' is raised. BeginInvoke does not wait, so handlers may run after this call has returned.
        If Server.Synchronizer IsNot Nothing AndAlso Server.Synchronizer.InvokeRequired Then
            Server.Synchronizer.BeginInvoke(New DeviceDiscoveredCallback(AddressOf OnDeviceDiscovered), New Object() {e})
        Else
            RaiseEvent DeviceDiscovered(Me, e)
        End If
    End Sub
End Class
