' Extends the base layout so each schedule and calendar record carries 33 more bytes, a 32-byte
' name plus one object-type byte. Also gives the position of that type byte for a record index.
Imports Braretix.Gpl.Model.Platforms.Common
Imports Braretix.Scheduler.Model.Data.Bacnet

Namespace Model.Data.Bacnet
    Public Class BacnetSchedulerDimension
        Inherits SchedulerDimension

#Region " Constructors "
        Public Sub New(ByVal value As DeviceTemplates.DeviceTemplate)
            MyBase.New(value)
        End Sub

        ''' <summary>
        ''' Template loading here consists only of LoadEventLimits.
        ''' </summary>
        Protected Overrides Sub LoadDeviceTemplate(value As DeviceTemplates.DeviceTemplate)
            LoadEventLimits(value)
        End Sub

#End Region

        Public Overrides Function GetScheduleLength() As Integer
            Return MyBase.GetScheduleLength + BacnetSchedule.NameLength + BacnetSchedule.ObjectTypeLength
        End Function

        Public Overrides Function GetCalendarLength() As Integer
            Return MyBase.GetCalendarLength + BacnetSchedule.NameLength + BacnetSchedule.ObjectTypeLength
        End Function

        ''' <summary>
        ''' Record start plus name offset plus 32; a record at 200 with a name offset of 100 puts
        ''' the byte at 332.
        ''' </summary>
        Public Function GetScheduleVisibleByteOffset(ByVal index As Integer) As Integer
            Return GetScheduleOffset(index) + GetScheduleNameOffset() + BacnetSchedule.NameLength
        End Function

        Public Function GetCalendarVisibleByteOffset(ByVal index As Integer) As Integer
            Return GetCalendarOffset(index) + GetCalendarNameOffset() + BacnetSchedule.NameLength
        End Function

    End Class
End Namespace
