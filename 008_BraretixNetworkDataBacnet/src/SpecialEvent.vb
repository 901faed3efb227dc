' Represents one exception-schedule entry: a period that says when it applies, a tagged list of
' time/value pairs, and a priority. Like DailySchedule, it can report the primitive type its
' values carry. ExceptionSchedule calls that method on each event in turn.
Imports Braretix.Network.Data.Bacnet.Asn
Imports Braretix.Shared.Properties

<AsnSequence()> Public Class SpecialEvent
    Inherits BacnetObject

    ''' <summary>
    ''' The period is a SpecialEventPeriod choice, so it is either a calendar entry or a reference
    ''' to a calendar object.
    ''' </summary>
    <AsnMember()> Private m_Period As New GenericBacnetProperty(Of SpecialEventPeriod)(Me, "m_Period")
    Public Property Period As SpecialEventPeriod
        Get
            Return m_Period.Value
        End Get
        Set(value As SpecialEventPeriod)
            m_Period.Value = value
        End Set
    End Property
    Public ReadOnly Property PeriodProperty As GenericBacnetProperty(Of SpecialEventPeriod)
        Get
            Return m_Period
        End Get
    End Property

    ''' <summary>
    ''' Tagged 2 and 3 here, so these members are told apart from the period member by their tag
    ''' numbers.
    ''' </summary>
    <AsnTagNumber(2)> <AsnSequenceOf()> Private m_ListOfTimeValues As New GenericBacnetProperty(Of ObjectPropertyCollection(Of TimeValue))(Me, "m_ListOfTimeValues")
    Public ReadOnly Property ListOfTimeValues As ObjectPropertyCollection(Of TimeValue)
        Get
            Return m_ListOfTimeValues.Value
        End Get
    End Property
    Public ReadOnly Property ListOfTimeValuesProperty As GenericBacnetProperty(Of ObjectPropertyCollection(Of TimeValue))
        Get
            Return m_ListOfTimeValues
        End Get
    End Property

    <AsnTagNumber(3)> Private m_EventPriority As New GenericBacnetProperty(Of UInt32)(Me, "m_EventPriority")
    Public Property EventPriority As UInt32
        Get
            Return m_EventPriority.Value
        End Get
        Set(value As UInt32)
            m_EventPriority.Value = value
        End Set
    End Property
    Public ReadOnly Property EventPriorityProperty As GenericBacnetProperty(Of UInt32)
        Get
            Return m_EventPriority
        End Get
    End Property

    ''' <summary>
    ''' Same scan as DailySchedule.GetTimeValueType: the first TimeValue whose Value is not
    ''' classified as Null decides the result. An empty list, or one holding only Null values, gives
    ''' Null.
    ''' </summary>
    Public Function GetTimeValueType() As AsnPrimitiveType
        Dim result As AsnPrimitiveType = AsnPrimitiveType.Null

        For Each value As TimeValue In ListOfTimeValues
            result = AsnUtils.GetValueAsnPrimitiveType(value.Value)
            If result <> AsnPrimitiveType.Null Then
                Exit For
            End If
        Next

        Return result
    End Function
End Class
