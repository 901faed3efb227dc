' Translates one port of a light output block into stack-machine instructions appended to the
' shared compiler output. The generation mode picks between a write branch for input ports and a
' read branch for output ports, and the port's identity then picks the case. Most cases push the
' block's index and then a device push or pop that carries a literal operand. Some read cases add
' a shift and a mask to pull one bit out of a flags value. Instructions are appended in emission
' order, so their order here is the order in which the stack consumes them.
Option Explicit On
Option Strict On
Option Infer Off
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.Bacnet
Namespace Compilation.Bacnet
Partial Public Class BacnetCompilation

#Region "Fields"
#End Region

    ''' <summary>
    ''' Emits nothing when the port matches no case in the chosen branch, so the caller receives no
    ''' instructions and no error for an unhandled port.
    ''' </summary>
    Private Sub GenerateLightOutput(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As Shapes.Blocks.IPort)
        ' DirectCast throws InvalidCastException if node.Block is not a BacnetLightOutput, so this
        ' method must only be reached for light output nodes.
        Dim light As BacnetLightOutput = DirectCast(node.Block, BacnetLightOutput)
        Dim index As Integer = light.Index
        ' Every mode other than WriteValue falls to the read branch, so reading is the default for
        ' any other generation mode.
        If generationMode = InstructionGenerationMode.WriteValue Then
            ' Select Case True with Is compares object references, so the port must be the very
            ' instance exposed by this block, and the first matching case wins.
            Select Case True
                Case port Is light.FunctionInput
                    m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & index & " to specify the index of the element to write.", New BacnetDataParameter(index)))
                    ' Only this input uses PopDeviceWithPriority; the other three writes use plain
                    ' PopDevice with their own literal operands.
                    m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PopDeviceWithPriority, "Write the Function value.", New LiteralParameter(135.0, 1)))
                ' This write emits only the index push and the pop, so anything else the pop
                ' consumes must come from instructions emitted before this call.
                Case port Is light.InputInput
                    m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & index & " to specify the index of the element to write.", New BacnetDataParameter(index)))
                    m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PopDevice, "Write the Input value.", New LiteralParameter(131.0, 1)))
                Case port Is light.DimmingDisabledInput
                    m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & index & " to specify the index of the element to write.", New BacnetDataParameter(index)))
                    m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PopDevice, "Write the DimmingEnabled value.", New LiteralParameter(134.0, 1)))
                Case port Is light.TriggerInput
                    m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & index & " to specify the index of the element to write.", New BacnetDataParameter(index)))
                    m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PopDevice, "Write the Trigger value.", New LiteralParameter(140.0, 1)))

            End Select
        Else
            ' Each read leaves its result on the stack for whatever instructions are emitted next.
            Select Case True
                Case port Is light.OutputOutput
                    m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & index & " to specify the index of the element to read.", New BacnetDataParameter(index)))
                    m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the Output value.", New LiteralParameter(131.0, 1)))
                Case port Is light.FeedbackOutput
                    m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & index & " to specify the index of the element to read.", New BacnetDataParameter(index)))
                    m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the Feedback value.", New LiteralParameter(132.0, 1)))
                Case port Is light.RuntimeOutput
                    m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & index & " to specify the index of the element to read.", New BacnetDataParameter(index)))
                    m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the Runtime value.", New LiteralParameter(133.0, 1)))
                Case port Is light.PriorityOutput
                    m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & index & " to specify the index of the element to read.", New BacnetDataParameter(index)))
                    m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the Priority value.", New LiteralParameter(139.0, 1)))
                Case port Is light.ReliabilityOutput
                    m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & index & " to specify the index of the element to read.", New BacnetDataParameter(index)))
                    m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the Reliability value.", New LiteralParameter(137.0, 1)))
                Case port Is light.NumberOutput
                    ' This case emits a single data push with no device read, so the value left on
                    ' the stack is the index plus one; for index 4 it pushes 5.
                    m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & (index + 1) & " to specify the index for the Number output.", New BacnetDataParameter(index + 1)))
                Case port Is light.OutOfServiceOutput
                    m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & index & " to specify the index of the element to read.", New BacnetDataParameter(index)))
                    ' The same literal, 136, is read again in the Fault case; the two cases differ
                    ' only in the shift count that follows.
                    m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the StatusFlags of the Light Output", New LiteralParameter(136.0, 1)))
                    ' Shifting right by 3 and then masking with 1 isolates bit 3 of the flags. For
                    ' flags 8 (binary 1000) the result is 1, and for flags 6 (binary 0110) it is
                    ' 0.
                    m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & 3 & " to specify the number of bits to shift.", New BacnetDataParameter(3.0)))
                    m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitShiftRight, "Shift the flags to read the OutOfService"))
                    ' The mask is needed because the shift alone would leave the higher bits in
                    ' place; flags 24 (binary 11000) shifted by 3 gives 3, which the mask reduces
                    ' to 1.
                    m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 1 to mask the bit.", New BacnetDataParameter(1.0)))
                    m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitwiseAnd, "Mask the bit."))
                ' Reads the same flags value as OutOfService but extracts bit 1 instead of bit 3.
                Case port Is light.FaultOutput
                    m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & index & " to specify the index for the Fault output.", New BacnetDataParameter(index)))
                    m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the light output", New LiteralParameter(136.0, 1)))
                    ' Shifting by 1 and masking with 1 gives bit 1. Flags 2 (binary 10) yield 1,
                    ' and flags 5 (binary 101) shift to 2 and mask to 0.
                    m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & 1 & " to specify the number of bits to shift.", New BacnetDataParameter(1.0)))
                    m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitShiftRight, "Shift the flags to read the Fault"))
                    m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 1 to mask the bit.", New BacnetDataParameter(1.0)))
                    m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitwiseAnd, "Mask the bit."))
                ' Uses the same shift-and-mask pattern as Fault, but applies it to the value read
                ' with literal 172 rather than 136.
                Case port Is light.DaliFaultOutput
                    m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & index & " to specify the index for the DALI Fault output.", New BacnetDataParameter(index)))
                    m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the light output", New LiteralParameter(172.0, 1)))
                    m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & 1 & " to specify the number of bits to shift.", New BacnetDataParameter(1.0)))
                    m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitShiftRight, "Shift the flags to read the DALI Fault"))
                    m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 1 to mask the bit.", New BacnetDataParameter(1.0)))
                    m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitwiseAnd, "Mask the bit."))
                ' A plain two-instruction read with no bit extraction, like the Output and
                ' Reliability cases.
                Case port Is light.DaliReliabilityOutput
                    m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & index & " to specify the index of the element to read.", New BacnetDataParameter(index)))
                    m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the DALI Reliability value.", New LiteralParameter(171.0, 1)))
            End Select
        End If
    End Sub
End Class
End Namespace
