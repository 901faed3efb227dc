' Independent flag bits from 1 to 64. Both is its own bit, 16, not a combination.
Namespace Configuration
<Flags()>
Public Enum SynchronizationParameterOption

    None = 0
    RequiresNetworkAccess = 2 ^ 0
    RequiresSavingProject = 2 ^ 1

    Standard = 2 ^ 2
    ShowInDatabase = 2 ^ 3
    Both = 2 ^ 4
    Persistent = 2 ^ 5
    SaveInKeepSymbolNames = 2 ^ 6
End Enum
End Namespace
