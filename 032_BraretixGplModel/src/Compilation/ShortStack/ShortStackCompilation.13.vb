' Emits ShortStack stack-machine instructions for one port of a sunblind output block or a smart
' button block, as either a read or a write depending on the generation mode. Each generator casts
' node.Block to its concrete block type and builds an element index from the block's Index. A read
' pushes that index and then issues PushDevice against an address base. A write pushes the index
' and then issues PopDevice. Ports that expose a single status bit add a shift and a mask after
' the device read. Every instruction is appended in order to the shared m_Compiler.Output, so the
' index push must always come before the device access that uses it.
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.ShortStack
Imports Braretix.Gpl.Model.Shapes.Lines
Imports Braretix.Gpl.Model.Utils
Imports System.Linq
Imports Braretix.Gpl.Model.Compilation.ShortStack

Namespace Compilation.ShortStack
    Partial Public Class ShortStackCompilation

#Region "Private Declarations"

#End Region

#Region "Overriden Methods"



#End Region

#Region " Methods "

        ''' <summary>
        ''' Picks the instruction sequence for the given sunblind port. Read-side ports are matched
        ''' in the first Select and write-side inputs in the second. A port that matches no case in
        ''' the selected branch adds no instructions.
        ''' </summary>
        Private Sub GenerateSunblindOutput(
            compiler As StackBasedCodeCompiler,
            node As CompilationNode,
            generationMode As InstructionGenerationMode,
            port As IPort)

            ' The cast assumes the node's block is a ShortStackSunblindOutput; any other block
            ' type makes CType throw InvalidCastException.
            Dim output As ShortStackSunblindOutput = CType(node.Block, ShortStackSunblindOutput)
            Dim index As Integer = output.Index
            ' Channel-specific indexes put the sunblind index in the upper 16 bits and the channel
            ' in the low bits: 0 for translation and 1 for rotation. For example, index 3 gives 3
            ' << 16 = 196608 for translation and 196608 Or 1 = 196609 for rotation. VB shifts on
            ' Integer do not check for overflow, so an index of 32768 or more lands in the sign
            ' bit.
            Dim TranslationPriorityIndex As Integer = (index << 16)
            Dim RotationPriorityIndex As Integer = (index << 16) Or &H1

            ' Any mode other than WriteValue takes the read path, so every non-write mode produces
            ' the same read sequence.
            If Not (generationMode = InstructionGenerationMode.WriteValue) Then
                ' Select Case True runs the first case whose condition is True. The Is tests
                ' compare object references, so the port must be the exact port object held by the
                ' block and not an equal copy.
                Select Case True
                    Case port Is output.TranslationOutput
                        ' Command and feedback values are addressed by the plain sunblind index,
                        ' not by the shifted channel index used for priority, reliability and
                        ' status.
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {index} to specify the index of the element to read.", New ShortStackDataParameter(index)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Translation command value.", New LiteralParameter(ShortStackAddressBase.MODBUS_ADDRESS_BASE_SUNBLIND_TARGET_TRANLSATION, 1)))
                    Case port Is output.TranslationFeedbackOutput
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {index} to specify the index of the element to read.", New ShortStackDataParameter(index)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Translation Feedback value.", New LiteralParameter(ShortStackAddressBase.MODBUS_ADDRESS_BASE_SUNBLIND_POSITION_TRANLSATION, 1)))

                    ' Translation priority pushes the channel index with low bits 0. The rotation
                    ' priority case below reads the same address base and differs only in the low
                    ' bit of the pushed index.
                    Case port Is output.TranslationPriorityOutput
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {TranslationPriorityIndex} to specify the index of the element to read.", New ShortStackDataParameter(TranslationPriorityIndex)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Priority value.", New LiteralParameter(ShortStackAddressBase.MODBUS_ADDRESS_BASE_SUNBLIND_TRANSLATION_PRIORITY, 1)))

                    ' Reliability is read at the translation reliability base for both channels.
                    ' Only the pushed channel index (196608 or 196609 for index 3) tells them
                    ' apart.
                    Case port Is output.TranslationReliabilityOutput
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {TranslationPriorityIndex} to specify the index of the element to read.", New ShortStackDataParameter(TranslationPriorityIndex)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Reliability value.", New LiteralParameter(ShortStackAddressBase.MODBUS_ADDRESS_BASE_SUNBLIND_TRANSLATION_RELIABILITY, 1)))

                    ' The out-of-service result is bit 3 of the status flags word, made by
                    ' shifting right by 3 and masking with 1. For example, flags 10 (binary 1010)
                    ' shifted right by 3 give 1, and 1 And 1 leaves 1.
                    Case port Is output.TranslationOutOfServiceOutput
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {TranslationPriorityIndex} to specify the index of the element to read.", New ShortStackDataParameter(TranslationPriorityIndex)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the StatusFlags of the Sunblind Output", New LiteralParameter(ShortStackAddressBase.MODBUS_ADDRESS_BASE_SUNBLIND_STATUS_FLAGS, 1)))
                        ' The shift count is pushed after the flags value so that BitShiftRight
                        ' takes it as the amount to shift by.
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {3} to specify the number of bits to shift.", New ShortStackDataParameter(3)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitShiftRight, "Shift the flags to read the OutOfService"))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 1 to mask the bit.", New ShortStackDataParameter(1)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitwiseAnd, "Mask the bit."))

                    ' The fault result is bit 1 of the same status flags word: shift right by 1,
                    ' then mask with 1. For example, flags 10 (binary 1010) shifted right by 1
                    ' give 5, and 5 And 1 leaves 1.
                    Case port Is output.TranslationFaultOutput
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {TranslationPriorityIndex} to specify the index for the Fault output.", New ShortStackDataParameter(TranslationPriorityIndex)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the sunblind output", New LiteralParameter(ShortStackAddressBase.MODBUS_ADDRESS_BASE_SUNBLIND_STATUS_FLAGS, 1)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {1} to specify the number of bits to shift.", New ShortStackDataParameter(1)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitShiftRight, "Shift the flags to read the Fault"))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 1 to mask the bit.", New ShortStackDataParameter(1)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitwiseAnd, "Mask the bit."))
                    ' The rotation command and rotation feedback ports mirror the translation
                    ' ones. They use the plain index and their own rotation address bases.
                    Case port Is output.RotationOutput
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {index} to specify the index of the element to read.", New ShortStackDataParameter(index)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Rotation command value.", New LiteralParameter(ShortStackAddressBase.MODBUS_ADDRESS_BASE_SUNBLIND_TARGET_ROTATION, 1)))
                    Case port Is output.RotationFeedbackOutput
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {index} to specify the index of the element to read.", New ShortStackDataParameter(index)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Rotation Feedback value.", New LiteralParameter(ShortStackAddressBase.MODBUS_ADDRESS_BASE_SUNBLIND_POSITION_ROTATION, 1)))
                    ' The rotation priority read uses the translation priority address base. It is
                    ' kept apart from translation only by the low bit set in
                    ' RotationPriorityIndex.
                    Case port Is output.RotationPriorityOutput
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {RotationPriorityIndex} to specify the index of the element to read.", New ShortStackDataParameter(RotationPriorityIndex)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Priority value.", New LiteralParameter(ShortStackAddressBase.MODBUS_ADDRESS_BASE_SUNBLIND_TRANSLATION_PRIORITY, 1)))

                    Case port Is output.RotationReliabilityOutput
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {RotationPriorityIndex} to specify the index of the element to read.", New ShortStackDataParameter(RotationPriorityIndex)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Reliability value.", New LiteralParameter(ShortStackAddressBase.MODBUS_ADDRESS_BASE_SUNBLIND_TRANSLATION_RELIABILITY, 1)))

                    ' The rotation out-of-service read is the same bit-3 extraction as for
                    ' translation. It reads the flags word at RotationPriorityIndex, so the
                    ' low-bit channel selector picks the rotation flags.
                    Case port Is output.RotationOutOfServiceOutput
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {RotationPriorityIndex} to specify the index of the element to read.", New ShortStackDataParameter(RotationPriorityIndex)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the StatusFlags of the Sunblind Output", New LiteralParameter(ShortStackAddressBase.MODBUS_ADDRESS_BASE_SUNBLIND_STATUS_FLAGS, 1)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {3} to specify the number of bits to shift.", New ShortStackDataParameter(3)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitShiftRight, "Shift the flags to read the OutOfService"))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 1 to mask the bit.", New ShortStackDataParameter(1)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitwiseAnd, "Mask the bit."))

                    ' The rotation fault read is the same bit-1 extraction, run on the flags word
                    ' addressed by RotationPriorityIndex.
                    Case port Is output.RotationFaultOutput
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {RotationPriorityIndex} to specify the index for the Fault output.", New ShortStackDataParameter(RotationPriorityIndex)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the sunblind output", New LiteralParameter(ShortStackAddressBase.MODBUS_ADDRESS_BASE_SUNBLIND_STATUS_FLAGS, 1)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {1} to specify the number of bits to shift.", New ShortStackDataParameter(1)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitShiftRight, "Shift the flags to read the Fault"))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 1 to mask the bit.", New ShortStackDataParameter(1)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitwiseAnd, "Mask the bit."))

                    ' The Number output makes no device read. It pushes the constant index + 1, so
                    ' a sunblind with Index 0 reports 1.
                    Case port Is output.NumberOutput
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {index + 1} to specify the index for the Number output.", New ShortStackDataParameter(index + 1)))
                    ' The runtime read uses the plain sunblind index against its own address base,
                    ' like the command and feedback reads.
                    Case port Is output.RuntimeOutput
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {index} to specify the index of the element to read.", New ShortStackDataParameter(index)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Runtime value.", New LiteralParameter(ShortStackAddressBase.MODBUS_ADDRESS_BASE_SUNBLIND_CURRENT_RUNTIME, 1)))
                End Select
            Else
                ' The write path pushes the element index last, just before PopDevice. Whatever
                ' the caller already placed on the stack lies under the index when the write runs.
                Select Case True
                    Case port Is output.FunctionInput
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {index} to specify the index of the element to write.", New ShortStackDataParameter(index)))
                        ' The function input writes to a literal address, while the other inputs
                        ' use named address base constants. All of them use the plain, unshifted
                        ' index.
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopDevice, "Write the Input value.", New LiteralParameter(141, 1)))
                    ' The translation and rotation inputs write to the same target address bases
                    ' that the command outputs read. A value written here is therefore what
                    ' TranslationOutput and RotationOutput read back.
                    Case port Is output.TranslationInput
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {index} to specify the index of the element to write.", New ShortStackDataParameter(index)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopDevice, "Write the Translation value.", New LiteralParameter(ShortStackAddressBase.MODBUS_ADDRESS_BASE_SUNBLIND_TARGET_TRANLSATION, 1)))
                    Case port Is output.RotationInput
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {index} to specify the index of the element to write.", New ShortStackDataParameter(index)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopDevice, "Write the Rotation value.", New LiteralParameter(ShortStackAddressBase.MODBUS_ADDRESS_BASE_SUNBLIND_TARGET_ROTATION, 1)))
                    ' The trigger input writes at the plain index to its own address base. It
                    ' follows the same index-then-PopDevice order as the other inputs.
                    Case port Is output.TriggerInput
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {index} to specify the index of the element to write.", New ShortStackDataParameter(index)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopDevice, "Write the Trigger value.", New LiteralParameter(ShortStackAddressBase.MODBUS_ADDRESS_BASE_SUNBLIND_TRIGGER, 1)))
                End Select
            End If
        End Sub


        ''' <summary>
        ''' Builds the instruction sequence for one smart button port. Writes resolve the port's
        ''' position among the block's inputs. Reads group the output ports by kind: value,
        ''' reliability, fault, out-of-service and number.
        ''' </summary>
        Private Sub GenerateSmartButton(
            compiler As StackBasedCodeCompiler,
            node As CompilationNode,
            generationMode As InstructionGenerationMode,
            port As IPort)

            ' The cast requires node.Block to be a ShortStackSmartButton. The index starts with
            ' the smart button's Index in the upper 16 bits, and each branch then fills the low
            ' bits with a port-specific number.
            Dim smartButton As ShortStackSmartButton = CType(node.Block, ShortStackSmartButton)
            Dim index As Integer = (smartButton.Index << 16)

            If (generationMode = InstructionGenerationMode.WriteValue) Then

                ' On writes, the low bits are the port's position in its block's InputPorts list.
                ' For example, Index 2 and the third input (position 2) give (2 << 16) Or 2 =
                ' 131074. Reordering InputPorts changes the addresses that writes target.
                index = index Or (port.Block.InputPorts.IndexOf(port))

                m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(
                    ShortStackInstructionCode.PushData, $"Push {index} to specify the index of the element to write.",
                    New ShortStackDataParameter(index)))


                ' Every smart button input writes to the same device address base. The combined
                ' index pushed just before is the only thing that selects which input is written.
                m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(
                    ShortStackInstructionCode.PopDevice, $"Write the {port.Name} value.",
                    New LiteralParameter(ShortStackAddressBase.MODBUS_ADDRESS_BASE_SMARTBUTTON_DEVICE, 1)))
                Return

            Else
                Select Case True
                    ' Value ports Or the number from GetOutputNumberFromPort into the low bits.
                    ' For example, Index 1 with port number 5 gives 65536 Or 5 = 65541. Because Or
                    ' is used rather than addition, a port number needing more than 16 bits would
                    ' mix into the Index bits.
                    Case port Is smartButton.SpaceTempOutput OrElse port Is smartButton.SetpointOutput OrElse port Is smartButton.OccupancyOutput OrElse port Is smartButton.FanSpeedOutput OrElse
                    port Is smartButton.DigitalInput1Output OrElse port Is smartButton.DigitalInput2Output OrElse port Is smartButton.DigitalInput3Output OrElse port Is smartButton.DigitalInput4Output

                        index = index Or smartButton.GetOutputNumberFromPort(port)
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(
                            ShortStackInstructionCode.PushData, $"Push {index} for the index of the resource and the input.",
                            New ShortStackDataParameter(index)))


                        ' All value ports share one address base for their reads. The combined
                        ' index pushed just before selects the resource and the input.
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(
                            ShortStackInstructionCode.PushDevice, $"Read the {port.Name} value.",
                            New LiteralParameter(ShortStackAddressBase.MODBUS_ADDRESS_BASE_SMARTBUTTON_VALUE, 1)))
                        Return

                    ' Reliability ports build their index the same way as value ports but read the
                    ' reliability address base. GetOutputNumberFromPort must therefore give each
                    ' reliability port the number matching its own input.
                    Case port Is smartButton.SpaceTempReliabilityOutput OrElse port Is smartButton.DigitalInput1ReliabilityOutput OrElse
                    port Is smartButton.DigitalInput2ReliabilityOutput OrElse port Is smartButton.DigitalInput3ReliabilityOutput OrElse
                    port Is smartButton.DigitalInput4ReliabilityOutput
                        index = index Or smartButton.GetOutputNumberFromPort(port)
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(
                            ShortStackInstructionCode.PushData, $"Push {index} to specify the index of the element to read.",
                            New ShortStackDataParameter(index)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(
                            ShortStackInstructionCode.PushDevice, "Read the Reliability value.",
                            New LiteralParameter(ShortStackAddressBase.MODBUS_ADDRESS_BASE_SMARTBUTTON_RELIABILITY, 1)))
                        Return

                    ' Fault ports read the smart button status flags word at the combined index,
                    ' then keep bit 1 by shifting right by 1 and masking with 1. For example,
                    ' flags 6 (binary 110) give 3, and 3 And 1 leaves 1.
                    Case port Is smartButton.SpaceTempFaultOutput OrElse port Is smartButton.DigitalInput1FaultOutput OrElse
                    port Is smartButton.DigitalInput2FaultOutput OrElse port Is smartButton.DigitalInput3FaultOutput OrElse
                    port Is smartButton.DigitalInput4FaultOutput

                        index = index Or smartButton.GetOutputNumberFromPort(port)
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(
                            ShortStackInstructionCode.PushData, $"Push {index} to specify the index for the Fault output.",
                            New ShortStackDataParameter(index)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(
                            ShortStackInstructionCode.PushDevice, "Read the smartbutton", New LiteralParameter(ShortStackAddressBase.MODBUS_ADDRESS_BASE_SMARTBUTTON_STATUS_FLAGS, 1)))

                        ' The shift count goes on the stack after the flags word so that
                        ' BitShiftRight shifts the flags by it.
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(
                                                               ShortStackInstructionCode.PushData, $"Push {1} to specify the number of bits to shift.", New ShortStackDataParameter(1)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitShiftRight, "Shift the flags to read the Fault"))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 1 to mask the bit.", New ShortStackDataParameter(1)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitwiseAnd, "Mask the bit."))
                        Return

                    ' Out-of-service ports use the same status flags address base as the fault
                    ' ports, but keep bit 3. For example, flags 8 (binary 1000) shifted right by 3
                    ' give 1, and 1 And 1 leaves 1.
                    Case port Is smartButton.SpaceTempOutOfServiceOutput OrElse port Is smartButton.DigitalInput1OutOfServiceOutput OrElse
                    port Is smartButton.DigitalInput2OutOfServiceOutput OrElse port Is smartButton.DigitalInput3OutOfServiceOutput OrElse
                    port Is smartButton.DigitalInput4OutOfServiceOutput

                        index = index Or smartButton.GetOutputNumberFromPort(port)
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(
                            ShortStackInstructionCode.PushData, $"Push {index} to specify the index of the element to read.",
                            New ShortStackDataParameter(index)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(
                                                               ShortStackInstructionCode.PushDevice, "Read the StatusFlags of the SmartButton", New LiteralParameter(ShortStackAddressBase.MODBUS_ADDRESS_BASE_SMARTBUTTON_STATUS_FLAGS, 1)))

                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(
                                                               ShortStackInstructionCode.PushData, $"Push {3} to specify the number of bits to shift.", New ShortStackDataParameter(3)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitShiftRight, "Shift the flags to read the OutOfService"))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 1 to mask the bit.", New ShortStackDataParameter(1)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitwiseAnd, "Mask the bit."))
                        Return

                    ' The Number output pushes smartButton.Index + 1 directly, not the shifted
                    ' index, and makes no device read. A button with Index 4 yields 5.
                    Case port Is smartButton.NumberOutput
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(
                            ShortStackInstructionCode.PushData, $"Push {smartButton.Index + 1} to specify the index for the Number output.",
                            New ShortStackDataParameter(smartButton.Index + 1)))
                        Return

                End Select
            End If

        End Sub


#End Region

    End Class
End Namespace
