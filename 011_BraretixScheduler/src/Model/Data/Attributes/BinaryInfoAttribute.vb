' Marks a class, method or property with a type, a byte offset, a length and a default byte value,
' all given to the one constructor. The type is read-only after construction, while offset, length
' and default byte can still be changed through their properties.
Namespace Model.Data.Attributes

    <AttributeUsage(AttributeTargets.Class Or AttributeTargets.Method Or AttributeTargets.Property)>
    Public Class BinaryInfoAttribute
        Inherits Attribute

        Private m_TypeValue As Type
        Private m_Offset As Integer
        Private m_Length As Integer
        Private m_DefualtValue As Byte
        Private m_Conditional As Boolean = False

        Public ReadOnly Property TypeValue As Type
            Get
                Return m_TypeValue
            End Get
        End Property

        Public Property Offset As Integer
            Get
                Return m_Offset
            End Get
            Set(value As Integer)
                m_Offset = value
            End Set
        End Property

        Public Property Length As Integer
            Get
                Return m_Length
            End Get
            Set(value As Integer)
                m_Length = value
            End Set
        End Property

        Public Property DefualtValue As Byte
            Get
                Return m_DefualtValue
            End Get
            Set(value As Byte)
                m_DefualtValue = value
            End Set
        End Property

        ''' <summary>
        ''' The type is stored straight in its field because TypeValue has no setter. The other
        ''' three values go through their property setters, which store them unchanged.
        ''' </summary>
        Public Sub New(ByVal typevalue As Type, ByVal offset As Integer, ByVal length As Integer, ByVal defaultvalue As Byte)
            m_TypeValue = typevalue
            Me.Offset = offset
            Me.Length = length
            DefualtValue = defaultvalue
        End Sub

        Public Overrides Function ToString() As String
            Return MyBase.ToString()
        End Function
    End Class
End Namespace
