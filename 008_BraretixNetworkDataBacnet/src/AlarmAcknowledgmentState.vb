''' <summary>
''' Acknowledgment choices; the enrollment-summary request requires one at tag 0.
''' </summary>
Public Enum AlarmAcknowledgmentState
    All = 0
    Acked = 1
    NotAcked = 2
End Enum
