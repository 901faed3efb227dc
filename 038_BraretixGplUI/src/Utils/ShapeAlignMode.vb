' Shape alignment modes: the four edges plus center and middle.
Namespace Utils
Public Enum ShapeAlignMode
    Left = 0
    Top = 1
    Right = 2
    Bottom = 3
    Center = 4
    Middle = 5
End Enum
End Namespace
