Namespace Compilation.Common

    ''' <summary>
    ''' Base of a platform's compilation handler (the code generation of its blocks).
    ''' </summary>
    Public MustInherit Class CommonCompilation
    End Class

End Namespace
