''' <summary>
''' Specifies whether a particular limit detection is enabled.
''' </summary>
Public Enum LimitEnable

    ''' <summary>
    ''' Low limit detection enabled
    ''' </summary>
    LowLimitEnable

    ''' <summary>
    ''' High limit detection enabled
    ''' </summary>
    HighLimitEnable

End Enum
