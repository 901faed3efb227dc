Imports System.Timers

Namespace Lon.AX.Protocol.v2

    ''' <summary>
    ''' Polls the device for stored messages on a timer and raises one update per message. Every
    ''' request casts the server's layer to CommunicationManager, so the server must use a layer of
    ''' that type.
    ''' </summary>
    Public Class BcpMessageTagMonitor
        Inherits MessageTagMonitor

        Private WithEvents m_Timer As System.Timers.Timer
        Private m_Polling As Integer


        Public Property TimeInterval As Double
            Get
                Return m_Timer.Interval
            End Get

            Set(value As Double)
                ' Non-positive values are ignored, because Timer.Interval throws ArgumentException
                ' for them.
                If value > 0 Then
                    m_Timer.Interval = value
                End If
            End Set
        End Property

        Public Sub New(device As AXDevice, messageTagName As String, messageCode As Integer)
            MyBase.New(device, messageTagName, messageCode)

            m_Timer = New System.Timers.Timer()
            ' One second between polls until TimeInterval changes it.
            m_Timer.Interval = 1000

        End Sub


        Public Overrides Sub StartMonitoring()

            ' First link the tag.
            LinkToLocalLonDevice(MessageTagName)

            ' Register message code.
            For Each code As Integer In RegisteredMessageCodes
                ' Codes are registered before the timer starts, so the first poll already covers
                ' them.
                InternalRegisterMessageCode(code)
            Next code

            ' re start the timer
            m_Timer.Start()
        End Sub

        Public Overrides Sub StopMonitoring()

            ' Unregister message code.
            For Each code As Integer In RegisteredMessageCodes
                ' Codes are unregistered before the timer stops.
                InternalUnRegisterMessageCode(code)
            Next code

            ' stop the timer.
            m_Timer.Stop()
        End Sub

        Protected Overrides Sub InternalRegisterMessageCode(code As Integer)

            ' Create transaction to linked device.
            Dim transaction As BcpTransaction = CType(CType(Device.ObjectServer, AXObjectServer).CommunicationLayer, CommunicationManager).CreateTransaction(TransactionCommand.RegisterLonListener, 0, code, CType(Device, AXDevice))

            ' Execute the request.
            transaction.Execute()
        End Sub

        Protected Overrides Sub InternalUnRegisterMessageCode(code As Integer)
            ' Create transaction to linked device.
            Dim transaction As BcpTransaction = CType(CType(Device.ObjectServer, AXObjectServer).CommunicationLayer, CommunicationManager).CreateTransaction(TransactionCommand.UnregisterLonListener, 0, code, CType(Device, AXDevice))

            ' Execute the request.
            transaction.Execute()
        End Sub
        ''' <summary>
        ''' Links The local LON device to the given tag name.
        ''' </summary>
        ''' <param name="tagName">The tag name.</param>
        Private Sub LinkToLocalLonDevice(tagName As String)
            ' Create BCP request object.
            Dim transaction As BcpTransaction = CType(CType(Device.ObjectServer, AXObjectServer).CommunicationLayer, CommunicationManager).CreateTransaction(TransactionCommand.LinkToLocalLonDevice, 0, tagName, CType(Device, AXDevice))

            ' Execute the transaction.
            transaction.Execute()
        End Sub

        ''' <summary>
        ''' Gets the stored messages.
        ''' </summary>
        ''' <returns>A <see cref="MessageGetStoredMsgs"/>.</returns>
        Public Function GetStoredMessages() As MessageGetStoredMsgs
            ' Create the decoder and the object to be decoded.
            Dim decoder As MessageDecoder = New MessageDecoder()
            Dim response As MessageGetStoredMsgs = New MessageGetStoredMsgs()

            ' Create the transaction object.
            Dim transaction As BcpTransaction = CType(CType(Device.ObjectServer, AXObjectServer).CommunicationLayer, CommunicationManager).CreateTransaction(TransactionCommand.GetStoredMessages, 0, CType(Device, AXDevice))

            ' Execute the transaction.
            transaction.Execute()

            ' Decode the received data.
            decoder.Decode(response, transaction.ReceivedData.Data)

            Return response
        End Function

        ' Timer elapsed.
        Private Sub m_Timer_Elapsed(sender As Object, e As ElapsedEventArgs) Handles m_Timer.Elapsed
            ' Elapsed runs on a thread-pool thread. A tick that arrives while the previous poll is
            ' still running is skipped.
            If System.Threading.Interlocked.CompareExchange(m_Polling, 1, 0) <> 0 Then Return
            Try
                PollStoredMessages()
            Finally
                System.Threading.Interlocked.Exchange(m_Polling, 0)
            End Try
        End Sub

        Private Sub PollStoredMessages()

            ' Create the stored request object.
            Dim response As MessageGetStoredMsgs = New MessageGetStoredMsgs()

            ' A failed poll raises nothing and the next tick tries again.
            Try

                ' Get the stored message
                response = GetStoredMessages()

            Catch ex As Exception
                Return
            End Try

            ' Was there a message.
            If response.NumberOfMessages > 0 Then

                ' YES---> Loop through each message and trigger a value changed event
                For Each msg As MessageExplicitMsgResponse In response.ResponseMessages

                    ' Each update carries the monitor's Device, not a device taken from the
                    ' message.
                    OnUpdateReceived(New MessageTagUpdateReceivedEventArgs(Device, msg.Data, msg.MessageCode))
                Next msg
            End If
        End Sub
    End Class
End Namespace
