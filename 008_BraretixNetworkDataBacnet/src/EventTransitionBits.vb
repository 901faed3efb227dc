''' <summary>
''' Values 0 to 2 read as bit positions: used as masks, ToOffnormal would be zero.
''' </summary>
Public Enum EventTransitionBits

    ToOffnormal = 0
    ToFault = 1
    ToNormal = 2
End Enum
