' Finds BACnet devices on one network. It registers an I-Am listener for the network handle, then
' broadcasts a Who-Is limited to an instance range. Each I-Am message that arrives is decoded and
' copied into DeviceDiscoveredEventArgs. The manager then fills in name, model and object count
' with one ReadPropertyMultiple call, and raises DeviceDiscovered on the synchronizer's thread
' when one is set. Stopping removes the listener.
Imports Braretix.Network.Data.Bacnet.BcpProtocol.FieldBus
Imports Braretix.Network.Data.BcpProtocol
Imports Braretix.Network.Data.BcpProtocol.v3
Imports Braretix.Network.Data.BcpProtocol.v3.Database

Public Class DeviceDiscoveryManager
    Inherits AsynchronousOperationManager

    Public Event DeviceDiscovered(ByVal sender As Object, ByVal e As DeviceDiscoveredEventArgs)


    Private m_RegistrationRequest As New RegisterListenerRequest()
    Private m_WhoIsRequest As New WhoIsRequest()


    Public Sub New(ByVal server As BacnetObjectServer, ByVal timeOut As Integer, ByVal networkHandle As String)
        ' Passes -1 as both the low and high device instance.
        Me.New(server, timeOut, networkHandle, -1, -1)
    End Sub

    Public Sub New(ByVal server As BacnetObjectServer, ByVal timeOut As Integer, ByVal networkHandle As String, ByVal lowInstance As Integer, ByVal highInstance As Integer)
        MyBase.New(server, timeOut)

        m_RegistrationRequest.NetworkHandle = networkHandle
        m_RegistrationRequest.ListenType = BcpProtocol.Database.DatabaseListenType.IAm
        m_RegistrationRequest.TimeOut = timeOut

        m_WhoIsRequest.DeviceLowInstance = lowInstance
        m_WhoIsRequest.DeviceHighInstance = highInstance
    End Sub

    Protected Overrides Sub InternalStart()
        Dim transaction As BcpTransaction = Me.Server.CommunicationManager.CreateTransaction(m_RegistrationRequest)

        ' The Who-Is goes out only after the listener is registered, so replies cannot arrive
        ' before anything is listening. If registration fails, nothing is sent.
        If transaction.Execute() Then
            transaction = Me.Server.CommunicationManager.CreateTransaction(m_WhoIsRequest)
            transaction.Execute()
        End If
    End Sub

    Protected Overrides Sub InternalStop()
        Dim unregRequest As New UnregisterListenerRequest()
        unregRequest.ListenType = BcpProtocol.Database.DatabaseListenType.IAm
        unregRequest.NetworkHandle = m_RegistrationRequest.NetworkHandle

        Dim transaction As BcpTransaction = Me.Server.CommunicationManager.CreateTransaction(unregRequest)
        transaction.Execute()
    End Sub

    ''' <summary>
    ''' Every incoming message is decoded as an IAmResponse.
    ''' </summary>
    Protected Overrides Function DecodeMessage(ByVal messageBytes() As [Byte]) As Object
        Dim iAmMessage As IAmResponse = CType(BcpProtocol.BacnetBcpTransaction.BcpDecoderInstance.DecodeObject(GetType(IAmResponse), messageBytes), IAmResponse)

        Return iAmMessage
    End Function

    ''' <summary>
    ''' Matches the OnDeviceDiscovered signature so that method can be queued through BeginInvoke.
    ''' </summary>
    Private Delegate Sub DeviceDiscoveredCallback(ByVal e As DeviceDiscoveredEventArgs)

    ''' <summary>
    ''' Runs on the thread that received the I-Am message and blocks it until the read transaction
    ''' finishes. If the transaction fails, the args keep only the I-Am fields.
    ''' </summary>
    Private Sub ReadDeviceProperties(ByVal args As DeviceDiscoveredEventArgs)
        Dim readRequest As New ReadPropertyMultipleRequest()
        readRequest.MacAddress = args.MacAddress
        readRequest.NetworkNumber = args.NetworkNumber

        Dim readAccess As New ReadAccessSpecification()
        readAccess.ObjectIdentifier = New ObjectIdentifier(ObjectType.Device, args.DeviceObjectInstance)

        Dim readSpec As PropertyReference = New PropertyReference()
        readSpec.PropertyIdentifier = PropertyIdentifier.ObjectName
        readAccess.ListOfPropertyReferences.Add(readSpec)

        readSpec = New PropertyReference()
        readSpec.PropertyIdentifier = PropertyIdentifier.ModelName
        readAccess.ListOfPropertyReferences.Add(readSpec)

        readSpec = New PropertyReference()
        readSpec.PropertyIdentifier = PropertyIdentifier.ObjectList
        ' Array index 0 asks for the length of the object list, not its entries.
        readSpec.PropertyArrayIndex = 0
        readAccess.ListOfPropertyReferences.Add(readSpec)

        Dim readPropertyMultiple As New ReadPropertyMultipleSpecification()
        readPropertyMultiple.ListOfReadAccessSpecifications.Add(readAccess)

        readRequest.ReadSpecification = readPropertyMultiple

        Dim readTransaction As BcpTransaction = Me.Server.CommunicationManager.CreateTransaction(readRequest)

        If readTransaction.Execute() Then
            Dim readResponse As ReadPropertyMultipleSuccessResponse = CType(readTransaction.ResponseObject, ReadPropertyMultipleSuccessResponse)

            For Each readAccessResult As ReadAccessResult In readResponse.ReadResult.ListOfReadAccessResults
                For Each readResult As ReadPropertyResult In readAccessResult.ListOfResults
                    ' Properties that returned an access error are skipped and keep their default
                    ' values.
                    If readResult.ReadResult.PropertyAccessError IsNot Nothing Then
                        Continue For
                    End If

                    Select Case readResult.PropertyIdentifier
                        Case PropertyIdentifier.ObjectName
                            args.DeviceName = CStr(readResult.ReadResult.PropertyValue.Value)
                            Exit Select
                        Case PropertyIdentifier.ModelName
                            args.ModelName = CStr(readResult.ReadResult.PropertyValue.Value)
                            Exit Select
                        Case PropertyIdentifier.ObjectList
                            args.ObjectsCount = CInt(readResult.ReadResult.PropertyValue.Value)
                            Exit Select
                    End Select
                Next
            Next
        End If
    End Sub

    Protected Overrides Sub OnAsynchronousMessageReceived(ByVal message As Object)
        Dim iAmMessage As IAmResponse = CType(message, IAmResponse)

        Dim args As New DeviceDiscoveredEventArgs()
        args.DeviceObjectInstance = iAmMessage.DeviceObjectInstance
        args.MacAddress = iAmMessage.MacAddress
        args.MaxApduLengthAccepted = iAmMessage.MaxApduLengthAccepted
        args.NetworkNumber = iAmMessage.NetworkNumber
        args.SegmentationSupported = iAmMessage.SegmentationSupported
        args.VendorIdentifier = iAmMessage.VendorIdentifier

        ' The property read finishes before the event is raised, so handlers see the name, model
        ' and count when they were readable.
        ReadDeviceProperties(args)
        OnDeviceDiscovered(args)
    End Sub

    Protected Overridable Sub OnDeviceDiscovered(ByVal e As DeviceDiscoveredEventArgs)
        ' When called off the synchronizer's thread, this queues itself onto that thread and
        ' returns without waiting. On that thread InvokeRequired is false, so the event is raised
        ' there.
        If Server.Synchronizer IsNot Nothing AndAlso Server.Synchronizer.InvokeRequired Then
            Server.Synchronizer.BeginInvoke(New DeviceDiscoveredCallback(AddressOf OnDeviceDiscovered), New Object() {e})
            Return
        End If

        RaiseEvent DeviceDiscovered(Me, e)
    End Sub

End Class
