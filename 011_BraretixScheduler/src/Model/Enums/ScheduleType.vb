Imports Braretix.Scheduler.UI.Enums.Attributes

Namespace Model.Enums

    ''' <summary>
    ''' Represents the type of schedule.
    ''' </summary>
    Public Enum ScheduleType

        ''' <summary>
        ''' Invalid value.
        ''' </summary>
        <DisplayName("Null", 0, "Null")> _
        Null = 0

        ''' <summary>
        ''' Boolean type.
        ''' </summary>
        <DisplayName("Boolean", 1, "Boolean")> _
        [Boolean] = 1

        ''' <summary>
        ''' Unsigned integer type.
        ''' </summary>
        <DisplayName("UnsignedInteger", 2, "Unsigned Integer")> _
        UnsignedInteger = 2

        ''' <summary>
        ''' Singed integer type.
        ''' </summary>
        <DisplayName("SignedInteger", 3, "Signed Integer")> _
        SignedInteger = 3

        ''' <summary>
        ''' Numeric value type.
        ''' </summary>
        <DisplayName("Float", 4, "Numeric")> _
        Float = 4

        ''' <summary>
        ''' Application specific value type.
        ''' </summary>
        <DisplayName("Enumerated", 9, "Enumerated")> _
        Enumerated = 9

        ''' <summary>
        ''' Ignored value.
        ''' </summary>
        <DisplayName("NotDefined", 255, "NotDefined")> _
        NotDefined = 255
    End Enum

End Namespace
