''' <summary>
''' AnyValue below takes 10, the any-value choice tag.
''' </summary>
Public Enum TrendLogRecordType

    ''' <summary>
    ''' Members 0 through 9 run without gaps, and AnyValue follows at 10.
    ''' </summary>
    LogStatus = 0
    BooleanValue = 1
    RealValue = 2
    EnumValue = 3
    UnsignedValue = 4
    SignedValue = 5
    BitStringValue = 6
    NullValue = 7
    Failure = 8
    TimeChanged = 9

    AnyValue = 10

End Enum

#Region " Trunk Objects "

#End Region

#Region " Action Objects "

#End Region

#Region " Data Objects "

#End Region

#Region " Program Objects "

#End Region

#Region " Other Datatypes "

    ''' <summary>
    ''' These are plain ordinals, not bit masks: without Flags, Fault Or Overridden gives 3, which
    ''' is OutOfService.
    ''' </summary>
    Public Enum StatusFlags
        InAlarm = 0
        Fault = 1
        Overridden = 2
        OutOfService = 3
    End Enum

#End Region

#Region " Vendor Specific Objects "

#End Region
