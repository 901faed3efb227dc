' Event arguments carrying a work item's previous and new status message text.
Namespace Workers
Public Class WorkItemStatusMessageChangedEventArgs
    Inherits WorkItemChangedEventArgs(Of String)

    Public Sub New(workItem As WorkItem, oldValue As String, newValue As String)
        MyBase.New(workItem, oldValue, newValue)
    End Sub
End Class
End Namespace
