' Sort order for displayable resources: none, by index, or by name.
Namespace UIPlatforms.Common.Configuration.ObjectTree
Public Enum DisplayableResourceSortMode
    None = 0
    ByIndex = 1
    ByName = 2
End Enum
End Namespace
