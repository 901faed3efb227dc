Namespace Attributes
    ''' <summary>
    ''' FirstClass is zero, so an unset Priority defaults to FirstClass.
    ''' </summary>
    Public Enum Priority
        FirstClass = 0
        NormalClass = 1
    End Enum
End Namespace
