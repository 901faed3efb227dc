' Lifecycle stages a work item passes through, from creation to Done.
Namespace Workers
Public Enum WorkItemState
    [New]
    Pending
    Requested
    Executing
    Executed
    Done
End Enum
End Namespace
