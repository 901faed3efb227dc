' Sunblind output values: Translation is 0 and Rotation is 1.
Namespace Configuration.ShortStack
    Public Enum SunblindOutputNetworkValueType
        Translation
        Rotation
    End Enum
End Namespace
