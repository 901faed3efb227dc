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
    ''' Other names the series' callers use: a solid, continuous, dotted or pointed line and the
    ''' line joining the marks of the live trend log (drawn without point markers) are drawn as a
    ''' Line, points alone as None (the point markers only).
    ''' </summary>
    Solid = Line
    ContinousLine = Line
    DotLine = Line
    LineAndPoint = Line
    Marks = Line
    Point = None

End Enum

End Namespace
