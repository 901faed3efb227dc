Namespace Compilation.IP
    ''' <summary>
    ''' Classification of all IP device multi parameters instructions
    ''' </summary>
    Public Enum IPMultiParametersInstructions
        ''' <summary>
        ''' This is the only member, and 0 is also the value of an unset variable of this type.
        ''' </summary>
        ResetElementValues = 0
    End Enum
End Namespace
