' Emits stack-machine instructions for four kinds of blocks: internal variables, generic memory
' element readers, generic memory element writers and generic hardware inputs. Each method
' receives the compilation node, the generation mode and the port being compiled. It casts the
' node's block to its expected type and appends IP instructions through the shared m_Compiler
' field. Instructions go to the code section, except for persisted internal variables, whose
' restore sequence goes once into the init section. Write mode stores the value on top of the
' stack into a device element, read mode pushes a value for the requested output port, and a port
' that matches no case emits nothing.
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.IP

Namespace Compilation.IP
Partial Public Class IPCompilation

#Region "Members"
#End Region

#Region "Methods for blocks"

    ''' <summary>
    ''' Compiles an internal variable block, which lives in device element 48 at slot block.Index.
    ''' Write mode stores TOS into that slot and optionally persists it. Read on OutputOutput loads
    ''' the slot and, when persisted, honours the reset flag of the persistent value. NumberOutput
    ''' pushes block.Index + 1.
    ''' </summary>
    Protected Overridable Sub GenerateInternalVariable(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
        Dim block As InternalVariable = DirectCast(node.Block, InternalVariable)
        ' If the resource index fails verification, nothing is emitted for this block, whatever
        ' the mode or port.
        If Not VerifyResourceIndex(compiler, DirectCast(node.Block, ILimitedResource)) Then
            Return
        End If
        ' Write mode expects the value to store already on top of the stack.
        If generationMode = InstructionGenerationMode.WriteValue Then
            ' TOS is duplicated first, so one copy goes to the persistent store and the original
            ' stays for the element write below.
            If block.Persist Then
                m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Copy TOS for persisting internal variable value.", New InstructionParameter() {m_Compiler.CreateStackPointerParameter(0)}))
                m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.WritePersistentData, "Persist value of internal variable #" & block.Index & " to persistent value #" & block.PersistentValueIndex, New InstructionParameter() {New LiteralParameter(block.PersistentValueIndex, 2)}))
            End If
            ' The index is pushed above the value, and PopDevice on element 48 then writes the
            ' value to that index. Pushing the index after the value is the order this write
            ' needs.
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & block.Index & " to specify the index of the element to write.", New InstructionParameter() {New IPDataParameter(block.Index)}))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Write the internal variable value", New InstructionParameter() {New LiteralParameter(48, 2)}))
        Else
            Select Case True
                Case port Is block.OutputOutput
                    ' The Boolean compilation state is keyed by the index resource. Because of it,
                    ' the restore-from-persistent-storage sequence is added to the init section at
                    ' most once per resource, even when several reads of this variable are
                    ' compiled.
                    If block.Persist AndAlso Not m_Compiler.GetCompilationState(Of Boolean)(block.IndexProperty.Resource) Then
                        ' Read stored value
                        m_Compiler.Output.AddInitInstruction(New IPInstruction(IPInstructionCode.ReadPersistentData, "Read persistent value #" & block.PersistentValueIndex & " for the internal variable #" & block.Index, New InstructionParameter() {New LiteralParameter(block.PersistentValueIndex, 2)}))

                        ' Push index
                        m_Compiler.Output.AddInitInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & block.Index & " to specify the index of the element to write.", New InstructionParameter() {New IPDataParameter(block.Index)}))

                        ' write internal variable
                        m_Compiler.Output.AddInitInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Write the internal variable value", New InstructionParameter() {New LiteralParameter(48, 2)}))
                        ' Marking the resource here keeps later reads of the same variable from
                        ' emitting the init restore again.
                        m_Compiler.SetCompilationState(Of Boolean)(block.IndexProperty.Resource, True)
                    End If

                    ' Push index
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & block.Index & " to specify the index of the element to read.", New InstructionParameter() {New IPDataParameter(block.Index)}))

                    ' read internal variable
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the internal variable", New InstructionParameter() {New LiteralParameter(48, 2)}))

                    ' After the read, the value is on TOS. The sequence below checks the reset
                    ' flag of the persistent value and writes the current value back to persistent
                    ' storage.
                    If block.Persist Then
                        Dim pushInstruction As New IPInstruction(IPInstructionCode.Push, "Copy TOS for persisting internal variable value.", New InstructionParameter() {m_Compiler.CreateStackPointerParameter(0)})
                        Dim readReset As New IPInstruction(IPInstructionCode.ReadResetPersistentValueFlag, "Read the reset flag for persistent value #" & block.PersistentValueIndex, New InstructionParameter() {New LiteralParameter(block.PersistentValueIndex, 2)})
                        ' The branch target is pushInstruction, which is created here but emitted
                        ' last. When the flag reads zero, execution jumps past the reset steps
                        ' straight to copying TOS and persisting it.
                        Dim branch As IPInstruction = m_Compiler.CreateBranchInstruction(InstructionCode.BranchZero, "If the reset flag is not set, skip the next instructions.", pushInstruction)
                        Dim dropInstruction As New IPInstruction(IPInstructionCode.Drop, "Drop the value that is currently on TOS.", New InstructionParameter() {m_Compiler.CreateStackPointerParameter(0)})
                        Dim resetValue As New IPInstruction(IPInstructionCode.PushData, "Push 0 to reset the value", New InstructionParameter() {m_Compiler.CreateDataParameter(0)})
                        Dim push As New IPInstruction(IPInstructionCode.Push, "Copy TOS for writing the internal variable.", New InstructionParameter() {m_Compiler.CreateStackPointerParameter(0)})
                        Dim setIndex As New IPInstruction(IPInstructionCode.PushData, "Push " & block.Index & " to specify the index of the element to write.", New InstructionParameter() {New IPDataParameter(block.Index)})
                        Dim popDevice As New IPInstruction(IPInstructionCode.PopDevice, "Write value of internal variable #" & block.Index, New InstructionParameter() {New LiteralParameter(48, 2)})
                        Dim writePersistent As New IPInstruction(IPInstructionCode.WritePersistentData, "Persist value of internal variable #" & block.Index & " to persistent value #" & block.PersistentValueIndex, New InstructionParameter() {New LiteralParameter(block.PersistentValueIndex, 2)})
                        ' The emit order forms two paths. With the flag set, execution falls
                        ' through: drop the read value, push 0, copy it, push the index, and write
                        ' 0 into the variable. Both paths then reach pushInstruction and
                        ' writePersistent, so the persisted value is either the unchanged value or
                        ' 0.
                        m_Compiler.Output.AddCodeInstruction(readReset)
                        m_Compiler.Output.AddCodeInstruction(branch)
                        m_Compiler.Output.AddCodeInstruction(dropInstruction)
                        m_Compiler.Output.AddCodeInstruction(resetValue)
                        m_Compiler.Output.AddCodeInstruction(push)
                        m_Compiler.Output.AddCodeInstruction(setIndex)
                        m_Compiler.Output.AddCodeInstruction(popDevice)
                        ' Both paths join here, with the value the read leaves on TOS, either the
                        ' stored value or 0 after a reset.
                        m_Compiler.Output.AddCodeInstruction(pushInstruction)
                        m_Compiler.Output.AddCodeInstruction(writePersistent)
                    End If
                ' Only the slot after the variable's index is pushed. For example, Index 7 pushes
                ' 8.
                Case port Is block.NumberOutput
                    ' Push argument index
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & (block.Index + 1) & " to specify the index for the Number output.", New InstructionParameter() {New IPDataParameter(block.Index + 1)}))


            End Select
        End If
    End Sub
    ''' <summary>
    ''' Reads the block's configured memory element onto the stack. Only read mode emits anything,
    ''' and the port is not inspected.
    ''' </summary>
    Protected Overridable Sub GenerateGenericValueReader(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
        If generationMode <> InstructionGenerationMode.ReadValue Then
            Return
        End If

        Dim block As GenericMemoryElementReader = DirectCast(node.Block, GenericMemoryElementReader)

        ' Read hardware input
        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the " & block.Name & " output value.", New InstructionParameter() {New LiteralParameter(block.MemoryElement, 2)}))
    End Sub

    ''' <summary>
    ''' Writes a value into the block's configured memory element. Only write mode emits anything,
    ''' and the port being compiled selects the action.
    ''' </summary>
    Protected Overridable Sub GenerateGenericValueWriter(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)

        If generationMode <> InstructionGenerationMode.WriteValue Then
            Return
        End If

        Dim block As GenericMemoryElementWriter = DirectCast(node.Block, GenericMemoryElementWriter)

        If port Is block.InputInput Then
            ' When the priority input has a physical connection, the priority-aware pop is used,
            ' so the write takes a priority along with the value. Otherwise a plain PopDevice
            ' writes the value.
            If block.PriorityInput.IsConnectedPhysically Then
                m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDeviceWithPriority, "Write the " & block.Name & " input value.", New InstructionParameter() {New LiteralParameter(block.MemoryElement, 2)}))
            Else
                m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Write the " & block.Name & " input value.", New InstructionParameter() {New LiteralParameter(block.MemoryElement, 2)}))
            End If
        ElseIf port Is block.NumberInput Then
            ' When InputInput has no physical connection, no write consumes what this block's
            ' inputs placed on the stack. One Drop is emitted for that value, and a second Drop is
            ' emitted when the priority input is also connected.
            If Not block.InputInput.IsConnectedPhysically Then
                m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Drop, "Drop the unused input Number.", New InstructionParameter() {New LiteralParameter(0, 2)}))
                If block.PriorityInput.IsConnectedPhysically Then
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Drop, "Drop the unused input Number.", New InstructionParameter() {New LiteralParameter(0, 2)}))
                End If
            End If
        End If
    End Sub

    ' -- End GenericMemoryElementWriters

    Protected Overridable Sub GenerateGenericHardwareInput(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
        ' Maps each port of a generic hardware input block to a fixed device element number. Write
        ' ports pop TOS into their element. Read ports push their element's value, and the
        ' status-flag outputs also extract a single bit.
        Dim block As GenericBacnetIPHardwareInput = DirectCast(node.Block, GenericBacnetIPHardwareInput)

        ' Element 12 appears in both branches: it is written for the clear-pulse input and read
        ' for OutputOutput.
        If generationMode = InstructionGenerationMode.WriteValue Then
            ' Write clear pulses.
            Select Case True
                Case port Is block.ClrPulseInput
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Write the ClearPulse Input", New InstructionParameter() {New LiteralParameter(12, 2)}))

                ' Alarm value writes go to element 113.
                Case port Is block.AlarmValueInput, port Is block.AlarmValueInput
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Write the AlarmValue/AlarmSetpoint Input", New InstructionParameter() {New LiteralParameter(113, 2)}))

                Case port Is block.TriggerBroadcastInput
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Writes the hardware input value broadcast trigger", New InstructionParameter() {New LiteralParameter(174, 2)}))

                Case port Is block.ResetElapsedActiveTimeInput
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Writes the hardware input reset elapsed active time trigger", New InstructionParameter() {New LiteralParameter(186, 2)}))

                Case port Is block.ResetChangeOfStateCountInput
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Writes the hardware input reset change of state count trigger", New InstructionParameter() {New LiteralParameter(185, 2)}))

                Case port Is block.TriggerTrendLogInput
                    ' Trend log triggering is delegated to the shared helper, using the trend log
                    ' offset that belongs to the hardware input resource type.
                    GenrateGenericTriggerTrendLogInstructions(node, port, BacnetIPTrendLogResource.GetResourceTrendLogOffset(GetType(BacnetIPHardwareInputResource)))

                Case port Is block.AlarmInhibitInput
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Writes the hardware input alarm inhibit", New InstructionParameter() {New LiteralParameter(206, 2)}))
            End Select
        Else
            Select Case True
                ' Reads the hardware input's value from element 12.
                Case port Is block.OutputOutput
                    ' Read output
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the hardware input", New InstructionParameter() {New LiteralParameter(12, 2)}))


                Case port Is block.OverrideOutput
                    ' Read override output
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the override output", New InstructionParameter() {New LiteralParameter(13, 2)}))

                Case port Is block.ReliabilityOutput

                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the Reliability of the Hardware Input", New InstructionParameter() {New LiteralParameter(16, 2)}))

                ' The status flags come from element 14. Shifting right by 3 and masking with 1
                ' isolates the out-of-service bit. For example, flags 9 (binary 1001) shifted by 3
                ' give 1, and 1 And 1 gives 1. Flags 4 (binary 0100) shifted by 3 give 0.
                Case port Is block.OutOfServiceOutput
                    ' Read status flags
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the StatusFlags of the Hardware Input", New InstructionParameter() {New LiteralParameter(14, 2)}))

                    ' Shift right 3 bits to have the OutOfService bit on LSB
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & 3 & " to specify the number of bits to shift.", New InstructionParameter() {New IPDataParameter(3)}))
                    ' The shift amount is pushed just before, so BitShiftRight takes its count
                    ' from TOS, with the flags beneath it.
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the OutOfService", New InstructionParameter() {}))

                    ' Mask the out of service status
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 1 to mask the bit.", New InstructionParameter() {New IPDataParameter(1)}))
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit.", New InstructionParameter() {}))

                ' The same extraction with a shift of 1 isolates bit 1. For example, flags 6
                ' (binary 110) shifted by 1 give 3, and 3 And 1 gives 1.
                Case port Is block.FaultOutput
                    ' Read status flags
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the StatusFlags of the Hardware Input", New InstructionParameter() {New LiteralParameter(14, 2)}))
                    ' Shift right 1 bit to have the Fault bit on LSB
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & 1 & " to specify the number of bits to shift.", New InstructionParameter() {New IPDataParameter(1)}))
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the Fault", New InstructionParameter() {}))

                    ' Mask the fault status
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 1 to mask the bit.", New InstructionParameter() {New IPDataParameter(1)}))
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit.", New InstructionParameter() {}))

                ' With a shift of 0, the shift leaves the flags unchanged, and masking with 1
                ' keeps only bit 0. For example, flags 5 give 1.
                Case port Is block.InAlarmOutput
                    ' Read status flags
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the StatusFlags of the Hardware Input", New InstructionParameter() {New LiteralParameter(14, 2)}))
                    ' Shift right 0 bits, the InAlarm bit is already on LSB
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & 0 & " to specify the number of bits to shift.", New InstructionParameter() {New IPDataParameter(0)}))
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the InAlarm", New InstructionParameter() {}))

                    ' Mask the in alarm status
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 1 to mask the bit.", New InstructionParameter() {New IPDataParameter(1)}))
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit.", New InstructionParameter() {}))


                ' The elapsed active time and change-of-state count are read from elements 182 and
                ' 181, outside the range used by the other outputs.
                Case port Is block.ElapsedActiveTimeOutput
                    'Read elapsed active time of hardware input (not a standard object -> special range)
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the elapsed active time of the Hardware Input", New InstructionParameter() {New LiteralParameter(182, 2)}))
                Case port Is block.ChangeOfStateCountOutput
                    ' Read change of state count (not a standard object -> special range)
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the change of state count of the Hardware Input", New InstructionParameter() {New LiteralParameter(181, 2)}))

            End Select
        End If

    End Sub

#End Region

End Class
End Namespace
