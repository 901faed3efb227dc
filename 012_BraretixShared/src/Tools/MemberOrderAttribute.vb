Namespace Tools
    ''' <summary>
    ''' This class allows objects to specify their order.
    ''' </summary>
    ''' <remarks></remarks>
    <AttributeUsage(AttributeTargets.Method Or AttributeTargets.Field Or AttributeTargets.Property Or _
     AttributeTargets.Event)> _
    Public Class MemberOrderAttribute
        Inherits Attribute

#Region "Constructors"

        ''' <summary>
        ''' <inheritdoc />
        ''' </summary>
        ''' <param name="order">The member order.</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal order As Integer)
            ' EnumTools sorts members with this attribute ascending by Order and puts them before
            ' members without it. Array.Sort is not stable, so equal orders keep no fixed relative
            ' order.
            m_Order = order
        End Sub

#End Region

#Region "Public properties"

        Private m_Order As Integer

        ''' <summary>
        ''' Defines the order for a member.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Order As Integer
            Get
                Return m_Order
            End Get
        End Property

#End Region

    End Class
End Namespace
