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
End Enum
End Namespace
