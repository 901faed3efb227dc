' Models a calendar entry as an ASN choice among three alternatives: a single date, a date range
' or a week-and-day pattern. Each alternative lives in a GenericBacnetProperty owned by this
' object. Each one is reached two ways: a typed value property for reading and writing, and a
' matching ...Property accessor that returns the property object itself.
Imports Braretix.Network.Data.Bacnet.Asn

<AsnChoice()> Public Class CalendarEntry
    Inherits BacnetObject

    ''' <summary>
    ''' The AsnTagNumber values 0, 1 and 2 label the three choice alternatives, so each new
    ''' alternative needs its own unused tag number.
    ''' </summary>
    <AsnTagNumber(0)> Private m_Date As New GenericBacnetProperty(Of DateInfo)(Me, "m_Date")
    Public Property [Date] As DateInfo
        Get
            Return m_Date.Value
        End Get
        Set(value As DateInfo)
            m_Date.Value = value
        End Set
    End Property
    Public ReadOnly Property DateProperty As GenericBacnetProperty(Of DateInfo)
        Get
            Return m_Date
        End Get
    End Property

    <AsnTagNumber(1)> Private m_DateRange As New GenericBacnetProperty(Of DateRange)(Me, "m_DateRange")
    Public Property DateRange As DateRange
        Get
            Return m_DateRange.Value
        End Get
        Set(value As DateRange)
            m_DateRange.Value = value
        End Set
    End Property
    Public ReadOnly Property DateRangeProperty As GenericBacnetProperty(Of DateRange)
        Get
            Return m_DateRange
        End Get
    End Property

    <AsnTagNumber(2)> Private m_WeekAndDay As New GenericBacnetProperty(Of WeekAndDay)(Me, "m_WeekAndDay")
    Public Property WeekAndDay As WeekAndDay
        Get
            Return m_WeekAndDay.Value
        End Get
        Set(value As WeekAndDay)
            m_WeekAndDay.Value = value
        End Set
    End Property
    Public ReadOnly Property WeekAndDayProperty As GenericBacnetProperty(Of WeekAndDay)
        Get
            Return m_WeekAndDay
        End Get
    End Property
End Class
