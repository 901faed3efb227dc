Namespace Asn
    ''' <summary>
    ''' Gives the place of an application tagged member among its siblings.
    ''' </summary>
    <System.AttributeUsage(AttributeTargets.Field Or AttributeTargets.Property, AllowMultiple:=False)> _
    Public NotInheritable Class AsnMemberOrderAttribute
        Inherits AsnMemberAttribute

#Region "Fields"

        Private m_Order As Integer

#End Region

#Region "Properties"

        Public ReadOnly Property Order() As Integer
            Get
                Return Me.m_Order
            End Get
        End Property

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Ctor
        ''' </summary>
        ''' <param name="order">The order of the member.</param>
        Public Sub New(ByVal order As Integer)
            Me.m_Order = order
        End Sub

#End Region

    End Class
End Namespace
