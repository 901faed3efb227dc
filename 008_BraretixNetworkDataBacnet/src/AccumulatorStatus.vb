''' <summary>
''' Accumulator status values, from Normal at 0 to Failed at 4.
''' </summary>
Public Enum AccumulatorStatus
    Normal = 0
    Starting = 1
    Recovered = 2
    Abnormal = 3
    Failed = 4
End Enum
