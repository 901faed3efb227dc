' Emits the stack-machine instructions that read or write one port of a hardware input block for
' the IP target. GenerateHardwareInput gets the compiler, the node being compiled, the generation
' mode and the port. It first checks the block's resource index. It then picks a branch by
' comparing the port by reference against each port the block exposes. Write branches push the
' element index and pop to the device with a per-port literal. Read branches push the index and
' push from the device, and some add a shift and a mask to isolate one status-flag bit. Every
' instruction is appended, in emission order, to the shared output of m_Compiler.
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP.External
Imports Braretix.Gpl.Model.Definitions
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.IP
Imports Braretix.Gpl.Model.Shapes.Blocks.IP.External
Imports Braretix.Gpl.Model.Shapes.Blocks.Math

Namespace Compilation.IP
    Partial Public Class IPCompilation

        ''' <summary>
        ''' Instructions are only appended, never removed or reordered. A port that matches no Case
        ''' in the chosen mode therefore produces no code at all, and nothing here reports that.
        ''' Ports are compared with Is, so matching is by object identity, and within each Select
        ''' Case True the first matching Case wins.
        ''' </summary>
        Protected Overridable Sub GenerateHardwareInput(compiler As Braretix.Gpl.Model.Compilation.StackBased.StackBasedCodeCompiler, node As Braretix.Gpl.Model.Compilation.StackBased.CompilationNode, generationMode As Braretix.Gpl.Model.Compilation.StackBased.InstructionGenerationMode, port As Braretix.Gpl.Model.Shapes.Blocks.IPort)
            ' DirectCast throws InvalidCastException if the node holds any other block type, so
            ' only hardware input nodes may be routed here.
            Dim hardwareInput As BacnetIPHardwareInput = DirectCast(node.Block, BacnetIPHardwareInput)

            ' Returning before any instruction is emitted means a failed index check never leaves
            ' a half-written index/device pair in the output.
            If (VerifyResourceIndex(compiler, DirectCast(node.Block, ILimitedResource)) = False) Then Return

            ' Only WriteValue takes the pop-to-device branches; every other generation mode falls
            ' through to the read branches below.
            If (generationMode = InstructionGenerationMode.WriteValue) Then
                'Write data to the hardware
                Select Case (True)
                    ' Only the index is pushed in this branch. The value being stored must already
                    ' be on the stack from instructions emitted before this call.
                    Case port Is hardwareInput.ClrPulseInput

                        'push index to be written
                        Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & hardwareInput.Index & " to specify the index of the element to read.", New InstructionParameter() {New IPDataParameter(hardwareInput.Index)}))
                        ' The literal chooses what PopDevice writes for the indexed element. The
                        ' same literal 12 is used for the OutOutput read further down.
                        Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Write the ClearPulse Input", New InstructionParameter() {New LiteralParameter(12, 2)}))

                    ' Both alarm ports share one branch and the literal 113, so the emitted code
                    ' is identical whichever of the two is written.
                    Case port Is hardwareInput.AlarmValueInput, port Is hardwareInput.AlarmSetpointInput

                        'push index to be written
                        Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & hardwareInput.Index & " to specify the index of the element to read.", New InstructionParameter() {New IPDataParameter(hardwareInput.Index)}))
                        Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Write the AlarmValue/AlarmSetpoint Input", New InstructionParameter() {New LiteralParameter(113, 2)}))

                    Case port Is hardwareInput.TriggerTrendLogInput
                        ' The whole sequence is delegated to GenerateTriggerTrendLogInstructions,
                        ' which receives the trend log resource taken from the resource behind the
                        ' index property. This DirectCast throws if that resource is not a
                        ' BacnetIPObjectResource.
                        Me.GenerateTriggerTrendLogInstructions(compiler, node, port, DirectCast(hardwareInput.IndexProperty.Resource, BacnetIPObjectResource).GetTrendLogResource())

                    ' The trigger branches all follow the index-then-PopDevice pattern. Only the
                    ' literal differs: 174 here, then 186, 185 and 206 in the branches below.
                    Case port Is hardwareInput.TriggerBroadcastInput

                        'Push the index of the element to be written.
                        Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & hardwareInput.Index & " to specify the index of the element to write.", New InstructionParameter() {New IPDataParameter(hardwareInput.Index)}))

                        'Write value to be broadcasted.
                        Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Writes the hardware input value broadcast trigger", New InstructionParameter() {New LiteralParameter(174, 2)}))

                    Case port Is hardwareInput.ResetElapsedActiveTimeInput

                        'Push the index of the element to be written.
                        Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & hardwareInput.Index & " to specify the index of the element to write.", New InstructionParameter() {New IPDataParameter(hardwareInput.Index)}))

                        'Write the reset elapsed active time trigger.
                        Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Writes the hardware input reset elapsed active time trigger", New InstructionParameter() {New LiteralParameter(186, 2)}))

                    Case port Is hardwareInput.ResetChangeOfStateCountInput

                        'Push the index of the element to be written.
                        Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & hardwareInput.Index & " to specify the index of the element to write.", New InstructionParameter() {New IPDataParameter(hardwareInput.Index)}))

                        'Write the reset change of state count trigger.
                        Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Writes the hardware input reset change of state count trigger", New InstructionParameter() {New LiteralParameter(185, 2)}))

                    ' This is the last write branch. A write to any other port, including the
                    ' output ports listed in the read path, leaves the Select with nothing
                    ' emitted.
                    Case port Is hardwareInput.AlarmInhibitInput

                        'Push the index of the hardware input to be written.
                        Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & hardwareInput.Index & " to specify the index of the element to write.", New InstructionParameter() {New IPDataParameter(hardwareInput.Index)}))

                        'Write the alarm inhibit.
                        Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Writes the hardware input alarm inhibit", New InstructionParameter() {New LiteralParameter(206, 2)}))

                End Select
            Else
                'Push data from the hardware
                Select Case (True)
                    ' Read branches push the index and then PushDevice with a literal. This leaves
                    ' the read value on the stack for whatever consumes this port.
                    Case port Is hardwareInput.OutOutput

                        'Push the index of the element to be read.
                        Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & hardwareInput.Index & " to specify the index of the element to read.", New InstructionParameter() {New IPDataParameter(hardwareInput.Index)}))

                        'Read the PresentValue.
                        Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the hardware input", New InstructionParameter() {New LiteralParameter(12, 2)}))

                    ' This branch has the same shape as OutOutput and differs only in the literal,
                    ' 13.
                    Case port Is hardwareInput.OverrideOutput

                        'Push the index of the element to be read.
                        Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & hardwareInput.Index & " to specify the index of the element to read.", New InstructionParameter() {New IPDataParameter(hardwareInput.Index)}))

                        'Read the OverridePresentValue
                        Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the override output", New InstructionParameter() {New LiteralParameter(13, 2)}))

                    ' No device read is emitted here, because the pushed number itself is the
                    ' port's value. It comes from the resource's Index plus one, so an element at
                    ' index 0 yields 1 and one at index 4 yields 5. The instruction text uses the
                    ' block's Index instead, so the text and the pushed value differ only if the
                    ' two indexes differ.
                    Case port Is hardwareInput.NumberOutput

                        'The only value which is 1-based.
                        Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & (hardwareInput.Index + 1) & " to specify the index for the Number output.", New InstructionParameter() {New IPDataParameter(DirectCast(hardwareInput.IndexProperty.Resource, BacnetIPHardwareInputResource).Index + 1)}))

                    ' This branch is a plain read of the indexed element with literal 16, and no
                    ' bit extraction follows it.
                    Case port Is hardwareInput.ReliabilityOutput

                        'Push the index of the element to be read.
                        Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & hardwareInput.Index & " to specify the index of the element to read.", New InstructionParameter() {New IPDataParameter(hardwareInput.Index)}))

                        'Read the Reliability
                        Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the Reliability of the Hardware Input", New InstructionParameter() {New LiteralParameter(16, 2)}))

                    ' The three status-flag outputs share one pattern: read the flags word with
                    ' literal 14, shift right by a bit position, then AND with 1, which leaves 0
                    ' or 1.
                    Case port Is hardwareInput.OutOfServiceOutput

                        'Push the index of the element to be read.
                        Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & hardwareInput.Index & " to specify the index of the element to read.", New InstructionParameter() {New IPDataParameter(hardwareInput.Index)}))

                        'Read the Status Flags
                        Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the StatusFlags of the Hardware Input", New InstructionParameter() {New LiteralParameter(14, 2)}))

                        'Shift to OutOfService bit
                        Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & 3 & " to specify the number of bits to shift.", New InstructionParameter() {New IPDataParameter(3)}))
                        ' This shifts the flags read by the previous PushDevice right by the count
                        ' just pushed. For flags 1010 in binary, a shift of 3 leaves 1.
                        Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the OutOfService"))

                        'Mask the state of the OutOfService.
                        Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 1 to mask the bit.", New InstructionParameter() {New IPDataParameter(1)}))
                        ' Masking with 1 drops every higher bit so only the selected flag remains.
                        ' For example, 0001 AND 1 gives 1, and 0110 AND 1 gives 0.
                        Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit."))

                    ' This branch matches the OutOfService sequence except for the shift count,
                    ' which selects a lower bit.
                    Case port Is hardwareInput.FaultOutput
                        'Push the index of the element to be read.
                        Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & hardwareInput.Index & " to specify the index of the element to read.", New InstructionParameter() {New IPDataParameter(hardwareInput.Index)}))

                        'Read the Status Flags
                        Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the StatusFlags of the Hardware Input", New InstructionParameter() {New LiteralParameter(14, 2)}))

                        'Shift to the Fault bit
                        Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & 1 & " to specify the number of bits to shift.", New InstructionParameter() {New IPDataParameter(1)}))
                        ' A shift of 1 moves the next bit down into position 0. Flags 1010 shifted
                        ' by 1 give 101, and the mask then leaves 1.
                        Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the Fault"))

                        'Mask the state of the Fault.
                        Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 1 to mask the bit.", New InstructionParameter() {New IPDataParameter(1)}))
                        Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit."))

                    ' This branch has the same read, shift and mask shape as the two branches
                    ' above it.
                    Case port Is hardwareInput.InAlarmOutput
                        'Push the index of the element to be read.
                        Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & hardwareInput.Index & " to specify the index of the element to read.", New InstructionParameter() {New IPDataParameter(hardwareInput.Index)}))

                        'Read the Status Flags
                        Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the StatusFlags of the Hardware Input", New InstructionParameter() {New LiteralParameter(14, 2)}))

                        'Shift to the InAlarm bit.
                        Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & 0 & " to specify the number of bits to shift.", New InstructionParameter() {New IPDataParameter(0)}))
                        ' A shift of 0 leaves the flags unchanged but keeps this sequence the same
                        ' shape as the other flag reads. Flags 1010 masked with 1 give 0.
                        Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the InAlarm"))

                        'Mask the state of the InAlarm
                        Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 1 to mask the bit.", New InstructionParameter() {New IPDataParameter(1)}))
                        Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit."))

                    ' This is a plain read with literal 182, and no shift or mask follows, so the
                    ' full value read stays on the stack.
                    Case port Is hardwareInput.ElapsedActiveTimeOutput

                        'Push the index of the element to be read.
                        Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & hardwareInput.Index & " to specify the index of the element to read.", New InstructionParameter() {New IPDataParameter(hardwareInput.Index)}))

                        'Read the ElapsedActiveTime
                        Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the elapsed active time of the Hardware Input", New InstructionParameter() {New LiteralParameter(182, 2)}))

                    ' This is the last read branch, using literal 181. An input port reaching the
                    ' read path, or any output not listed, matches no Case and emits nothing.
                    Case port Is hardwareInput.ChangeOfStateCountOutput

                        'Push the index of the element to be read.
                        Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & hardwareInput.Index & " to specify the index of the element to read.", New InstructionParameter() {New IPDataParameter(hardwareInput.Index)}))

                        'Read the ChangeOfStateCount.
                        Me.m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the change of state count of the Hardware Input", New InstructionParameter() {New LiteralParameter(181, 2)}))

                End Select
            End If
        End Sub

    End Class

End Namespace
