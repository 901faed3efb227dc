' Event arguments reporting a work item's previous and new lifecycle state.
Namespace Workers
Public Class WorkItemStateChangedEventArgs
    Inherits WorkItemChangedEventArgs(Of WorkItemState)

    Public Sub New(workItem As WorkItem, oldValue As WorkItemState, newValue As WorkItemState)
        MyBase.New(workItem, oldValue, newValue)
    End Sub
End Class
End Namespace
