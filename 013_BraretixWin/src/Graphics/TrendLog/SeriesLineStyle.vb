Namespace Graphics.TrendLog
Public Enum SeriesLineStyle

    None

    Curve

    Line

    ''' <summary>
    ''' Step is bracketed because it is a Visual Basic keyword.
    ''' </summary>
    [Step]

    ''' <summary>
    ''' Other names the series' callers use: a solid, continuous, dotted or pointed line is drawn
    ''' as a Line, marks and points alone as None (the point markers only).
    ''' </summary>
    Solid = Line
    ContinousLine = Line
    DotLine = Line
    LineAndPoint = Line
    Marks = None
    Point = None

End Enum

End Namespace
