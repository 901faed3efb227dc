' Names one property of one object, optionally one element of an array property, as a tagged
' sequence with context tags 0 to 2. The plain properties read and write the wrapped values, while
' the ...Property accessors hand out the GenericBacnetProperty wrappers themselves for code that
' needs the wrapper rather than its value. The index uses -1 for absent across the getter, the
' setter, the constructors and the equality operator. CustomTypeForDecoding is an ordinary field
' with no ASN attributes, set only through its property or the four-argument constructor.
Imports Braretix.Network.Data.Bacnet.Asn

<AsnSequence()> _
Public Class ObjectPropertyReference
    Inherits BacnetObject

    <AsnTagNumber(0)> _
    Private m_ObjectIdentifier As New GenericBacnetProperty(Of ObjectIdentifier)(Me, "m_ObjectIdentifier")

    <AsnTagNumber(1)> _
    Private m_PropertyIdentifier As New GenericBacnetProperty(Of PropertyIdentifier)(Me, "m_PropertyIdentifier")

    <AsnTagNumber(2)> _
    <AsnOptional()> _
    Private m_PropertyArrayIndex As New GenericBacnetProperty(Of UInt32)(Me, "m_PropertyArrayIndex")

    Private m_CustomTypeForDecoding As Type

    Public Property ObjectIdentifier As ObjectIdentifier
        Get
            Return Me.m_ObjectIdentifier.Value
        End Get
        Set(value As ObjectIdentifier)
            Me.m_ObjectIdentifier.Value = value
        End Set
    End Property

    Public ReadOnly Property ObjectIdentifierProperty As GenericBacnetProperty(Of ObjectIdentifier)
        Get
            Return Me.m_ObjectIdentifier
        End Get
    End Property

    Public Property PropertyIdentifier As PropertyIdentifier
        Get
            Return Me.m_PropertyIdentifier.Value
        End Get
        Set(value As PropertyIdentifier)
            Me.m_PropertyIdentifier.Value = value
        End Set
    End Property

    Public ReadOnly Property PropertyIdentifierProperty As GenericBacnetProperty(Of PropertyIdentifier)
        Get
            Return Me.m_PropertyIdentifier
        End Get
    End Property

    ''' <summary>
    ''' Property array index or -1 if not provided.
    ''' </summary>
    Public Property PropertyArrayIndex As Integer
        Get
            ' An absent index reads as -1; a present one is converted from UInt32 to Integer.
            If Me.m_PropertyArrayIndex.IsNull Then
                Return -1
            End If
            Return CInt(Me.m_PropertyArrayIndex.Value)
        End Get
        Set(value As Integer)
            ' Any negative value marks the index absent rather than storing it, so setting -1 and
            ' reading back gives -1 again, while setting 5 stores 5UI.
            If value < 0 Then
                Me.m_PropertyArrayIndex.IsNull = True
            Else
                Me.m_PropertyArrayIndex.Value = CUInt(value)
            End If
        End Set
    End Property

    Public ReadOnly Property PropertyArrayIndexProperty As GenericBacnetProperty(Of UInt32)
        Get
            Return Me.m_PropertyArrayIndex
        End Get
    End Property

    Public Property CustomTypeForDecoding() As Type
        Get
            Return Me.m_CustomTypeForDecoding
        End Get
        Set(ByVal Value As Type)
            Me.m_CustomTypeForDecoding = Value
        End Set
    End Property


    Public Sub New()

    End Sub

    Public Sub New(objectIdentifier As ObjectIdentifier, propertyIdentifier As PropertyIdentifier)
        Me.m_ObjectIdentifier.Value = objectIdentifier
        Me.m_PropertyIdentifier.Value = propertyIdentifier
    End Sub

    Public Sub New(objectIdentifier As ObjectIdentifier, propertyIdentifier As PropertyIdentifier, propertyArrayIndex As Integer)
        Me.m_ObjectIdentifier.Value = objectIdentifier
        Me.m_PropertyIdentifier.Value = propertyIdentifier

        ' A negative index leaves the optional index unassigned, so passing -1 builds a reference
        ' without an index.
        If propertyArrayIndex >= 0 Then
            Me.m_PropertyArrayIndex.Value = CUInt(propertyArrayIndex)
        End If
    End Sub

    Public Sub New(objectIdentifier As ObjectIdentifier, propertyIdentifier As PropertyIdentifier, propertyArrayIndex As Integer,
                   customTypeForDecoding As Type)
        Me.m_ObjectIdentifier.Value = objectIdentifier
        Me.m_PropertyIdentifier.Value = propertyIdentifier
        m_CustomTypeForDecoding = customTypeForDecoding

        If propertyArrayIndex >= 0 Then
            Me.m_PropertyArrayIndex.Value = CUInt(propertyArrayIndex)
        End If
    End Sub

    ''' <summary>
    ''' Two references are equal when they name the same object, property and array index.
    ''' </summary>
    Public Shared Operator =(ByVal reference1 As ObjectPropertyReference, ByVal reference2 As ObjectPropertyReference) As Boolean
        ' Returns True only when both are Nothing and False when just one is.
        If reference1 Is Nothing OrElse reference2 Is Nothing Then Return reference1 Is reference2
        ' Object identifiers compare by type and instance through their own operator, and the
        ' indexes compare after the -1 mapping, so two references without an index are equal.
        ' CustomTypeForDecoding takes no part in the comparison.
        Return reference1.ObjectIdentifier = reference2.ObjectIdentifier AndAlso reference1.PropertyIdentifier = reference2.PropertyIdentifier AndAlso
            reference1.PropertyArrayIndex = reference2.PropertyArrayIndex
    End Operator

    Public Shared Operator <>(ByVal reference1 As ObjectPropertyReference, ByVal reference2 As ObjectPropertyReference) As Boolean
        Return Not reference1 = reference2
    End Operator

End Class
