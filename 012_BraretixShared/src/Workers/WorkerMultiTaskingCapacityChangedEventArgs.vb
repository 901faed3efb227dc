' Event arguments for a worker whose multitasking capacity changed, with the old and new integer
' values.
Namespace Workers
Public Class WorkerMultiTaskingCapacityChangedEventArgs
    Inherits WorkerChangedEventArgs(Of Integer)

    Public Sub New(worker As Worker, oldValue As Integer, newValue As Integer)
        MyBase.New(worker, oldValue, newValue)
    End Sub
End Class
End Namespace
