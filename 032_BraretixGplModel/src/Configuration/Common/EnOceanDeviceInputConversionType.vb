Namespace Configuration.Common
Public Enum EnOceanDeviceInputConversionType As Integer

    ''' <summary>
    ''' Unassigned is -1, and Linear follows as 0. A zero-initialized field therefore reads as
    ''' Linear, not Unassigned.
    ''' </summary>
    Unassigned = -1

    Linear
    Digital
    MultiRange
    ''' <summary>
    ''' Conversions the IP EnOcean points name. No file settles their values: the next ones.
    ''' </summary>
    DeviceProfile
    LookupTable
    BinaryStateLookupTable
End Enum
End Namespace
