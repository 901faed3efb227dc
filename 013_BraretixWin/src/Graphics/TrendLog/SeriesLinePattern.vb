' Dash styles for a series line, numbered from zero, with Solid first and default.
Namespace Graphics.TrendLog
Public Enum SeriesLinePattern
    Solid
    Dash
    Dot
    DashDot
    DashDotDot
End Enum

End Namespace
