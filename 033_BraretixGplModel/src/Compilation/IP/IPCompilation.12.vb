' Emits stack-machine instructions for three generic Bacnet value blocks (analog, binary and
' multi-state), one port at a time, and appends them to the shared Me.m_Compiler.Output, so the
' order of the calls here is the order the instructions run in. Each generator reads node.Block as
' its block type and then branches on generationMode. WriteValue handles input ports, and every
' other mode is treated as a read of an output port. Inside a branch, Select Case True compares
' the given port by reference with each port property of the block and emits the instructions for
' the first match. A port that matches nothing emits no instructions. Single-bit status outputs
' are built from one status-flags read followed by a shift and a mask, and trend-log triggers are
' passed to GenrateGenericTriggerTrendLogInstructions with an offset looked up by resource type.
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Shapes.Blocks.IP
Imports Braretix.Gpl.Model.Enumerations
Imports Braretix.Network.Bacnet.Enumerations

Namespace Compilation.IP
    Partial Public Class IPCompilation

#Region "Code Generation"

#Region "Instruction Generation"

#Region "Generic"

#End Region

#Region "GenericBacnetIPAnalogValue"

        ''' <summary>
        ''' Generates the instructions for one port of a GenericBacnetIPAnalogValue block. Each
        ''' matched write port produces a single pop-type instruction or a trend-log delegation, and
        ''' each matched read port produces either a single PushDevice or a five-instruction flag
        ''' extraction.
        ''' </summary>
        Protected Overridable Sub GenerateGenericAnalogValue(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
            ' The ports compared below are taken from this block, so the port argument must be one
            ' of this block's own port objects for any case to match.
            Dim instance As GenericBacnetIPAnalogValue = node.Block
            ' Only WriteValue selects the input branch. Every other InstructionGenerationMode
            ' value falls to Case Else and is handled as a read.
            Select Case generationMode
                Case InstructionGenerationMode.WriteValue
                    ' Select Case True runs the first Case whose expression is True. Is compares
                    ' references, so a different port object that looks the same still matches
                    ' nothing and emits nothing.
                    Select Case True
                        ' The main value input is the only write that uses PopDeviceWithPriority;
                        ' the other inputs use plain PopDevice. Its literal 0 is the same one that
                        ' the OutputOutput read uses below.
                        Case port Is instance.InputInput
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDeviceWithPriority, "Write the analog value",
                           New LiteralParameter(0, 2)))
                            ' Exit Select leaves only the inner Select. Visual Basic cases never
                            ' fall through, so a case without it, such as the trend-log case,
                            ' behaves the same.
                            Exit Select
                        Case port Is instance.AlarmSetpointInput
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Write the AlarmSetpoint Input",
                           New LiteralParameter(117, 2)))
                            Exit Select
                        ' The broadcast trigger literals step by one across the three generators
                        ' (171 analog, 172 binary, 173 multi-state). The alarm inhibit literals do
                        ' the same (213, 214, 215).
                        Case port Is instance.TriggerBroadcastInput
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Writes the analog value broadcast trigger",
                          New LiteralParameter(171, 2)))
                            Exit Select
                        Case port Is instance.TriggerTrendLogInput
                            ' Trend-log triggering is delegated. The offset is looked up for the
                            ' analog value resource type, and the binary and multi-state
                            ' generators pass their own resource types, so each block type gets
                            ' its own offset.
                            GenrateGenericTriggerTrendLogInstructions(node, port, BacnetIPTrendLogResource.GetResourceTrendLogOffset(GetType(BacnetIPAnalogValueResource)))
                        Case port Is instance.AlarmInhibitInput
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Writes the analog value alarm inhibit",
                          New LiteralParameter(213, 2)))
                            Exit Select
                    End Select
                ' Read branch: an input port passed in a read mode matches none of these cases and
                ' emits nothing.
                Case Else
                    Select Case True
                        Case port Is instance.OutputOutput
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the analog value",
                          New LiteralParameter(0, 2)))
                            Exit Select
                        ' OutOfService is not read on its own. The status flags at literal 1 are
                        ' pushed, and then the wanted bit is isolated. In all three generators the
                        ' flags literal is one above the value literal (0/1, 4/5, 8/9).
                        Case port Is instance.OutOfServiceOutput
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the StatusFlags of the Analog Value",
                          New LiteralParameter(1, 2)))
                            ' The shift count is the integer value of the StatusFlags member. It
                            ' is pushed after the flags, so it sits on top of them when
                            ' BitShiftRight runs. For example, with a count of 2 and flags 0b0110,
                            ' the shift gives 0b0001.
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CInt(Network.Data.Bacnet.StatusFlags.OutOfService).ToString() & " to specify the number of bits to shift.",
                          New IPDataParameter(CInt(Network.Data.Bacnet.StatusFlags.OutOfService))))
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the OutOfService"))
                            ' Masking with 1 drops every higher flag bit, so the port yields only
                            ' 0 or 1. For example, 0b0101 And 1 is 1 and 0b0100 And 1 is 0.
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 1 to mask the bit.",
                          New IPDataParameter(1)))
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit."))
                            Exit Select
                        ' The priority and update literals differ per block type (85/95 here,
                        ' 87/96 for binary, 86/97 for multi-state). A case copied between
                        ' generators needs its literal changed.
                        Case port Is instance.PriorityOutput
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the Priority value.",
                           New LiteralParameter(85, 2)))
                            Exit Select
                        ' UpdateOutput pushes literal 95, which is different from the priority
                        ' literal 85 in the case above.
                        Case port Is instance.UpdateOutput
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the Priority value.",
                           New LiteralParameter(95, 2)))
                            Exit Select
                        ' InAlarm repeats the OutOfService sequence exactly, except for the
                        ' StatusFlags member used as the shift count. The flags are read again
                        ' rather than reused from another port.
                        Case port Is instance.InAlarmOutput
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the StatusFlags of the Analog Value",
                          New LiteralParameter(1, 2)))
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CInt(Network.Data.Bacnet.StatusFlags.InAlarm).ToString() & " to specify the number of bits to shift.",
                          New IPDataParameter(CInt(Network.Data.Bacnet.StatusFlags.InAlarm))))
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the InAlarm"))
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 1 to mask the bit.",
                          New IPDataParameter(1)))
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit."))
                            Exit Select
                        ' Fault is the last case, so control leaves the Select after its mask
                        ' either way.
                        Case port Is instance.FaultOutput
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the StatusFlags of the Analog Value",
                          New LiteralParameter(1, 2)))
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CInt(Network.Data.Bacnet.StatusFlags.Fault).ToString() & " to specify the number of bits to shift.",
                          New IPDataParameter(CInt(Network.Data.Bacnet.StatusFlags.Fault))))
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the Fault"))
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 1 to mask the bit.",
                          New IPDataParameter(1)))
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit."))
                    End Select
            End Select
        End Sub

