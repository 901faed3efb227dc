' Base class for a background operation that collects device messages until it is stopped or times
' out. Start subscribes to the communication manager's MessageReceived, calls InternalStart,
' starts the optional timeout timer and starts a worker thread. Each incoming message loses a
' 16-byte header and is decoded by DecodeMessage on the receiving thread. The result is queued,
' and an AutoResetEvent wakes the worker, which passes each object to
' OnAsynchronousMessageReceived. Stop runs from the caller or the timer: it unsubscribes, wakes
' the worker, calls InternalStop and raises ProcessFinished. Subclasses supply InternalStart,
' InternalStop, DecodeMessage and OnAsynchronousMessageReceived.
Namespace BcpProtocol.v3
    Public MustInherit Class AsynchronousOperationManager
        Private m_CommunicationManager As BcpCommunicationManager
        Private m_SynchronizingObject As ComponentModel.ISynchronizeInvoke
        Private m_DurationTimer As Timers.Timer
        Private m_Running As Boolean
        Private m_ResponsesToProcess As New Queue(Of Object)
        Private m_CheckThread As Threading.Thread
        Private m_ResetEvent As Threading.AutoResetEvent
        Private m_StopLock As New Object

        Public ReadOnly Property CommunicationManager As BcpCommunicationManager
            Get
                Return m_CommunicationManager
            End Get
        End Property

        Public Overridable Property SynchronizingObject As ComponentModel.ISynchronizeInvoke
            Get
                Return m_SynchronizingObject
            End Get
            Set(value As ComponentModel.ISynchronizeInvoke)
                m_SynchronizingObject = value
            End Set
        End Property

        Public Event ProcessFinished(sender As Object, e As EventArgs)

        ''' <summary>
        ''' timeOut is in seconds, so 30 gives a 30000 ms interval. Zero or less creates no timer,
        ''' and the worker then waits with no limit.
        ''' </summary>
        Protected Sub New(communicationManager As BcpCommunicationManager, timeOut As Integer)
            Me.m_CommunicationManager = communicationManager

            If timeOut > 0 Then
                m_DurationTimer = New Timers.Timer
                m_DurationTimer.Interval = timeOut * 1000
            End If
        End Sub

        Public Sub Start()
            If Not m_Running Then
                m_ResetEvent = New Threading.AutoResetEvent(False)
                ' Drops responses left over from an earlier run before new messages can arrive.
                m_ResponsesToProcess.Clear()
                AddHandler m_CommunicationManager.MessageReceived, AddressOf OnMessageReceived
                InternalStart()

                m_CheckThread = New Threading.Thread(AddressOf OnCheckMessages)

                If m_DurationTimer IsNot Nothing Then
                    AddHandler m_DurationTimer.Elapsed, AddressOf OnTimerElapsed
                    ' When a SynchronizingObject is set, Elapsed, and with it the timeout Stop, is
                    ' marshalled onto that object's thread.
                    m_DurationTimer.SynchronizingObject = m_SynchronizingObject
                    m_DurationTimer.Start()
                End If

                ' Set before the thread starts so the worker's loop condition holds on its first
                ' check.
                m_Running = True

                m_CheckThread.Start()
            End If
        End Sub

        Public Sub [Stop]()
            ' Only the caller that turns m_Running off goes on, so a timeout and a Stop at the
            ' same time finish the operation once.
            Dim wasRunning As Boolean
            SyncLock m_StopLock
                wasRunning = m_Running
                m_Running = False
            End SyncLock
            If wasRunning Then
                RemoveHandler m_CommunicationManager.MessageReceived, AddressOf OnMessageReceived

                ' Wakes the worker so it sees m_Running is False and leaves its loop.
                m_ResetEvent.Set()
                m_ResetEvent.Close()

                If m_DurationTimer IsNot Nothing Then
                    m_DurationTimer.Stop()
                    RemoveHandler m_DurationTimer.Elapsed, AddressOf OnTimerElapsed
                End If

                InternalStop()
                OnProcessFinished(EventArgs.Empty)
            End If
        End Sub

        Protected MustOverride Sub InternalStart()
        Protected MustOverride Sub InternalStop()
        Protected MustOverride Sub OnAsynchronousMessageReceived(message As Object)

        Private Sub OnCheckMessages()
            Dim needsToCheckMessage As Boolean = True

            ' The loop ends when a timed wait goes a whole timer interval without a signal
            ' (WaitOne returns False) or when the operation stops.
            Do While (needsToCheckMessage And m_Running)
                If m_DurationTimer IsNot Nothing Then
                    needsToCheckMessage = m_ResetEvent.WaitOne(CInt(m_DurationTimer.Interval), False)
                Else
                    needsToCheckMessage = m_ResetEvent.WaitOne()
                End If

                If Not m_Running Then
                    Exit Do
                End If

                Dim responses As New List(Of Object)

                ' Moves the queue into a local list under the lock so handlers run unlocked and
                ' OnMessageReceived can keep enqueueing.
                SyncLock m_ResponsesToProcess
                    Do While (m_ResponsesToProcess.Count > 0)
                        responses.Add(m_ResponsesToProcess.Dequeue())
                    Loop
                End SyncLock

                For Each reponse In responses
                    OnAsynchronousMessageReceived(reponse)
                    ' Stops handing out the rest of the batch once a handler or the timer has
                    ' stopped the operation.
                    If Not m_Running Then
                        Exit For
                    End If
                Next
            Loop
        End Sub

        Protected MustOverride Function DecodeMessage(ByVal messageBytes() As Byte) As Object

        Private Sub OnTimerElapsed(sender As Object, e As Timers.ElapsedEventArgs)
            Me.Stop()
        End Sub

        Private Sub OnMessageReceived(sender As Object, e As MessageReceivedEventArgs)
            Try

                ' The first 16 payload bytes are skipped, so DataLength 40 copies 24 bytes from
                ' offset 16. Shorter payloads throw, and the Catch drops them, as it drops any
                ' decode error.
                Dim bytes(e.Message.Data.DataLength - 16 - 1) As Byte
                Array.Copy(e.Message.Data.Payload, 16, bytes, 0, bytes.Length)

                Dim message = DecodeMessage(bytes)
                ' A decoder that returns Nothing makes the message be ignored without waking the
                ' worker.
                If message IsNot Nothing Then
                    SyncLock m_ResponsesToProcess
                        m_ResponsesToProcess.Enqueue(message)
                    End SyncLock
                    m_ResetEvent.Set()
                End If
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Called only from Stop, after InternalStop. Overrides should call the base so
        ''' ProcessFinished still fires.
        ''' </summary>
        Protected Overridable Sub OnProcessFinished(e As EventArgs)
            RaiseEvent ProcessFinished(Me, e)
        End Sub
    End Class
End Namespace
