' Turns a ShortStack light output block into stack-machine instructions for one port. The method
' picks writing or reading from the generation mode, then matches the port against the block's
' ports by reference. Each matched port gets a short instruction sequence appended to the
' compiler's shared output list. Every sequence pushes the block's element index first, and the
' device instruction that follows works on that index. Flag-type outputs also add a shift-and-mask
' step, so only one bit is left on the stack.
Imports Braretix.Gpl.Model.Blocks
Imports Braretix.Gpl.Model.Blocks.Definitions
Imports Braretix.Gpl.Model.Blocks.ShortStack
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.ShortStack
Imports Braretix.Gpl.Model.Shapes.Diagrams.ValueObjects
Imports Braretix.Gpl.Model.Shapes.Logic
Imports Braretix.Gpl.Model.Blocks.Implementation.ShortStack


Namespace Compilation.ShortStack
    Partial Public Class ShortStackCompilation

        ''' <summary>
        ''' Emits code only for the port passed in; a port that matches none of the cases below adds
        ''' no instructions at all. The instructions go through m_Compiler.Output, not through the
        ''' compiler parameter, so they land in whatever output that field refers to.
        ''' </summary>
        Private Sub GenerateLightOutput(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
            ' DirectCast throws if node.Block is not a ShortStackLightOutput, so this method must
            ' only be dispatched for light output blocks.
            Dim shapedBlock As ShortStackLightOutput = DirectCast(node.Block, ShortStackLightOutput)
            ' Every sequence pushes this index before its device instruction. The one exception is
            ' NumberOutput, which pushes index + 1 instead.
            Dim index As Integer = shapedBlock.Index
            ' Only WriteValue selects the write branch; every other generation mode falls through
            ' to the read branch below.
            If generationMode = InstructionGenerationMode.WriteValue Then
                ' Select Case True runs the first Case whose condition is True. Each condition is
                ' an Is reference comparison, so port must be the same object the block exposes,
                ' not an equal copy.
                Select Case True
                    Case port Is shapedBlock.FunctionInput
                        ' This branch pushes only the element index; the value being written is
                        ' not produced here. PopDevice is then told which item to write by its
                        ' literal parameter, here 135 with width 1.
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & index & " to specify the index of the element to write.",
                                                                                  New InstructionParameter() {New ShortStackDataParameter(index)}))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopDevice, "Write the Function value.",
                                                                                  New InstructionParameter() {New LiteralParameter(135, 1)}))
                    ' Same two-step pattern as the function input, pushing the index and then
                    ' PopDevice, but with literal selector 131.
                    Case port Is shapedBlock.InputInput
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & index & " to specify the index of the element to write.",
                                                                                  New InstructionParameter() {New ShortStackDataParameter(index)}))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopDevice, "Write the Input value.",
                                                                                  New InstructionParameter() {New LiteralParameter(131, 1)}))
                    ' Uses literal selector 134. The instruction comment text names
                    ' DimmingEnabled, while the port is DimmingDisabledInput.
                    Case port Is shapedBlock.DimmingDisabledInput
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & index & " to specify the index of the element to write.",
                                                          New InstructionParameter() {New ShortStackDataParameter(index)}))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopDevice, "Write the DimmingEnabled value.",
                                                                          New InstructionParameter() {New LiteralParameter(134, 1)}))
                    ' Trigger writes use literal selector 140 and otherwise follow the same
                    ' index-then-PopDevice order.
                    Case port Is shapedBlock.TriggerInput
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & index & " to specify the index of the element to write.",
                                                                                  New InstructionParameter() {New ShortStackDataParameter(index)}))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopDevice, "Write the Trigger value.",
                                                                                  New InstructionParameter() {New LiteralParameter(140, 1)}))
                End Select
            Else
                Select Case True
                    ' Reads mirror writes. The index is pushed, then PushDevice with a literal
                    ' selector places the requested value on the stack for the consumer of this
                    ' port.
                    Case port Is shapedBlock.OutputOutput
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & index & " to specify the index of the element to read.",
                                                                                  New InstructionParameter() {New ShortStackDataParameter(index)}))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Output value.",
                                                                           New InstructionParameter() {New LiteralParameter(131, 1)}))
                    ' Same read pattern with selector 132; only the selector and the instruction
                    ' comment differ from the Output read.
                    Case port Is shapedBlock.FeedbackOutput
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & index & " to specify the index of the element to read.",
                                                          New InstructionParameter() {New ShortStackDataParameter(index)}))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Feedback value.",
                                                                           New InstructionParameter() {New LiteralParameter(132, 1)}))
                    Case port Is shapedBlock.RuntimeOutput
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & index & " to specify the index of the element to read.",
                                                                                  New InstructionParameter() {New ShortStackDataParameter(index)}))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Runtime value.",
                                                                           New InstructionParameter() {New LiteralParameter(133, 1)}))
                    ' Priority reads use selector 139; like the reads above, they leave exactly
                    ' one value on the stack.
                    Case port Is shapedBlock.PriorityOutput
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & index & " to specify the index of the element to read.",
                                                                                  New InstructionParameter() {New ShortStackDataParameter(index)}))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Priority value.",
                                                                           New InstructionParameter() {New LiteralParameter(139, 1)}))
                    Case port Is shapedBlock.ReliabilityOutput
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & index & " to specify the index of the element to read.",
                          New InstructionParameter() {New ShortStackDataParameter(index)}))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Reliability value.",
                                                   New InstructionParameter() {New LiteralParameter(137, 1)}))
                    ' Unlike the other cases, no device instruction follows. The port's value is
                    ' just the constant index + 1, so for index 4 the emitted code pushes 5.
                    Case port Is shapedBlock.NumberOutput
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & (index + 1) & " to specify the index for the Number output.",
                                                                                  New InstructionParameter() {New ShortStackDataParameter(index + 1)}))
                    ' Reads the flag word with selector 136, then isolates one bit. It shifts
                    ' right by 3 and masks with 1, so the result is always 0 or 1.
                    Case port Is shapedBlock.OutOfServiceOutput
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & index & " to specify the index of the element to read.",
                             New InstructionParameter() {New ShortStackDataParameter(index)}))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the StatusFlags of the Light Output", New InstructionParameter() {New LiteralParameter(136, 1)}))
                        ' The shift count is pushed after the flags so that it sits on top of the
                        ' stack when BitShiftRight runs.
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & 3 & " to specify the number of bits to shift.", New InstructionParameter() {New ShortStackDataParameter(3)}))
                        ' Worked example: flags 12 (binary 1100) shifted right by 3 give 1, and
                        ' the mask then gives 1. Flags 6 (binary 0110) shift to 0, giving 0.
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitShiftRight, "Shift the flags to read the OutOfService"))
                        ' Masking with 1 drops every higher bit that the shift left in place, e.g.
                        ' 3 AND 1 = 1 and 2 AND 1 = 0.
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 1 to mask the bit.", New InstructionParameter() {New ShortStackDataParameter(1)}))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitwiseAnd, "Mask the bit."))
                    ' Reads the same flag word as OutOfServiceOutput (selector 136) but takes the
                    ' bit one position from the right. The shift here is 1 instead of 3.
                    Case port Is shapedBlock.FaultOutput
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & index & " to specify the index for the Fault output.", New InstructionParameter() {New ShortStackDataParameter(index)}))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the light output", New InstructionParameter() {New LiteralParameter(136, 1)}))
                        ' Example: flags 6 (binary 110) shifted right by 1 give 3, and the mask
                        ' below reduces it to 1. Flags 5 (binary 101) give 2, and the mask reduces
                        ' it to 0.
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & 1 & " to specify the number of bits to shift.", New InstructionParameter() {New ShortStackDataParameter(1)}))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitShiftRight, "Shift the flags to read the Fault"))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 1 to mask the bit.", New InstructionParameter() {New ShortStackDataParameter(1)}))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitwiseAnd, "Mask the bit."))
                    ' Same shift-by-1-and-mask pattern as FaultOutput, but the flag word is read
                    ' with selector 172 instead of 136, so the bit comes from a different device
                    ' item.
                    Case port Is shapedBlock.DaliFaultOutput
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & index & " to specify the index for the DALI Fault output.", New InstructionParameter() {New ShortStackDataParameter(index)}))
                        ' The instruction comment says "Read the light output", but the selector
                        ' 172 is what decides which item is read.
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the light output", New InstructionParameter() {New LiteralParameter(172, 1)}))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & 1 & " to specify the number of bits to shift.", New InstructionParameter() {New ShortStackDataParameter(1)}))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitShiftRight, "Shift the flags to read the DALI Fault"))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 1 to mask the bit.", New InstructionParameter() {New ShortStackDataParameter(1)}))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitwiseAnd, "Mask the bit."))
                    ' A plain single-value read with selector 171 and no bit extraction, unlike
                    ' the DALI Fault case just above.
                    Case port Is shapedBlock.DaliReliabilityOutput
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & index & " to specify the index of the element to read.",
                  New InstructionParameter() {New ShortStackDataParameter(index)}))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the DALI Reliability value.",
                                                           New InstructionParameter() {New LiteralParameter(171, 1)}))
                End Select
            End If
        End Sub

    End Class
End Namespace
