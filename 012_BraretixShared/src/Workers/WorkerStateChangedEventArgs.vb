' Event arguments carrying a worker's previous and new state values.
Namespace Workers
Public Class WorkerStateChangedEventArgs
    Inherits WorkerChangedEventArgs(Of WorkerState)

    Public Sub New(worker As Worker, oldValue As WorkerState, newValue As WorkerState)
        MyBase.New(worker, oldValue, newValue)
    End Sub
End Class
End Namespace
