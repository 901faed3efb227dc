' Wraps the seven daily schedules of a week as one array property and reports which ASN primitive
' type their time values use.
Imports Braretix.Network.Data.Bacnet.Asn
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties

<AsnSingleMemberWrapper()>
Public Class WeekSchedule
    Inherits BacnetObject

    ''' <summary>
    ''' For an ObjectPropertyCollection type, the wrapper constructor creates an empty collection,
    ''' so DaySchedules starts non-null.
    ''' </summary>
    <AsnArray(7)>
    Private m_DaySchedules As New GenericBacnetProperty(Of ObjectPropertyCollection(Of DailySchedule))(Me, "DaySchedules")

    Public ReadOnly Property DaySchedules As ObjectPropertyCollection(Of DailySchedule)
        Get
            Return m_DaySchedules.Value
        End Get
    End Property

    Public ReadOnly Property DaySchedulesProperty As GenericBacnetProperty(Of ObjectPropertyCollection(Of DailySchedule))
        Get
            Return m_DaySchedules
        End Get
    End Property

    Public Function GetTimeValueType() As AsnPrimitiveType
        ' The first schedule whose type is not Null decides; an empty collection or all-Null
        ' schedules give Null.
        For Each sch In Me.DaySchedules
            Dim type = sch.GetTimeValueType
            If type <> AsnPrimitiveType.Null Then
                Return type
            End If
        Next

        Return AsnPrimitiveType.Null
    End Function
End Class
