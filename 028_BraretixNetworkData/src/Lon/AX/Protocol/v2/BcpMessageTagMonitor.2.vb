' Watches one message tag on an A-X device by linking the tag and registering listener codes on
' the server, then polling for stored messages on a timer. Each poll fetches and decodes the
' stored messages and raises one update event per message, moved to the server's synchronizer when
' it needs invoking. Every server call casts the current communication layer to
' CommunicationManager, so the server must be using that layer type.
Imports System.Timers
Imports Braretix.Network.Data.Lon.AX.Protocol

Namespace Lon.AX.Protocol.v2
    Public Class BcpMessageTagMonitor
        Inherits MessageTagMonitor

#Region "Members"
        ''' <summary>
        ''' Timer events arrive on pool threads; m_Timer_Elapsed guards against overlapping polls.
        ''' </summary>
        Private WithEvents m_Timer As New Timers.Timer
        ''' <summary>
        ''' 1 while a poll is running and 0 otherwise, changed only with Interlocked operations.
        ''' </summary>
        Private m_Polling As Integer
#End Region

#Region "Properties"
        Public Shadows ReadOnly Property Device As AXDevice
            Get
                Return DirectCast(MyBase.Device, AXDevice)
            End Get
        End Property

        Public Property TimeInterval As Double
            Get
                Return m_Timer.Interval
            End Get

            Set(value As Double)
                ' Zero or negative values are ignored, which keeps the previous interval.
                If value > 0 Then
                    m_Timer.Interval = value
                End If
            End Set
        End Property
#End Region

#Region "Constructors"
        Public Sub New(device As AXDevice, messageTagName As String, messageCode As Integer)
            MyBase.New(device, messageTagName, messageCode)

            ' Polls once a second unless TimeInterval is changed.
            m_Timer.Interval = 1000
        End Sub
#End Region

#Region "Public methods"
        Public Overrides Sub StartMonitoring()
            ' The tag link and code registration are done before the timer starts, so the first
            ' poll runs after the server has been told what to store.
            LinkToLocalLonDevice(MessageTagName)

            ' Register our messages codes.
            Dim code As Integer
            For Each code In RegisteredMessageCodes
                ' One RegisterLonListener transaction per code, run one after another; a failure
                ' throws and the timer is not started.
                InternalRegisterMessageCode(code)
            Next

            ' Start the timer.
            m_Timer.Start()
        End Sub

        Public Overrides Sub StopMonitoring()
            ' Unregister our message codes.
            Dim code As Integer
            ' Codes are unregistered before the timer stops, so one more poll may still run during
            ' this loop.
            For Each code In RegisteredMessageCodes
                InternalUnRegisterMessageCode(code)
            Next

            ' Stop timer.
            m_Timer.Stop()
        End Sub
#End Region

#Region "Protected methods"
        Protected Overrides Sub InternalRegisterMessageCode(code As Integer)
            DirectCast(DirectCast(Device.ObjectServer, AXObjectServer).CommunicationLayer, CommunicationManager).CreateTransaction(TransactionCommand.RegisterLonListener, 0, code, Device).Execute()
        End Sub

        Protected Overrides Sub InternalUnRegisterMessageCode(code As Integer)
            DirectCast(DirectCast(Device.ObjectServer, AXObjectServer).CommunicationLayer, CommunicationManager).CreateTransaction(TransactionCommand.UnregisterLonListener, 0, code, Device).Execute()
        End Sub
#End Region

#Region "Private methods"
        Private Sub LinkToLocalLonDevice(tagName As String)
            DirectCast(DirectCast(Device.ObjectServer, AXObjectServer).CommunicationLayer, CommunicationManager).CreateTransaction(TransactionCommand.LinkToLocalLonDevice, 0, tagName, Device).Execute()
        End Sub

        Public Function GetStoredMessages() As MessageGetStoredMsgs
            Dim decoder As New MessageDecoder
            Dim result As New MessageGetStoredMsgs
            Dim transaction = DirectCast(DirectCast(Device.ObjectServer, AXObjectServer).CommunicationLayer, CommunicationManager).CreateTransaction(TransactionCommand.GetStoredMessages, 0, Device)

            transaction.Execute()
            ' The raw reply bytes of the transaction are decoded into the result, which is then
            ' returned.
            decoder.Decode(result, transaction.ReceivedData.Data)

            Return result
        End Function

        ''' <summary>
        ''' Runs on a thread-pool thread. A tick that arrives while the previous poll is still
        ''' running is skipped.
        ''' </summary>
        Private Sub m_Timer_Elapsed(sender As Object, e As ElapsedEventArgs) Handles m_Timer.Elapsed
            If System.Threading.Interlocked.CompareExchange(m_Polling, 1, 0) <> 0 Then Return
            Try
                PollStoredMessages()
            Finally
                System.Threading.Interlocked.Exchange(m_Polling, 0)
            End Try
        End Sub

        Private Sub PollStoredMessages()
            ' Any failure while fetching ends this tick with no event; the next tick tries again.
            Dim storedMessages As New MessageGetStoredMsgs
            Try
                storedMessages = GetStoredMessages()
            Catch ex As Exception
                Return
            End Try

            ' Events are raised in the order of ResponseMessages, each carrying the message data
            ' and code.
            If storedMessages.NumberOfMessages > 0 Then
                Dim message As MessageExplicitMsgResponse

                For Each message In storedMessages.ResponseMessages
                    If Device.ObjectServer.Synchronizer IsNot Nothing AndAlso Device.ObjectServer.Synchronizer.InvokeRequired Then
                        Device.ObjectServer.Synchronizer.Invoke(Sub(arg As Object) OnUpdateReceived(DirectCast(arg, MessageTagUpdateReceivedEventArgs)), {New MessageTagUpdateReceivedEventArgs(Device, message.Data, message.MessageCode)})
                    Else
                        OnUpdateReceived(New MessageTagUpdateReceivedEventArgs(Device, message.Data, message.MessageCode))
                    End If
                Next
            End If
        End Sub

#End Region

    End Class
End Namespace
