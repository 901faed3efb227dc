Namespace Configuration
  Public Class SynchronizationTaskInfo
#Region "Members"
    Private m_TaskName As String
    Private m_TaskCallback As SynchronizationTaskCallback
    ''' <summary>
    ''' Created once with the task and never replaced, so repeated runs share one result and log.
    ''' </summary>
    Private m_RunResult As New SynchronizationTaskResult
    ''' <summary>
    ''' Set before the callback is invoked, so it stays True even when the callback throws.
    ''' </summary>
    Private m_HasBeenRun As Boolean
    Private m_MustRun As Boolean

#End Region

#Region "Properties"
    ''' <summary>
    ''' Identify if the task MUST run, even if a previous task fail.
    ''' </summary>
    ''' <remarks>
    ''' Since the synchronization process can be cancelled, or not continued when an error occurs,
    ''' this property allows to enforce a set of task to run in any case.
    ''' It works only if the synchronization manager does not check the previous tasks result.
    ''' </remarks>
    Public Property MustRun() As Boolean
      Get
        Return m_MustRun
      End Get
      Set(ByVal value As Boolean)
        m_MustRun = value
      End Set
    End Property
    Public ReadOnly Property TaskName() As String
      Get
        Return m_TaskName
      End Get
    End Property

    Public ReadOnly Property TaskCallback() As SynchronizationTaskCallback
      Get
        Return m_TaskCallback
      End Get
    End Property

    Public ReadOnly Property HasBeenRun() As Boolean
      Get
        Return m_HasBeenRun
      End Get
    End Property

    Public ReadOnly Property RunResult() As SynchronizationTaskResult
      Get
        Return m_RunResult
      End Get
    End Property
#End Region

    Public Sub New(ByVal taskName As String, ByVal taskCallback As SynchronizationTaskCallback)
      m_TaskName = taskName
      m_TaskCallback = taskCallback
    End Sub

#Region "Public API"
    Public Sub RunTask(ByVal manager As SynchronizationManager)
      ' With no callback, HasBeenRun stays False, yet Run still marks the task successful.
      If (m_TaskCallback Is Nothing) Then : Return : End If

      m_HasBeenRun = True
      m_TaskCallback.Invoke(manager, Me)
    End Sub
#End Region
  End Class
End Namespace
