' Classifies tags: InvalidTag is -1, so the remaining members take 0 to 4.
Namespace Asn
Public Enum AsnTagType
    InvalidTag = -1
    PrimitiveTag
    ContextSpecificTag
    OpeningTag
    ClosingTag
    RootTag
End Enum
End Namespace
