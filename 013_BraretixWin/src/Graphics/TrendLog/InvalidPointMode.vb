' Display choices for invalid points; None is zero, so it is the default.
Namespace Graphics.TrendLog
Public Enum InvalidPointMode

    None = 0

    Hole = 1

    X = 2

End Enum

End Namespace
