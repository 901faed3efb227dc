''' <summary>
''' Stacking direction for stack containers: Vertical (0) or Horizontal (1).
''' </summary>
Public Enum SmartSenseLayoutStackContainerOrientation
    Vertical
    Horizontal
End Enum
