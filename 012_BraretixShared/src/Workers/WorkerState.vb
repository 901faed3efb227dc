Namespace Workers
Public Enum WorkerState
    Stopped
    Idle
    Working
End Enum
End Namespace
