Namespace Configuration
  ''' <summary>
  ''' Represents the arguments associated with the <see cref="SynchronizationManager.SynchronizationTaskRun"/> event.
  ''' </summary>
  Public Class SynchronizationTaskRunEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' Raised after a task has run, whether it succeeded or failed. The outcome is read from
    ''' SynchronizationTask.RunResult.
    ''' </summary>
    Private m_SynchronizationTask As SynchronizationTaskInfo
    ''' <summary>
    ''' Gets the associated synchronization task.
    ''' </summary>
    Public ReadOnly Property SynchronizationTask() As SynchronizationTaskInfo
      Get
        Return m_SynchronizationTask
      End Get
    End Property

    ''' <summary>
    ''' The task is stored by reference, so handlers see its live RunResult.
    ''' </summary>
    Public Sub New(ByVal synchronizationTask As SynchronizationTaskInfo)
      m_SynchronizationTask = synchronizationTask
    End Sub
  End Class
End Namespace
