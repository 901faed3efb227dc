Namespace Runtime

	''' <summary>
	''' Represents a execution scope that can be nested on multiple threads.
	''' </summary>
	Public Class ConcurrentExecutionScope
		Implements IDisposable

		''' <summary>
		''' The execution scope monitor.
		''' </summary>
		Private m_Monitor As ConcurrentExecutionScopeMonitor

		''' <summary>
		''' The scope thread id.
		''' </summary>
		Private m_ThreadId As Integer = Threading.Thread.CurrentThread.ManagedThreadId

		''' <summary>
		''' Gets the execution scope monitor;
		''' </summary>
		Public ReadOnly Property Monitor As ConcurrentExecutionScopeMonitor
			Get
				' Nothing after Dispose.
				Return Me.m_Monitor
			End Get
		End Property

		''' <summary>
		''' Gets the scope thread id.
		''' </summary>
		Public ReadOnly Property ThreadId As Integer
			Get
				Return Me.m_ThreadId
			End Get
		End Property

		''' <summary>
		''' Gets the first nested scope on the execution scope thread.
		''' </summary>
		Public ReadOnly Property FirstScope As ConcurrentExecutionScope
			Get
				' Valid only before Dispose. Afterwards Monitor is Nothing and these navigation
				' calls cannot be made.
				Return Me.Monitor.GetFirstScope(Me)
			End Get
		End Property

		''' <summary>
		''' Gets the last nested scope on the execution scope thread.
		''' </summary>
		Public ReadOnly Property LastScope As ConcurrentExecutionScope
			Get
				Return Me.Monitor.GetLastScope(Me)
			End Get
		End Property

		''' <summary>
		''' Gets the previous nested scope on the execution scope thread.
		''' </summary>
		Public ReadOnly Property PreviousScope As ConcurrentExecutionScope
			Get
				Return Me.Monitor.GetPrevousScope(Me)
			End Get
		End Property

		''' <summary>
		''' Gets the next  nested scope on the execution scope thread.
		''' </summary>
		Public ReadOnly Property NextScope As ConcurrentExecutionScope
			Get
				Return Me.Monitor.GetNextScope(Me)
			End Get
		End Property

		''' <summary>
		''' Initializes a new instance of the ConcurrentExecutionScope class.
		''' </summary>
		Public Sub New(monitor As ConcurrentExecutionScopeMonitor)
			' The thread id is fixed on the constructing thread, so the scope nests with other
			' scopes of that thread wherever it is later used.
			Me.m_Monitor = monitor
			' Registering in the constructor makes the scope active as soon as it exists. A Using
			' block ties its end to Dispose.
			Me.m_Monitor.RegisterScope(Me)
		End Sub

		''' <summary>
		''' Cleans up the resources used in the execution scope.
		''' </summary>
		Public Sub Dispose() Implements IDisposable.Dispose
			'unregister this scope from the monitor.
			If Me.Monitor IsNot Nothing Then
				' Removal is by identity, so scopes may be disposed out of nesting order.
				Me.Monitor.UnregisterScope(Me)
				' Clearing the monitor makes a second Dispose do nothing.
				Me.m_Monitor = Nothing
			End If
		End Sub

	End Class

End Namespace
