Namespace Graphics.TrendLog
''' <summary>
''' Defines the transform mode
''' </summary>
Public Enum TransformMode
    ''' <summary>
    ''' Point is 0, so it is the default mode.
    ''' </summary>
    Point
    Region
End Enum

End Namespace
