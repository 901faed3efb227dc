' Generic base for event arguments carrying a work item plus the old and new value of one changed
' property.
Namespace Workers
Public MustInherit Class WorkItemChangedEventArgs(Of T)
    Inherits WorkItemEventArgs

    Public ReadOnly OldValue As T
    Public ReadOnly NewValue As T

    Public Sub New(workItem As WorkItem, oldValue As T, newValue As T)
        MyBase.New(workItem)
        Me.OldValue = oldValue
        Me.NewValue = newValue
    End Sub
End Class
End Namespace
