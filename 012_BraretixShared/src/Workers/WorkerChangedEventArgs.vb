' Carries a worker change as an old and a new value, both read-only fields set by the constructor.
' The two subclasses fix T to Boolean for the Enabled change and to ProgressInfo for the Progress
' change.
Namespace Workers
Public MustInherit Class WorkerChangedEventArgs(Of T)
    Inherits WorkerEventArgs

    Public ReadOnly OldValue As T
    Public ReadOnly NewValue As T

    Public Sub New(worker As Worker, oldValue As T, newValue As T)
        MyBase.New(worker)
        Me.OldValue = oldValue
        Me.NewValue = newValue
    End Sub

End Class

Public Class WorkerEnabledChangedEventArgs
    Inherits WorkerChangedEventArgs(Of Boolean)

    Public Sub New(worker As Worker, oldValue As Boolean, newValue As Boolean)
        MyBase.New(worker, oldValue, newValue)
    End Sub
End Class

Public Class WorkerProgressChangedEventArgs
    Inherits WorkerChangedEventArgs(Of ProgressInfo)

    Public Sub New(worker As Worker, oldValue As ProgressInfo, newValue As ProgressInfo)
        MyBase.New(worker, oldValue, newValue)
    End Sub
End Class
End Namespace