#End Region

#Region "GenericBacnetIPBinaryValue"

        ''' <summary>
        ''' Generates the instructions for one port of a GenericBacnetIPBinaryValue block. It uses
        ''' the same write/read split and reference-based port matching as the analog generator,
        ''' with binary-specific literals, plus the reset inputs and counter outputs that only this
        ''' block type has.
        ''' </summary>
        Protected Overridable Sub GenerateGenericBinaryValue(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
            ' As in the analog generator, the port must be one of this block's own port objects,
            ' or both branches emit nothing.
            Dim instance As GenericBacnetIPBinaryValue = node.Block
            Select Case generationMode
                ' Every mode other than WriteValue falls to the read branch below.
                Case InstructionGenerationMode.WriteValue
                    Select Case True
                        ' None of the binary cases use Exit Select. Visual Basic cases do not fall
                        ' through, so each case still emits only its own instructions.
                        Case port Is instance.InputInput
                            ' The main binary value is written with priority at literal 4, the
                            ' same literal that OutputOutput reads.
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDeviceWithPriority, "Write the binary value",
                           New LiteralParameter(4, 2)))
                        Case port Is instance.AlarmValueInput
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Write the binary value AlarmValue Input",
                            New LiteralParameter(116, 2)))
                        Case port Is instance.TriggerBroadcastInput
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Writes the binary value broadcast trigger",
                          New LiteralParameter(172, 2)))
                        ' The two reset triggers are plain PopDevice writes with their own
                        ' literals, 184 and 183. The counters they are named after are read from
                        ' 178 and 177 in the read branch.
                        Case port Is instance.ResetElapsedActiveTimeInput
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Writes the binary value reset elapsed active time trigger",
                          New LiteralParameter(184, 2)))
                        Case port Is instance.ResetChangeOfStateCountInput
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Writes the binary value reset change of state count trigger",
                          New LiteralParameter(183, 2)))
                        ' The trend-log offset is looked up for the binary value resource type, so
                        ' it differs from the analog and multi-state offsets.
                        Case port Is instance.TriggerTrendLogInput
                            GenrateGenericTriggerTrendLogInstructions(node, port, BacnetIPTrendLogResource.GetResourceTrendLogOffset(GetType(BacnetIPBinaryValueResource)))
                        Case port Is instance.AlarmInhibitInput
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Writes the binary value alarm inhibit",
                          New LiteralParameter(214, 2)))
                    End Select
                ' Read branch for output ports. Input ports passed in a read mode fall through
                ' every case and emit nothing.
                Case Else
                    Select Case True
                        Case port Is instance.OutputOutput
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the binary value",
                          New LiteralParameter(4, 2)))
                        ' The binary status flags are at literal 5. Each flag port pushes them,
                        ' shifts right by the flag's integer value, and masks with 1.
                        Case port Is instance.OutOfServiceOutput
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the StatusFlags of the Binary Value",
                          New LiteralParameter(5, 2)))
                            ' Pushing the count after the flags puts it on top of the stack for
                            ' BitShiftRight. Swapping these two pushes would change which operand
                            ' is shifted.
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CInt(Network.Data.Bacnet.StatusFlags.OutOfService).ToString() & " to specify the number of bits to shift.",
                          New IPDataParameter(CInt(Network.Data.Bacnet.StatusFlags.OutOfService))))
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the OutOfService"))
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 1 to mask the bit.",
                          New IPDataParameter(1)))
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit."))
                        Case port Is instance.PriorityOutput
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the Priority value.",
                           New LiteralParameter(87, 2)))
                        Case port Is instance.UpdateOutput
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the Priority value.",
                           New LiteralParameter(96, 2)))
                        ' InAlarm differs from OutOfService only in the StatusFlags member used as
                        ' the shift count.
                        Case port Is instance.InAlarmOutput
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the StatusFlags of the Binary Value",
                          New LiteralParameter(5, 2)))
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CInt(Network.Data.Bacnet.StatusFlags.InAlarm).ToString() & " to specify the number of bits to shift.",
                          New IPDataParameter(CInt(Network.Data.Bacnet.StatusFlags.InAlarm))))
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the InAlarm"))
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 1 to mask the bit.",
                          New IPDataParameter(1)))
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit."))
                        ' Fault follows the same five-instruction pattern on a fresh flags read.
                        Case port Is instance.FaultOutput
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the StatusFlags of the Binary Value",
                          New LiteralParameter(5, 2)))
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CInt(Network.Data.Bacnet.StatusFlags.Fault).ToString() & " to specify the number of bits to shift.",
                          New IPDataParameter(CInt(Network.Data.Bacnet.StatusFlags.Fault))))
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the Fault"))
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 1 to mask the bit.",
                          New IPDataParameter(1)))
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit."))
                        ' Elapsed active time and change-of-state count are pushed whole, without
                        ' the shift-and-mask step used for the flag bits.
                        Case port Is instance.ElapsedActiveTimeOutput
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the elapsed active time of the Binary Value",
                            New LiteralParameter(178, 2)))
                        Case port Is instance.ChangeOfStateCountOutput
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the change of state count of the Binary Value",
                          New LiteralParameter(177, 2)))
                    End Select
            End Select
        End Sub

