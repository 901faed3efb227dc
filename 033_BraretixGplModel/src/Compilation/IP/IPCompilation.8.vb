' Emits stack-machine instructions for analog and binary value blocks, one block port per call.
' Each generator first checks the block's resource index. It then branches on the generation mode:
' write mode handles input ports, and every other mode handles output ports. Almost every case
' pushes the block index and then a device push or pop whose literal picks the element, and
' status-flag outputs add a shift-and-mask. All instructions are appended to the shared
' m_Compiler.Output, so code from successive calls lands in call order, and trend-log triggers are
' handed to GenerateTriggerTrendLogInstructions.
Imports Braretix.Gpl.IP
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.IP
Imports DC.Shared.Utils.Extensions

Namespace Compilation.IP
Partial Public Class IPCompilation

#Region "Sequence per block type"

#End Region

#Region "IBacnetAnalogValue"

    ''' <summary>
    ''' Called once per port and mode for an analog value node. A call produces at most one port's
    ''' instruction sequence, and a port not listed below produces nothing.
    ''' </summary>
    Protected Overridable Sub GenerateAnalogValue(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)

        ' The direct cast throws if the node's block is not a BacnetIPAnalogValue, so callers must
        ' route only analog value nodes here. The same block is cast again to ILimitedResource for
        ' the index check.
        Dim block As BacnetIPAnalogValue = CType(node.Block, BacnetIPAnalogValue)

        ' The check receives the passed compiler, while the instructions below are written to
        ' m_Compiler.Output. When it returns False, no instruction or warning is produced for any
        ' port.
        If Not VerifyResourceIndex(compiler, CType(node.Block, ILimitedResource)) Then
               Return
        End If
        ' Only WriteValue selects the input ports; any other mode value falls through to the
        ' output branch.
        If (generationMode = InstructionGenerationMode.WriteValue) Then
            ' Select Case True tests each Case in order and runs only the first one whose port is
            ' the same object reference as the given port.
            Select Case True

                ' The main input is the only write that uses the priority-aware pop. It uses
                ' literal 0, the same literal the Out output reads.
                Case port Is block.InputInput

                    ' The index is pushed immediately before the device instruction, so it is on
                    ' top of the stack when that instruction runs.
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                                                       "Push " & block.Index & " to specify the index of the element to write.",
                                                                       New IPDataParameter(block.Index)))

                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDeviceWithPriority,
                                "Write the analog value",
                                New LiteralParameter(0, 2)))

                ' The priority port generates no code of its own. It only raises a warning when
                ' the main input is unconnected, and compilation goes on.
                Case port Is block.PriorityInput
                    If Not block.IsInputConnected Then
                        ' The warning is attached to the block, the priority port and the block's
                        ' document, so it can be shown at that port.
                        m_Compiler.Output.AddError(node.Block, Nothing, CType(block.PriorityInput, IPort), node.Block.Document, "Input port must also be connected when priority port is connected", ErrorSeverity.Warning)
                    End If

                ' Each remaining write follows the same two steps: push the index, then a plain
                ' PopDevice. Only the literal and the description differ: 117 here, 171 for
                ' broadcast and 213 for alarm inhibit.
                Case port Is block.AlarmSetpointInput
                    ' The description text says "read" although a pop follows; only the emitted
                    ' code decides what runs.
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                                                       "Push " & block.Index & " to specify the index of the element to read.",
                                                                       New IPDataParameter(block.Index)))
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice,
                                "Write the AlarmSetpoint Input",
                                New LiteralParameter(117, 2)))

                ' Trend-log triggering is delegated. CType throws if the index property's resource
                ' is not a BacnetIPObjectResource.
                Case port Is block.TriggerTrendLogInput
                    GenerateTriggerTrendLogInstructions(compiler, node, port, CType(block.IndexProperty.Resource, BacnetIPObjectResource).GetTrendLogResource)

                ' Broadcast trigger writes go through the same index-then-PopDevice pattern as the
                ' alarm setpoint.
                Case port Is block.TriggerBroadcastInput
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                                                       "Push " & block.Index & " to specify the index of the element to write.",
                                                                       New IPDataParameter(block.Index)))
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice,
                                "Writes the analog value broadcast trigger",
                                New LiteralParameter(171, 2)))

                ' Alarm inhibit writes use the same pattern with literal 213.
                Case port Is block.AlarmInhibitInput
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(
                                              IPInstructionCode.PushData,
                                              "Push " & block.Index & " to specify the index of the element to write.",
                                              New IPDataParameter(block.Index)))
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice,
                                "Writes the analog value alarm inhibit",
                                New LiteralParameter(213, 2)))
            End Select

        Else

            ' Output branch: each case leaves the requested output value on the stack through
            ' PushDevice, or through a pushed constant for Number.
            Select Case True
                ' Reading the Out value mirrors the main input write: same literal 0, but
                ' PushDevice instead of PopDeviceWithPriority.
                Case port Is block.OutOutput

                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(
                        IPInstructionCode.PushData,
                        "Push " & block.Index & " to specify the index of the element to read.",
                        New IPDataParameter(block.Index)))

                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(
                    IPInstructionCode.PushDevice,
                    "Read the analog value",
                    New LiteralParameter(0, 2)))


                ' Number output reads no device at all. It pushes the constant Index + 1.
                Case port Is block.NumberOutput
                    ' Because + binds tighter than &, the text and the parameter both hold the
                    ' sum. For Index 4 this pushes 5 and the text reads "Push 5", not "41".
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(
                                   IPInstructionCode.PushData,
                                   "Push " & block.Index + 1 & " to specify the index for the Number output.",
                                   New IPDataParameter(block.Index + 1)))

                ' Out of service is taken from the status flags (literal 1) as bit 3: push flags,
                ' shift right by 3, then AND with 1.
                Case port Is block.OutOfServiceOutput
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                                                     "Push " & block.Index & " to specify the index of the element to read.",
                                                                     New IPDataParameter(block.Index)))

                    ' After this PushDevice the flags word sits on the stack, ready for the shift
                    ' count pushed next.
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(
                        IPInstructionCode.PushDevice,
                        "Read the StatusFlags of the Analog Value",
                        New LiteralParameter(1, 2)))

                    ' With flags 9 (binary 1001), shifting right by 3 gives 1, and 1 AND 1 gives
                    ' 1. With flags 7 (0111), the shift gives 0 and the mask gives 0.
                    Dim shiftCount = 3
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(
                     IPInstructionCode.PushData,
                   "Push " & shiftCount & " to specify the number of bits to shift.",
                   New IPDataParameter(shiftCount)))

                    ' The shift consumes the count and the flags pushed before it and leaves the
                    ' shifted value for the mask.
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(
                        IPInstructionCode.BitShiftRight,
                        "Shift the flags to read the OutOfService"))

                    ' Masking with 1 keeps only the lowest bit, so the output is always 0 or 1.
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                                              "Push 1 to mask the bit.",
                                                              New IPDataParameter(1)))

                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(
                        IPInstructionCode.BitwiseAnd,
                        "Mask the bit."))

                ' The priority output is a single index-then-PushDevice read with literal 85.
                Case port Is block.PriorityOutput
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                                                     "Push " & block.Index & " to specify the index of the element to read.",
                                                                     New IPDataParameter(block.Index)))

                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(
                        IPInstructionCode.PushDevice,
                      "Read the Priority value.",
                        New LiteralParameter(85, 2)))
                ' The update output uses literal 95. Its description repeats the priority wording,
                ' but only the literal chooses the element.
                Case port Is block.UpdateOutput
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                                                     "Push " & block.Index & " to specify the index of the element to read.",
                                                                     New IPDataParameter(block.Index)))

                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(
                        IPInstructionCode.PushDevice,
                      "Read the Priority value.",
                        New LiteralParameter(95, 2)))
                ' In alarm uses the same flags word (literal 1) and the same sequence as out of
                ' service, but with a shift of 0, so bit 0 is kept.
                Case port Is block.InAlarmOutput
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                                                        "Push " & block.Index & " to specify the index of the element to read.",
                                                                        New IPDataParameter(block.Index)))

                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(
                                            IPInstructionCode.PushDevice,
                                          "Read the StatusFlags of the Analog Value",
                                            New LiteralParameter(1, 2)))

                    ' The shift by 0 leaves the flags unchanged, so the mask alone decides the
                    ' result. With flags 9 the output is 1, and with flags 8 (1000) it is 0.
                    Dim shiftCount = 0
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(
                       IPInstructionCode.PushData,
                     "Push " & shiftCount & " to specify the number of bits to shift.",
                     New IPDataParameter(shiftCount)))

                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(
                                            IPInstructionCode.BitShiftRight,
                                            "Shift the flags to read the InAlarm"))

                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                                             "Push 1 to mask the bit.",
                                                             New IPDataParameter(1)))

                    ' This ends the in-alarm sequence with a 0-or-1 value on the stack, as for out
                    ' of service.
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(
                                        IPInstructionCode.BitwiseAnd,
                                        "Mask the bit."))

            End Select

        End If

    End Sub

