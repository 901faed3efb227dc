' Special-event period for LON schedules, holding either a calendar reference or a
' LonCalendarEntry.
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet

Namespace Model.Data.Lon

    Public Class LonSpecialEventPeriod
        Inherits SpecialEventPeriod

        Public Sub New()
        End Sub

        Public Sub New(ByVal value As CalendarEntry)
            MyBase.New(value)
        End Sub

        Public Sub New(ByVal Id As ObjectIdentifier)
            MyBase.New(DirectCast(Id, CalendarReference))
        End Sub

        Public Sub New(ByVal value As Network.Data.Bacnet.SpecialEventPeriod)
            ' A calendar reference takes precedence: when present it is copied, and the entry is
            ' set only when no reference exists, so exactly one of the two is filled.
            If value.CalendarReference IsNot Nothing Then
                CalendarReference = DirectCast(value.CalendarReference, CalendarReference)
            Else
                CalendarEntry = New LonCalendarEntry(value.CalendarEntry)
            End If
        End Sub

        Public Sub New(ByVal value As Byte(), ByVal offset As Integer)
            Me.New()
            ' Starts empty, then ReadData fills the period from value at offset.
            ReadData(value, offset)
        End Sub

    End Class
End Namespace
