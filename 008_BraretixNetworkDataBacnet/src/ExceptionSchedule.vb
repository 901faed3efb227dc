' Wraps a sequence-of special events as the object's single member. It can find the value type
' used by the events' time/value lists by asking each event in turn.
Imports Braretix.Network.Data.Bacnet.Asn
Imports Braretix.Shared.Properties

<AsnSingleMemberWrapper()> Public Class ExceptionSchedule
    <AsnSequenceOf()> Private m_SpecialEvents As New GenericBacnetProperty(Of ObjectPropertyCollection(Of SpecialEvent))(Me, "m_SpecialEvent")
    Public ReadOnly Property SpecialEvents As ObjectPropertyCollection(Of SpecialEvent)
        Get
            Return m_SpecialEvents.Value
        End Get
    End Property
    Public ReadOnly Property SpecialEventsProperty As GenericBacnetProperty(Of ObjectPropertyCollection(Of SpecialEvent))
        Get
            Return m_SpecialEvents
        End Get
    End Property

    ''' <summary>
    ''' Delegates to each SpecialEvent's GetTimeValueType and keeps the first result that is not
    ''' Null. It returns Null when the collection is Nothing, is empty, or holds only events that
    ''' report Null.
    ''' </summary>
    Public Function GetTimeValueType() As AsnPrimitiveType
        Dim result As AsnPrimitiveType = AsnPrimitiveType.Null

        If SpecialEvents IsNot Nothing Then
            For Each value As SpecialEvent In SpecialEvents
                result = value.GetTimeValueType
                If result <> AsnPrimitiveType.Null Then
                    Exit For
                End If
            Next
        End If

        Return result
    End Function
End Class
