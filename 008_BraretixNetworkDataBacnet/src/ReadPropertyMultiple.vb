' Describes both sides of reading several properties from several objects in one request. A
' ReadPropertyMultipleSpecification holds ReadAccessSpecification items, each pairing an object
' identifier with the property references to read. A ReadPropertyMultipleResult holds
' ReadAccessResult items, each pairing an object identifier with its ReadPropertyResult list.
' Every list is a read-only property, filled through the collection it returns.
Imports Braretix.Network.Data.Bacnet.Asn

<AsnSequence()> _
Public Class ReadAccessResult
    Inherits BacnetObject


    <AsnTagNumber(0)> _
    Private m_ObjectIdentifier As New GenericBacnetProperty(Of ObjectIdentifier)(Me, "m_ObjectIdentifier")

    ''' <summary>
    ''' The result list is optional at tag 1, whereas the request's list of property references at
    ''' the same tag is required.
    ''' </summary>
    <AsnTagNumber(1), AsnOptional(), AsnSequenceOf()> _
    Private m_ListOfResults As New GenericBacnetProperty(Of [Shared].Properties.ObjectPropertyCollection(Of ReadPropertyResult))(Me, "m_ListOfResults")

    Public Property ObjectIdentifier() As ObjectIdentifier
        Get
            Return m_ObjectIdentifier.Value
        End Get
        Set(ByVal value As ObjectIdentifier)
            m_ObjectIdentifier.Value = value
        End Set
    End Property


    Public ReadOnly Property ListOfResults() As [Shared].Properties.ObjectPropertyCollection(Of ReadPropertyResult)
        Get
            Return m_ListOfResults.Value
        End Get
    End Property

End Class


<AsnSequence()> _
Public Class ReadAccessSpecification
    Inherits BacnetObject

    <AsnTagNumber(0)> _
    Private m_ObjectIdentifier As New GenericBacnetProperty(Of ObjectIdentifier)(Me, "m_ObjectIdentifier")
    <AsnSequenceOf(), AsnTagNumber(1)> _
    Private m_ListOfPropertyReferences As New GenericBacnetProperty(Of [Shared].Properties.ObjectPropertyCollection(Of PropertyReference))(Me, "m_ListOfPropertyReferences")

    Public Property ObjectIdentifier() As ObjectIdentifier
        Get
            Return m_ObjectIdentifier.Value
        End Get
        Set(ByVal value As ObjectIdentifier)
            m_ObjectIdentifier.Value = value
        End Set
    End Property

    Public ReadOnly Property ListOfPropertyReferences() As [Shared].Properties.ObjectPropertyCollection(Of PropertyReference)
        Get
            Return m_ListOfPropertyReferences.Value
        End Get
    End Property

    ''' <summary>
    ''' This constructor sets nothing itself, leaving both holders as their initializers built them.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Builds a request entry in one call. Passing an object identifier and two property
    ''' identifiers adds two PropertyReference items in the given order; passing no identifiers
    ''' gives an empty ParamArray and an empty list.
    ''' </summary>
    Public Sub New(ByVal objectIdentifier As ObjectIdentifier, ByVal ParamArray listOfPropertyIdentifiers As PropertyIdentifier())
        m_ObjectIdentifier.Value = objectIdentifier
        For Each propertyId As PropertyIdentifier In listOfPropertyIdentifiers
            ' Adds to the collection already held in the holder rather than assigning a new one,
            ' because ListOfPropertyReferences has no setter.
            Me.m_ListOfPropertyReferences.Value.Add(New PropertyReference(propertyId))
        Next
    End Sub

End Class

<AsnSequence()> _
Public Class ReadPropertyMultipleResult
    Inherits BacnetObject

    <AsnSequenceOf()> _
    Private m_ListOfReadAccessResults As New GenericBacnetProperty(Of [Shared].Properties.ObjectPropertyCollection(Of ReadAccessResult))(Me, "m_ListOfReadAccessResults")

    Public ReadOnly Property ListOfReadAccessResults() As [Shared].Properties.ObjectPropertyCollection(Of ReadAccessResult)
        Get
            Return m_ListOfReadAccessResults.Value
        End Get
    End Property

End Class

<AsnSequence()> _
Public Class ReadPropertyMultipleSpecification
    Inherits BacnetObject

    <AsnSequenceOf()> _
    Private m_ListOfReadAccessSpecifications As New GenericBacnetProperty(Of [Shared].Properties.ObjectPropertyCollection(Of ReadAccessSpecification))(Me, "m_ListOfReadAccessSpecifications")


    Public ReadOnly Property ListOfReadAccessSpecifications() As [Shared].Properties.ObjectPropertyCollection(Of ReadAccessSpecification)
        Get
            Return m_ListOfReadAccessSpecifications.Value
        End Get
    End Property

End Class
