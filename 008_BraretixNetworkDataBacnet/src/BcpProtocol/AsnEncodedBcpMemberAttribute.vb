Imports Braretix.Network.Data.BcpProtocol.v3

Namespace BcpProtocol
    ''' <summary>
    ''' Marks a member as being encoded in ASN.1 format within the BCP protocol.
    ''' </summary>    
    <System.AttributeUsage(AttributeTargets.Field Or AttributeTargets.Property, AllowMultiple:=False)> _
    Public NotInheritable Class AsnEncodedBcpMemberAttribute
        Inherits BcpMemberAttribute

#Region "Fields"

        ''' <summary>
        ''' Specifies whether the data is encoded in ASN.1 format.
        ''' </summary>
        Private m_IsAsnEncoded As Boolean

#End Region

#Region "Properties"

        ''' <summary>
        ''' Gets whether the data is encoded in ASN.1 format.
        ''' </summary>
        Public ReadOnly Property IsAsnEncoded() As Boolean
            Get
                Return Me.m_IsAsnEncoded
            End Get
        End Property

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Ctor
        ''' </summary>
        ''' <param name="order">The order of the member to be decoded.</param>
        ''' <param name="isAsnEncoded">Specifies whether the data is encoded in ASN.1 format.</param>
        Public Sub New(ByVal order As Integer,
                       ByVal isAsnEncoded As Boolean)
            ' The order goes to the base BcpMemberAttribute. Only the ASN flag is kept here, and
            ' AllowMultiple False limits a member to one such attribute.
            MyBase.New(order)
            Me.m_IsAsnEncoded = isAsnEncoded
        End Sub

#End Region

    End Class
End Namespace
