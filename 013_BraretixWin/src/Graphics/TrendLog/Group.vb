' Categories numbered from zero, with None set to -1 outside them.
Namespace Graphics.TrendLog
Public Enum Group

    None = -1

    Mouse = 0

    Series = 1

    Axis = 2

    Action = 3

    Maps = 4

    Drawing = 5

    Color = 6

End Enum

End Namespace
