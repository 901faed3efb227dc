' Special event for a LON schedule, made from defaults, a Bacnet special event or bytes; its
' period is a LonSpecialEventPeriod.
Imports Braretix.Network.Data
Imports Braretix.Scheduler.Model.Data.Lon

Namespace Model.Data.Lon

    Public Class LonSpecialEvent
        Inherits SpecialEvent


        Public Sub New(ByVal owner As LonSchedule)
            MyBase.New(owner)
            ' Priority 16 is the default for events not loaded from elsewhere.
            EventPriority = 16UI
        End Sub

        Public Sub New(ByVal owner As LonSchedule, ByVal value As Network.Data.Bacnet.SpecialEvent)
            Me.New(owner)
            ' The period and the priority are taken from value.
            Period = New LonSpecialEventPeriod(value.Period)
            EventPriority = value.EventPriority
        End Sub

        Public Sub New(ByVal owner As LonSchedule, ByVal value As Byte(), ByVal offset As Integer)
            Me.New(owner)
            ' ReadData overwrites the defaults, priority 16 included, with what the buffer holds.
            ReadData(value, offset)
        End Sub

    End Class
End Namespace
