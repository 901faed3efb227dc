Namespace Configuration.Common
    Public Enum LightAndSunblindPropertyType
        Numeric
        ''' <summary>
        ''' Brackets let Boolean and Enum, which are keywords, serve as member names.
        ''' </summary>
        [Boolean]
        Text
        [Enum]
        StateTextEnum 'StateText value represented by a property of number field type (ex.: SupervisedPortState)
    End Enum
End Namespace
