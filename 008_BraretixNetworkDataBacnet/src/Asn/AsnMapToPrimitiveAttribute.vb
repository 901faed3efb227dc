Namespace Asn
    ''' <summary>
    ''' Gives the primitive kind a member is encoded as, whatever its .NET type. On a
    ''' PropertyIdentifier member it gives the kind of that property's value.
    ''' </summary>
    <System.AttributeUsage(AttributeTargets.Field Or AttributeTargets.Property, AllowMultiple:=False)> _
    Public NotInheritable Class AsnMapToPrimitiveAttribute
        Inherits Attribute

#Region "Fields"

        Private m_PrimitiveType As AsnPrimitiveType

        ''' <summary>
        ''' The .NET type holding the value (a BitString of the flags enum), or Nothing.
        ''' </summary>
        Private m_ValueType As Type

#End Region

#Region "Properties"

        Public ReadOnly Property PrimitiveType() As AsnPrimitiveType
            Get
                Return Me.m_PrimitiveType
            End Get
        End Property

        Public ReadOnly Property ValueType() As Type
            Get
                Return Me.m_ValueType
            End Get
        End Property

#End Region

#Region "Constructor"

        Public Sub New(ByVal primitiveType As AsnPrimitiveType)
            Me.New(primitiveType, Nothing)
        End Sub

        Public Sub New(ByVal primitiveType As AsnPrimitiveType, ByVal valueType As Type)
            Me.m_PrimitiveType = primitiveType
            Me.m_ValueType = valueType
        End Sub

#End Region

    End Class
End Namespace
