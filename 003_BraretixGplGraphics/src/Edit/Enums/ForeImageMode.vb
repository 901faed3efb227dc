Namespace Edit.Enums
''' <summary>Drawing mode of the fore image</summary>
Public Enum ForeImageMode
    ''' <summary>Shape region in a single color</summary>
    SingleColorShapeRegion = 0
    ''' <summary>Transparent shape</summary>
    TransparentShape = 1
End Enum
End Namespace
