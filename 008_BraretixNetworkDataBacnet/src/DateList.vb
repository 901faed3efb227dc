' Holds a list of calendar entries, and the AsnSequenceOf attribute marks that list for encoding
' as a sequence-of.
Imports Braretix.Network.Data.Bacnet.Asn

<AsnSequence()> Public Class DateList

    Private m_CalendarEntries As New List(Of CalendarEntry)
    <AsnSequenceOf()> Public ReadOnly Property CalendarEntries As List(Of CalendarEntry)
        Get
            Return m_CalendarEntries
        End Get
    End Property
End Class
