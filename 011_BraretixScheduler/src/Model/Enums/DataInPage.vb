' Names the five pages of scheduler data, each tagged with a DisplayName attribute that carries a
' name, an index and a readable label.
Imports Braretix.Scheduler.UI.Enums.Attributes

Namespace Model.Enums

    ''' <summary>
    ''' Each value is set explicitly, so reordering members leaves every number, and its matching
    ''' attribute index, unchanged.
    ''' </summary>
    Public Enum DataInPage
        ''' <summary>
        ''' Each page's DisplayName index equals its enum value, from 0 to 4.
        ''' </summary>
        <DisplayName("WeeklyScheduke", 0, "Weekly Schedule")> _
        WeeklySchedule = 0

        <DisplayName("SpecialDaysEvent", 1, "Special Days Event")> _
        SpecialDaysEvent = 1

        <DisplayName("SpecialDaysAppointment", 2, "Special Day's Appointment")> _
        SpecialDaysAppointment = 2

        <DisplayName("CalendarEntry", 3, "Calendar Entry")> _
        CalendarEntry = 3

        <DisplayName("EffectivePeriod", 4, "Effective Period")> _
        EffectivePeriod = 4
    End Enum

End Namespace
