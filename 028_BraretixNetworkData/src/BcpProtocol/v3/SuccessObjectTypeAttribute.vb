' An attribute set at most once on a class to record a Type. The constructor stores it, and it is
' read back through ObjectType.
Namespace BcpProtocol.v3
    <AttributeUsage(AttributeTargets.Class, AllowMultiple:=False)> _
    Public NotInheritable Class SuccessObjectTypeAttribute
        Inherits Attribute
        Private m_ObjectType As Type

        Public ReadOnly Property ObjectType As Type
            Get
                Return m_ObjectType
            End Get
        End Property

        Public Sub New(objectType As Type)
            m_ObjectType = objectType
        End Sub
    End Class
End Namespace
