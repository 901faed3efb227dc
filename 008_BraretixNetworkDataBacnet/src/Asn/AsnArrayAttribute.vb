Namespace Asn
    ''' <summary>
    ''' Marks a list member encoded as a BACnet ARRAY of the given size.
    ''' </summary>
    <System.AttributeUsage(AttributeTargets.Field Or AttributeTargets.Property, AllowMultiple:=False)> _
    Public NotInheritable Class AsnArrayAttribute
        Inherits AsnMemberAttribute

#Region "Fields"

        Private m_Size As Integer

#End Region

#Region "Properties"

        Public ReadOnly Property Size() As Integer
            Get
                Return Me.m_Size
            End Get
        End Property

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Ctor
        ''' </summary>
        ''' <param name="size">The number of elements.</param>
        Public Sub New(ByVal size As Integer)
            Me.m_Size = size
        End Sub

#End Region

    End Class
End Namespace
