Namespace Edit.Enums
''' <summary>Position of point from link</summary>
Public Enum PointPositions
    From

    ''' <summary>
    ''' Implicit values: From 0, Turn 1, To 2.
    ''' </summary>
    Turn

    [To]
End Enum
End Namespace
