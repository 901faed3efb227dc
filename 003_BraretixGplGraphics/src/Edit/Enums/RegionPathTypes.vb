Namespace Edit.Enums
''' <summary>Types of path found in a region</summary>
<Flags()>
Public Enum RegionPathTypes
    ''' <summary>No path found</summary>
    NoPathFound = 0
    ''' <summary>U turn path</summary>
    UTurn = 1 << 0
    ''' <summary>Turned path</summary>
    Turned = 1 << 1
    ''' <summary>Vertical path</summary>
    Vertical = 1 << 2
    ''' <summary>Vertical path with turn</summary>
    VerticalWithTurn = 1 << 3
    ''' <summary>Horizontal path</summary>
    Horizontal = 1 << 4
    ''' <summary>Horizontal path with turn</summary>
    HorizontalWithTurn = 1 << 5
    ''' <summary>Path with three turns</summary>
    ThreeTurns = 1 << 6
    ''' <summary>Unoccupied region</summary>
    Unoccupied = 1 << 7
    ''' <summary>Occupied contour</summary>
    ContourOccupied = 1 << 8
End Enum
End Namespace
