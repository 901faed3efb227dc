''' <summary>
''' Three rows by three columns. TopLeft is 0 and the default value.
''' </summary>
Public Enum SmartSenseLayoutComponentAlignment
    TopLeft
    TopCenter
    TopRight
    MiddleLeft
    MiddleCenter
    MiddleRight
    BottomLeft
    BottomCenter
    BottomRight
End Enum
