' Option enums for block settings; CountTypes and ScanTimeType are flags, so their values may
' combine.
Namespace Shapes.Blocks

  <Flags()> Public Enum CountTypes
    RisingEdge = 1
    FallingEdge = 2
    ''' <summary>
    ''' Both equals RisingEdge Or FallingEdge, 1 Or 2 = 3.
    ''' </summary>
    Both = 3
  End Enum

  Public Enum DeadBandType
    Above = 0
    Centered = 1
    Below = 2
  End Enum

  Public Enum OffsetProcessing
    Before = 1
    After = 2
  End Enum

  <Flags()> Public Enum ScanTimeType
    Second = 1
    Milisecond = 2
  End Enum

  Public Enum TimeBase
    Second = 0
    Minute = 1
    Hour = 2
  End Enum

End Namespace
