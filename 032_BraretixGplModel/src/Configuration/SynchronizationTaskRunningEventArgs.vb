Imports System.ComponentModel

Namespace Configuration
  ''' <summary>
  ''' Represents the arguments associated with the <see cref="SynchronizationManager.SynchronizationTaskRunning"/> event.
  ''' </summary>
  Public Class SynchronizationTaskRunningEventArgs
    Inherits CancelEventArgs

    ''' <summary>
    ''' Setting the inherited Cancel in a handler skips only this task. Run marks it CancelledByUser
    ''' and goes on to the next task.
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

    Public Sub New(ByVal synchronizationTask As SynchronizationTaskInfo)
      m_SynchronizationTask = synchronizationTask
    End Sub
  End Class
End Namespace
