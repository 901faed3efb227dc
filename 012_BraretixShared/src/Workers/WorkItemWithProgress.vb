Namespace Workers
''' <summary>
''' A work item that reports its progress; the worker adds it into its own progress.
''' </summary>
Public MustInherit Class WorkItemWithProgress
    Inherits WorkItem

    Private m_Progress As ProgressInfo

    Public Property Progress As ProgressInfo
        Get
            Return Me.m_Progress
        End Get
        Set(value As ProgressInfo)
            Me.SetProgress(value)
        End Set
    End Property

    Public Event ProgressChanged(sender As Object, e As WorkItemProgressChangedEventArgs)

    Private Sub SetProgress(progress As ProgressInfo)
        SyncLock Me.StateLock
            Dim oldValue As ProgressInfo = Me.m_Progress
            If ProgressInfo.AreEqual(oldValue, progress) Then Return

            Me.m_Progress = progress
            Me.OnProgressChanged(New WorkItemProgressChangedEventArgs(Me, oldValue, progress))
        End SyncLock
    End Sub
    Protected Overridable Sub OnProgressChanged(e As WorkItemProgressChangedEventArgs)
        RaiseEvent ProgressChanged(Me, e)
    End Sub
End Class
End Namespace
