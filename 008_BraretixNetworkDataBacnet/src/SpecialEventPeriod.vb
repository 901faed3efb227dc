' Chooses how a special event's period is given: either inline as a CalendarEntry, or as an
' ObjectIdentifier that refers to a calendar object. Each alternative is held in its own property
' owned by this object.
Imports Braretix.Network.Data.Bacnet.Asn

<AsnChoice()> Public Class SpecialEventPeriod
    Inherits BacnetObject

    ''' <summary>
    ''' Tag 0 is the inline calendar entry and tag 1 is the object reference, and these tags are
    ''' what tell the two alternatives apart.
    ''' </summary>
    <AsnTagNumber(0)> Private m_CalendarEntry As New GenericBacnetProperty(Of CalendarEntry)(Me, "m_CalendarEntry")
    Public Property CalendarEntry As CalendarEntry
        Get
            Return m_CalendarEntry.Value
        End Get
        Set(value As CalendarEntry)
            m_CalendarEntry.Value = value
        End Set
    End Property
    Public ReadOnly Property CalendarEntryProperty As GenericBacnetProperty(Of CalendarEntry)
        Get
            Return m_CalendarEntry
        End Get
    End Property

    <AsnTagNumber(1)> Private m_CalendarReference As New GenericBacnetProperty(Of ObjectIdentifier)(Me, "m_CalendarReference")
    Public Property CalendarReference As ObjectIdentifier
        Get
            Return m_CalendarReference.Value
        End Get
        Set(value As ObjectIdentifier)
            m_CalendarReference.Value = value
        End Set
    End Property
    Public ReadOnly Property CalendarReferenceProperty As GenericBacnetProperty(Of ObjectIdentifier)
        Get
            Return m_CalendarReference
        End Get
    End Property
End Class
