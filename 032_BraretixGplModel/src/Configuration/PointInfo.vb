' Immutable record of a point's type name, name, type id, resource index and network instance
' number. All five values are fixed by the constructor and exposed only through read-only
' properties.
Namespace Configuration
    Public Class PointInfo
        Private m_TypeName As String
        Public ReadOnly Property TypeName() As String
            Get
                Return m_TypeName
            End Get
        End Property
        Private m_Name As String
        Public ReadOnly Property Name() As String
            Get
                Return m_Name
            End Get
        End Property
        Private m_TypeId As Integer
        Public ReadOnly Property TypeId() As Integer
            Get
                Return m_TypeId
            End Get
        End Property
        Private m_ResourceIndex As Integer
        Public ReadOnly Property ResourceIndex() As Integer
            Get
                Return m_ResourceIndex
            End Get
        End Property
        Private m_NetworkInstanceNumber As Integer
        Public ReadOnly Property NetworkInstanceNumber() As Integer
            Get
                Return m_NetworkInstanceNumber
            End Get
        End Property

        ''' <summary>
        ''' Values are stored as given with no checks, so Nothing names, negative numbers or
        ''' mismatched ids pass through unchanged.
        ''' </summary>
        Public Sub New(typeName As String, name As String, typeId As Integer, resourceIndex As Integer, networkInstanceNumber As Integer)
            m_TypeName = typeName
            m_Name = name
            m_TypeId = typeId
            m_ResourceIndex = resourceIndex
            m_NetworkInstanceNumber = networkInstanceNumber
        End Sub
    End Class
End Namespace
