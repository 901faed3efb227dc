' Holds one property's outcome within a read-access result: which property was read, an optional
' array index, and a separate ReadPropertyResultChoice carrying either the value read or an access
' error. The array index uses -1 in place of an absent field, translating to and from the holder's
' IsNull flag.
Imports Braretix.Network.Data.Bacnet.Asn

<AsnSequence()> _
Public Class ReadPropertyResult
    Inherits BacnetObject

    <AsnTagNumber(2)> _
    Private m_PropertyIdentifier As New GenericBacnetProperty(Of PropertyIdentifier)(Me, "m_PropertyIdentifier")
    <AsnTagNumber(3), AsnOptional()> _
    Private m_PropertyArrayIndex As New GenericBacnetProperty(Of Integer)(Me, "m_PropertyArrayIndex")
    ''' <summary>
    ''' This field has member order 10 and no tag number, unlike the fields tagged 2 and 3 above it.
    ''' </summary>
    <AsnMemberOrder(10)> _
    Private m_ReadResult As New GenericBacnetProperty(Of ReadPropertyResultChoice)(Me, "m_ReadResult")

    Public Property PropertyIdentifier() As PropertyIdentifier
        Get
            Return m_PropertyIdentifier.Value
        End Get
        Set(ByVal value As PropertyIdentifier)
            m_PropertyIdentifier.Value = value
        End Set
    End Property

    Public ReadOnly Property PropertyIdentifierProperty() As GenericBacnetProperty(Of PropertyIdentifier)
        Get
            Return m_PropertyIdentifier
        End Get
    End Property

    ''' <summary>
    ''' Any negative value means absent. Setting -5 marks the holder null, and reading then returns
    ''' -1, not -5; setting 3 stores 3. Index 0 is therefore a real index, not the absent marker.
    ''' </summary>
    Public Property PropertyArrayIndex() As Integer
        Get
            If m_PropertyArrayIndex.IsNull Then
                Return -1
            End If
            Return m_PropertyArrayIndex.Value
        End Get
        Set(ByVal value As Integer)
            If value < 0 Then
                m_PropertyArrayIndex.IsNull = True
            Else
                m_PropertyArrayIndex.Value = value
            End If
        End Set
    End Property

    Public ReadOnly Property PropertyArrayIndexProperty() As GenericBacnetProperty(Of Integer)
        Get
            Return m_PropertyArrayIndex
        End Get
    End Property

    Public Property ReadResult() As ReadPropertyResultChoice
        Get
            Return m_ReadResult.Value
        End Get
        Set(ByVal value As ReadPropertyResultChoice)
            m_ReadResult.Value = value
        End Set
    End Property

End Class

''' <summary>
''' Marked AsnChoice, this holds the value read at tag 4 or the access error at tag 5; only the
''' error field is marked optional.
''' </summary>
<AsnChoice()> _
Public Class ReadPropertyResultChoice
    Inherits BacnetObject

    <AsnTagNumber(4)> _
    Private m_PropertyValue As New GenericBacnetProperty(Of AnyValue)(Me, "m_PropertyValue")
    <AsnOptional(), AsnTagNumber(5)> _
    Private m_PropertyAccessError As New GenericBacnetProperty(Of [Error])(Me, "m_PropertyAccessError")

    Public Property PropertyValue() As AnyValue
        Get
            Return m_PropertyValue.Value
        End Get
        Set(ByVal value As AnyValue)
            m_PropertyValue.Value = value
        End Set
    End Property

    Public Property PropertyAccessError() As [Error]
        Get
            Return m_PropertyAccessError.Value
        End Get
        Set(ByVal value As [Error])
            m_PropertyAccessError.Value = value
        End Set
    End Property

End Class
