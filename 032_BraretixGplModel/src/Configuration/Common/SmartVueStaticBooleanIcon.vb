Namespace Configuration.Common
    ''' <summary>
    ''' Static icon choice of a boolean register; value guessed (no file settles it).
    ''' </summary>
    Public Enum SmartVueStaticBooleanIcon
        BooleanIcon = 1
    End Enum
End Namespace
