Namespace Edit.Enums
''' <summary>Position of handle of edit area of the shape</summary>
''' <remarks>It can be different parts of selected shape allowing to move the shape with mouse.</remarks>
<Flags>
Public Enum ShapeHandlers
    ''' <summary>Left side</summary>
    Left = 1 << 0

    ''' <summary>Right side</summary>
    Right = 1 << 1

    ''' <summary>Top side</summary>
    Top = 1 << 2

    ''' <summary>Bottom side</summary>
    Bottom = 1 << 3

    ''' <summary>Left-top side</summary>
    LeftTop = Left Or Top

    ''' <summary>Right-top side</summary>
    RightTop = Right Or Top

    ''' <summary>Left-bottom side</summary>
    LeftBottom = Left Or Bottom

    ''' <summary>Right-bottom side</summary>
    RightBottom = Right Or Bottom
End Enum
End Namespace
