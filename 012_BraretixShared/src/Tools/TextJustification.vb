' Horizontal placements used by TextTools.JustifyText: left, right and center.
Namespace Tools
    Public Enum TextJustification
        Left
        Right
        Center
    End Enum
End Namespace
