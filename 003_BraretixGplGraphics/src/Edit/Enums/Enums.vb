' Enumerations the editor uses for shape kinds, border parts, visibility, port selection and
' directions. DirectionFlags values are distinct bits, so directions can be combined with Or and
' tested with And.
Namespace Edit.Enums
    Public Enum ShapesType
        Basic
        Comment
    End Enum

    Public Enum BorderType
        ShapeContent
        ShapeHeader
        PortField
        PortContener
        LinkContener
    End Enum

    Public Enum Visibility
        Collapsed
        Visible
    End Enum

    Public Enum Ports
        Aucun
        Tout
        Entrees
        Sorties
    End Enum

    Public Enum DirectionFlags
        None = 0
        Left = 1
        Up = 2
        Right = 4
        Down = 8
    End Enum
End Namespace
