' Schedule value kinds; SupportsScheduleTypeCode attributes tie type code names to a kind, so
' Numeric covers Float and both integer codes.
Imports System.ComponentModel

Namespace Configuration.Common
    Public Enum ScheduleValueType
        <Description("Unsupported")>
        Unsupported = 0
        <Description("Boolean")>
        <SupportsScheduleTypeCode("Boolean")>
        [Boolean] = 1
        <Description("Numeric")>
        <SupportsScheduleTypeCode("Float")>
        <SupportsScheduleTypeCode("UnsignedInteger")>
        <SupportsScheduleTypeCode("SignedInteger")>
        Numeric = 2
        <Description("Enumerated")>
        <SupportsScheduleTypeCode("Enumerated")>
        Enumeration = 3
        ''' <summary>
        ''' Types the SmartSense schedules name. No file settles their values.
        ''' </summary>
        NotDefined = -1
        ''' <summary>
        ''' Custom follows NotDefined = -1 and needs its explicit 4, since implicit numbering would
        ''' give 0 and collide with Unsupported.
        ''' </summary>
        Custom = 4
    End Enum
End Namespace
