' Status flags for an event, one bit each, so several can be combined with Or and tested with And.
Imports Braretix.Scheduler.UI.Enums.Attributes

Namespace Model.Enums


    ''' <summary>
    ''' Represents the status of event.
    ''' </summary>
    <Flags()> _
    Public Enum ItemStats
        ''' <summary>
        ''' NoError is zero, so it holds only when no other bit is set; test it by equality, not
        ''' with And.
        ''' </summary>
        <DisplayName("NoError", 0, "No Error")> _
        NoError = 0

        ''' <summary>
        ''' The number in each DisplayName equals the member's value, e.g. Overlapping is 1 &lt;&lt;
        ''' 3 = 8.
        ''' </summary>
        <DisplayName("NullInterval", 1, "Null date interval")> _
        NullInterval = 1 << 0

        ''' <summary>
        ''' The display text is a format string whose {0} and {1} take two arguments when formatted.
        ''' </summary>
        <DisplayName("NotInLimitRange", 2, "Maximum number of events ({0}){1}exceeded")> _
        NotInLimitRange = 1 << 1


        ''' <summary>
        ''' The current event multiple events
        ''' </summary>
        <DisplayName("CrossingOverDays", 4, "Crossing multiple days event")> _
        CrossingOverDays = 1 << 2

        <DisplayName("Overlapping", 8, "Overlapping events")> _
        Overlapping = 1 << 3

        <DisplayName("DateInvalid", 16, "Invalid date")> _
        DateInvalid = 1 << 4

        <DisplayName("DateInactivate", 32, "Inactive")> _
        DateInactivate = 1 << 5

        ''' <summary>
        ''' Inactive, Active and Expired are separate bits, not one field, so a check must test each
        ''' one.
        ''' </summary>
        <DisplayName("DateActivate", 64, "Active")> _
        DateActivate = 1 << 6

        <DisplayName("DateExpired", 128, "Expired")> _
        DateExpired = 1 << 7


        <DisplayName("SpecialDayNoEvent", 256, "Special day without event")> _
        SpecialDayNoEvent = 1 << 8

        <DisplayName("InvalidCalenderReference", 512, "Invalid calender reference")> _
        InvalidCalenderReference = 1 << 9

        <DisplayName("InvalidConfig", 1024, "Invalid configuration")> _
        InvalidConfig = 1 << 10

    End Enum

End Namespace
