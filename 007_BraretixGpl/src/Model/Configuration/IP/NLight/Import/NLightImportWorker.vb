' Runs at most one import request at a time on a thread-pool task and relays the request's events
' as its own. ImportAsync calls CreateTask, which starts ExecuteRequest with a cancellation token
' and attaches a continuation that clears the task fields and returns the worker to Idle. m_Task
' being non-Nothing marks the worker busy. Every change to the task fields is made under SyncLock
' Me, and cancellation goes through the shared token source.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration.IP.NLight

Namespace Model.Configuration.IP.NLight.Import
	''' <summary>
	''' An nLight [import] request worker.
	''' </summary>
	Public Class NLightImportWorker
		Private ReadOnly m_Project As Project

		''' <summary>
		''' The worker's associated project.
		''' </summary>
		Public ReadOnly Property Project As Project
			Get
				Return m_Project
			End Get
		End Property

		''' <summary>
		''' These three fields are set together in CreateTask and cleared together in DisposeTask,
		''' so they are either all set or all cleared.
		''' </summary>
		Private m_CancellationTokenSource As Threading.CancellationTokenSource
		Private m_CancellationToken As Threading.CancellationToken
		Private m_Task As Task(Of INLightImportResult)
		''' <summary>
		''' WithEvents makes the Handles clauses below subscribe whenever this field is assigned; it
		''' is set only while ExecuteRequest runs.
		''' </summary>
		Private WithEvents m_Request As INLightImportRequest
		Private m_State As NLightImportWorkerState = NLightImportWorkerState.Idle

		''' <summary>
		''' The worker's state.
		''' </summary>
		Public ReadOnly Property State As NLightImportWorkerState
			Get
				Return m_State
			End Get
		End Property

		''' <summary>
		''' Event raised when the worker's state changes.
		''' </summary>
		Public Event StateChanged(sender As Object, e As NLightImportWorkerStateChangedEventArgs)

		''' <summary>
		''' Event raised when a request is ready to be executed.
		''' </summary>
		Public Event RequestExecuting(sender As Object, e As NLightImportRequestEventArgs)

		''' <summary>
		''' Event raised when a request's execution progress has changed.
		''' </summary>
		Public Event RequestProgressChanged(sender As Object, e As NLightImportRequestProgressChangedEventArgs)

		''' <summary>
		''' Event raised when a request execution encounters an error.
		''' </summary>
		Public Event RequestError(sender As Object, e As NLightImportRequestEventArgs)

		''' <summary>
		''' Event raised when a request's execution was completed.
		''' </summary>
		Public Event RequestExecuted(sender As Object, e As NLightImportRequestEventArgs)

		''' <summary>
		''' Creates a new nLight import request worker.
		''' </summary>
		Public Sub New(project As Project)
			m_Project = project
		End Sub

		Private Sub CreateTask(request As INLightImportRequest)
			SyncLock Me
				m_CancellationTokenSource = New Threading.CancellationTokenSource()
				m_CancellationToken = m_CancellationTokenSource.Token
				' Because the token is also passed to Task.Run, cancelling before the task starts
				' marks it Canceled without ExecuteRequest ever running.
				m_Task = Threading.Tasks.Task.Run(Function() ExecuteRequest(request), m_CancellationToken)
				' The continuation has no options, so it runs after success, fault or cancellation
				' alike. It blocks on the lock until this method releases it, so Idle can never be
				' set before Working.
				m_Task.ContinueWith(
					Sub()
						SyncLock Me
							DisposeTask()
							SetState(NLightImportWorkerState.Idle)
						End SyncLock
					End Sub
				)
				SetState(NLightImportWorkerState.Working)
			End SyncLock
		End Sub

		Private Sub CancelTask()
			CancelTask(TimeSpan.Zero)
		End Sub

		''' <summary>
		''' Returns True only when waitTimeout is positive and the task ends within it. No task, a
		''' zero timeout, a timed-out wait, or Wait throwing (a faulted or cancelled task) all
		''' return False. Example: a 2-second timeout signals cancellation, then blocks up to 2 s.
		''' </summary>
		Private Function CancelTask(waitTimeout As TimeSpan) As Boolean
			SyncLock Me
				If m_CancellationTokenSource IsNot Nothing Then
					If Not m_CancellationTokenSource.IsCancellationRequested Then
						m_CancellationTokenSource.Cancel()
					End If
					If waitTimeout > TimeSpan.Zero Then
						Try
							If m_Task.Wait(waitTimeout) Then
								Return True
							End If
						Catch ex As Exception
						End Try
					End If
				End If
				Return False
			End SyncLock
		End Function

		Private Sub DisposeTask()
			SyncLock Me
				If m_CancellationTokenSource IsNot Nothing Then
					m_CancellationTokenSource.Dispose()
					m_CancellationTokenSource = Nothing
				End If
				m_CancellationToken = Nothing
				m_Task = Nothing
			End SyncLock
		End Sub

		''' <summary>
		''' Raises no event when the state is unchanged; for Idle the event fires on the
		''' continuation's thread while the lock is held.
		''' </summary>
		Private Sub SetState(state As NLightImportWorkerState)
			If m_State <> state Then
				Dim oldState = m_State
				m_State = state
				OnStateChanged(oldState, state)
			End If
		End Sub

		Private Sub OnStateChanged(oldState As NLightImportWorkerState, newState As NLightImportWorkerState)
			RaiseEvent StateChanged(Me, New NLightImportWorkerStateChangedEventArgs(oldState, newState))
		End Sub

		''' <summary>
		''' Invoked on a secondary thread to execute the request.
		''' </summary>
		Private Function ExecuteRequest(request As INLightImportRequest) As INLightImportResult
			' The Finally block detaches the event relay even when Execute throws. That exception
			' then faults the task, so the return line is reached only on normal completion.
			Try
				m_Request = request
				request.Execute(m_CancellationToken)
			Finally
				m_Request = Nothing
			End Try

			Return request.Result
		End Function

		Private Sub OnRequestExecuting(sender As Object, e As NLightImportRequestEventArgs) Handles m_Request.Executing
			RaiseEvent RequestExecuting(Me, e)
		End Sub

		Private Sub OnRequestExecuted(sender As Object, e As NLightImportRequestEventArgs) Handles m_Request.Executed
			RaiseEvent RequestExecuted(Me, e)
		End Sub

		Private Sub OnRequestError(sender As Object, e As NLightImportRequestEventArgs) Handles m_Request.Error
			RaiseEvent RequestError(Me, e)
		End Sub

		Private Sub OnRequestProgressChanged(sender As Object, e As NLightImportRequestEventArgs) Handles m_Request.ProgressChanged
			' The cast requires ProgressChanged to carry
			' NLightImportRequestProgressChangedEventArgs; any other type throws
			' InvalidCastException.
			RaiseEvent RequestProgressChanged(Me, CType(e, NLightImportRequestProgressChangedEventArgs))
		End Sub

		''' <summary>
		''' Executes the import request on a secondary thread.
		''' </summary>
		''' <param name="request">The import request.</param>
		Public Function ImportAsync(request As INLightImportRequest) As Task(Of INLightImportResult)
			SyncLock Me
				' The check and CreateTask share one lock, so two concurrent callers cannot both
				' start a task.
				If m_Task IsNot Nothing Then
					Throw New InvalidOperationException("Only one import request can be executed at a time.")
				End If

				CreateTask(request)
				' This is the Task.Run task, not the continuation, so an awaiter may resume before
				' State returns to Idle.
				Return m_Task
			End SyncLock
		End Function

		Public Sub CancelImport()
			' Signals cancellation without waiting; it has no effect when no import is running.
			CancelTask()
		End Sub

		Public Function CancelImport(waitTimeout As TimeSpan) As Boolean
			SyncLock Me
				Return CancelTask(waitTimeout)
			End SyncLock
		End Function
	End Class

	Public Class NLightImportWorkerStateChangedEventArgs
		Inherits EventArgs

		Private ReadOnly m_OldState As NLightImportWorkerState
		Public ReadOnly Property OldState As NLightImportWorkerState
			Get
				Return m_OldState
			End Get
		End Property

		Private ReadOnly m_NewState As NLightImportWorkerState
		Public ReadOnly Property NewState As NLightImportWorkerState
			Get
				Return m_NewState
			End Get
		End Property

		Public Sub New(oldState As NLightImportWorkerState, newState As NLightImportWorkerState)
			m_OldState = oldState
			m_NewState = newState
		End Sub
	End Class
End Namespace
