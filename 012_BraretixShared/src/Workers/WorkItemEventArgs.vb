' Base event arguments that carry the work item an event concerns.
Namespace Workers
Public Class WorkItemEventArgs
    Inherits EventArgs

    Public Sub New(workItem As WorkItem)
        Me._WorkItem = workItem
    End Sub

    Public ReadOnly Property WorkItem As WorkItem
End Class
End Namespace
