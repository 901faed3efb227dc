' Names the kinds of member layouts that ASN-coded data types use.
Namespace Asn
Public Enum AsnMemberDataType
    Primitive
    Sequence
    Choice
    SequenceInline
    ChoiceInline
    SingleMemberWrapper
End Enum
End Namespace
