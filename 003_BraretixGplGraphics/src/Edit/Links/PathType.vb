' Classifies a path's direction; zero is Invalid, the default value.
Namespace Edit.Links

    Public Enum PathType
        Invalid = 0
        Point = 1
        Horizontal = 2
        Vertical = 3
        Diagonal = 4
    End Enum

End Namespace
