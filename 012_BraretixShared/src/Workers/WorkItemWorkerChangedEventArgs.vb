Namespace Workers
Public Class WorkItemWorkerChangedEventArgs
    Inherits WorkItemChangedEventArgs(Of Worker)

    Public Sub New(workItem As WorkItem, oldValue As Worker, newValue As Worker)
        MyBase.New(workItem, oldValue, newValue)
    End Sub
End Class
End Namespace
