' Listens for BACnet UnconfirmedPrivateTransfer messages from one device and turns each one into a
' PrivateTransferMessageReceived event. The constructor fills one RegisterListenerRequest with the
' network and device handles. InternalStart sends that request as a transaction, and InternalStop
' sends a matching UnregisterListenerRequest built from the same handles. Incoming bytes go
' through DecodeMessage, which decodes them and can drop them by service number, and
' OnAsynchronousMessageReceived then copies the decoded fields into event arguments. The interface
' Start and Stop map onto the inherited Start and Stop.
Imports Braretix.Network.Data.Bacnet.BcpProtocol.FieldBus
Imports Braretix.Network.Data.BcpProtocol
Imports Braretix.Network.Data.BcpProtocol.v3
Imports Braretix.Network.Data.BcpProtocol.v3.Database

''' <summary>
''' Registers a private transfer listener for one device and raises PrivateTransferMessageReceived
''' for each UnconfirmedPrivateTransfer the station passes on.
''' </summary>
Public Class UnconfirmedPrivateTransferManager
    Inherits AsynchronousOperationManager
    Implements IUnconfirmedPrivateTransferManager

    Public Event PrivateTransferMessageReceived As IUnconfirmedPrivateTransferManager.PrivateTransferMessageReceivedEventHandler Implements IUnconfirmedPrivateTransferManager.PrivateTransferMessageReceived

    ''' <summary>
    ''' Built once in the constructor and sent unchanged on each start; InternalStop also reads its
    ''' handles from here, so the unregistration targets the same network and device.
    ''' </summary>
    Private m_RegistrationRequest As New RegisterListenerRequest()
    ''' <summary>
    ''' Handed out by reference through ServiceNumbersFilter, so callers add and remove service
    ''' numbers in this list directly.
    ''' </summary>
    Private m_ServiceNumbersFilter As New List(Of Integer)
    Private m_FilterMessages As Boolean

    Public Sub New(ByVal server As BacnetObjectServer, ByVal timeOut As Integer, ByVal networkHandle As String, ByVal deviceHandle As String)
        MyBase.New(server, timeOut)

        m_RegistrationRequest.NetworkHandle = networkHandle
        m_RegistrationRequest.ObjectHandle = deviceHandle
        m_RegistrationRequest.ListenType = BcpProtocol.Database.DatabaseListenType.PrivateTransfer
        ' The listener timeout is the same value the base manager receives.
        m_RegistrationRequest.TimeOut = timeOut
    End Sub

    Public ReadOnly Property ServiceNumbersFilter() As List(Of Integer) Implements IUnconfirmedPrivateTransferManager.ServiceNumbersFilter
        Get
            Return m_ServiceNumbersFilter
        End Get
    End Property

    ''' <summary>
    ''' When set, only messages whose service number is in ServiceNumbersFilter are raised.
    ''' </summary>
    Public Property FilterMessages() As Boolean Implements IUnconfirmedPrivateTransferManager.FilterMessages
        Get
            Return m_FilterMessages
        End Get
        Set(ByVal value As Boolean)
            m_FilterMessages = value
        End Set
    End Property

    Private Sub StartMonitor() Implements IUnconfirmedPrivateTransferManager.Start
        Me.Start()
    End Sub

    Private Sub StopMonitor() Implements IUnconfirmedPrivateTransferManager.Stop
        Me.Stop()
    End Sub

    Protected Overrides Sub InternalStart()
        Dim transaction As BcpTransaction = Me.Server.CommunicationManager.CreateTransaction(m_RegistrationRequest)
        transaction.Execute()
    End Sub

    Protected Overrides Sub InternalStop()
        Dim unregRequest As New UnregisterListenerRequest()
        unregRequest.ListenType = BcpProtocol.Database.DatabaseListenType.PrivateTransfer
        unregRequest.NetworkHandle = m_RegistrationRequest.NetworkHandle
        unregRequest.ObjectHandle = m_RegistrationRequest.ObjectHandle

        Dim transaction As BcpTransaction = Me.Server.CommunicationManager.CreateTransaction(unregRequest)
        transaction.Execute()
    End Sub

    Protected Overrides Function DecodeMessage(ByVal messageBytes() As Byte) As Object
        Dim message As UnconfirmedPrivateTransferResponse = CType(BcpProtocol.BacnetBcpTransaction.BcpDecoderInstance.DecodeObject(GetType(UnconfirmedPrivateTransferResponse), messageBytes), UnconfirmedPrivateTransferResponse)

        ' With filtering on, an empty list drops every message; for service number 5 and a list
        ' holding 3 and 7, Nothing is returned instead of the message. With filtering off, the
        ' list is ignored.
        If m_FilterMessages AndAlso Not m_ServiceNumbersFilter.Contains(message.ServiceNumber) Then
            Return Nothing
        End If
        Return message
    End Function

    Protected Overrides Sub OnAsynchronousMessageReceived(ByVal message As Object)
        ' The cast relies on the object coming from DecodeMessage, which returns only this type or
        ' Nothing.
        Dim transfer As UnconfirmedPrivateTransferResponse = CType(message, UnconfirmedPrivateTransferResponse)

        Dim args As New PrivateTransferMessageReceivedEventArgs()
        args.NetworkNumber = transfer.NetworkNumber
        args.MacAddress = transfer.MacAddress
        args.ServiceNumber = transfer.ServiceNumber
        ' The service parameters are passed on as decoded, as the event's private data.
        args.PrivateData = transfer.ServiceParameters

        RaiseEvent PrivateTransferMessageReceived(Me, args)
    End Sub

End Class
