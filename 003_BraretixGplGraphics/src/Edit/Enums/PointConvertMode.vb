Namespace Edit.Enums
''' <summary>Information about mode convert</summary>
Public Enum PointConvertMode
    ''' <summary>Convert out of zoom (initial) point to zoom point.</summary>
    ToZoom = 1
    ''' <summary>Convert point with the zoom value proportion.</summary>
    FromZoom = 2
End Enum
End Namespace
