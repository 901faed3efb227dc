' Progress-change event arguments whose WorkItem property shadows the base one and casts it to
' WorkItemWithProgress; the constructor accepts only that type, so the cast holds.
Namespace Workers
Public Class WorkItemProgressChangedEventArgs
    Inherits WorkItemChangedEventArgs(Of ProgressInfo)

    Public Overloads ReadOnly Property WorkItem As WorkItemWithProgress
        Get
            Return DirectCast(MyBase.WorkItem, WorkItemWithProgress)
        End Get
    End Property

    Public Sub New(workItem As WorkItemWithProgress, oldValue As ProgressInfo, newValue As ProgressInfo)
        MyBase.New(workItem, oldValue, newValue)
    End Sub
End Class
End Namespace
