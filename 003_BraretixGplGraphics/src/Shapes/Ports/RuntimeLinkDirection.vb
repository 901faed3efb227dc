' Combinable direction bits; Left Or Top gives 5, none means Center.
Namespace Shapes.Ports

    <Flags()>
    Public Enum RuntimeLinkDirection
        Center = 0
        Left = 1
        Right = 2
        Top = 4
        Bottom = 8
    End Enum

End Namespace
