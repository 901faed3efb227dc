' Two attributes that tag model fields and properties. One records which compilation schedule type
' the member supports, and the other records a role name. Each keeps its constructor argument and
' exposes it through a read-only property, so the tag is fixed once the attribute is applied.
Namespace Configuration.IP.SmartSense
    ''' <summary>
    ''' Attribute used to set to a model property the schedule type it supports.
    ''' </summary>
    ''' <remarks></remarks>
    <AttributeUsage(AttributeTargets.Field Or AttributeTargets.Property)> _
    Public Class SupportedSmartSenseCompilationScheduleTypeAttribute
        Inherits Attribute
#Region "Attributes"
        Private _ScheduleType As Compilation.SmartSenseCompilationScheduleType
#End Region  ' Attributes

#Region "Constructors"
        Public Sub New(ByVal scheduleType As Compilation.SmartSenseCompilationScheduleType)
            _ScheduleType = scheduleType
        End Sub ' New
#End Region ' Constructors

#Region "Properties"
        Public ReadOnly Property ScheduleType() As Compilation.SmartSenseCompilationScheduleType
            Get
                Return _ScheduleType
            End Get
        End Property
#End Region  ' Properties
    End Class

    ''' <summary>
    ''' AllowMultiple:=False allows one role name per field or property; a second one is a compile
    ''' error.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Field Or AttributeTargets.Property, AllowMultiple:=False)> _
Public Class SmartSenseRoleNameAttribute
        Inherits Attribute

#Region "Attributes"
        Private _RoleName As String
#End Region  ' Attributes

#Region "Constructors"
        ''' <summary>
        ''' The role name is stored as given, with no check for Nothing or empty text.
        ''' </summary>
        Public Sub New(ByVal roleName As String)
            _RoleName = roleName
        End Sub ' New
#End Region ' Constructors

#Region "Properties"
        Public ReadOnly Property RoleName() As String
            Get
                Return _RoleName
            End Get
        End Property


#End Region  ' Properties
    End Class

End Namespace
