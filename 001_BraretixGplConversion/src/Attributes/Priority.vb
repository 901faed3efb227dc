Namespace Attributes
    ''' <summary>
    ''' FirstClass is zero, so an unset Priority defaults to FirstClass.
    ''' </summary>
    Public Enum Priority
        FirstClass = 0
        NormalClass = 1
        ''' <summary>
        ''' Rules that ConversionManager runs first, before all the others.
        ''' </summary>
        None = 2
    End Enum
End Namespace