#End Region

#Region "GenericBacnetIPMultiStateValue"

        ''' <summary>
        ''' Generates the instructions for one port of a GenericBacnetIPMultiStateValue block. It
        ''' has the same structure as the analog generator but fewer ports: there is no
        ''' alarm-setpoint or reset input and no counter output.
        ''' </summary>
        Protected Overridable Sub GenerateGenericMultiStateValue(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
            ' Ports are matched against this block's port objects by reference, so a port from
            ' another block emits nothing.
            Dim instance As GenericBacnetIPMultiStateValue = node.Block
            Select Case generationMode
                ' Only WriteValue reaches the input cases; all other modes are reads.
                Case InstructionGenerationMode.WriteValue
                    Select Case True
                        ' The main multi-state value is written with priority at literal 8, the
                        ' literal that OutputOutput reads back.
                        Case port Is instance.InputInput
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDeviceWithPriority, "Write the MultiState value",
                           New LiteralParameter(8, 2)))
                            Exit Select
                        Case port Is instance.TriggerBroadcastInput
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Writes the MultiState value broadcast trigger",
                          New LiteralParameter(173, 2)))
                            Exit Select
                        ' The trend-log offset is looked up for the multi-state resource type. The
                        ' missing Exit Select has no effect because cases do not fall through.
                        Case port Is instance.TriggerTrendLogInput
                            GenrateGenericTriggerTrendLogInstructions(node, port, BacnetIPTrendLogResource.GetResourceTrendLogOffset(GetType(BacnetIPMultiStateValueResource)))
                        Case port Is instance.AlarmInhibitInput
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Writes the MultiState value alarm inhibit",
                          New LiteralParameter(215, 2)))
                            Exit Select
                    End Select
                ' Read branch; an unmatched port, including any input port, emits no instructions.
                Case Else
                    Select Case True
                        Case port Is instance.OutputOutput
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the multi state value",
                          New LiteralParameter(8, 2)))
                            Exit Select
                        ' The multi-state status flags are at literal 9. The OutOfService bit is
                        ' moved to bit 0 by a shift equal to its StatusFlags value and then masked
                        ' with 1.
                        Case port Is instance.OutOfServiceOutput
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the StatusFlags of the MultiState Value",
                          New LiteralParameter(9, 2)))
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CInt(Network.Data.Bacnet.StatusFlags.OutOfService).ToString() & " to specify the number of bits to shift.",
                          New IPDataParameter(CInt(Network.Data.Bacnet.StatusFlags.OutOfService))))
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the OutOfService"))
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 1 to mask the bit.",
                          New IPDataParameter(1)))
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit."))
                            Exit Select
                        ' The multi-state priority literal is 86, which sits between the analog
                        ' (85) and binary (87) ones.
                        Case port Is instance.PriorityOutput
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the Priority value.",
                           New LiteralParameter(86, 2)))
                            Exit Select
                        ' UpdateOutput pushes literal 97, which is different from the priority
                        ' literal 86 in the case above.
                        Case port Is instance.UpdateOutput
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the Priority value.",
                           New LiteralParameter(97, 2)))
                            Exit Select
                        ' InAlarm reads the flags again and isolates its bit with its own
                        ' StatusFlags shift count.
                        Case port Is instance.InAlarmOutput
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the StatusFlags of the MultiState Value",
                          New LiteralParameter(9, 2)))
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CInt(Network.Data.Bacnet.StatusFlags.InAlarm).ToString() & " to specify the number of bits to shift.",
                          New IPDataParameter(CInt(Network.Data.Bacnet.StatusFlags.InAlarm))))
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the InAlarm"))
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 1 to mask the bit.",
                          New IPDataParameter(1)))
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit."))
                            Exit Select
                        ' Fault is the last case and uses the same flag-extraction pattern,
                        ' leaving 0 or 1 as the port value.
                        Case port Is instance.FaultOutput
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the StatusFlags of the MultiState Value",
                          New LiteralParameter(9, 2)))
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CInt(Network.Data.Bacnet.StatusFlags.Fault).ToString() & " to specify the number of bits to shift.",
                          New IPDataParameter(CInt(Network.Data.Bacnet.StatusFlags.Fault))))
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the Fault"))
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 1 to mask the bit.",
                          New IPDataParameter(1)))
                            Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit."))
                    End Select
            End Select
        End Sub

#End Region

#End Region

#End Region

    End Class

End Namespace
