' Adds stack-value conversions to IP output: each conversion is an IPInstruction carrying the
' stack index, a multiplier and an offset, placed ahead of a trailing Move when the value is an
' output.
Imports Braretix.Gpl.Model.Compilation.StackBased

Namespace Compilation.IP
  Public Class IPStack
    Inherits Stack

    Public Sub New(compiler As StackBasedCodeCompiler)
      MyBase.New(compiler)
    End Sub

    Protected Overrides Sub ConvertValueAtIndex(index As Integer, multiplier As Single, offset As Single, isOutput As Boolean)
      Dim conversion As IPInstruction = New IPInstruction(IPInstructionCode.Conversion)
      conversion.Comment = String.Format("Apply conversion on index {0}, Mul={1}, Offset={2}", index, multiplier, offset)
      conversion.Parameters.Add(Compiler.CreateStackPointerParameter(index))
      conversion.Parameters.Add(New IPDataParameter(multiplier))
      conversion.Parameters.Add(New IPDataParameter(offset))

      'The last instruction is an Output command
      ' insert the conversion before it...
      If isOutput AndAlso Output.LastCodeInstruction.Code = IPInstructionCode.Move Then
        ' Inserting at Count - 1 puts the conversion just before the Move: with 5 instructions it
        ' lands at index 4 and the Move shifts to index 5.
        Output.CodeInstructions.Insert(Output.CodeInstructions.Count - 1, conversion)
      Else
        Output.AddCodeInstruction(conversion)
      End If
    End Sub

  End Class

End Namespace
