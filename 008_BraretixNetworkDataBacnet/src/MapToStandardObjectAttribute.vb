''' <summary>
''' On an ObjectType member, gives the StandardBacnetObject class modelling that object type.
''' </summary>
<AttributeUsage(AttributeTargets.Field, AllowMultiple:=False)> _
Public NotInheritable Class MapToStandardObjectAttribute
    Inherits Attribute

    Private m_ObjectType As Type

    Public ReadOnly Property ObjectType() As Type
        Get
            Return m_ObjectType
        End Get
    End Property

    Public Sub New(ByVal objectType As Type)
        m_ObjectType = objectType
    End Sub

End Class
