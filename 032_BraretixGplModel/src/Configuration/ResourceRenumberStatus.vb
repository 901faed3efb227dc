' Renumbering steps: Idle is 0, IntermediateStep is 1 and FinalStep is 2.
Namespace Configuration
Public Enum ResourceRenumberStatus

    Idle = 0
    IntermediateStep = 1
    FinalStep = 2

End Enum
End Namespace
