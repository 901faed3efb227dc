' Describes a write to several properties at once. WritePropertyMultipleSpecification holds a list
' of WriteAccessSpecification items, each giving an object identifier at tag 0 and, at tag 1, the
' PropertyValue items to write to that object. Both lists are read-only properties, changed
' through the collections they return.
Imports Braretix.Network.Data.Bacnet.Asn

<AsnSequence()> _
Public Class WriteAccessSpecification
    Inherits BacnetObject

    <AsnTagNumber(0)> _
    Private m_ObjectIdentifier As New GenericBacnetProperty(Of ObjectIdentifier)(Me, "m_ObjectIdentifier")
    ''' <summary>
    ''' This list is required, unlike the optional result list in ReadAccessResult.
    ''' </summary>
    <AsnTagNumber(1), AsnSequenceOf()> _
    Private m_ListOfProperties As New GenericBacnetProperty(Of [Shared].Properties.ObjectPropertyCollection(Of PropertyValue))(Me, "m_ListOfProperties")

    Public Property ObjectIdentifier() As ObjectIdentifier
        Get
            Return m_ObjectIdentifier.Value
        End Get
        Set(ByVal value As ObjectIdentifier)
            m_ObjectIdentifier.Value = value
        End Set
    End Property

    Public ReadOnly Property ListOfProperties() As [Shared].Properties.ObjectPropertyCollection(Of PropertyValue)
        Get
            Return m_ListOfProperties.Value
        End Get
    End Property

End Class
''' <summary>
''' The top-level list is marked AsnSequenceOf with no tag number, the same as in
''' ReadPropertyMultipleSpecification.
''' </summary>
<AsnSequence()> _
Public Class WritePropertyMultipleSpecification
    Inherits BacnetObject

    <AsnSequenceOf()> _
    Private m_ListOfWriteAccessSpecifications As New GenericBacnetProperty(Of [Shared].Properties.ObjectPropertyCollection(Of WriteAccessSpecification))(Me, "m_ListOfWriteAccessSpecifications")

    Public ReadOnly Property ListOfWriteAccessSpecifications() As [Shared].Properties.ObjectPropertyCollection(Of WriteAccessSpecification)
        Get
            Return m_ListOfWriteAccessSpecifications.Value
        End Get
    End Property

End Class
