' Defers resuming a control's layout to the control's message loop, so several suspend and resume
' cycles collapse into one redraw. SuspendLayout cancels any queued resume and suspends at once.
' QueueResumeLayout cancels the previous task and posts a new one with BeginInvoke.
' OnDelayedCallback resumes unless the task was cancelled or the control is disposed. All three
' share one lock around the current task, and each task carries its own cancel flag, so a
' superseded callback that still arrives does nothing.
Namespace Controls
  Public Class DelayedLayoutResumer
    Private m_Control As Windows.Forms.Control
    Private m_QueuedResumeTask As DelayedLayoutResumeTaskInfo
    Private m_AsyncLock As Object = New Object

    Public Sub New(ByVal control As System.Windows.Forms.Control)
      m_Control = control
    End Sub

    ''' <summary>
    ''' True while a resume is queued and has not run yet.
    ''' </summary>
    Public ReadOnly Property IsResumeQueuing As Boolean
      Get
        SyncLock m_AsyncLock
          Return m_QueuedResumeTask IsNot Nothing
        End SyncLock
      End Get
    End Property

    Public Sub SuspendLayout()
      SyncLock m_AsyncLock

        If Not (m_QueuedResumeTask Is Nothing) Then
          m_QueuedResumeTask.Cancel()
          m_QueuedResumeTask = Nothing
        End If
        Braretix.Win.Controls.LayoutLogic.SuspendLayout(Me.m_Control)
      End SyncLock
    End Sub

    Public Sub QueueResumeLayout()
      SyncLock m_AsyncLock

        ' The old task stays posted but is flagged, so its callback skips the resume.
        If Not (m_QueuedResumeTask Is Nothing) Then
          m_QueuedResumeTask.Cancel()
        End If

        If m_Control.IsDisposed Then Exit Sub
        m_QueuedResumeTask = New DelayedLayoutResumeTaskInfo(m_Control)
        Me.m_QueuedResumeTask.Control.BeginInvoke(New Action(Of Object)(AddressOf Me.OnDelayedCallback), m_QueuedResumeTask)
      End SyncLock
    End Sub

    Private Sub OnDelayedCallback(ByVal taskInfo As DelayedLayoutResumeTaskInfo)
      SyncLock m_AsyncLock

        If Not (taskInfo.Cancelled) AndAlso Not (taskInfo.Control.IsDisposed) Then
          Braretix.Win.Controls.LayoutLogic.ResumeLayout(taskInfo.Control)
        End If
        ' The field is cleared only if no newer task has replaced this one meanwhile.
        If m_QueuedResumeTask Is taskInfo Then
          m_QueuedResumeTask = Nothing
        End If
      End SyncLock
    End Sub
  End Class

  Public Class DelayedLayoutResumeTaskInfo
    Private m_Control As Windows.Forms.Control
    Private m_Cancelled As Boolean = False

    Public ReadOnly Property Control() As Windows.Forms.Control
      Get
        Return Me.m_Control
      End Get
    End Property

    Public ReadOnly Property Cancelled() As Boolean
      Get
        ' Volatile access keeps the flag visible across threads, even to readers not holding the
        ' resumer's lock.
        Return System.Threading.Volatile.Read(Me.m_Cancelled)
      End Get
    End Property

    Public Sub New(ByVal control As Windows.Forms.Control)
      Me.m_Control = control
    End Sub

    Public Sub Cancel()
      System.Threading.Volatile.Write(Me.m_Cancelled, True)
    End Sub
  End Class
End Namespace
