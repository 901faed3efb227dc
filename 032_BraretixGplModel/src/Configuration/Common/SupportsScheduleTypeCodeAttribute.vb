Namespace Configuration.Common
    ''' <summary>
    ''' Names a schedule type code that maps to the marked ScheduleValueType member; a member may carry several.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Field, AllowMultiple:=True)>
    Public Class SupportsScheduleTypeCodeAttribute
        Inherits Attribute

        Private ReadOnly m_ScheduleTypeCode As String

        Public ReadOnly Property ScheduleTypeCode As String
            Get
                Return m_ScheduleTypeCode
            End Get
        End Property

        Public Sub New(scheduleTypeCode As String)
            m_ScheduleTypeCode = scheduleTypeCode
        End Sub

    End Class
End Namespace
