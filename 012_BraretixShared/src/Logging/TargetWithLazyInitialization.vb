' An NLog target base that queues log events until a subclass finishes its delayed setup. Each
' write first retries that setup through InitializeTargetWithDelay while IsInitializationCompleted
' is false. Once the flag is true, the queued events are written in arrival order before the new
' one. Subclasses set the flag and implement WriteEvent.
Imports NLog
Imports NLog.Targets

Namespace Logging

	''' <summary>
	''' A log target that can be initialized later; events are buffered until then
	''' </summary>
	Public MustInherit Class TargetWithLazyInitialization
		Inherits TargetWithLayout

		Public Const MaximumLogEventsToKeep As Integer = 1000

		Private m_LogEventsQueue As New Queue(Of LogEventInfo)

		Protected MustOverride Sub InitializeTargetWithDelay()

		Protected MustOverride Sub WriteEvent(ByVal logEvent As LogEventInfo)

		Public Property LazyMode As Boolean

		Public Overridable Property BufferSize As Integer

		Protected Property IsInitializationCompleted As Boolean

		Protected ReadOnly Property LogEventsQueue() As Queue(Of LogEventInfo)
			Get
				Return m_LogEventsQueue
			End Get
		End Property

		Protected Overrides Sub InitializeTarget()
			CheckInitializationCompleted()
		End Sub

		Protected Sub CheckInitializationCompleted()
			If Not IsInitializationCompleted Then
				InitializeTargetWithDelay()
			End If
		End Sub

		Protected Overrides Sub Write(ByVal logEvent As LogEventInfo)
			CheckInitializationCompleted()

			If Not IsInitializationCompleted Then
				EnqueueLogEvent(logEvent)
				Return
			End If

			DequeueLogs()
			WriteEvent(logEvent)
		End Sub

		Private Sub EnqueueLogEvent(ByVal logEvent As LogEventInfo)
			' With BufferSize zero or less, events logged before setup completes are dropped.
			If BufferSize <= 0 Then
				Return
			End If

			' The queue holds up to the larger of BufferSize and 1000, so a BufferSize of 200
			' still keeps 1000 events. At that limit the oldest event is dropped to make room.
			If LogEventsQueue.Count = Math.Max(BufferSize, MaximumLogEventsToKeep) Then
				LogEventsQueue.Dequeue()
			End If

			LogEventsQueue.Enqueue(logEvent)
		End Sub

		Private Sub DequeueLogs()
			While LogEventsQueue.Count > 0
				WriteEvent(LogEventsQueue.Dequeue())
			End While
		End Sub

	End Class

End Namespace
