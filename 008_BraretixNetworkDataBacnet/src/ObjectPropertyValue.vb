' Pairs a reference to one object property with a value and an optional priority, as a tagged
' sequence: object 0, property 1, optional array index 2, value 3, optional priority 4. Each field
' is a GenericBacnetProperty built with this instance and its field name. For each one, the class
' offers both a value property and a ...Property accessor that returns the wrapper itself. Only
' the array index maps absence to -1; Priority is read and written as a raw UInt32.
Imports Braretix.Network.Data.Bacnet.Asn

<AsnSequence()> _
Public Class ObjectPropertyValue
    Inherits BacnetObject

    <AsnTagNumber(0)> _
    Private m_ObjectIdentifier As New GenericBacnetProperty(Of ObjectIdentifier)(Me, "m_ObjectIdentifier")

    <AsnTagNumber(1)> _
    Private m_PropertyIdentifier As New GenericBacnetProperty(Of PropertyIdentifier)(Me, "m_PropertyIdentifier")

    <AsnTagNumber(2)> _
    <AsnOptional()> _
    Private m_PropertyArrayIndex As New GenericBacnetProperty(Of UInt32)(Me, "m_PropertyArrayIndex")

    <AsnTagNumber(3)> _
    Private m_Value As New GenericBacnetProperty(Of AnyValue)(Me, "m_Value")

    <AsnTagNumber(4)> _
    <AsnOptional()> _
    Private m_Priority As New GenericBacnetProperty(Of UInt32)(Me, "m_Priority")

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
            ' An absent index reads as -1, so callers need not test the wrapper's IsNull.
            If Me.m_PropertyArrayIndex.IsNull Then
                Return -1
            End If
            Return CInt(Me.m_PropertyArrayIndex.Value)
        End Get
        Set(value As Integer)
            ' Negative input marks the index absent; 0 and above are stored as UInt32, so 3
            ' becomes 3UI.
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

    Public Property Value As AnyValue
        Get
            Return Me.m_Value.Value
        End Get
        Set(value As AnyValue)
            Me.m_Value.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Exposes the wrapper for the value member, for code that works on the member rather than on
    ''' its value.
    ''' </summary>
    Public ReadOnly Property ValueProperty As GenericBacnetProperty(Of AnyValue)
        Get
            Return Me.m_Value
        End Get
    End Property

    Public Property Priority As UInt32
        Get
            ' Returns the wrapped value as is, with no check of whether the optional priority is
            ' present.
            Return Me.m_Priority.Value
        End Get
        Set(value As UInt32)
            Me.m_Priority.Value = value
        End Set
    End Property

    Public ReadOnly Property PriorityProperty As GenericBacnetProperty(Of UInt32)
        Get
            Return Me.m_Priority
        End Get
    End Property

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Leaves both optional members unassigned.
    ''' </summary>
    Public Sub New(objectIdentifier As ObjectIdentifier, propertyIdentifier As PropertyIdentifier, value As AnyValue)
        Me.m_ObjectIdentifier.Value = objectIdentifier
        Me.m_PropertyIdentifier.Value = propertyIdentifier
        Me.m_Value.Value = value
    End Sub

    Public Sub New(objectIdentifier As ObjectIdentifier, propertyIdentifier As PropertyIdentifier, propertyArrayIndex As Integer, value As AnyValue)
        Me.m_ObjectIdentifier.Value = objectIdentifier
        Me.m_PropertyIdentifier.Value = propertyIdentifier
        ' Stores the index only when it is 0 or more, so -1 gives the same result as the
        ' three-argument constructor.
        If propertyArrayIndex >= 0 Then
            Me.m_PropertyArrayIndex.Value = CUInt(propertyArrayIndex)
        End If
        Me.m_Value.Value = value
    End Sub

End Class
