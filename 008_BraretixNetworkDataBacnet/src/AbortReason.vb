''' <summary>
''' Reasons a BACnet transaction can be aborted, keyed by numeric code.
''' </summary>
Public Enum AbortReason
    Other = 0
    BufferOverflow = 1
    InvalidApduInThisState = 2
    PreemptedByHigherPriorityTask = 3
    SegmentationNotSupported = 4
End Enum
