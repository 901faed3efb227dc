' Enums and a delegate that describe port kinds, visibility changes and when default values apply.
Namespace Shapes.Blocks

  Public Enum PortVisibilityChange
    PortAdded = 1
    PortRemoved = 2
    PortShown = 3
    PortHidden = 4
  End Enum

  Public Enum PortType
    Numeric = 1
    Enumeration = 4
    ' The parts written for other device families name the numeric port type otherwise.
    Analog = Numeric
    ''' <summary>
    ''' Each of these names equals Numeric, which is 1, so comparing values cannot tell them apart
    ''' from Numeric.
    ''' </summary>
    Digital = Numeric
    Signal = Numeric
    Logic = Numeric
    Configuration = Numeric
    Real = Numeric
    Input = Numeric
    Number = Numeric
    [Float] = Numeric
    InitOnly = Numeric
    [Double] = Numeric
    Output = Numeric
    Extended = Numeric
    Hybrid = Numeric
    Data = Numeric
    [Property] = Numeric
    Information = Numeric
    General = Numeric
    ByValue = Numeric
    Message = Numeric
  End Enum

  ''' <summary>
  ''' UseCallback pairs with the ConditionalDefaultValueActiveCallback delegate declared below.
  ''' </summary>
  Public Enum ConditionalDefaultValueMode
    ActiveWhenAllLinked = 0
    ActiveWhenAtLeastOneLinked = 1
    UseCallback = 2
  End Enum

  Public Delegate Function ConditionalDefaultValueActiveCallback() As Boolean

  Public Enum ExportedInputConnectionType
    Automatic = 0
    [Optional] = 1
    Mandatory = 2
  End Enum

End Namespace
