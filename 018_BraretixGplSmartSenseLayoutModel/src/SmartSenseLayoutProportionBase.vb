''' <summary>
''' Base for proportional values: Hundred (0) or Thousand (1).
''' </summary>
Public Enum SmartSenseLayoutProportionBase
    Hundred = 0
    Thousand
End Enum
