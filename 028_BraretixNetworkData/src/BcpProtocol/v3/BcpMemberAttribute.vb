Namespace BcpProtocol.v3
    ''' <summary>
    ''' Custom attribute to decorate properties in VendorBCP classes definitions
    ''' </summary>
    ''' <remarks></remarks>
    <AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field)> _
    Public Class BcpMemberAttribute
        Inherits Attribute

        Private m_Order As Integer

        Public ReadOnly Property Order As Integer
            Get
                Return Me.m_Order
            End Get
        End Property

        ''' <summary>
        ''' The order is stored as given. Nothing here checks for duplicate or negative values, so
        ''' keeping them distinct is up to the code applying the attribute.
        ''' </summary>
        Public Sub New(ByVal order As Integer)
            Me.m_Order = order
        End Sub
    End Class
End Namespace
