' Special event owned by a BacnetSchedule, created empty, copied from a network event, or read
' from raw bytes.
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet

Namespace Model.Data.Bacnet
    Public Class BacnetSpecialEvent
        Inherits SpecialEvent

        Public Sub New(ByVal owner As BacnetSchedule)
            MyBase.New(owner)
            ' New events start at priority 16; the network constructor then replaces it with the
            ' event's own priority.
            EventPriority = 16
        End Sub

        ''' <summary>
        ''' The period and the priority are taken from the network event.
        ''' </summary>
        Public Sub New(ByVal owner As BacnetSchedule, ByVal value As Network.Data.Bacnet.SpecialEvent)
            Me.New(owner)
            Period = New BacnetSpecialEventPeriod(value.Period)
            EventPriority = value.EventPriority
        End Sub

        Public Sub New(ByVal owner As BacnetSchedule, ByVal value() As Byte, ByVal offset As Integer)
            Me.New(owner)
            ReadData(value, offset)
        End Sub

    End Class

End Namespace
