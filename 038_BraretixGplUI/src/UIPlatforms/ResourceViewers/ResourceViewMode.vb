' Resource view filter: show all resources or only the used ones.
Namespace UIPlatforms.ResourceViewers
Public Enum ResourceViewMode
    All = 0
    UsedOnly = 1
End Enum
End Namespace
