' Runs one asynchronous exchange with the server. Start subscribes to the communication manager's
' MessageReceived event, calls the subclass's InternalStart and launches a worker thread. Each
' incoming message is decoded by the subclass and queued, and an AutoResetEvent wakes the worker,
' which drains the queue and passes each item to OnAsynchronousMessageReceived. Stop runs when
' called directly or when the optional timer elapses; it undoes Start and raises ProcessFinished
' once per run.
Imports System.Threading
Imports System.Timers
Imports Braretix.Network.Data.BcpProtocol.v3

Public MustInherit Class AsynchronousOperationManager
    Private m_Server As BacnetObjectServer
    Public ReadOnly Property Server As BacnetObjectServer
        Get
            Return Me.m_Server
        End Get
    End Property
    ''' <summary>
    ''' Created only for a positive timeout. Its Interval, in milliseconds, also bounds each wait of
    ''' the worker thread.
    ''' </summary>
    Private m_DurationTimer As System.Timers.Timer
    Private m_Running As Boolean
    ''' <summary>
    ''' The receiving thread fills this queue and the worker drains it. Every access happens inside
    ''' a SyncLock on the queue itself.
    ''' </summary>
    Private m_ResponsesToProcess As Queue(Of Object)
    Private m_CheckThread As Thread
    Private m_ResetEvent As AutoResetEvent
    Private m_StopLock As New Object
    Public Event ProcessFinished(sender As Object, e As EventArgs)

    Protected Sub New(server As BacnetObjectServer, timeOut As Integer)
        Me.m_ResponsesToProcess = New Queue(Of Object)()
        Me.m_Server = server
        ' The timeout is given in seconds, so 30 gives an Interval of 30000 ms. Zero or a negative
        ' value creates no timer, and the run lasts until Stop is called.
        If timeOut > 0 Then
            Me.m_DurationTimer = New System.Timers.Timer
            Me.m_DurationTimer.Interval = timeOut * 1000

        End If

    End Sub

    Public Sub Start()
        ' A second Start while running does nothing. A new event is made for each run because Stop
        ' closes the previous one.
        If (Not m_Running) Then
            Me.m_ResetEvent = New AutoResetEvent(False)
            Me.m_ResponsesToProcess.Clear()
            AddHandler Me.m_Server.CommunicationManager.MessageReceived, New BcpCommunicationManager.MessageReceivedEventHandler(AddressOf OnMessageReceived)
            Me.InternalStart()

            Me.m_CheckThread = New Thread(AddressOf OnCheckMessages)
            If Me.m_DurationTimer IsNot Nothing Then
                AddHandler Me.m_DurationTimer.Elapsed, AddressOf OnTimerElapsed
                ' Elapsed is marshalled through the server's Synchronizer, so a timeout runs
                ' Stop there.
                Me.m_DurationTimer.SynchronizingObject = Me.m_Server.Synchronizer
                Me.m_DurationTimer.Start()

            End If
            ' This is set before the thread starts because the worker loop exits at once while
            ' m_Running is false.
            Me.m_Running = True
            Me.m_CheckThread.Start()

        End If
    End Sub

    Public Sub [Stop]()
        ' Only the caller that turns m_Running off goes on, so a timeout and a Stop at the same
        ' time finish the operation once.
        Dim wasRunning As Boolean
        SyncLock m_StopLock
            wasRunning = Me.m_Running
            Me.m_Running = False
        End SyncLock
        If wasRunning Then
            RemoveHandler Me.m_Server.CommunicationManager.MessageReceived, New BcpCommunicationManager.MessageReceivedEventHandler(AddressOf OnMessageReceived)
            m_ResetEvent.Set()
            m_ResetEvent.Close()
            If Me.m_DurationTimer IsNot Nothing Then
                Me.m_DurationTimer.Stop()
                RemoveHandler Me.m_DurationTimer.Elapsed, AddressOf OnTimerElapsed
            End If
            Me.InternalStop()
            OnProcessFinished(EventArgs.Empty)

        End If
    End Sub

    Private Sub OnCheckMessages()
        Dim toProcessed = True
        While (toProcessed And Me.m_Running)
            If Me.m_DurationTimer IsNot Nothing Then
                ' WaitOne returns False after a full Interval with no signal. The batch is still
                ' drained, and then the loop ends.
                toProcessed = m_ResetEvent.WaitOne(CInt(Me.m_DurationTimer.Interval), False)
            Else
                toProcessed = m_ResetEvent.WaitOne()
            End If
            If Not Me.m_Running Then
                Exit While
            End If
            ' Items are copied out under the lock and handled outside it, so OnMessageReceived can
            ' keep enqueuing while a handler runs.
            Dim tempList = New List(Of Object)()
            SyncLock (m_ResponsesToProcess)
                While (m_ResponsesToProcess.Count > 0)
                    tempList.Add(m_ResponsesToProcess.Dequeue())
                End While
            End SyncLock
            For Each response As Object In tempList
                OnAsynchronousMessageReceived(response)
                ' If a handler calls Stop, the rest of this batch is not processed.
                If Not Me.m_Running Then
                    Exit For
                End If
            Next
        End While
    End Sub

    Private Sub OnTimerElapsed(sender As Object, e As ElapsedEventArgs)
        Me.[Stop]()
    End Sub

    Private Sub OnMessageReceived(sender As Object, e As MessageReceivedEventArgs)
        ' Any exception raised while copying, decoding or queuing is caught and discarded, so that
        ' message is dropped.
        Try
            ' The first 16 payload bytes are skipped. A DataLength of 40 gives a 24-byte array
            ' copied from offset 16, and a DataLength of exactly 16 gives an empty array.
            Dim apduBytes(CType(e.Message, BcpMessage).Data.DataLength - 16 - 1) As Byte
            Array.Copy(CType(e.Message, BcpMessage).Data.Payload, 16, apduBytes, 0, apduBytes.Length)
            Dim apdu = DecodeMessage(apduBytes)
            ' A Nothing result from DecodeMessage is neither queued nor signalled.
            If apdu IsNot Nothing Then
                SyncLock (m_ResponsesToProcess)
                    m_ResponsesToProcess.Enqueue(apdu)
                End SyncLock
                m_ResetEvent.Set()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Protected Overridable Sub OnProcessFinished(e As EventArgs)
        RaiseEvent ProcessFinished(Me, e)
    End Sub

    Protected MustOverride Sub InternalStart()

    Protected MustOverride Sub InternalStop()

    Protected MustOverride Sub OnAsynchronousMessageReceived(message As Object)

    Protected MustOverride Function DecodeMessage(messageBytes() As Byte) As Object

End Class
