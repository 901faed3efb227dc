' LON schedule whose values are always typed Enumerated. Constructors chain down to New(type,
' default, index), which attaches a LonWeekSchedule and sets the default type index. Binary and
' XML loading run on top of that default object: bytes through ReadData, XML through FromXml and
' LoadXml. Decoded values turn 255 into -1 for Enumerated data.
Imports Braretix.Scheduler.Model.Enums
Imports Braretix.Scheduler.Tool
Imports Braretix.Shared.Tools
Imports System.Xml
Imports Braretix.Network.Data

Namespace Model.Data.Lon

    Public Class LonSchedule
        Inherits Schedule

        ''' <summary>
        ''' Enumerated is also what GetDefaultType returns.
        ''' </summary>
        Public Const DefaultScheduleType As ScheduleType = ScheduleType.Enumerated
        Public Const IsEnumModiable As Boolean = False

        Public Sub New(ByVal value As ScheduleType, ByVal index As Integer)
            ' Chains with an empty-string default value.
            Me.New(value, "", index)
            WeekSchedule = New LonWeekSchedule(Me)
        End Sub

        Public Sub New(ByVal value As ScheduleType, ByVal defaultvalue As Object, ByVal index As Integer)
            MyBase.New(value, defaultvalue, index)
            WeekSchedule = New LonWeekSchedule(Me)
            DefaultScheduleTypeIndex = ScheduleType.Enumerated
        End Sub

        Public Sub New(ByVal index As Integer)
            ' Default value 0, type Enumerated.
            Me.New(ScheduleType.Enumerated, 0, index)
            DefaultScheduleTypeIndex = ScheduleType.Enumerated
        End Sub

        Public Sub New(ByVal value As Byte(), ByVal offset As Integer, ByVal index As Integer)
            Me.New(index)
            ' The object is fully built with defaults first, so ReadData only overwrites what the
            ' buffer holds.
            ReadData(value, offset)
        End Sub

        Public Shared Function FromXml(ByVal xml As String) As Schedule
            ' Loading starts from a default schedule with index 0; the schedule's index is not
            ' taken from the XML argument.
            Dim result As LonSchedule = New LonSchedule(0)
            result.LoadXml(xml, False, False)
            Return result
        End Function

        Protected Overrides Function GetDefaultType() As ScheduleType
            Return ScheduleType.Enumerated
        End Function

        ''' <summary>
        ''' Decodes big-endian data of the given type. For Enumerated, a raw 255 becomes -1, so a
        ''' byte 255 yields -1 while 7 yields 7; other types keep 255.
        ''' </summary>
        Protected Overrides Function GetValueFromBinary(ByVal value As Byte(), ByVal offset As Integer, ByVal index As ScheduleType) As Object
            Dim result As Integer = CInt(Convert.ToObject(value, offset, Endianness.BigEndian, index))
            If index = ScheduleType.Enumerated AndAlso result = 255 Then
                Return -1
            Else
                Return result
            End If
        End Function

        Protected Overrides Sub ReadDefaultValueFromXml(ByVal root As XmlElement)
            MyBase.ReadDefaultValueFromXml(root)
            ' GetSupportScheduleTypes always returns two entries, so this always holds. The type
            ' code read from XML is always replaced by Enumerated; the enumeration read with it
            ' (the Enum element, the Occupancy values) stays the schedule's Type.
            If GetSupportScheduleTypes.Length <= 2 Then
                TypeCode = ScheduleType.Enumerated
            End If
        End Sub

        ''' <summary>
        ''' Returns a fresh two-element array on each call.
        ''' </summary>
        Public Shared Function GetSupportScheduleTypes() As ScheduleType()
            Return {ScheduleType.Enumerated, ScheduleType.Null}
        End Function
    End Class

End Namespace
