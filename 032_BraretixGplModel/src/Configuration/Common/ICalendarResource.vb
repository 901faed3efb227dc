Namespace Configuration.Common
    ''' <summary>
    ''' Exposes the calendar configuration in both binary and XML form, as IScheduleResource does
    ''' for schedules.
    ''' </summary>
    Public Interface ICalendarResource
        Inherits IResourceUser
        ReadOnly Property BinaryConfiguration As BinaryProperty
        ReadOnly Property XmlConfiguration As StringProperty

        ''' <summary>
        ''' Configures this calendar resource from an existing calendar info.
        ''' </summary>
        Sub ConfigureFromCalendarInfo(calendarInfo As ScheduleFileInfo)
    End Interface
End Namespace
