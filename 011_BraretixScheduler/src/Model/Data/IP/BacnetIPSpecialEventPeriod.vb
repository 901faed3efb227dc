' Wraps a special-event period that either refers to a calendar or holds a calendar entry. It adds
' a name that is kept in step with whichever of the two is present. Periods are built from a
' network-layer period, a byte buffer, a calendar entry or an object identifier.
' GetBacnetObjectToWrite builds a fresh period from this one through the network-period
' constructor.
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Scheduler.Model.Enums

Namespace Model.Data.IP
Public Class BacnetIPSpecialEventPeriod
    Inherits SpecialEventPeriod

    Shadows Property Name As String
        Get
            ' Lookup order is the period's own name, then the entry's name, then the reference's
            ' name; the result is an empty string rather than Nothing when none is set.
            If Not String.IsNullOrEmpty(m_Name) Then Return m_Name
            If CalendarEntry IsNot Nothing AndAlso Not String.IsNullOrEmpty(CalendarEntry.Name) Then Return CalendarEntry.Name
            If CalendarReference IsNot Nothing AndAlso Not String.IsNullOrEmpty(CalendarReference.Name) Then Return CalendarReference.Name
            Return String.Empty
        End Get
        Set(value As String)
            ' Writes to whichever of the entry and reference exist, so the getter's fallbacks
            ' agree with the stored name.
            If CalendarEntry IsNot Nothing Then CalendarEntry.Name = value
            If CalendarReference IsNot Nothing Then CalendarReference.Name = value
            m_Name = value
        End Set
    End Property

    Private m_Name As String

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(value As BacnetIPCalendarEntry)
        MyBase.New(value)
    End Sub


    Public Sub New(Id As Network.Data.Bacnet.ObjectIdentifier)
        MyBase.New(CType(Id, CalendarReference))
    End Sub

    Public Sub New(value As Braretix.Network.Data.Bacnet.SpecialEventPeriod)
        ' A calendar reference takes precedence; only when it is Nothing is the calendar entry
        ' wrapped.
        If value.CalendarReference IsNot Nothing Then
            Me.CalendarReference = New BacnetIPCalendarReference(value.CalendarReference)
        Else
            Me.CalendarEntry = New BacnetIPCalendarEntry(value.CalendarEntry)
        End If
    End Sub

    Public Sub New(value As Byte(), offset As Integer)
        ' Starts from an empty period and then fills it from the buffer at the given offset.
        Me.New()
        Me.ReadData(value, offset)
    End Sub

    Public Function GetBacnetObjectToWrite(type As ScheduleType) As Network.Data.Bacnet.SpecialEventPeriod
        Return New BacnetIPSpecialEventPeriod(Me)
    End Function

End Class
End Namespace
