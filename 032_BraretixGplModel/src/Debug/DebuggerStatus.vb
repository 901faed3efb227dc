' Debugger states, numbered implicitly from NotStarted 0 to RunningNoUpdates 3.
Namespace Debug
  Public Enum DebuggerStatus
    NotStarted
    RunningNormal
    RunningSlowUpdates
    RunningNoUpdates
  End Enum
End Namespace
