' Pairs a time of day with a value as an ordered ASN sequence. DailySchedule and SpecialEvent
' store lists of these pairs and classify their values.
Imports Braretix.Network.Data.Bacnet.Asn

<AsnSequence()> Public Class TimeValue
    Inherits BacnetObject

    <AsnMemberOrder(0)> Private m_Time As New GenericBacnetProperty(Of TimeInfo)(Me, "m_Time")
    Public Property Time As TimeInfo
        Get
            Return m_Time.Value
        End Get
        Set(value As TimeInfo)
            m_Time.Value = value
        End Set
    End Property
    Public ReadOnly Property TimeProperty As GenericBacnetProperty(Of TimeInfo)
        Get
            Return m_Time
        End Get
    End Property

    ''' <summary>
    ''' Typed as Object so that any primitive can be stored. AsnUtils.GetValueAsnPrimitiveType is
    ''' what later works out its type.
    ''' </summary>
    <AsnMemberOrder(1)> Private m_Value As New GenericBacnetProperty(Of Object)(Me, "m_Value")
    Public Property Value As Object
        Get
            Return m_Value.Value
        End Get
        Set(value As Object)
            m_Value.Value = value
        End Set
    End Property
    Public ReadOnly Property ValueProperty As GenericBacnetProperty(Of Object)
        Get
            Return m_Value
        End Get
    End Property
End Class
