' Hardware input options numbered from 1, so the value 0 names no option.
Namespace Configuration.Common
    Public Enum HardwareInputOption
        Filter = 1
        UseOverride = 2
        CheckOutOfRange = 3
        SignalFault = 4
        BezierInterpolation = 5
    End Enum
End Namespace
