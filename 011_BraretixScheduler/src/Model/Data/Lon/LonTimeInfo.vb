' Time of day for LON schedules, from hour, minute, second and hundredths, a Bacnet TimeInfo or
' bytes.
Imports Braretix.Network.Data

Namespace Model.Data.Lon

    <Serializable>
    Public Class LonTimeInfo
        Inherits TimeInfo

        Public Sub New(ByVal hour As Integer, ByVal minute As Integer, ByVal second As Integer, ByVal hundredths As Integer)
            MyBase.New(hour, minute, second, hundredths)
        End Sub

        Public Sub New(ByVal value As Network.Data.Bacnet.TimeInfo)
            MyBase.New(value)
        End Sub

        Public Sub New(ByVal value As Byte(), ByVal offset As Integer)
            ' All four parts start as Any; ReadData then overwrites them from value at offset.
            Me.New(Any, Any, Any, Any)
            ReadData(value, offset)
        End Sub
    End Class

End Namespace
