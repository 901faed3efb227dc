Imports System.Threading
Imports Braretix.Shared.Runtime

Namespace BcpProtocol.v3

    Public Class BcpIncomingMessageManager

        ' Members
        Private m_ReceivingThread As Thread
        ' ManualResetEvents used to wait for particular incoming messages.
        Private m_WaitingThreadsResetEvents As New Dictionary(Of Integer, ManualResetEvent)
        Private m_WaitingThreadsIncomingMessages As New Dictionary(Of Integer, BcpIncomingMessage)
        Private m_ReservedIncomingMessages As New List(Of Integer)
        Private m_Stream As Net.Sockets.NetworkStream
        Private m_Running As Boolean
        Private m_LockingObject As New Object
        Private m_ConnectionLost As Boolean

        ''' <summary>
        ''' Is raised when a new message is received by the manager.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        Public Event MessageReceived(sender As Object, e As MessageReceivedEventArgs)

        ''' <summary>
        ''' Is raised when the link connexion is lost. It implies that the manager is stopped.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        Public Event ConnectionLost(sender As Object, e As EventArgs)


        ''' <summary>
        ''' Initializes a new instance of the BcpIncomingMessageManager class.
        ''' </summary>
        ''' <param name="stream"></param>
        Public Sub New(stream As Net.Sockets.NetworkStream)
            m_Stream = stream
            m_ReceivingThread = New Thread(New ThreadStart(AddressOf CheckIncomingMessages))
            m_ReceivingThread.IsBackground = True
        End Sub

        ''' <summary>
        ''' Starts processing incoming message after connexion has been established.
        ''' </summary>        
        Public Sub Start()
            If Not m_Running Then
                m_ReceivingThread.Start()
                m_Running = True
            End If
        End Sub

        ''' <summary>
        ''' Stops processing incoming message.
        ''' </summary>        
        Public Sub [Stop]()
            m_ReceivingThread.Abort()
        End Sub

        ''' <summary>
        ''' Checks for incoming message (through the network stream) for any messages.
        ''' Ignore all incoming messages matched a waited message, or issue
        ''' a MessageReceived event for a new message.
        ''' </summary>        
        Private Sub CheckIncomingMessages()
            Try
                While True
                    Try
                        ReadNextMessage()

                    Catch ex As BcpTransactionException
                        ErrorManager.LogError(ex)
                    Catch ex As IO.IOException
                        ErrorManager.LogError(ex)
                    End Try
                End While

            Catch ex As ThreadAbortException

            Catch ex As BcpConnectionLostException
                m_ConnectionLost = True
                OnConnectionLost(New EventArgs)
            Finally
                m_Running = False

                SyncLock m_LockingObject
                    m_WaitingThreadsIncomingMessages.Clear()
                    For Each element As KeyValuePair(Of Integer, ManualResetEvent) In m_WaitingThreadsResetEvents
                        element.Value.Set()
                    Next
                End SyncLock
            End Try
        End Sub

        Private Sub ReadNextMessage()
            Dim incomingMessage As New BcpIncomingMessage(m_Stream)

            incomingMessage.Execute()

            If incomingMessage.Data.TransactionType = TransactionType.Response Then
                ' This message is a response from another transaction: set the reset
                ' event of the thread waiting for the message.
                SyncLock m_LockingObject
                    If m_WaitingThreadsResetEvents.ContainsKey(incomingMessage.Data.SequenceNumber) _
                        AndAlso Not m_WaitingThreadsIncomingMessages.ContainsKey(incomingMessage.Data.SequenceNumber) Then
                        ' Cache the message before setting the reset event so when the
                        ' thread will awake, the message will be available.
                        m_WaitingThreadsIncomingMessages.Add(incomingMessage.Data.SequenceNumber, incomingMessage)
                        m_WaitingThreadsResetEvents(incomingMessage.Data.SequenceNumber).Set()
                    Else
                        ' Response with no request?
                        If m_ReservedIncomingMessages.Contains(incomingMessage.Data.SequenceNumber) Then
                            m_WaitingThreadsIncomingMessages.Add(incomingMessage.Data.SequenceNumber, incomingMessage)
                            m_ReservedIncomingMessages.Remove(incomingMessage.Data.SequenceNumber)
                        End If
                    End If
                End SyncLock
            Else
                ' New incoming request: raise the MessageReceived event.
                OnMessageReceived(New MessageReceivedEventArgs(incomingMessage))
            End If
        End Sub

        ''' <summary>
        ''' Waits for the message having the sequence number passed as parameter.
        ''' </summary>
        ''' <param name="messageSequenceNumber">The sequence number of the message to wait for.</param>
        ''' <returns>An incoming message based on the sequence number, or nothing if an error occured while waiting for the message.</returns>
        ''' <remarks></remarks>
        Public Function WaitForMessageResponse(ByVal messageSequenceNumber As Integer, ByVal timeout As Integer) As BcpIncomingMessage
            Dim resetEvent As ManualResetEvent
            Dim incomingMessage As BcpIncomingMessage = Nothing

            If m_ConnectionLost Then
                Throw New BcpConnectionLostException()
            End If

            SyncLock m_LockingObject
                If m_WaitingThreadsIncomingMessages.ContainsKey(messageSequenceNumber) Then
                    incomingMessage = m_WaitingThreadsIncomingMessages(messageSequenceNumber)
                    m_WaitingThreadsIncomingMessages.Remove(messageSequenceNumber)
                End If

                If incomingMessage IsNot Nothing Then
                    Return incomingMessage
                End If

                resetEvent = New ManualResetEvent(False)
                m_WaitingThreadsResetEvents.Add(messageSequenceNumber, resetEvent)
            End SyncLock

            resetEvent.WaitOne(timeout, False)

            SyncLock m_LockingObject
                If m_WaitingThreadsIncomingMessages.ContainsKey(messageSequenceNumber) Then
                    incomingMessage = m_WaitingThreadsIncomingMessages(messageSequenceNumber)
                    m_WaitingThreadsIncomingMessages.Remove(messageSequenceNumber)
                End If

                m_WaitingThreadsResetEvents(messageSequenceNumber).Close()
                m_WaitingThreadsResetEvents.Remove(messageSequenceNumber)
                m_ReservedIncomingMessages.Remove(messageSequenceNumber)
            End SyncLock

            If m_ConnectionLost Then
                Throw New BcpConnectionLostException()
            Else
                Return incomingMessage
            End If
        End Function

        Public Sub ReserveIncomingMessageAsTransactionResponse(messageSequenceNumber As Integer)
            SyncLock m_LockingObject
                If Not m_ReservedIncomingMessages.Contains(messageSequenceNumber) Then
                    m_ReservedIncomingMessages.Add(messageSequenceNumber)
                End If
            End SyncLock
        End Sub

        ''' <summary>
        ''' Raises the MessageReceived event.
        ''' </summary>
        ''' <param name="e"></param>
        Private Sub OnMessageReceived(ByVal e As MessageReceivedEventArgs)
            RaiseEvent MessageReceived(Me, e)
        End Sub

        ''' <summary>
        ''' Raises the ConnectionLost event.
        ''' </summary>
        ''' <param name="e"></param>       
        Protected Overridable Sub OnConnectionLost(ByVal e As EventArgs)
            RaiseEvent ConnectionLost(Me, e)
        End Sub


    End Class

End Namespace
