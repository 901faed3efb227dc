' A class-level marker that records one Type for the class it decorates, readable through
' ObjectType. At most one may be applied to each class.
Imports System

Namespace BcpProtocol.v3.FieldBus
    <AttributeUsage(AttributeTargets.Class, AllowMultiple:=False)> _
    Public NotInheritable Class FieldBusErrorObjectTypeAttribute
        Inherits Attribute

        Private m_ObjectType As Type

        Public ReadOnly Property [ObjectType]() As Type
            Get
                Return Me.m_ObjectType
            End Get
        End Property

        Public Sub New(ByVal objectType As Type)
            Me.m_ObjectType = objectType
        End Sub
    End Class
End Namespace
