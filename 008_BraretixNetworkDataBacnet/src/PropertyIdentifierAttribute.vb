''' <summary>
''' Gives the BACnet property identifier a field of a BACnet object carries.
''' </summary>
<AttributeUsage(AttributeTargets.Field Or AttributeTargets.Property, AllowMultiple:=False)> _
Public NotInheritable Class PropertyIdentifierAttribute
    Inherits Attribute

    Private m_Identifier As PropertyIdentifier

    Public ReadOnly Property Identifier() As PropertyIdentifier
        Get
            Return m_Identifier
        End Get
    End Property

    Public Sub New(ByVal identifier As PropertyIdentifier)
        m_Identifier = identifier
    End Sub

End Class
