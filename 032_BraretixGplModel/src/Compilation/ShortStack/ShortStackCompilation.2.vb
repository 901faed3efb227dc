' Generates ShortStack instructions for three special kinds of block: psychrometric calculations,
' hardware inputs and hardware outputs. Each routine receives a compilation node, a generation
' mode and the port being compiled, and appends instructions to the shared m_Compiler.Output. The
' mode decides whether a port's value is being read or written. Psychrometric blocks each map onto
' one dedicated opcode. Hardware blocks follow a shared pattern: push the block's index as data,
' then issue a PushDevice or PopDevice whose literal parameter selects the device property, and
' for status flags narrow the result to one bit with a shift and a mask.
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Shapes.Blocks.ShortStack
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Compilation.StackBased.IndexedObjects
Imports Braretix.Gpl.Model.Shapes.Variables
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Types
Imports Braretix.Gpl.Model.Compilation.StackBased.BACnetObjects

Namespace Compilation.ShortStack
    Partial Public Class ShortStackCompilation

#Region "Special Cases Compilation Functions"

        ''' <summary>
        ''' Emits code only when a value is read, so a write request for any of these blocks adds
        ''' nothing to the output. Each matched block type produces exactly one instruction, with no
        ''' PushData before it. Select Case True tests the TypeOf checks from the top down, and the
        ''' first match wins. If one of these block types ever derives from another, the more
        ''' specific type must stay above its base. Block types not listed fall into Case Else and
        ''' produce no instruction.
        ''' </summary>
        Private Sub GeneratePsychrometric(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)

            If generationMode = InstructionGenerationMode.ReadValue Then

                Select Case True

                    Case TypeOf node.Block Is RelativeHumidity

                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.RelativeHumidity))

                    Case TypeOf node.Block Is AbsoluteHumidity

                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.AbsoluteHumidity))

                    Case TypeOf node.Block Is HumidityRatio

                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.HumidityRatio))

                    Case TypeOf node.Block Is AirDensity

                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.AirDensity))

                    Case TypeOf node.Block Is SaturationVaporPressure

                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.SaturationVaporPressure))

                    Case TypeOf node.Block Is ActualVaporPressure

                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.ActualVaporPressure))

                    Case TypeOf node.Block Is HeatIndex

                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.HeatIndex))

                    ' The block classes carry a "2" suffix, but they map onto the opcodes without
                    ' one, so WetBulb2 emits WetBulb. The same holds for Enthalpy2 and DewPoint2
                    ' below.
                    Case TypeOf node.Block Is WetBulb2

                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.WetBulb))

                    Case TypeOf node.Block Is Enthalpy2

                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.Enthalpy))

                    Case TypeOf node.Block Is DewPoint2

                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.DewPoint))

                    Case Else


                End Select
            End If
        End Sub

        ''' <summary>
        ''' The port argument decides which device property is read or written. The node's block
        ''' must be a ShortStackHardwareInput, because the assignment on the next line converts it
        ''' to that type and a different block type would fail at that conversion. Any port that no
        ''' case matches, in either mode, emits no instructions.
        ''' </summary>
        Private Sub GenerateHardwareInput(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)

            Dim block As ShortStackHardwareInput = node.Block

            ' In write mode only the ClrPulse port generates code. Every other port of a hardware
            ' input produces nothing when written.
            If generationMode = InstructionGenerationMode.WriteValue Then

                Select Case True

                    ' Ports are matched by reference with Is, so this port must be the very same
                    ' object the block exposes, not an equal copy.
                    Case port Is block.ClrPulse

                        ' The index is pushed immediately before the device instruction so that it
                        ' sits on top of the stack when PopDevice runs. The comment text and the
                        ' operand are built from the same block.Index.
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & block.Index & " to specify the index of the element to read.", New ShortStackDataParameter(block.Index)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopDevice, "Write the ClearPulse Input", New LiteralParameter(12, 1)))

                End Select

            Else

                ' Any mode other than WriteValue is handled as a read. Each read case pushes the
                ' block index and then uses PushDevice to put the selected property on the stack.
                Select Case True

                    Case port Is block.OutOutput

                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & block.Index & " to specify the index of the element to read.", New ShortStackDataParameter(block.Index)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the hardware input", New LiteralParameter(12, 1)))

                    ' Fault and OutOfServiceOutput both read the property selected by literal 14,
                    ' which the existing comments call the StatusFlags. They differ only in the
                    ' shift count, 1 here and 3 below, which picks the bit. For flags with the
                    ' value 10 (binary 1010), a shift right by 1 gives 5 (binary 101), and AND 1
                    ' then leaves 1.
                    Case port Is block.FaultOutput

                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & block.Index & " to specify the index for the Number output.", New ShortStackDataParameter(block.Index)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the hardware input", New LiteralParameter(14, 1)))

                        'Index the Fault bit out of the StatusFlags by shifting right and masking the bit zero.
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & 1 & " to specify the number of bits to shift.", New ShortStackDataParameter(1)))
                        ' The shift count is pushed as data first, so BitShiftRight finds it on
                        ' top of the stack, above the flags value that PushDevice left there.
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitShiftRight, "Shift the flags to read the Fault"))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 1 to mask the bit.", New ShortStackDataParameter(1)))
                        ' The mask of 1 keeps only the lowest bit after the shift, so this port
                        ' always yields 0 or 1 regardless of the other flag bits.
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitwiseAnd, "Mask the bit."))

                    Case port Is block.OverrideOutput

                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & block.Index & " to specify the index of the element to read.", New ShortStackDataParameter(block.Index)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the override output", New LiteralParameter(13, 1)))

                    ' Unlike the other read cases, no device read happens here. The port's value
                    ' is the relative index taken from the block's IndexProperty resource, pushed
                    ' as a constant.
                    Case port Is block.NumberOutput

                        ' GetRelativeResourceIndex(True, True) is called twice, once for the
                        ' comment text and once for the operand. Both calls use the same arguments
                        ' so the comment matches the emitted value. The DirectCast requires the
                        ' resource to be a ShortStackHardwareInputResource.
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & DirectCast(block.IndexProperty.Resource, ShortStackHardwareInputResource).GetRelativeResourceIndex(True, True) & " to specify the index for the Number output.", New ShortStackDataParameter(DirectCast(block.IndexProperty.Resource, ShortStackHardwareInputResource).GetRelativeResourceIndex(True, True))))
                    Case port Is block.ReliabilityOutput

                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & block.Index & " to specify the index of the element to read.", New ShortStackDataParameter(block.Index)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Reliability of the Hardware Input", New LiteralParameter(16, 1)))

                    ' Same pattern as Fault: read the flags with literal 14, then shift by 3 and
                    ' mask, so only bit 3 reaches the stack. With flags of 10 (binary 1010), a
                    ' shift right by 3 gives 1, and AND 1 gives 1.
                    Case port Is block.OutOfServiceOutput

                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & block.Index & " to specify the index of the element to read.", New ShortStackDataParameter(block.Index)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the StatusFlags of the Hardware Input", New LiteralParameter(14, 1)))

                        'Index the OutOfService bit out of the StatusFlags by shifting right and masking the bit zero.
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & 3 & " to specify the number of bits to shift.", New ShortStackDataParameter(3)))
                        ' If the shift count pushed above is changed, the comment text and the
                        ' ShortStackDataParameter must be changed together, since both use the
                        ' literal 3.
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitShiftRight, "Shift the flags to read the OutOfService"))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 1 to mask the bit.", New ShortStackDataParameter(1)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitwiseAnd, "Mask the bit."))

                End Select

            End If
        End Sub

        ''' <summary>
        ''' Mirrors GenerateHardwareInput for output blocks. Writes go through PopDevice and reads
        ''' through PushDevice, and each is preceded by a push of block.Index. The node's block must
        ''' be a ShortStackHardwareOutput for the conversion on the next line to succeed.
        ''' </summary>
        Private Sub GenerateHardwareOutput(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)

            Dim block As ShortStackHardwareOutput = node.Block

            ' In write mode two ports are handled, InputInput and OnForInput. They target
            ' different device properties, selected by literals 25 and 58.
            If generationMode = InstructionGenerationMode.WriteValue Then

                Select Case True

                    Case port Is block.InputInput

                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & block.Index & " to specify the index of the element to write.", New ShortStackDataParameter(block.Index)))
                        ' Literal 25 is also the property that OutOutput reads further down, so a
                        ' value written through InputInput is read back from the same property.
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopDevice, "Write the Input value.", New LiteralParameter(25, 1)))

                    Case port Is block.OnForInput

                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & block.Index & " to specify the index of the element to write.", New ShortStackDataParameter(block.Index)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopDevice, "Write the OnFor value.", New LiteralParameter(58, 1)))

                End Select

            Else

                ' The read cases cover every other output port. A port missing from this list,
                ' such as one added to the block later, silently emits nothing, so each new
                ' readable port needs its own case here.
                Select Case True

                    Case port Is block.OutOutput

                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & block.Index & " to specify the index of the element to read.", New ShortStackDataParameter(block.Index)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Output value.", New LiteralParameter(25, 1)))

                    Case port Is block.PriorityOutput

                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & block.Index & " to specify the index of the element to read.", New ShortStackDataParameter(block.Index)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Priority value.", New LiteralParameter(88, 1)))

                    ' TimeLeft reads property 59, the neighbour of the 58 used by the OnFor write.
                    ' Each port keeps its own literal, so moving one does not move the other.
                    Case port Is block.TimeLeftOutput

                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & block.Index & " to specify the index of the element to read.", New ShortStackDataParameter(block.Index)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the TimeLeft value.", New LiteralParameter(59, 1)))

                    ' As with the input block, the Number port pushes the relative resource index
                    ' as a constant and does no device read. Here the resource must be a
                    ' ShortStackHardwareOutputResource for the DirectCast to succeed.
                    Case port Is block.NumberOutput

                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & DirectCast(block.IndexProperty.Resource, ShortStackHardwareOutputResource).GetRelativeResourceIndex(True, True) & " to specify the index for the Number output.", New ShortStackDataParameter(DirectCast(block.IndexProperty.Resource, ShortStackHardwareOutputResource).GetRelativeResourceIndex(True, True))))

                    ' The output block's flags come from property 26 rather than the input's 14.
                    ' The same shift of 3 and mask of 1 then pick bit 3, so OutOfService means the
                    ' same bit position on both block kinds.
                    Case port Is block.OutOfServiceOutput

                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & block.Index & " to specify the index of the element to read.", New ShortStackDataParameter(block.Index)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the StatusFlags of the Hardware Output", New LiteralParameter(26, 1)))

                        'Index the OutOfService bit out of the StatusFlags by shifting right and masking the bit zero.
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & 3 & " to specify the number of bits to shift.", New ShortStackDataParameter(3)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitShiftRight, "Shift the flags to read the OutOfService"))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 1 to mask the bit.", New ShortStackDataParameter(1)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitwiseAnd, "Mask the bit."))

                    ' The override switch and override potentiometer are plain reads of properties
                    ' 111 and 110, with no bit extraction. Whatever the device returns goes onto
                    ' the stack unchanged.
                    Case port Is block.OverrideSwitch

                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & block.Index & " to specify the index of the element to read.", New ShortStackDataParameter(block.Index)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the override switch", New LiteralParameter(111, 1)))

                    Case port Is block.OverridePotentiometer

                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & block.Index & " to specify the index of the element to read.", New ShortStackDataParameter(block.Index)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the override potentiometer", New LiteralParameter(110, 1)))

                    ' Reliability is read whole from property 28, just as the input block reads it
                    ' whole from 16, without masking.
                    Case port Is block.ReliabilityOutput

                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & block.Index & " to specify the index of the element to read.", New ShortStackDataParameter(block.Index)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Reliability of the Hardware Output", New LiteralParameter(28, 1)))

                    ' EffectiveOutput is the last case. Like OverrideSwitch and
                    ' OverridePotentiometer, it pushes the index and reads its own property, 112,
                    ' directly.
                    Case port Is block.EffectiveOutput

                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & block.Index & " to specify the index of the element to read.", New ShortStackDataParameter(block.Index)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the effective output value", New LiteralParameter(112, 1)))

                End Select

            End If

        End Sub
#End Region

    End Class
End Namespace
