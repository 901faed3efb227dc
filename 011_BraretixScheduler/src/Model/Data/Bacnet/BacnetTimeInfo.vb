' Time of day in hours, minutes, seconds and hundredths, built from parts, a network time or raw
' bytes.
Imports Braretix.Network.Data.Bacnet

Namespace Model.Data.Bacnet

    <Serializable()>
    Public Class BacnetTimeInfo
        Inherits TimeInfo

        Public Sub New(ByVal hour As Integer, ByVal minute As Integer, ByVal second As Integer, ByVal hundredths As Integer)
            MyBase.New(hour, minute, second, hundredths)
        End Sub

        Public Sub New(ByVal value As Network.Data.Bacnet.TimeInfo)
            MyBase.new(value)
        End Sub

        Public Sub New(ByVal value As Byte(), ByVal offset As Integer)
            ' All four fields start as TimeInfo.Any, then ReadData fills them from value at
            ' offset.
            MyClass.New(TimeInfo.Any, TimeInfo.Any, TimeInfo.Any, TimeInfo.Any)
            ReadData(value, offset)
        End Sub

    End Class
End Namespace
