Namespace Runtime

	''' <summary>
	''' Represents a nesting monitor that handles concurrent execution scoping.
	''' </summary>
	Public Class ConcurrentExecutionScopeMonitor

		''' <summary>
		''' The registered scopes.
		''' </summary>
		Private m_Scopes As New List(Of ConcurrentExecutionScope)

		''' <summary>
		''' True, if the current thread is within scope; False otherwise.
		''' </summary>
		Public ReadOnly Property CurrentlyWithinScope As Boolean
			Get
				' The found scope is discarded; only its existence matters.
				Return Me.TryGetCurrentThreadScope(Nothing)
			End Get
		End Property

		''' <summary>
		'''  Registers the given scope.
		''' </summary>	
		Public Sub RegisterScope(scope As ConcurrentExecutionScope)
			' The list itself is the lock for every read and write.
			SyncLock Me.m_Scopes
				' The constructor already registers a scope, so calling this again with the same
				' scope throws.
				If Me.m_Scopes.Contains(scope) Then Throw New InvalidOperationException("An execution scope cannot be registered more than once on a monitor.")

				' Scopes from all threads share one list in registration order. Nesting on a
				' thread is found by filtering on ThreadId.
				Me.m_Scopes.Add(scope)
			End SyncLock
		End Sub

		''' <summary>
		'''  Unregisters the given scope.
		''' </summary>	
		Public Function UnregisterScope(scope As ConcurrentExecutionScope) As Boolean
			SyncLock Me.m_Scopes
				' Returns False when the scope was not registered. Removing a middle scope just
				' closes the gap.
				Return Me.m_Scopes.Remove(scope)
			End SyncLock
		End Function

		''' <summary>
		''' Tries to get the current thread scope.
		''' </summary>	
		Public Function TryGetCurrentThreadScope(ByRef scope As ConcurrentExecutionScope) As Boolean
			Return Me.TryGetThreadScope(Threading.Thread.CurrentThread.ManagedThreadId, scope)
		End Function

		''' <summary>
		''' Tries to get the specified thread scope.
		''' </summary>	
		Public Function TryGetThreadScope(threadId As Integer, ByRef scope As ConcurrentExecutionScope) As Boolean
			SyncLock Me.m_Scopes
				' The last registered scope on a thread is its innermost one.
				scope = Me.m_Scopes.LastOrDefault(Function(s As ConcurrentExecutionScope) s.ThreadId = threadId)
				Return scope IsNot Nothing
			End SyncLock
		End Function

		''' <summary>
		''' Gets the first nested scope on the execution scope thread.
		''' </summary>
		Public Function GetFirstScope(scope As ConcurrentExecutionScope) As ConcurrentExecutionScope
			If scope Is Nothing Then
				Throw New ArgumentNullException("scope", String.Format("{0} argument cannot be null.", NameOf(scope)))
			End If

			' Disposed scopes have no monitor, so they fail this check too.
			If scope.Monitor IsNot Me Then
				Throw New InvalidOperationException("Cannot navigate scope chain.")
			End If

			SyncLock Me.m_Scopes
				Return Me.m_Scopes.FirstOrDefault(Function(s As ConcurrentExecutionScope) s.ThreadId = scope.ThreadId)
			End SyncLock
		End Function

		''' <summary>
		''' Gets the last nested scope on the execution scope thread.
		''' </summary>
		Public Function GetLastScope(scope As ConcurrentExecutionScope) As ConcurrentExecutionScope
			If scope Is Nothing Then
				Throw New ArgumentNullException("scope", String.Format("{0} argument cannot be null.", NameOf(scope)))
			End If

			If scope.Monitor IsNot Me Then
				Throw New InvalidOperationException("Cannot navigate scope chain.")
			End If

			SyncLock Me.m_Scopes
				Return Me.m_Scopes.LastOrDefault(Function(s As ConcurrentExecutionScope) s.ThreadId = scope.ThreadId)
			End SyncLock
		End Function

		''' <summary>
		''' Gets the previous nested scope on the execution scope thread.
		''' </summary>
		Public Function GetPrevousScope(scope As ConcurrentExecutionScope) As ConcurrentExecutionScope
			If scope Is Nothing Then
				Throw New ArgumentNullException("scope", String.Format("{0} argument cannot be null.", NameOf(scope)))
			End If

			If scope.Monitor IsNot Me Then
				Throw New InvalidOperationException("Cannot navigate scope chain.")
			End If

			SyncLock Me.m_Scopes
				' Only scopes registered before this one are taken, and the last one on the same
				' thread is kept. With [A(t1), B(t2), C(t1)], the previous scope of C is A.
				Return Me.m_Scopes.TakeWhile(Function(s As ConcurrentExecutionScope) s IsNot scope).LastOrDefault(Function(s As ConcurrentExecutionScope) s.ThreadId = scope.ThreadId)
			End SyncLock
		End Function

		''' <summary>
		''' Gets the next nested scope on the execution scope thread.
		''' </summary>
		Public Function GetNextScope(scope As ConcurrentExecutionScope) As ConcurrentExecutionScope
			If scope Is Nothing Then
				Throw New ArgumentNullException("scope", String.Format("{0} argument cannot be null.", NameOf(scope)))
			End If

			If scope.Monitor IsNot Me Then
				Throw New InvalidOperationException("Cannot navigate scope chain.")
			End If

			SyncLock Me.m_Scopes
				' Skip(1) drops the scope itself. With [A(t1), B(t2), C(t1)], the next scope of A
				' is C, and C has none.
				Return Me.m_Scopes.SkipWhile(Function(s As ConcurrentExecutionScope) s IsNot scope).Skip(1).FirstOrDefault(Function(s As ConcurrentExecutionScope) s.ThreadId = scope.ThreadId)
			End SyncLock
		End Function

	End Class

End Namespace
