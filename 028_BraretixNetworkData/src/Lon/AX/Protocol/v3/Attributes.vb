Namespace Lon.AX.Protocol.v3
''' <summary>
''' Marks a FieldBus protocol message class with the value of the corresponding service number.
''' </summary>
''' <remarks></remarks>
<AttributeUsage(AttributeTargets.Class, AllowMultiple:=False)> _
Public NotInheritable Class FieldBusServiceAttribute
    Inherits Attribute

#Region " Properties "

    Private m_FieldBusService As Integer
    Public ReadOnly Property FieldBusService() As Integer
        Get
            Return m_FieldBusService
        End Get
    End Property

#End Region 'Properties

#Region " Constructors "
    Public Sub New(ByVal fieldBusService As Integer)
        Me.m_FieldBusService = fieldBusService
    End Sub
#End Region 'Constructors

End Class

''' <summary>
''' Marks a protocol message class with the value of the corresponding PduType.
''' </summary>
''' <remarks></remarks>
<AttributeUsage(AttributeTargets.Class, AllowMultiple:=False)> _
Public NotInheritable Class PduTypeAttribute
    Inherits Attribute

#Region "Properties"

    Private m_PduType As PduType
    Public ReadOnly Property PduType() As PduType
        Get
            Return Me.m_PduType
        End Get
    End Property

#End Region 'Properties

#Region "Constructors"

    Public Sub New(ByVal pduType As PduType)
        Me.m_PduType = pduType
    End Sub

#End Region 'Constructors

End Class
End Namespace
