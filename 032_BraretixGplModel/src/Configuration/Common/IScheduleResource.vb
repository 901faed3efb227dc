Imports Braretix.Shared.Properties

Namespace Configuration.Common
    ''' <summary>
    ''' Represents common properties and methods between schedules and calendars
    ''' </summary>
    Public Interface IScheduleResource
        Inherits IResourceUser

        ''' <summary>
        ''' Configuration is kept both as binary and as XML; ICalendarResource exposes the same pair
        ''' for calendars.
        ''' </summary>
        ReadOnly Property BinaryConfiguration As BinaryProperty

        ReadOnly Property XmlConfiguration As StringProperty

        ''' <summary>
        ''' Configures this schedule resource from a schedule info.
        ''' </summary>
        ''' <param name="scheduleInfo"></param>
        Sub ConfigureFromScheduleInfo(scheduleInfo As ScheduleFileInfo)

    End Interface
End Namespace
