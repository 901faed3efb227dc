' Models one priority slot as an ASN choice over the primitive value types plus a constructed
' value and a date-time. Each alternative lives in its own property owned by this object. The
' effective alternative is found by checking the properties' IsNull flags in a fixed order, so
' that order decides which one wins when more than one is set. HasValue, EffectiveValue and
' ToString are all built on GetEffectiveValueProperty, and PriorityArray uses HasValue to pick the
' active slot.
Imports Braretix.Network.Data.Bacnet.Asn
Imports Braretix.Shared.Properties

<AsnChoice()> Public Class PriorityValue
    Inherits BacnetObject

    ''' <summary>
    ''' Typed as Object, so the AsnMapToPrimitive attribute is what ties this member to the Null
    ''' primitive. PriorityArray marks a slot as Null by clearing IsNull on this property.
    ''' </summary>
    <AsnMapToPrimitive(AsnPrimitiveType.Null)>
    <AsnMember()> Private m_Null As New GenericBacnetProperty(Of Object)(Me, "m_Null")
    Public Property Null As Object
        Get
            Return m_Null.Value
        End Get
        Set(value As Object)
            m_Null.Value = value
        End Set
    End Property
    Public ReadOnly Property NullProperty As GenericBacnetProperty(Of Object)
        Get
            Return m_Null
        End Get
    End Property

    <AsnMember()> Private m_Real As New GenericBacnetProperty(Of Single)(Me, "m_Real")
    Public Property Real As Single
        Get
            Return m_Real.Value
        End Get
        Set(value As Single)
            m_Real.Value = value
        End Set
    End Property
    Public ReadOnly Property RealProperty As GenericBacnetProperty(Of Single)
        Get
            Return m_Real
        End Get
    End Property

    ''' <summary>
    ''' Enumerated and Unsigned are both UInt32, so this attribute is what marks this member as
    ''' Enumerated rather than unsigned.
    ''' </summary>
    <AsnMapToPrimitive(AsnPrimitiveType.Enumerated)>
    <AsnMember()> Private m_Enumerated As New GenericBacnetProperty(Of UInt32)(Me, "m_Enumerated")
    Public Property Enumerated As UInt32
        Get
            Return m_Enumerated.Value
        End Get
        Set(value As UInt32)
            m_Enumerated.Value = value
        End Set
    End Property
    Public ReadOnly Property EnumeratedProperty As GenericBacnetProperty(Of UInt32)
        Get
            Return m_Enumerated
        End Get
    End Property

    <AsnMember()> Private m_Unsigned As New GenericBacnetProperty(Of UInt32)(Me, "m_Unsigned")
    Public Property Unsigned As UInt32
        Get
            Return m_Unsigned.Value
        End Get
        Set(value As UInt32)
            m_Unsigned.Value = value
        End Set
    End Property
    Public ReadOnly Property UnsignedProperty As GenericBacnetProperty(Of UInt32)
        Get
            Return m_Unsigned
        End Get
    End Property

    <AsnMember()> Private m_Boolean As New GenericBacnetProperty(Of Boolean)(Me, "m_Boolean")
    Public Property [Boolean] As Boolean
        Get
            Return m_Boolean.Value
        End Get
        Set(value As Boolean)
            m_Boolean.Value = value
        End Set
    End Property
    Public ReadOnly Property BooleanProperty As GenericBacnetProperty(Of Boolean)
        Get
            Return m_Boolean
        End Get
    End Property

    <AsnMember()> Private m_Signed As New GenericBacnetProperty(Of Int32)(Me, "m_Signed")
    Public Property Signed As Int32
        Get
            Return m_Signed.Value
        End Get
        Set(value As Int32)
            m_Signed.Value = value
        End Set
    End Property
    Public ReadOnly Property SignedProperty As GenericBacnetProperty(Of Int32)
        Get
            Return m_Signed
        End Get
    End Property

    <AsnMember()> Private m_Double As New GenericBacnetProperty(Of Double)(Me, "m_Double")
    Public Property [Double] As Double
        Get
            Return m_Double.Value
        End Get
        Set(value As Double)
            m_Double.Value = value
        End Set
    End Property
    Public ReadOnly Property DoubleProperty As GenericBacnetProperty(Of Double)
        Get
            Return m_Double
        End Get
    End Property

    <AsnMember()> Private m_Time As New GenericBacnetProperty(Of TimeInfo)(Me, "m_Time")
    Public Property Time As TimeInfo
        Get
            Return m_Time.Value
        End Get
        Set(value As TimeInfo)
            m_Time.Value = value
        End Set
    End Property
    Public ReadOnly Property TimeProperty As GenericBacnetProperty(Of TimeInfo)
        Get
            Return m_Time
        End Get
    End Property

    <AsnMember()> Private m_CharacterString As New GenericBacnetProperty(Of String)(Me, "m_CharacterString")
    Public Property CharacterString As String
        Get
            Return m_CharacterString.Value
        End Get
        Set(value As String)
            m_CharacterString.Value = value
        End Set
    End Property
    Public ReadOnly Property CharacterStringProperty As GenericBacnetProperty(Of String)
        Get
            Return m_CharacterString
        End Get
    End Property

    <AsnMember()> Private m_OctetString As New GenericBacnetProperty(Of Byte())(Me, "m_OctetString")
    Public Property OctetString As Byte()
        Get
            Return m_OctetString.Value
        End Get
        Set(value As Byte())
            m_OctetString.Value = value
        End Set
    End Property
    Public ReadOnly Property OctetStringProperty As GenericBacnetProperty(Of Byte())
        Get
            Return m_OctetString
        End Get
    End Property

    <AsnMember()> Private m_BitString As New GenericBacnetProperty(Of BitString(Of Int32))(Me, "m_BitString")
    Public Property BitString As BitString(Of Int32)
        Get
            Return m_BitString.Value
        End Get
        Set(value As BitString(Of Int32))
            m_BitString.Value = value
        End Set
    End Property
    Public ReadOnly Property BitStringProperty As GenericBacnetProperty(Of BitString(Of Int32))
        Get
            Return m_BitString
        End Get
    End Property

    <AsnMember()> Private m_Date As New GenericBacnetProperty(Of DateInfo)(Me, "m_Date")
    Public Property [Date] As DateInfo
        Get
            Return m_Date.Value
        End Get
        Set(value As DateInfo)
            m_Date.Value = value
        End Set
    End Property
    Public ReadOnly Property DateProperty As GenericBacnetProperty(Of DateInfo)
        Get
            Return m_Date
        End Get
    End Property

    <AsnMember()> Private m_ObjectId As New GenericBacnetProperty(Of ObjectIdentifier)(Me, "m_ObjectId")
    Public Property ObjectId As ObjectIdentifier
        Get
            Return m_ObjectId.Value
        End Get
        Set(value As ObjectIdentifier)
            m_ObjectId.Value = value
        End Set
    End Property
    Public ReadOnly Property ObjectIdProperty As GenericBacnetProperty(Of ObjectIdentifier)
        Get
            Return m_ObjectId
        End Get
    End Property

    ''' <summary>
    ''' The two alternatives with AsnTagNumber 0 and 1 are tagged by number, while the primitive
    ''' members above use AsnMember only.
    ''' </summary>
    <AsnTagNumber(0)> Private m_ConstructedValue As New GenericBacnetProperty(Of Object)(Me, "m_ConstructedValue")
    Public Property ConstructedValue As Object
        Get
            Return m_ConstructedValue.Value
        End Get
        Set(value As Object)
            m_ConstructedValue.Value = value
        End Set
    End Property
    Public ReadOnly Property ConstructedValueProperty As GenericBacnetProperty(Of Object)
        Get
            Return m_ConstructedValue
        End Get
    End Property

    <AsnTagNumber(1)> Private m_DateTime As New GenericBacnetProperty(Of DateTime)(Me, "m_DateTime")
    Public Property DateTime As DateTime
        Get
            Return m_DateTime.Value
        End Get
        Set(value As DateTime)
            m_DateTime.Value = value
        End Set
    End Property
    Public ReadOnly Property DateTimeProperty As GenericBacnetProperty(Of DateTime)
        Get
            Return m_DateTime
        End Get
    End Property

    ''' <summary>
    ''' Returns the first property whose IsNull is False, checked in this order: BitString, Boolean,
    ''' CharacterString, ConstructedValue, Date, DateTime, Double, Enumerated, ObjectId,
    ''' OctetString, Real, Signed, Time, Unsigned. This order is alphabetical, not the declaration
    ''' order. If both Real and Unsigned are set, Real wins because it is checked first.
    ''' </summary>
    Public Function GetEffectiveValueProperty() As ObjectProperty
        Dim valueInControl As Boolean = True

        ' With valueInControl fixed at True, each test reads as "this property is not null".
        If valueInControl = Not m_BitString.IsNull Then
            Return m_BitString
        ElseIf valueInControl = Not m_Boolean.IsNull Then
            Return m_Boolean
        ElseIf valueInControl = Not m_CharacterString.IsNull Then
            Return m_CharacterString
        ElseIf valueInControl = Not m_ConstructedValue.IsNull Then
            Return m_ConstructedValue
        ElseIf valueInControl = Not m_Date.IsNull Then
            Return m_Date
        ElseIf valueInControl = Not m_DateTime.IsNull Then
            Return m_DateTime
        ElseIf valueInControl = Not m_Double.IsNull Then
            Return m_Double
        ElseIf valueInControl = Not m_Enumerated.IsNull Then
            Return m_Enumerated
        ElseIf valueInControl = Not m_ObjectId.IsNull Then
            Return m_ObjectId
        ElseIf valueInControl = Not m_OctetString.IsNull Then
            Return m_OctetString
        ElseIf valueInControl = Not m_Real.IsNull Then
            Return m_Real
        ElseIf valueInControl = Not m_Signed.IsNull Then
            Return m_Signed
        ElseIf valueInControl = Not m_Time.IsNull Then
            Return m_Time
        ElseIf valueInControl = Not m_Unsigned.IsNull Then
            Return m_Unsigned
        Else
            ' If no other alternative is set, the result is the Null member, not Nothing.
            Return m_Null
        End If
    End Function

    ''' <summary>
    ''' Returns the Value of whichever property GetEffectiveValueProperty selects, so a slot with
    ''' only the Null alternative yields m_Null's Value.
    ''' </summary>
    Public Function EffectiveValue() As Object
        Dim effectiveProperty As ObjectProperty = GetEffectiveValueProperty()
        If effectiveProperty IsNot Nothing Then
            Return effectiveProperty.Value
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' True only when the selected property is some alternative other than m_Null. The DirectCast
    ''' requires that property to be a BacnetProperty.
    ''' </summary>
    Public Function HasValue() As Boolean
        Dim effectiveProperty As BacnetProperty = DirectCast(GetEffectiveValueProperty(), BacnetProperty)
        Return effectiveProperty IsNot Nothing AndAlso effectiveProperty IsNot m_Null
    End Function

    ''' <summary>
    ''' Formats the selected property's Name and Value after the fixed prefix "EffectiveValue: ",
    ''' with "=" between them.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim effectiveProperty As ObjectProperty = GetEffectiveValueProperty()
        Return String.Format("EffectiveValue: {0}={1}", effectiveProperty.Name, effectiveProperty.Value)
    End Function
End Class
