' Abstract operand: a numeric value plus its encoded size in bytes.
Namespace Compilation.StackBased
  Public MustInherit Class InstructionParameter
    Public MustOverride ReadOnly Property Value As Double
    Public MustOverride ReadOnly Property Size As Integer
  End Class
End Namespace
