Namespace Edit.Enums
''' <summary>Sides of a shape</summary>
Public Enum Sides
    ''' <summary>Top side</summary>
    Top = 0
    ''' <summary>Left side</summary>
    Left = 1
    ''' <summary>Right side</summary>
    Right = 2
    ''' <summary>Bottom side</summary>
    Bottom = 3
End Enum
End Namespace
