''' <summary>
''' Page viewer navigation modes: Stacked (0) or HorizontalSlide (1).
''' </summary>
Public Enum SmartSenseLayoutPageViewerNavigationMode
    Stacked = 0
    HorizontalSlide = 1
End Enum
