' Represents a start and an end date as an ordered ASN sequence. Each date is held in a property
' owned by this object and is exposed both as a typed value and as the property object itself.
Imports Braretix.Network.Data.Bacnet.Asn

<AsnSequence()> Public Class DateRange
    Inherits BacnetObject

    ''' <summary>
    ''' AsnMemberOrder puts the start date before the end date in the sequence, so swapping the
    ''' numbers would swap the two dates when encoding or decoding.
    ''' </summary>
    <AsnMemberOrder(0)> Private m_StartDate As New GenericBacnetProperty(Of DateInfo)(Me, "m_StartDate")
    Public Property StartDate As DateInfo
        Get
            Return m_StartDate.Value
        End Get
        Set(value As DateInfo)
            m_StartDate.Value = value
        End Set
    End Property
    Public ReadOnly Property StartDateProperty As GenericBacnetProperty(Of DateInfo)
        Get
            Return m_StartDate
        End Get
    End Property

    <AsnMemberOrder(1)> Private m_EndDate As New GenericBacnetProperty(Of DateInfo)(Me, "m_EndDate")
    Public Property EndDate As DateInfo
        Get
            Return m_EndDate.Value
        End Get
        Set(value As DateInfo)
            m_EndDate.Value = value
        End Set
    End Property
    Public ReadOnly Property EndDateProperty As GenericBacnetProperty(Of DateInfo)
        Get
            Return m_EndDate
        End Get
    End Property
End Class
