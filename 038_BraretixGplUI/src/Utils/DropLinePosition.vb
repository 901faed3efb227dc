' A flag set of drop-line positions relative to a node. All combines them, giving 7.
Namespace Utils
<Flags>
Public Enum DropLinePosition
    None = 0
    OnNode = 1
    AboveNode = 2
    BelowNode = 4
    All = OnNode Or AboveNode Or BelowNode
End Enum
End Namespace
