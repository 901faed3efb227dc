' Holds the time-of-day for the IP schedule classes. It can be built from components, a network
' time or a byte buffer, and GetBacnetObjectToWrite copies the four components into a new network
' time.
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Scheduler.Model.Enums

Namespace Model.Data.IP
<Serializable()> _
Public Class BacnetIPTimeInfo
    Inherits TimeInfo

    Public Sub New(hour As Integer, minute As Integer, second As Integer, hundredths As Integer)
        MyBase.New(hour, minute, second, hundredths)
    End Sub

    Public Sub New(value As Network.Data.Bacnet.TimeInfo)
        MyBase.New(value)
    End Sub

    Public Sub New(value As Byte(), offset As Integer)
        ' Every component starts as TimeInfo.Any, so those that ReadData leaves untouched keep
        ' that value.
        Me.New(TimeInfo.Any, TimeInfo.Any, TimeInfo.Any, TimeInfo.Any)
        Me.ReadData(value, offset)
    End Sub

    Public Function GetBacnetObjectToWrite(type As ScheduleType) As Network.Data.Bacnet.TimeInfo
        Return New Network.Data.Bacnet.TimeInfo(Hour, Minute, Second, Hundredths)
    End Function

End Class
End Namespace
