Namespace Configuration.Common.Dynamic
    ''' <summary>
    ''' Defines the DynamicData input possible types
    ''' </summary>
    Public Enum DynamicDataInputType
        ''' <summary>
        ''' Members have no explicit values and number from 0 in order, so inserting one shifts
        ''' every later value.
        ''' </summary>
        [Boolean]
        SignedInteger8Bits
        UnsignedInteger8Bits
        SignedInteger16Bits
        UnsignedInteger16Bits
        SignedInteger32Bits
        UnsignedInteger32Bits
        Real32Bits
        Bits
    End Enum
End Namespace
