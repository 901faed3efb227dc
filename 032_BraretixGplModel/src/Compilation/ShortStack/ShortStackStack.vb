Imports Braretix.Gpl.Model.Shapes.Blocks

Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Gpl.Model.Compilation.StackBased

Namespace Compilation.ShortStack
    ''' <summary>
    ''' Represents an advanced ShortStack stack interface.
    ''' </summary>
    Public Class ShortStackStack
        Inherits StackBased.Stack

#Region "Constructors"

        ''' <summary>
        ''' Initializes a new <see cref="ShortStackStack"/>.
        ''' </summary>
        ''' <param name="compiler">The <see cref="ShortStackProjectCodeCompiler"/> using this stack.</param>
        Public Sub New(ByVal compiler As Compilation.StackBased.StackBasedCodeCompiler)
            MyBase.New(compiler)
        End Sub

#End Region


        ''' <inheritdoc/>
        Protected Overrides Sub ConvertValueAtIndex(ByVal index As Integer, ByVal multiplier As Single, ByVal offset As Single, ByVal isOutput As Boolean)
            ' Emits a Conversion instruction with a one-byte stack index, followed by the
            ' multiplier and offset as four-byte floats.
            Dim conversionInstruction As ShortStackInstruction = New ShortStackInstruction(ShortStackInstructionCode.Conversion)

            conversionInstruction.Comment = String.Format("Apply conversion on index {0}, Mul={1}, Offset={2}", index, multiplier, offset)
            conversionInstruction.Parameters.Add(Me.Compiler.CreateStackPointerParameter(index))
            conversionInstruction.Parameters.Add(New ShortStackDataParameter(multiplier))
            conversionInstruction.Parameters.Add(New ShortStackDataParameter(offset))

            ' When isOutput is True, LastCodeInstruction must not be Nothing, since AndAlso then
            ' reads its Code.
            If (isOutput AndAlso Me.Output.LastCodeInstruction.Code = ShortStackInstructionCode.Push) Then
                'If we are converting an output, and the stack just pushed some value, the insert the conversion code before the last instruction (the value push)

                Me.Output.CodeInstructions.Insert(Me.Output.CodeInstructions.Count - 1, conversionInstruction)
            Else
                ' Otherwise the conversion follows all code emitted so far.
                Me.Output.AddCodeInstruction(conversionInstruction)
            End If
        End Sub

    End Class
End Namespace
