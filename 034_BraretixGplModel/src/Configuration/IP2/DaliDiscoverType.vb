' Lists three DALI discovery kinds numbered from 1, so zero, the enum default, names no member.
Namespace Configuration.IP2
  Public Enum DaliDiscoverType
    [New] = 1
    Restore = 2
    AbortRestore = 3
  End Enum
End Namespace
