Namespace Asn
    ''' <summary>
    ''' Gives the context tag number of a member. The member is then context tagged, and the tag number is also its order. A BacnetTag or a PropertyIdentifier value may be passed as well.
    ''' </summary>
    <System.AttributeUsage(AttributeTargets.Field Or AttributeTargets.Property, AllowMultiple:=False)> _
    Public NotInheritable Class AsnTagNumberAttribute
        Inherits AsnMemberAttribute

#Region "Fields"

        Private m_TagNumber As Integer

#End Region

#Region "Properties"

        Public ReadOnly Property TagNumber() As Integer
            Get
                Return Me.m_TagNumber
            End Get
        End Property

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Ctor
        ''' </summary>
        ''' <param name="tagNumber">The context tag number.</param>
        Public Sub New(ByVal tagNumber As Integer)
            Me.m_TagNumber = tagNumber
        End Sub

#End Region

    End Class
End Namespace
