' Special event period that holds either a calendar reference or a calendar entry, built empty,
' from an entry, from an object identifier, from a network period or from raw bytes.
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet

Namespace Model.Data.Bacnet
    Public Class BacnetSpecialEventPeriod
        Inherits SpecialEventPeriod

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal value As BacnetCalendarEntry)
            MyBase.New(value)
        End Sub

        Public Sub New(ByVal Id As ObjectIdentifier)
            MyBase.New(CType(Id, CalendarReference))
        End Sub

        ''' <summary>
        ''' A network period that has a calendar reference keeps it; otherwise its calendar entry is
        ''' wrapped in a BacnetCalendarEntry. Only one of the two is assigned.
        ''' </summary>
        Public Sub New(ByVal value As Network.Data.Bacnet.SpecialEventPeriod)
            If value.CalendarReference IsNot Nothing Then
                Me.CalendarReference = CType(value.CalendarReference, CalendarReference)
            Else
                Me.CalendarEntry = New BacnetCalendarEntry(value.CalendarEntry)
            End If
        End Sub

        Public Sub New(ByVal value() As Byte, ByVal offset As Integer)
            Me.New()
            ReadData(value, offset)
        End Sub


    End Class
End Namespace
