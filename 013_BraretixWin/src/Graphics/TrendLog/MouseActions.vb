' Mouse interaction states numbered from zero; None, first, is the default value.
Namespace Graphics.TrendLog
Public Enum MouseActions
    None
    Selection
    VerticalScroll
    HorizontalScroll
End Enum

End Namespace
