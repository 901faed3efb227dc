' Sets storage dimensions for BACnet IP schedulers. Fixed counts are used in place of the device
' template, offline mode is turned off and the upper limits are lifted. Each schedule and calendar
' record grows by 33 bytes, and the two offset helpers locate the visibility byte 32 bytes past
' the name offset.
Namespace Model.Data.IP
Public Class BacnetIPSchedulerDimension
    Inherits SchedulerDimension

    Public Sub New(value As Gpl.Model.Platforms.Common.DeviceTemplates.DeviceTemplate)
        MyBase.New(value)
    End Sub

    Protected Overrides Sub LoadDeviceTemplate(value As Gpl.Model.Platforms.Common.DeviceTemplates.DeviceTemplate)
        ' Runs from the base constructor before InitializationParameters, so these values size the
        ' records computed there; the template argument is not read.
        m_OfflineSupported = False

        MaxNumberOfSchedules = 5
        MaxNumberOfCalendars = 5
        FileId = 0
        SchedulesFlashOffset = 0
        CalendarsFlashOffset = 0
        'gpl.device.3070.fc.13.point.prop.0x32.array.31.0.flash.shared
        'gpl.device.3080.fc.18.point.prop.0x32.array.9.array.23.array.5.flash.shared
        MaxNumberOfScheduleSpecialDays = 6
        'gpl.device.3070.fc.13.point.prop.0x33.array.34.array.4.flash.shared
        MaxNumberOfCalendarEntries = 6
        MaxLimitNumberOfScheduleSpecialDays = Integer.MaxValue
        MaxLimitNumberOfCalendarEntries = Integer.MaxValue

        ' These limits are reached through the type name, so setting them here changes them for
        ' every instance, not just this one.
        SpecialEvent.MaxLimitNumberOfTimeValues = Integer.MaxValue
        DailySchedule.MaxLimitNumberOfTimeValues = Integer.MaxValue
        UI.Managers.EventManager.MaxLimitNumberOfColumnItems = Integer.MaxValue
    End Sub

    ''' <summary>
    ''' With 6 special days the base length is 391 + 6 * 65 = 781, so this returns 814.
    ''' </summary>
    Public Overrides Function GetScheduleLength() As Integer
        'add scheduleVisible
        Return MyBase.GetScheduleLength() + 32 + 1
    End Function

    ''' <summary>
    ''' With 6 calendar entries the base length is 6 * 9 = 54, so this returns 87.
    ''' </summary>
    Public Overrides Function GetCalendarLength() As Integer
        'add calendarVisible
        Return MyBase.GetCalendarLength() + 32 + 1
    End Function

    Public Function GetScheduleVisibleByteOffset(index As Integer) As Integer
        ' With flash offset 0 and 6 special days, index 2 gives 2 * 814 + 781 + 32 = 2441.
        Return GetScheduleOffset(index) + GetScheduleNameOffset() + 32
    End Function

    Public Function GetCalendarVisibleByteOffset(index As Integer) As Integer
        Return GetCalendarOffset(index) + GetCalendarNameOffset() + 32
    End Function
End Class
End Namespace
