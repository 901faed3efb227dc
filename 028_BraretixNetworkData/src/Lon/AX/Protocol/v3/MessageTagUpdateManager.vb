' Registers a listener for message tag updates on a network, optionally narrowed to one device.
' Each asynchronous message is decoded into a MessageTagUpdateEvent, and one
' MessageTagUpdateReceived event is raised per code/data pair, with optional filtering by code.
' InternalStart sends a register request whose listen type is the first entry of
' MessageCodesFilter. InternalStop sends the matching unregister with the same handles, so that
' list must hold at least one code before either runs. Events are raised on the
' SynchronizingObject's thread when one is set and needs invoking.
#Region " Imports "

Imports System.ComponentModel

Imports Braretix.Network.Data.BcpProtocol.v3
Imports Braretix.Network.Data.BcpProtocol.v3.Database

#End Region

Namespace Lon.AX.Protocol.v3
    Public Class MessageTagUpdateManager
        Inherits AsynchronousOperationManager
        ''' <summary>
        ''' Filled in the constructor and kept. InternalStop copies its handles so that the
        ''' unregister targets the same network and object as the registration.
        ''' </summary>
        Private m_RegistrationRequest As RegisterListenerRequest = New RegisterListenerRequest()
        Private m_FilterMessages As Boolean
        ''' <summary>
        ''' Its first entry is also the listen type sent on start and stop; the whole list is used
        ''' for filtering only when FilterMessages is True.
        ''' </summary>
        Private m_MessageCodesFilter As List(Of Integer) = New List(Of Integer)()

        Public ReadOnly Property MessageCodesFilter() As List(Of Integer)
            Get
                Return m_MessageCodesFilter
            End Get
        End Property

        Public Property FilterMessages() As Boolean
            Get
                Return m_FilterMessages
            End Get
            Set(ByVal value As Boolean)
                m_FilterMessages = value
            End Set
        End Property

        Public Event MessageTagUpdateReceived(ByVal sender As Object, ByVal e As MessageTagUpdateReceivedEventArgs)

        Public Sub New(ByVal communicationManager As BcpCommunicationManager, ByVal timeOut As Integer, ByVal networkHandle As String)
            ' Uses an empty device handle, so only the network handle narrows the registration.
            Me.New(communicationManager, timeOut, networkHandle, String.Empty)
        End Sub

        Public Sub New(ByVal communicationManager As BcpCommunicationManager, ByVal timeOut As Integer, ByVal networkHandle As String, ByVal deviceHandle As String)
            MyBase.New(communicationManager, timeOut)
            m_RegistrationRequest.ObjectHandle = deviceHandle
            m_RegistrationRequest.NetworkHandle = networkHandle
            m_RegistrationRequest.TimeOut = timeOut
        End Sub

        Protected Overrides Sub InternalStart()
            ' Reading entry 0 throws ArgumentOutOfRangeException when the filter list is empty.
            m_RegistrationRequest.ListenType = Me.MessageCodesFilter(0)
            Dim transaction As BcpTransaction = CommunicationManager.CreateTransaction(m_RegistrationRequest)
            transaction.Execute()
        End Sub

        Protected Overrides Sub InternalStop()
            Dim request As UnregisterListenerRequest = New UnregisterListenerRequest()
            request.ObjectHandle = m_RegistrationRequest.ObjectHandle
            request.ListenType = Me.MessageCodesFilter(0)
            request.NetworkHandle = m_RegistrationRequest.NetworkHandle
            Dim transaction As BcpTransaction = CommunicationManager.CreateTransaction(request)
            transaction.Execute()
        End Sub

        Protected Overrides Function DecodeMessage(ByVal messageBytes() As Byte) As Object
            ' Uses the decoder shared by LonBcpTransaction, so updates are decoded with the same
            ' rules as transaction responses.
            Return DirectCast(LonBcpTransaction.BcpDecoderInstance.DecodeObject(GetType(MessageTagUpdateEvent), messageBytes), MessageTagUpdateEvent)
        End Function

        Protected Overrides Sub OnAsynchronousMessageReceived(ByVal message As Object)
            If message Is Nothing Then
                Return
            End If

            Dim messageTagUpdateEvent As MessageTagUpdateEvent = DirectCast(message, MessageTagUpdateEvent)

            ' MessageCode and MessageData are read as parallel lists at the same index. With codes
            ' {3, 7}, filtering on and filter {7}, only one event is raised, for code 7.
            For i As Integer = 0 To messageTagUpdateEvent.MessageCode.Count - 1
                If m_FilterMessages AndAlso Not m_MessageCodesFilter.Contains(messageTagUpdateEvent.MessageCode(i)) Then
                    Continue For
                End If
                Dim messageTagUpdateReceivedEventArgs As MessageTagUpdateReceivedEventArgs = New MessageTagUpdateReceivedEventArgs(Nothing, messageTagUpdateEvent.MessageData(i), messageTagUpdateEvent.MessageCode(i))
                OnMessageTagUpdateReceived(messageTagUpdateReceivedEventArgs)
            Next
        End Sub

        Protected Overridable Sub OnMessageTagUpdateReceived(ByVal e As MessageTagUpdateReceivedEventArgs)
            'This make sure it is thread safe when we raise events. Typically an event should be raised on the thread that registered for it, not on the thread
            'that performs the transaction.
            If Me.SynchronizingObject IsNot Nothing AndAlso Me.SynchronizingObject.InvokeRequired Then
                ' BeginInvoke queues a call to this same method on the synchronizing thread and
                ' returns at once; there InvokeRequired is False, so the event is raised from the
                ' else branch.
                Me.SynchronizingObject.BeginInvoke(New MessageTagUpdateReceivedCallback(AddressOf OnMessageTagUpdateReceived), New Object() {e})
            Else
                RaiseEvent MessageTagUpdateReceived(Me, e)
            End If
        End Sub

        Private Delegate Sub MessageTagUpdateReceivedCallback(ByVal e As MessageTagUpdateReceivedEventArgs)

    End Class
End Namespace
