' Point shapes numbered from zero, with None first and therefore the default value.
Namespace Graphics.TrendLog
Public Enum SeriesPointPattern

    None

    Circle

    Triangle

    AntiTriangle

    Square

    Diamant

    Star

    Hexagon

End Enum

End Namespace
