' Emits stack-machine instructions for two BACnet blocks, a sunblind output and a smart button,
' and appends them to m_Compiler.Output. Each generator takes the compilation node, the generation
' mode and the port being compiled. In WriteValue mode it emits a write to the block's device
' element; in any other mode it emits a read of the value that the given output port stands for.
' Element addresses are built from the block's Index: either the plain index, or the index shifted
' into the upper 16 bits with a sub-element number ORed into the low bits. Single status bits are
' pulled out of a StatusFlags word by pushing a shift count, shifting right and masking with 1.
' Where a port matches no Case, nothing is emitted.
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.Bacnet

Namespace Compilation.Bacnet

    Partial Public Class BacnetCompilation

#Region " Instruction generation functions "

        ''' <summary>
        ''' Emits the instructions for one port of a BacnetSunblindOutput. In WriteValue mode the
        ''' port is one of four inputs, and the code writes a property of the element at the plain
        ''' block index. Otherwise the port is an output, and the address depends on the group:
        ''' command, feedback and runtime values use the plain index; translation status uses the
        ''' index shifted left 16; rotation status uses the same shifted value with low bit 1. Ports
        ''' are matched by reference with Select Case True, so the first Case whose Is test holds
        ''' wins.
        ''' </summary>
        Private Sub GenerateSunblindOutput(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)

            ' DirectCast throws InvalidCastException if the node's block is not a
            ' BacnetSunblindOutput, so only sunblind nodes may be routed here.
            Dim sunblindOutput As BacnetSunblindOutput = DirectCast(node.Block, BacnetSunblindOutput)
            Dim sunblindIndex = sunblindOutput.Index
            ' Address of the first status sub-element: the index sits in the upper 16 bits and the
            ' low bits are 0. For Index 3 this is 3 << 16 = 196608. The translation priority,
            ' reliability and status-flag reads use it.
            Dim AnalogValueIndex As Integer = sunblindIndex << 16
            ' Shift binds tighter than Or, so this is (Index << 16) Or 1, which gives 196609 for
            ' Index 3. The rotation priority, reliability and status-flag reads use this address,
            ' which keeps them apart from the translation ones at low bits 0.
            Dim TranslationFeedbackAVIndex = sunblindIndex << 16 Or 1

            ' Any mode other than WriteValue falls through to the read branch below.
            If generationMode = InstructionGenerationMode.WriteValue Then

                Select Case True

                    ' Function is the only input written with PopDeviceWithPriority; the other
                    ' three inputs use plain PopDevice.
                    Case port Is sunblindOutput.FunctionInput

                        ' The element index is pushed immediately before the pop instruction, and
                        ' that instruction names the property to write through its literal
                        ' parameter. Every write case repeats this two-instruction pattern with
                        ' the plain index.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & sunblindIndex & " to specify the index of the element to write.",
                                                                                   New BacnetDataParameter(sunblindIndex)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PopDeviceWithPriority, "Write the Function value.",
                                                                                   New LiteralParameter(EBacnetSunblindProperty.Function, 1)))

                    Case port Is sunblindOutput.TranslationInput

                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & sunblindIndex & " to specify the index of the element to write.",
                                                                                   New BacnetDataParameter(sunblindIndex)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PopDevice, "Write the Translation value.",
                                                                                   New LiteralParameter(EBacnetSunblindProperty.Translation, 1)))

                    Case port Is sunblindOutput.RotationInput

                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & sunblindIndex & " to specify the index of the element to write.",
                                                                                   New BacnetDataParameter(sunblindIndex)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PopDevice, "Write the Rotation value.",
                                                                                   New LiteralParameter(EBacnetSunblindProperty.Rotation, 1)))

                    ' Trigger is written to the same plain index as Translation and Rotation; only
                    ' the property literal differs.
                    Case port Is sunblindOutput.TriggerInput

                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & sunblindIndex & " to specify the index of the element to write.",
                                                                                   New BacnetDataParameter(sunblindIndex)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PopDevice, "Write the Trigger value.",
                                                                                   New LiteralParameter(EBacnetSunblindProperty.Trigger, 1)))

                End Select

            Else

                ' Read mode: each Case ends with either a device read, a mask step or a data push
                ' that yields the port's value.
                Select Case True

                    ' Reads the commanded Translation property. TranslationFeedbackOutput below
                    ' reads a separate feedback property from the same plain index.
                    Case port Is sunblindOutput.TranslationOutput


                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & sunblindIndex & " to specify the index of the element to read.",
                                                                                   New BacnetDataParameter(sunblindIndex)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the Translation command value.",
                                                                                   New LiteralParameter(EBacnetSunblindProperty.Translation, 1)))

                    Case port Is sunblindOutput.TranslationFeedbackOutput


                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & sunblindIndex & " to specify the index of the element to read.",
                                                                                   New BacnetDataParameter(sunblindIndex)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the Translation Feedback value.",
                                                                                   New LiteralParameter(EBacnetSunblindProperty.TranslationFeedback, 1)))

                    ' Translation priority and reliability are read from the sub-element at
                    ' AnalogValueIndex, not from the plain index used by the command and feedback
                    ' reads.
                    Case port Is sunblindOutput.TranslationPriorityOutput

                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & AnalogValueIndex & " to specify the index of the element to read.",
                                                                                   New BacnetDataParameter(AnalogValueIndex)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the Priority value.",
                                                                                   New LiteralParameter(EBacnetSunblindProperty.Priority, 1)))


                    Case port Is sunblindOutput.TranslationReliabilityOutput

                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & AnalogValueIndex & " to specify the index of the element to read.",
                                                                                   New BacnetDataParameter(AnalogValueIndex)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the Reliability value.",
                                                                                   New LiteralParameter(EBacnetSunblindProperty.Reliability, 1)))

                    ' Single-bit extraction. First the StatusFlags word is pushed, then the shift
                    ' count. BitShiftRight moves the OutOfService bit down to bit 0, and And with
                    ' 1 clears every other bit, which leaves 0 or 1. The shift count has to be
                    ' pushed after the flags so that it is on top of the stack when the shift
                    ' runs.
                    Case port Is sunblindOutput.TranslationOutOfServiceOutput


                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & AnalogValueIndex & " to specify the index of the element to read.",
                                                                                   New BacnetDataParameter(AnalogValueIndex)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the StatusFlags of the Sunblind Output",
                                                                                   New LiteralParameter(EBacnetSunblindProperty.StatusFlags, 1)))

                        ' The shift amount comes from EBacnetHelperShift. It appears both in the
                        ' description text and in the data parameter.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & EBacnetHelperShift.OutOfService & " to specify the number of bits to shift.",
                                                                                   New BacnetDataParameter(EBacnetHelperShift.OutOfService)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitShiftRight, "Shift the flags to read the OutOfService"))

                        ' Worked example: with flags binary 0110 and a shift of 2, the shift gives
                        ' 01 and the mask keeps 1.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 1 to mask the bit.", New BacnetDataParameter(1)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitwiseAnd, "Mask the bit."))

                    ' Same extraction as the OutOfService case, but with the Fault shift count, so
                    ' it yields the Fault bit of the same StatusFlags word.
                    Case port Is sunblindOutput.TranslationFaultOutput

                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & AnalogValueIndex & " to specify the index for the Fault output.",
                                                                                   New BacnetDataParameter(AnalogValueIndex)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the sunblind output",
                                                                                   New LiteralParameter(EBacnetSunblindProperty.StatusFlags, 1)))

                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & EBacnetHelperShift.Fault & " to specify the number of bits to shift.",
                                                                                   New BacnetDataParameter(EBacnetHelperShift.Fault)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitShiftRight, "Shift the flags to read the Fault"))

                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 1 to mask the bit.", New BacnetDataParameter(1)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitwiseAnd, "Mask the bit."))


                    ' The rotation command and feedback reads use the plain index, like their
                    ' translation counterparts.
                    Case port Is sunblindOutput.RotationOutput

                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & sunblindIndex & " to specify the index of the element to read.",
                                                                                   New BacnetDataParameter(sunblindIndex)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the Rotation command value.",
                                                                                   New LiteralParameter(EBacnetSunblindProperty.Rotation, 1)))

                    Case port Is sunblindOutput.RotationFeedbackOutput

                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & sunblindIndex & " to specify the index of the element to read.",
                                                                                   New BacnetDataParameter(sunblindIndex)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the Rotation Feedback value.",
                                                                                   New LiteralParameter(EBacnetSunblindProperty.RotationFeedback, 1)))

                    ' Rotation status ports read through TranslationFeedbackAVIndex, the
                    ' sub-element with low bit 1, so they never collide with the translation
                    ' status reads at low bits 0.
                    Case port Is sunblindOutput.RotationPriorityOutput

                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & TranslationFeedbackAVIndex & " to specify the index of the element to read.",
                                                                                   New BacnetDataParameter(TranslationFeedbackAVIndex)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the Priority value.",
                                                                                   New LiteralParameter(EBacnetSunblindProperty.Priority, 1)))


                    Case port Is sunblindOutput.RotationReliabilityOutput

                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & TranslationFeedbackAVIndex & " to specify the index of the element to read.",
                                                                                   New BacnetDataParameter(TranslationFeedbackAVIndex)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the Reliability value.",
                                                                                   New LiteralParameter(EBacnetSunblindProperty.Reliability, 1)))

                    ' Same push-flags, shift, push-1, And sequence as the translation OutOfService
                    ' case, applied to the StatusFlags of the rotation sub-element.
                    Case port Is sunblindOutput.RotationOutOfServiceOutput

                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & TranslationFeedbackAVIndex & " to specify the index of the element to read.",
                                                                                   New BacnetDataParameter(TranslationFeedbackAVIndex)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the StatusFlags of the Sunblind Output",
                                                                                   New LiteralParameter(EBacnetSunblindProperty.StatusFlags, 1)))

                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & EBacnetHelperShift.OutOfService & " to specify the number of bits to shift.",
                                                                                   New BacnetDataParameter(EBacnetHelperShift.OutOfService)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitShiftRight, "Shift the flags to read the OutOfService"))

                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 1 to mask the bit.", New BacnetDataParameter(1)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitwiseAnd, "Mask the bit."))

                    ' Fault bit of the rotation sub-element, extracted with the same
                    ' shift-and-mask sequence as the translation Fault case.
                    Case port Is sunblindOutput.RotationFaultOutput

                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & TranslationFeedbackAVIndex & " to specify the index for the Fault output.",
                                                                                   New BacnetDataParameter(TranslationFeedbackAVIndex)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the sunblind output",
                                                                                   New LiteralParameter(EBacnetSunblindProperty.StatusFlags, 1)))

                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & EBacnetHelperShift.Fault & " to specify the number of bits to shift.",
                                                                                   New BacnetDataParameter(EBacnetHelperShift.Fault)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitShiftRight, "Shift the flags to read the Fault"))

                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 1 to mask the bit.", New BacnetDataParameter(1)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitwiseAnd, "Mask the bit."))

                    ' There is no device read here: the output is the constant Index + 1, pushed
                    ' as data. The & operator binds looser than +, so the description text shows
                    ' the sum; Index 3 gives "Push 4".
                    Case port Is sunblindOutput.NumberOutput

                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & sunblindIndex + 1 & " to specify the index for the Number output.",
                                                                                   New BacnetDataParameter(sunblindIndex + 1)))

                    ' Runtime is read from the plain index, like the command and feedback values.
                    Case port Is sunblindOutput.RuntimeOutput

                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & sunblindIndex & " to specify the index of the element to read.",
                                                                                   New BacnetDataParameter(sunblindIndex)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the Runtime value.",
                                                                                   New LiteralParameter(EBacnetSunblindProperty.Runtime, 1)))


                End Select
            End If
        End Sub


        ''' <summary>
        ''' Emits the instructions for one port of a BacnetSmartButton. Every write goes through the
        ''' single WriteValue property, and the position of the input is folded into the address.
        ''' Reads are grouped by kind of output (value, reliability, fault, out-of-service). Each
        ''' group ORs the number returned by GetOutputNumberFromPort into the low bits of the
        ''' shifted block index. NumberOutput alone pushes a constant instead of reading the device.
        ''' </summary>
        Private Sub GenerateSmartButton(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)

            ' DirectCast throws InvalidCastException if the node's block is not a
            ' BacnetSmartButton.
            Dim button As BacnetSmartButton = DirectCast(node.Block, BacnetSmartButton)
            ' Puts the block index in the upper 16 bits. Each branch below ORs a sub-element
            ' number into the low bits before pushing the result. NumberOutput ignores this value.
            Dim buttonIndex = button.Index << 16

            ' Unlike the sunblind generator, write mode has no per-port Case: every input port is
            ' handled the same way.
            If generationMode = InstructionGenerationMode.WriteValue Then

                ' The low bits become the port's zero-based position in the InputPorts list of
                ' port.Block. For Index 2 and the third input this gives (2 << 16) Or 2 = 131074.
                ' If IndexOf does not find the port it returns -1, and the Or then makes the whole
                ' address -1.
                buttonIndex = buttonIndex Or port.Block.InputPorts.IndexOf(port)

                m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & buttonIndex & " to specify the index of the element to write.",
                                                                           New BacnetDataParameter(buttonIndex)))
                ' The port name appears only in the description. The property is always
                ' EBacnetSmartButtonProperty.WriteValue, so the address alone decides which input
                ' is written.
                m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PopDevice, "Write the " & port.Name & " value.",
                                                                           New LiteralParameter(EBacnetSmartButtonProperty.WriteValue, 1)))
            Else

                Select Case True

                    ' Value outputs. Setpoint, occupancy and fan speed appear only in this group,
                    ' so no reliability, fault or out-of-service reads are generated for them.
                    Case port Is button.SpaceTempOutput OrElse port Is button.SetpointOutput OrElse
                         port Is button.OccupancyOutput OrElse port Is button.FanSpeedOutput OrElse
                         port Is button.DigitalInput1Output OrElse port Is button.DigitalInput2Output OrElse
                         port Is button.DigitalInput3Output OrElse port Is button.DigitalInput4Output

                        ' buttonIndex is a local that is reset on every call, so ORing into it
                        ' here does not accumulate across ports.
                        buttonIndex = buttonIndex Or button.GetOutputNumberFromPort(port)

                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & buttonIndex & " for the index of the resource and the input.",
                                                                                   New BacnetDataParameter(buttonIndex)))
                        ' Reads the Value property of the addressed sub-element; the port name is
                        ' used only in the description.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the " & port.Name & " value.",
                                                                                   New LiteralParameter(EBacnetSmartButtonProperty.Value, 1)))

                    ' This group covers space temperature and the four digital inputs. Reliability
                    ' is read directly as a property, with no masking, from the sub-element that
                    ' GetOutputNumberFromPort selects.
                    Case port Is button.SpaceTempReliabilityOutput OrElse
                        port Is button.DigitalInput1ReliabilityOutput OrElse port Is button.DigitalInput2ReliabilityOutput OrElse
                        port Is button.DigitalInput3ReliabilityOutput OrElse port Is button.DigitalInput4ReliabilityOutput

                        buttonIndex = buttonIndex Or button.GetOutputNumberFromPort(port)

                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & buttonIndex & " to specify the index of the element to read.",
                                                                                   New BacnetDataParameter(buttonIndex)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the Reliability value.",
                                                                                   New LiteralParameter(EBacnetSmartButtonProperty.Reliability, 1)))

                    ' Fault is taken from StatusFlags with the same shift, push-1 and And sequence
                    ' as in the sunblind generator, which yields 0 or 1.
                    Case port Is button.SpaceTempFaultOutput OrElse
                         port Is button.DigitalInput1FaultOutput OrElse port Is button.DigitalInput2FaultOutput OrElse
                         port Is button.DigitalInput3FaultOutput OrElse port Is button.DigitalInput4FaultOutput

                        buttonIndex = buttonIndex Or button.GetOutputNumberFromPort(port)

                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & buttonIndex & " to specify the index for the Fault output.",
                                                                                   New BacnetDataParameter(buttonIndex)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the smartbutton",
                                                                                   New LiteralParameter(EBacnetSmartButtonProperty.StatusFlags, 1)))

                        ' The shift count must follow the StatusFlags read so that BitShiftRight
                        ' finds it on top of the flags.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & EBacnetHelperShift.Fault & " to specify the number of bits to shift.",
                                                                                   New BacnetDataParameter(EBacnetHelperShift.Fault)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitShiftRight, "Shift the flags to read the Fault"))

                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 1 to mask the bit.", New BacnetDataParameter(1)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitwiseAnd, "Mask the bit."))

                    ' Out-of-service group for the same five sources as the reliability and fault
                    ' groups. It differs from the fault case only in the shift count.
                    Case port Is button.SpaceTempOutOfServiceOutput OrElse
                         port Is button.DigitalInput1OutOfServiceOutput OrElse port Is button.DigitalInput2OutOfServiceOutput OrElse
                         port Is button.DigitalInput3OutOfServiceOutput OrElse port Is button.DigitalInput4OutOfServiceOutput

                        buttonIndex = buttonIndex Or button.GetOutputNumberFromPort(port)

                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & buttonIndex & " to specify the index of the element to read.",
                                                                                   New BacnetDataParameter(buttonIndex)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the StatusFlags of the SmartButton",
                                                                                   New LiteralParameter(EBacnetSmartButtonProperty.StatusFlags, 1)))

                        ' Uses the OutOfService shift count, so the masked result is that bit of
                        ' the StatusFlags word.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & EBacnetHelperShift.OutOfService & " to specify the number of bits to shift.",
                                                                                   New BacnetDataParameter(EBacnetHelperShift.OutOfService)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitShiftRight, "Shift the flags to read the OutOfService"))

                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 1 to mask the bit.", New BacnetDataParameter(1)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitwiseAnd, "Mask the bit."))

                    ' Pushes Index + 1, computed from the unshifted block index, so no sub-element
                    ' bits are involved; Index 2 pushes 3.
                    Case port Is button.NumberOutput

                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & button.Index + 1 & " to specify the index for the Number output.",
                                                                                   New BacnetDataParameter(button.Index + 1)))
                End Select

            End If

        End Sub

#End Region

    End Class

End Namespace
