Namespace Asn
    ''' <summary>
    ''' On a PropertyIdentifier member, gives the constructed type the property's value decodes
    ''' to.
    ''' </summary>
    <System.AttributeUsage(AttributeTargets.Field, AllowMultiple:=False)> _
    Public NotInheritable Class AsnMapToComplexTypeAttribute
        Inherits Attribute

#Region "Fields"

        Private m_ComplexType As Type

#End Region

#Region "Properties"

        Public ReadOnly Property ComplexType() As Type
            Get
                Return Me.m_ComplexType
            End Get
        End Property

#End Region

#Region "Constructor"

        Public Sub New(ByVal complexType As Type)
            Me.m_ComplexType = complexType
        End Sub

#End Region

    End Class
End Namespace
