' Holds one day's schedule as a tagged sequence of time/value pairs, wrapped as the object's
' single member. It can also report which primitive type the schedule's values carry.
Imports Braretix.Network.Data.Bacnet.Asn
Imports Braretix.Shared.Properties

<AsnSingleMemberWrapper()> Public Class DailySchedule
    Inherits BacnetObject

    <AsnTagNumber(0)> <AsnSequenceOf()> Private m_DaySchedule As New GenericBacnetProperty(Of ObjectPropertyCollection(Of TimeValue))(Me, "m_DaySchedule")
    Public ReadOnly Property DaySchedule As ObjectPropertyCollection(Of TimeValue)
        Get
            Return m_DaySchedule.Value
        End Get
    End Property
    Public ReadOnly Property DayScheduleProperty As GenericBacnetProperty(Of ObjectPropertyCollection(Of TimeValue))
        Get
            Return m_DaySchedule
        End Get
    End Property

    ''' <summary>
    ''' Returns the primitive type of the first TimeValue whose Value is not classified as Null. An
    ''' empty schedule, or one holding only Null values, gives Null. For example, [Null, Real, Real]
    ''' gives Real.
    ''' </summary>
    Public Function GetTimeValueType() As AsnPrimitiveType
        Dim result As AsnPrimitiveType = AsnPrimitiveType.Null

        For Each value As TimeValue In DaySchedule
            result = AsnUtils.GetValueAsnPrimitiveType(value.Value)
            If result <> AsnPrimitiveType.Null Then
                Exit For
            End If
        Next

        Return result
    End Function
End Class
