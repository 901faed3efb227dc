Namespace Asn
''' <summary>
''' The ASN.1 primitive kinds of BACnet. Each value is the application tag number of that kind
''' (20.2.1.4), so a tag number read from the stream casts straight to this enum.
''' </summary>
Public Enum AsnPrimitiveType
    ''' <summary>
    ''' The type is not a primitive.
    ''' </summary>
    NotDefined = -1
    ''' <summary>
    ''' The primitive kind is taken from the runtime type of each value.
    ''' </summary>
    AnyType = -2
    Null = 0
    [Boolean] = 1
    UnsignedInteger = 2
    SignedInteger = 3
    Real = 4
    [Double] = 5
    OctetString = 6
    CharacterString = 7
    BitString = 8
    Enumerated = 9
    [Date] = 10
    Time = 11
    ObjectIdentifier = 12
    ''' <summary>
    ''' Names the IP platforms use for the same kinds.
    ''' </summary>
    Unknown = NotDefined
    Any = AnyType
    [Integer] = SignedInteger
    Unsigned = UnsignedInteger
    ''' <summary>
    ''' The kind follows the property (see SupportedAsnPrimitiveTypesAttribute).
    ''' </summary>
    Intrinsic = -3
    ''' <summary>
    ''' A value of the BACnet ABSTRACT-SYNTAX.&amp;Type (any value).
    ''' </summary>
    SAnyValue = -4
    ''' <summary>
    ''' Sized kinds of an external point's data type. Real32Bits and UnsignedInteger32Bits are the
    ''' BACnet Real and Unsigned; the callers also pass UnsignedInteger8Bits as a one-byte field size
    ''' and Real32Bits as a four-byte one, so those two keep the values 1 and 4.
    ''' </summary>
    UnsignedInteger8Bits = 1
    SignedInteger8Bits = 13
    UnsignedInteger16Bits = 14
    SignedInteger16Bits = 15
    UnsignedInteger32Bits = UnsignedInteger
    Real32Bits = Real
End Enum
End Namespace
