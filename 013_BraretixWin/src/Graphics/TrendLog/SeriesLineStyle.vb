Namespace Graphics.TrendLog
Public Enum SeriesLineStyle

    None

    Curve

    Line

    ''' <summary>
    ''' Step is bracketed because it is a Visual Basic keyword.
    ''' </summary>
    [Step]

End Enum

End Namespace
