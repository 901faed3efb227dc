' Program states with fixed values; Unknown is -1, below all others.
Namespace Platforms.IP2
    Public Enum IP2ProgramState
        Unknown = -1
        Stopped = 0
        Loading = 1
        Running = 2
        Paused = 3
    End Enum
End Namespace
