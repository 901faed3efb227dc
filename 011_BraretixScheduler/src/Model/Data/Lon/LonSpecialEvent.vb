Imports Braretix.Network.Data
Imports Braretix.Scheduler.Model.Data.Lon

Namespace Model.Data.Lon

    Public Class LonSpecialEvent
        Inherits SpecialEvent


        Public Sub New(ByVal owner As LonSchedule)
            MyBase.New(owner)
            ' New events start at priority 16, the lowest of BACnet's 1 to 16. ReadData may
            ' overwrite it.
            EventPriority = 16UI
        End Sub

        Public Sub New(ByVal owner As LonSchedule, ByVal value As Network.Data.Bacnet.SpecialEvent)
            Me.New(owner)
            ' Only the period is taken from value, so priority stays 16.
            Period = New LonSpecialEventPeriod(value.Period)
        End Sub

        Public Sub New(ByVal owner As LonSchedule, ByVal value As Byte(), ByVal offset As Integer)
            Me.New(owner)
            ReadData(value, offset)
        End Sub

    End Class
End Namespace
