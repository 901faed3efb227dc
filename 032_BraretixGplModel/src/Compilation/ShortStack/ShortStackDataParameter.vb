' Literal parameter fixed at the 4-byte ShortStack data size, which ShortStackInstruction writes
' as a little-endian Single.
Namespace Compilation.ShortStack
    ''' <summary>
    ''' Represents a data parameter.
    ''' </summary>
    Public Class ShortStackDataParameter
        Inherits StackBased.LiteralParameter

        Public Sub New(ByVal value As Double)
            MyBase.New(value, ShortStackInstruction.ShortStackDataSize)
        End Sub
    End Class
End Namespace
