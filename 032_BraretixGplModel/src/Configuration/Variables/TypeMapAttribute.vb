' Defines a field attribute that stores a type name string and resolves it through
' System.Type.GetType.
Namespace Configuration.Variables
    <AttributeUsage(AttributeTargets.Field, AllowMultiple:=False)>
    Public Class TypeMapAttribute
        Inherits Attribute

        Public Sub New(typeName As String)
            m_TypeName = typeName
        End Sub

        Private m_TypeName As String
        Public ReadOnly Property TypeName As String
            Get
                Return m_TypeName
            End Get
        End Property

        Public ReadOnly Property Type As Type
            Get
                ' Resolution runs again on every read, and yields Nothing when the name cannot be
                ' resolved.
                Return System.Type.GetType(TypeName)
            End Get
        End Property
    End Class
End Namespace
