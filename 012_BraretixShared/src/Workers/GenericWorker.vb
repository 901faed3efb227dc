' Worker that rejects any added item that is not a T, Nothing included, with
' InvalidOperationException, and then runs the base worker's own addition checks.
Namespace Workers
  Public Class GenericWorker(Of T As WorkItem)
    Inherits Worker

    Public ReadOnly Property WorkItemType As Type
      Get
        Return GetType(T)
      End Get
    End Property

    Protected Overrides Sub ValidateWorkItemAddition(item As WorkItem)
      If Not TypeOf item Is T Then
        Throw New InvalidOperationException(String.Format("Item is not of type {0}", WorkItemType.FullName))
      End If
      MyBase.ValidateWorkItemAddition(item)
    End Sub

  End Class
End Namespace
