' Whether a data-bound query uses the resources directly or their wrappers.
Namespace UIPlatforms.ResourceViewers
Public Enum DataBoundQueryType
    UseResource = 1
    UseResourceWrapper = 2
End Enum
End Namespace
