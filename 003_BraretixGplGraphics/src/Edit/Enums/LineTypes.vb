Namespace Edit.Enums
''' <summary>Info about different types of lines</summary>
Public Enum LineTypes
    ''' <summary>Represent a point inside a line</summary>
    Point = 0

    ''' <summary>Represet a vertical line</summary>
    Vertical = 1
    
    ''' <summary>Represent a horizontal Line</summary>
    Horizontal = 2
End Enum
End Namespace
