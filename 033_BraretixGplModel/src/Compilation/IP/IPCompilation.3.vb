' Adds to IPCompilation the step that turns one port of a BACnet IP hardware output block into
' stack instructions on the compiler's output. In WriteValue mode, each handled input port pushes
' the block's element index and then pops to the device under a literal code chosen for that port.
' In every other mode, each handled output port pushes the index and then reads from the device;
' the status-bit ports add a shift and a mask so that a single bit remains. Ports are matched by
' reference, so each call emits instructions for the one port passed in, and an unmatched port
' emits nothing.
Imports Braretix.Gpl.Model.Apps.Documents
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Shapes.Blocks.IP

Namespace Compilation.IP
Partial Public Class IPCompilation

#Region "Compiler"

    ''' <summary>
    ''' Generate instructions for the input commands of a hardware output block
    ''' </summary>
    ''' <param name="compiler">Compiler instance</param>
    ''' <param name="node">Compilation node of the hardware output block</param>
    ''' <param name="generationMode">Compiled instructions mode</param>
    ''' <param name="port">Input port represented by this generation.</param>
    Protected Overridable Sub GenerateHardwareOutput(compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, generationMode As InstructionGenerationMode, ByVal port As Shapes.Blocks.IPort)
        ' The cast throws if the node's block is not a BacnetIPHardwareOutput, so only nodes for
        ' that block type may reach this method. Every branch below takes Index and the port
        ' objects from this one reference.
        Dim bacnetHwOutput = CType(node.Block, BacnetIPHardwareOutput)
        ' Nothing at all is emitted when the resource index check fails, so every branch below can
        ' push the block's index without checking it again.
        If VerifyResourceIndex(compiler, node.Block) Then
            ' WriteValue selects the input side, where values go to the device. Every other
            ' generation mode falls to the read side, which handles the output ports.
            If generationMode = InstructionGenerationMode.WriteValue Then
                ' Select Case True runs the first case whose condition holds. Each condition
                ' compares the port by reference with Is, so a port object that is not one of this
                ' block's own ports matches nothing and emits no instructions.
                Select Case True
                    ' This branch pushes only the index and no value, so the value written comes
                    ' from instructions emitted before this call. Only this port uses
                    ' PopDeviceWithPriority, and literal 25 is the same code the Out port reads on
                    ' the read side.
                    Case port Is bacnetHwOutput.InputInput
                        ' CommandPriority (real).
                        m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(IPInstructionCode.PushData,
                                              "Push " & bacnetHwOutput.Index & " to specify the index of the element to write.",
                                              New IPDataParameter(bacnetHwOutput.Index)))
                        ' The pop follows the index push, the same order every write branch uses.
                        ' The literal's second argument, 2, is the same in every device access in
                        ' this method.
                        m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(IPInstructionCode.PopDeviceWithPriority,
                                              "Write the Input value.",
                                              New LiteralParameter(25, 2)))
                    ' The priority port emits no instructions of its own. It only checks that the
                    ' main input is wired as well.
                    Case port Is bacnetHwOutput.PriorityInput
                        If Not bacnetHwOutput.IsInputConnected Then
                            ' The error is attached to InputInput rather than to the priority
                            ' port, so the diagnostic points at the port the user must connect.
                            ' After reporting it, the method ends without emitting anything for
                            ' this port.
                            m_Compiler.Output.AddError(node.Block, Nothing, bacnetHwOutput.InputInput, node.Block.Document, "Input port must also be connected when priority port is connected", ErrorSeverity.Error)
                        End If
                    ' The alarm setpoint and feedback ports share this case. Both emit the same
                    ' index push and a write with literal 118, so either port writes to the same
                    ' device slot.
                    Case port Is bacnetHwOutput.AlarmSetpointInput, port Is bacnetHwOutput.FeedbackInput
                        ' SetpointAlarmValue (real).
                        m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(IPInstructionCode.PushData,
                                              "Push " & bacnetHwOutput.Index & " to specify the index of the element to read.",
                                              New IPDataParameter(bacnetHwOutput.Index)))
                        ' This uses plain PopDevice, not the priority form used for the main
                        ' input.
                        m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(IPInstructionCode.PopDevice,
                                              "Write the AlarmValue Input",
                                              New LiteralParameter(118, 2)))
                    ' Trend log triggering is handed off entirely; this branch adds no instruction
                    ' itself.
                    Case port Is bacnetHwOutput.TriggerTrendLogInput
                        ' Trend log trigger (boolean).
                        Dim bacnetInputResource = CType(bacnetHwOutput.IndexProperty.Resource, BacnetIPObjectResource)
                        ' The resource behind IndexProperty must be a BacnetIPObjectResource, or
                        ' the cast throws. The trend log resource it yields is passed to the
                        ' shared helper, which emits the trigger instructions for this port.
                        GenerateTriggerTrendLogInstructions(compiler, node, port, bacnetInputResource.GetTrendLogResource)

                    ' The broadcast trigger, the elapsed time reset and the state count reset
                    ' follow the same index-then-PopDevice pattern. They differ only in their
                    ' literal codes: 175, 188 and 187.
                    Case port Is bacnetHwOutput.TriggerBroadcastInput
                        ' Write in case of an event.
                        m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(IPInstructionCode.PushData,
                                              "Push " & bacnetHwOutput.Index & " to specify the index of the element to write.",
                                              New IPDataParameter(bacnetHwOutput.Index)))
                        ' Literal 175 belongs to this port alone; no read branch below uses it.
                        m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(IPInstructionCode.PopDevice,
                                              "Writes the hardware output value broadcast trigger",
                                              New LiteralParameter(175, 2)))
                    ' This reset writes literal 188. The elapsed active time output reads a
                    ' different code, 180.
                    Case port Is bacnetHwOutput.ResetElapsedActiveTimeInput
                        ' Reset elapsed active time.
                        m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(IPInstructionCode.PushData,
                                              "Push " & bacnetHwOutput.Index & " to specify the index of the element to write.",
                                              New IPDataParameter(bacnetHwOutput.Index)))
                        ' PopDevice comes after the index push, as in every write branch.
                        m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(IPInstructionCode.PopDevice,
                                              "Writes the hardware output reset elapsed active time trigger",
                                              New LiteralParameter(188, 2)))
                    ' This reset writes literal 187. The count itself is read on the output side
                    ' with 179, not with this code.
                    Case port Is bacnetHwOutput.ResetChangeOfStateCountInput
                        ' Reset change of state count.
                        m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(IPInstructionCode.PushData,
                                              "Push " & bacnetHwOutput.Index & " to specify the index of the element to write.",
                                              New IPDataParameter(bacnetHwOutput.Index)))
                        ' The reset code differs from the read code, so changing one does not
                        ' change the other.
                        m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(IPInstructionCode.PopDevice,
                                              "Writes the hardware output reset change of state count trigger",
                                              New LiteralParameter(187, 2)))

                    ' Alarm inhibit is the last handled input. Any other input port falls out of
                    ' the Select with no instructions.
                    Case port Is bacnetHwOutput.AlarmInhibitInput
                        ' Alarm inhibit.
                        m_Compiler.Output.AddCodeInstruction(
                           New IPInstruction(IPInstructionCode.PushData,
                                             "Push " & bacnetHwOutput.Index & " to specify the index of the element to write.",
                                             New IPDataParameter(bacnetHwOutput.Index)))
                        ' Literal 207 is used by no other port in this method.
                        m_Compiler.Output.AddCodeInstruction(
                           New IPInstruction(IPInstructionCode.PopDevice,
                                             "Writes the hardware output alarm inhibit",
                                             New LiteralParameter(207, 2)))
                End Select
            Else
                ' On the read side, each handled branch leaves its result on the stack for
                ' whatever consumes this output port.
                Select Case True
                    ' The Out port reads with literal 25, the same code the InputInput branch
                    ' writes with PopDeviceWithPriority.
                    Case port Is bacnetHwOutput.OutOutput
                        ' Out (real).
                        m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(IPInstructionCode.PushData,
                                              "Push " & bacnetHwOutput.Index & " to specify the index of the element to read.",
                                              New IPDataParameter(bacnetHwOutput.Index)))
                        ' PushDevice follows the index push, the order every device read below
                        ' keeps.
                        m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(IPInstructionCode.PushDevice,
                                              "Read the Output value.",
                                              New LiteralParameter(25, 2)))
                    ' Unlike the other outputs, this branch reads nothing from the device. It
                    ' pushes one constant, the resource's index plus one, and that constant is the
                    ' port's value. For an index of 4, the emitted instruction pushes 5.
                    Case port Is bacnetHwOutput.NumberOutput
                        ' Number (number).
                        m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(IPInstructionCode.PushData,
                                              "Push " & (bacnetHwOutput.Index + 1) & " to specify the index for the Number output.",
                                              New IPDataParameter(CType(CType(bacnetHwOutput.IndexProperty.Resource, BacnetIPHardwareOutputResource), ResourceUsageInfo).Index + 1)))
                    ' OutOfService is taken as one bit of the status flags read with literal 26:
                    ' shift right by 3, then AND with 1. For flags of 10 (binary 1010), the shift
                    ' gives 1 and the mask gives 1.
                    Case port Is bacnetHwOutput.OutOfServiceOutput
                        ' OutOfService (bool).
                        m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(IPInstructionCode.PushData,
                                              "Push " & bacnetHwOutput.Index & " to specify the index of the element to read.",
                                              New IPDataParameter(bacnetHwOutput.Index)))
                        ' Three outputs read literal 26: OutOfService, Fault and InAlarm. They
                        ' differ only in the shift count pushed next.
                        m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(IPInstructionCode.PushDevice,
                                              "Read the StatusFlags of the Hardware Output",
                                              New LiteralParameter(26, 2)))
                        ' The shift count is pushed after the flags, so it is on top of the stack
                        ' when BitShiftRight runs.
                        m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(IPInstructionCode.PushData,
                                              "Push " & 3 & " to specify the number of bits to shift.",
                                              New IPDataParameter(3)))
                        ' The shift brings the wanted flag down to the lowest bit position.
                        m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(IPInstructionCode.BitShiftRight,
                                              "Shift the flags to read the OutOfService"))
                        ' The mask value 1 is pushed last, so BitwiseAnd combines it with the
                        ' shifted flags beneath it.
                        m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(IPInstructionCode.PushData,
                                              "Push 1 to mask the bit.",
                                              New IPDataParameter(1)))
                        ' Masking with 1 discards every higher flag bit and leaves 0 or 1 as the
                        ' boolean result.
                        m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(IPInstructionCode.BitwiseAnd,
                                              "Mask the bit."))
                    ' Reliability is read under literal 28 and returned as read, with no bit
                    ' extraction.
                    Case port Is bacnetHwOutput.ReliabilityOutput
                        ' Reliability (number).
                        m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(IPInstructionCode.PushData,
                                              "Push " & bacnetHwOutput.Index & " to specify the index of the element to read.",
                                              New IPDataParameter(bacnetHwOutput.Index)))
                        m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(IPInstructionCode.PushDevice,
                                              "Read the Reliability of the Hardware Output",
                                              New LiteralParameter(28, 2)))
                    ' Fault uses the same flags read with a shift of 1. For flags of 10 (binary
                    ' 1010), the shift gives 5 (binary 101) and the mask gives 1.
                    Case port Is bacnetHwOutput.FaultOutput
                        ' Fault (bool).
                        m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(IPInstructionCode.PushData,
                                              "Push " & bacnetHwOutput.Index & " to specify the index of the element to read.",
                                              New IPDataParameter(bacnetHwOutput.Index)))
                        m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(IPInstructionCode.PushDevice,
                                              "Read the StatusFlags of the Hardware Output",
                                              New LiteralParameter(26, 2)))
                        ' Only this shift count differs from the OutOfService and InAlarm
                        ' branches; the read, the mask and the instruction order are the same.
                        m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(IPInstructionCode.PushData,
                                              "Push " & 1 & " to specify the number of bits to shift.",
                                              New IPDataParameter(1)))
                        m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(IPInstructionCode.BitShiftRight,
                                              "Shift the flags to read the Fault"))
                        ' The same mask step as the other status-bit branches reduces the shifted
                        ' flags to a single bit.
                        m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(IPInstructionCode.PushData,
                                              "Push 1 to mask the bit.",
                                              New IPDataParameter(1)))
                        m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(IPInstructionCode.BitwiseAnd,
                                              "Mask the bit."))
                    ' The priority output reads literal 88 from the device, whether or not the
                    ' priority input is connected.
                    Case port Is bacnetHwOutput.PriorityOutput
                        ' PriorityLevel (number).
                        m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(IPInstructionCode.PushData,
                                              "Push " & bacnetHwOutput.Index & " to specify the index of the element to read.",
                                              New IPDataParameter(bacnetHwOutput.Index)))
                        m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(IPInstructionCode.PushDevice,
                                              "Read the Priority value.",
                                              New LiteralParameter(88, 2)))
                    ' The override switch is read with literal 111 and returned as a number, with
                    ' no masking.
                    Case port Is bacnetHwOutput.OverrideSwitchOutput
                        ' Override switch (number).
                        m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(IPInstructionCode.PushData,
                                              "Push " & bacnetHwOutput.Index & " to specify the index of the element to read.",
                                              New IPDataParameter(bacnetHwOutput.Index)))
                        m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(IPInstructionCode.PushDevice,
                                              "Read the override switch",
                                              New LiteralParameter(111, 2)))
                    ' The override potentiometer uses literal 110, which is next to the switch's
                    ' 111 but is a separate read.
                    Case port Is bacnetHwOutput.OverridePotentiometerOutput
                        ' Override potentiometer (real).
                        m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(IPInstructionCode.PushData,
                                              "Push " & bacnetHwOutput.Index & " to specify the index of the element to read.",
                                              New IPDataParameter(bacnetHwOutput.Index)))
                        m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(IPInstructionCode.PushDevice,
                                              "Read the override potentiometer",
                                              New LiteralParameter(110, 2)))

                    ' The effective value is read with literal 112. This is a different device
                    ' code from the Out port's 25.
                    Case port Is bacnetHwOutput.EffectiveOutput
                        ' EffectiveValue (real).
                        m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(IPInstructionCode.PushData,
                                              "Push " & bacnetHwOutput.Index & " to specify the index of the element to read.",
                                              New IPDataParameter(bacnetHwOutput.Index)))
                        m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(IPInstructionCode.PushDevice,
                                              "Read the effective output value",
                                              New LiteralParameter(112, 2)))
                    ' InAlarm takes bit 0. A shift of 0 leaves the flags unchanged, so the mask
                    ' alone picks the lowest bit. For flags of 10 (binary 1010), the result is 0.
                    Case port Is bacnetHwOutput.InAlarmOutput
                        ' InAlarm (bool).
                        m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(IPInstructionCode.PushData,
                                              "Push " & bacnetHwOutput.Index & " to specify the index of the element to read.",
                                              New IPDataParameter(bacnetHwOutput.Index)))
                        m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(IPInstructionCode.PushDevice,
                                              "Read the StatusFlags of the Hardware Output",
                                              New LiteralParameter(26, 2)))
                        ' The zero-count shift is still emitted, so this branch produces the same
                        ' six-instruction sequence as the OutOfService and Fault branches.
                        m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(IPInstructionCode.PushData,
                                              "Push " & 0 & " to specify the number of bits to shift.",
                                              New IPDataParameter(0)))
                        m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(IPInstructionCode.BitShiftRight,
                                              "Shift the flags to read the InAlarm"))
                        m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(IPInstructionCode.PushData,
                                              "Push 1 to mask the bit.",
                                              New IPDataParameter(1)))
                        m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(IPInstructionCode.BitwiseAnd,
                                              "Mask the bit."))
                    ' The elapsed active time is read with literal 180. The
                    ' ResetElapsedActiveTimeInput branch resets it by writing 188.
                    Case port Is bacnetHwOutput.ElapsedActiveTimeOutput
                        ' Elapsed active time.
                        m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(IPInstructionCode.PushData,
                                              "Push " & bacnetHwOutput.Index & " to specify the index of the element to read.",
                                              New IPDataParameter(bacnetHwOutput.Index)))
                        ' The value is returned as read, with no shift or mask.
                        m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(IPInstructionCode.PushDevice,
                                              "Read the elapsed active time of the Hardware Output",
                                              New LiteralParameter(180, 2)))
                    ' The change of state count is read with literal 179 and reset on the input
                    ' side with 187. This is the last handled output.
                    Case port Is bacnetHwOutput.ChangeOfStateCountOutput
                        ' Change of state count.
                        m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(IPInstructionCode.PushData,
                                              "Push " & bacnetHwOutput.Index & " to specify the index of the element to read.",
                                              New IPDataParameter(bacnetHwOutput.Index)))
                        ' Any output port not matched above, including a port from another block,
                        ' falls out of the Select and leaves the compiler output unchanged.
                        m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(IPInstructionCode.PushDevice,
                                              "Read the change of state count of the Hardware Output",
                                              New LiteralParameter(179, 2)))
                End Select
            End If
        End If
    End Sub

#End Region

End Class
End Namespace
