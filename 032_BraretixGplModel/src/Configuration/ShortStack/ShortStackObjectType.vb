' Object types: Analog 0, Binary 1, MultiState 2 and Hidden 255.
Namespace Configuration.ShortStack
    Public Enum ShortStackObjectType
        Analog = 0
        Binary = 1
        MultiState = 2
        Hidden = 255
    End Enum
End Namespace