#End Region

#Region "IBacnetBinaryValue"

    ''' <summary>
    ''' Binary counterpart of GenerateAnalogValue with the same structure and literals of its own.
    ''' It also handles extra reset inputs and counter outputs.
    ''' </summary>
    Protected Overridable Sub GenerateBinaryValue(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)

        ' The direct cast throws unless the node's block is a BacnetIPBinaryValue.
        Dim block As BacnetIPBinaryValue = CType(node.Block, BacnetIPBinaryValue)

        ' When the index check fails, the whole method produces no output for this port.
        If Not VerifyResourceIndex(compiler, CType(node.Block, ILimitedResource)) Then
            Return
        End If

        ' As for the analog block, only WriteValue reaches the input ports; every other mode goes
        ' to the output cases.
        If (generationMode = InstructionGenerationMode.WriteValue) Then
            Select Case True

                ' The main binary input uses PopDeviceWithPriority with literal 4, the same
                ' literal the Out output reads.
                Case port Is block.InputInput
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                                   "Push " & block.Index & " to specify the index of the element to write.",
                                                  New IPDataParameter(block.Index)))


                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDeviceWithPriority,
                        "Write the binary value",
                        New LiteralParameter(4, 2)))

                ' As in the analog block, the priority port only warns when the main input is
                ' unconnected, and produces no instructions.
                Case port Is block.PriorityInput
                    If Not block.IsInputConnected Then
                        m_Compiler.Output.AddError(node.Block, Nothing, CType(block.PriorityInput, IPort), node.Block.Document, "Input port must also be connected when priority port is connected", ErrorSeverity.Warning)
                    End If

                ' Alarm value, broadcast, the two resets and alarm inhibit all use plain PopDevice
                ' after the index push. Their literals are 116, 172, 184, 183 and 214.
                Case port Is block.AlarmValueInput
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                              "Push " & block.Index & " to specify the index of the element to read.",
                                             New IPDataParameter(block.Index)))

                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice,
                                "Write the AlarmValue Input",
                               New LiteralParameter(116, 2)))

                ' Delegated exactly as for the analog block. The resource cast throws if the
                ' resource has a different type.
                Case port Is block.TriggerTrendLogInput
                    GenerateTriggerTrendLogInstructions(compiler, node, port, CType(block.IndexProperty.Resource, BacnetIPObjectResource).GetTrendLogResource)

                Case port Is block.TriggerBroadcastInput
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(
                                              IPInstructionCode.PushData,
                                              "Push " & block.Index & " to specify the index of the element to write.",
                                              New IPDataParameter(block.Index)))
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice,
                                "Writes the binary value broadcast trigger",
                                New LiteralParameter(172, 2)))

                ' Reset of elapsed active time is written with literal 184. Its read counterpart,
                ' ElapsedActiveTimeOutput, uses 178.
                Case port Is block.ResetElapsedActiveTimeInput
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(
                                              IPInstructionCode.PushData,
                                              "Push " & block.Index & " to specify the index of the element to write.",
                                              New IPDataParameter(block.Index)))
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice,
                                "Writes the binary value reset elapsed active time trigger",
                                New LiteralParameter(184, 2)))

                ' Reset of the change-of-state count is written with literal 183. Its read
                ' counterpart uses 177.
                Case port Is block.ResetChangeOfStateCountInput
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(
                                              IPInstructionCode.PushData,
                                              "Push " & block.Index & " to specify the index of the element to write.",
                                              New IPDataParameter(block.Index)))
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice,
                                "Writes the binary value reset change of state count trigger",
                                New LiteralParameter(183, 2)))

                Case port Is block.AlarmInhibitInput
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(
                                              IPInstructionCode.PushData,
                                              "Push " & block.Index & " to specify the index of the element to write.",
                                              New IPDataParameter(block.Index)))
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice,
                                "Writes the binary value alarm inhibit",
                                New LiteralParameter(214, 2)))
            End Select

        Else

            ' Binary outputs: the same read patterns as the analog block, plus two counter reads
            ' at the end.
            Select Case True
                ' Reads literal 4, matching the main input's write.
                Case port Is block.OutOutput
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(
                        IPInstructionCode.PushData,
                        "Push " & block.Index & " to specify the index of the element to read.",
                        New IPDataParameter(block.Index)))
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(
                        IPInstructionCode.PushDevice,
                        "Read the binary value",
                        New LiteralParameter(4, 2)))


                ' Number pushes the constant Index + 1 and performs no device read. For Index 0
                ' the pushed value is 1.
                Case port Is block.NumberOutput
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(
                                   IPInstructionCode.PushData,
                                   "Push " & block.Index + 1 & " to specify the index for the Number output.",
                                   New IPDataParameter(block.Index + 1)))

                ' Out of service is bit 3 of the binary status flags. Those flags come from
                ' literal 5 here, where the analog block uses 1.
                Case port Is block.OutOfServiceOutput
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                                                    "Push " & block.Index & " to specify the index of the element to read.",
                                                                    New IPDataParameter(block.Index)))

                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(
                        IPInstructionCode.PushDevice,
                        "Read the StatusFlags of the Binary Value",
                        New LiteralParameter(5, 2)))

                    ' The shift of 3 followed by AND 1 isolates bit 3. For example, flags 12
                    ' (1100) >> 3 gives 1, and the mask leaves 1.
                    Dim shiftCount = 3
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(
                     IPInstructionCode.PushData,
                   "Push " & shiftCount & " to specify the number of bits to shift.",
                   New IPDataParameter(shiftCount)))

                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(
                        IPInstructionCode.BitShiftRight,
                        "Shift the flags to read the OutOfService"))

                    ' The mask is what reduces the shifted flags to a single 0-or-1 value.
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                                              "Push 1 to mask the bit.",
                                                              New IPDataParameter(1)))

                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(
                        IPInstructionCode.BitwiseAnd,
                        "Mask the bit."))
                ' The priority output reads literal 87; the analog version uses 85.
                Case port Is block.PriorityOutput
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                                                     "Push " & block.Index & " to specify the index of the element to read.",
                                                                     New IPDataParameter(block.Index)))

                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(
                        IPInstructionCode.PushDevice,
                      "Read the Priority value.",
                        New LiteralParameter(87, 2)))
                ' The update output reads literal 96; the analog version uses 95.
                Case port Is block.UpdateOutput
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                                                     "Push " & block.Index & " to specify the index of the element to read.",
                                                                     New IPDataParameter(block.Index)))

                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(
                        IPInstructionCode.PushDevice,
                      "Read the Priority value.",
                        New LiteralParameter(96, 2)))
                ' In alarm is bit 0 of the binary flags (literal 5): shift by 0, then AND 1.
                Case port Is block.InAlarmOutput
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                                                        "Push " & block.Index & " to specify the index of the element to read.",
                                                                        New IPDataParameter(block.Index)))

                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(
                                            IPInstructionCode.PushDevice,
                                          "Read the StatusFlags of the Binary Value",
                                            New LiteralParameter(5, 2)))

                    ' Shifting by 0 keeps the flags word whole. With flags 12 (1100), the AND 1
                    ' gives 0.
                    Dim shiftCount = 0
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(
                       IPInstructionCode.PushData,
                     "Push " & shiftCount & " to specify the number of bits to shift.",
                     New IPDataParameter(shiftCount)))

                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(
                                            IPInstructionCode.BitShiftRight,
                                            "Shift the flags to read the InAlarm"))

                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                                             "Push 1 to mask the bit.",
                                                             New IPDataParameter(1)))

                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(
                                        IPInstructionCode.BitwiseAnd,
                                        "Mask the bit."))
                ' A plain index-then-PushDevice read with literal 178. No shifting or masking is
                ' applied, so the stored value is output as is.
                Case port Is block.ElapsedActiveTimeOutput
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                                           "Push " & block.Index & " to specify the index of the element to read.",
                                                           New IPDataParameter(block.Index)))

                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(
                        IPInstructionCode.PushDevice,
                      "Read the elapsed active time of the Binary Value",
                        New LiteralParameter(178, 2)))

                ' A plain index-then-PushDevice read with literal 177. The matching reset input
                ' writes literal 183.
                Case port Is block.ChangeOfStateCountOutput
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                                      "Push " & block.Index & " to specify the index of the element to read.",
                                                      New IPDataParameter(block.Index)))

                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(
                        IPInstructionCode.PushDevice,
                      "Read the change of state count of the Binary Value",
                        New LiteralParameter(177, 2)))

            End Select

        End If

    End Sub

#End Region

End Class
End Namespace
