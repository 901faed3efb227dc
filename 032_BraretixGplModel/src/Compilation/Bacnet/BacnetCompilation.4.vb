' Emits stack-machine instructions for BACnet timer, schedule and calendar blocks and for the
' advanced-math and psychrometric function blocks, as part of the partial BacnetCompilation class.
' Each Generate routine receives the compilation node, a generation mode and the port being
' compiled, and appends BacnetInstruction objects through m_Compiler.Output. Most of these go to
' the code section, but persisted timers also add instructions to the init section. Object-based
' blocks address their element by pushing block.Index before a device read or write, while the
' function blocks emit one parameterless opcode. Timers also keep a per-resource flag in
' m_Compiler's compilation state, so the persistent-value restore is added to the init section
' only once per resource.
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.Bacnet

Namespace Compilation.Bacnet
    Partial Public Class BacnetCompilation

        ''' <summary>
        ''' Write mode handles the timer's inputs (InitValue, Reset, Input) and every other mode
        ''' handles its outputs (Output, Number). A port that matches no case emits nothing.
        ''' </summary>
        Private Sub GenerateTimer(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)

            ' Implicit conversion from node.Block; a block that is not a BacnetTimer throws an
            ' InvalidCastException here.
            Dim block As BacnetTimer = node.Block

            If generationMode = InstructionGenerationMode.WriteValue Then

                ' Select Case True with Is comparisons picks the first case whose port is the very
                ' same object as the one being compiled, so matching is by reference and not by
                ' name.
                Select Case True

                    ' Emits no instruction of its own; the only timer write for these inputs is
                    ' the SetTimerValue in the Reset case, so an InitValue without a physically
                    ' connected Reset is reported as a critical error instead of being compiled.
                    Case port Is block.InitValueInput

                        If Not block.ResetInput.IsConnectedPhysically() Then
                            m_Compiler.Output.AddError(node.Block, Nothing, block.ResetInput, node.Block.Document, "When ""InitValue"" is connected, ""Reset"" must be connected too.", ErrorSeverity.Critical)
                        End If

                    Case port Is block.ResetInput

                        ' The index is pushed last, on top of whatever the Reset and InitValue
                        ' connections left on the stack. This matches the init sequence below,
                        ' where SetTimerValue is preceded by the reset flag, then the value, then
                        ' the index.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, String.Concat("Push ", block.Index, " to specify the index of the timer to set."), New BacnetDataParameter(block.Index)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.SetTimerValue, String.Concat("Set value of timer #", block.Index)))

                    Case port Is block.InputInput

                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, String.Concat("Push ", block.Index, " to specify the index of the element to enable."), New BacnetDataParameter(block.Index)))
                        ' Unlike SetTimerValue, this is a generic PopDevice whose target is chosen
                        ' by the literal operand; the same index is pushed first so the device
                        ' write addresses this timer.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PopDevice, String.Concat("Enable value of timer #", block.Index), New LiteralParameter(56, 1)))

                End Select

            Else

                ' Only the Output and Number ports are handled here; an input port reaching this
                ' branch emits nothing.
                Select Case True

                    Case port Is block.OutputOutput

                        ' For a persisted timer, the timer is seeded once from stored data before
                        ' any cyclic code runs.
                        If block.Persist Then
                            ' If the resource is not yet initialized, read the persistent value at the beginning.
                            If Not m_Compiler.GetCompilationState(Of Boolean)(block.IndexProperty.Resource) Then
                                ' Init sequence is push 1 as the reset input, read persistent
                                ' value #PersistentValueIndex, push the timer index, then
                                ' SetTimerValue. That is the same operand order the reset path
                                ' uses below with 0 instead of the stored value.
                                m_Compiler.Output.AddInitInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 1 for the ResetInput (must be 1 to write).", New BacnetDataParameter(1)))
                                m_Compiler.Output.AddInitInstruction(New BacnetInstruction(BacnetInstructionCode.ReadPersistentData, String.Concat("Read persistent value #", block.PersistentValueIndex, " for the timer #", block.Index), New LiteralParameter(block.PersistentValueIndex, 1)))
                                m_Compiler.Output.AddInitInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, String.Concat("Push ", block.Index, " to specify the index of the element to write."), New BacnetDataParameter(block.Index)))
                                m_Compiler.Output.AddInitInstruction(New BacnetInstruction(BacnetInstructionCode.SetTimerValue, String.Concat("Write value of timer #", block.Index)))
                                ' Marks the resource as initialized only after all four init
                                ' instructions have been queued.
                                m_Compiler.SetCompilationState(Of Boolean)(block.IndexProperty.Resource, True)
                            End If
                        End If

                        ' first of all, push the value we are going to read as it will also be the output of this block.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, String.Concat("Push ", block.Index, " to specify the index of the element to read."), New BacnetDataParameter(block.Index)))
                        ' After this read the timer's current value is on the stack and is what
                        ' the block outputs.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, String.Concat("Read value of timer #", block.Index), New LiteralParameter(46, 1)))

                        ' Instructions are built first and added in order afterwards, because
                        ' branchZero must reference copyTos as its target before copyTos is placed
                        ' in the output.
                        If block.Persist Then

                            Dim copyTos As New BacnetInstruction(BacnetInstructionCode.Push, "Copy TOS for persisting timer value.", m_Compiler.CreateStackPointerParameter(0))
                            Dim readResetFlag As BacnetInstruction = New BacnetInstruction(BacnetInstructionCode.ReadResetPersistentValueFlag, String.Concat("Read the reset flag for persistent value #", block.PersistentValueIndex), New LiteralParameter(block.PersistentValueIndex, 1))
                            ' The branch targets copyTos, so with a zero reset flag control jumps
                            ' over the reset block and straight to duplicating the value just read
                            ' from the timer.
                            Dim branchZero As BacnetInstruction = m_Compiler.CreateBranchInstruction(InstructionCode.BranchZero, "If the reset flag is not set, skip the next instructions.", copyTos)
                            Dim dropInstruction As BacnetInstruction = New BacnetInstruction(BacnetInstructionCode.Drop, "Drop the value that is currently on TOS.", m_Compiler.CreateStackPointerParameter(0))

                            Dim pushInitInput As BacnetInstruction = New BacnetInstruction(BacnetInstructionCode.PushData, "Push 1 for the Reset input of the timer.", m_Compiler.CreateDataParameter(1))
                            Dim pushInitValue As BacnetInstruction = New BacnetInstruction(BacnetInstructionCode.PushData, "Push 0 for the initial value of the timer.", m_Compiler.CreateDataParameter(0))
                            Dim pushIndex2 As BacnetInstruction = New BacnetInstruction(BacnetInstructionCode.PushData, String.Concat("Push ", block.Index, " to specify the index of the element to write."), New BacnetDataParameter(block.Index))
                            Dim [set] As BacnetInstruction = New BacnetInstruction(BacnetInstructionCode.SetTimerValue, String.Concat("Set value of timer #", block.Index))

                            Dim pushValue As BacnetInstruction = New BacnetInstruction(BacnetInstructionCode.PushData, "Push 0 for the value to perist.", m_Compiler.CreateDataParameter(0))
                            Dim write As BacnetInstruction = New BacnetInstruction(BacnetInstructionCode.WritePersistentData, String.Concat("Persist value of timer #", block.Index, " to persistent value #", block.PersistentValueIndex), New LiteralParameter(block.PersistentValueIndex, 1))

                            ' Trace with reset flag 0: stack holds timer value v, the flag is read
                            ' and branchZero jumps to copyTos, v is duplicated and one copy is
                            ' written to the persistent slot, leaving v as the output.
                            m_Compiler.Output.AddCodeInstruction(readResetFlag)
                            m_Compiler.Output.AddCodeInstruction(branchZero)
                            ' Trace with reset flag set: v is dropped, the timer is reset by
                            ' pushing 1, 0 and the index before SetTimerValue, and then 0 is
                            ' pushed so it becomes both the persisted value and the block output.
                            m_Compiler.Output.AddCodeInstruction(dropInstruction)
                            m_Compiler.Output.AddCodeInstruction(pushInitInput)
                            m_Compiler.Output.AddCodeInstruction(pushInitValue)
                            m_Compiler.Output.AddCodeInstruction(pushIndex2)
                            m_Compiler.Output.AddCodeInstruction([set])
                            m_Compiler.Output.AddCodeInstruction(pushValue)
                            ' Reached from both paths, by falling through after a reset or by the
                            ' branch, so the write below always persists a copy of whatever value
                            ' is left as the output.
                            m_Compiler.Output.AddCodeInstruction(copyTos)
                            m_Compiler.Output.AddCodeInstruction(write)

                        End If

                    Case port Is block.NumberOutput

                        ' The Number output reads nothing from the device; it pushes the index
                        ' plus one as a constant, for example Index 4 pushes 5.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, String.Concat("Push ", CType(block.Index + 1, Integer), " to specify the index for the Number output."), New BacnetDataParameter(block.Index + 1)))

                End Select

            End If

        End Sub

        ''' <summary>
        ''' Only ReadValue mode emits code. Each state output pushes the schedule index and reads
        ''' from the device with its own literal operand, and a port that matches no case emits
        ''' nothing.
        ''' </summary>
        Private Sub GenerateSchedule(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)

            Dim block As BacnetSchedule = node.Block

            If generationMode = InstructionGenerationMode.ReadValue Then

                Select Case True

                    Case port Is block.CurrentStateOutput

                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, String.Concat("Push ", block.Index, " to specify the index of the element to read."), New BacnetDataParameter(block.Index)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the Current State value.", New LiteralParameter(39, 1)))

                    Case port Is block.NextStateOutput

                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, String.Concat("Push ", block.Index, " to specify the index of the element to read."), New BacnetDataParameter(block.Index)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the Next State value.", New LiteralParameter(40, 1)))

                    Case port Is block.TimeToNextStateOutput

                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, String.Concat("Push ", block.Index, " to specify the index of the element to read."), New BacnetDataParameter(block.Index)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the Time To Next State value.", New LiteralParameter(41, 1)))

                    Case port Is block.NumberOutput

                        ' Same constant as the timer's Number output: the index plus one, with no
                        ' device read.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, String.Concat("Push ", block.Index + 1, " to specify the index for the Number output."), New BacnetDataParameter(block.Index + 1)))

                    Case port Is block.ReliabilityOutput

                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, String.Concat("Push ", block.Index, " to specify the index of the element to read."), New BacnetDataParameter(block.Index)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the Reliability of the Schedule", New LiteralParameter(44, 1)))

                    Case port Is block.OutOfServiceOutput

                        ' Out of service is taken from the status flags by shifting right 3 and
                        ' masking with 1. For example flags 10 (binary 1010) shift to 1 and mask
                        ' to 1, while flags 4 (binary 0100) shift to 0 and mask to 0.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, String.Concat("Push ", block.Index, " to specify the index of the element to read."), New BacnetDataParameter(block.Index)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the StatusFlags of the Schedule", New LiteralParameter(42, 1)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, String.Concat("Push ", 3, " to specify the number of bits to shift."), New BacnetDataParameter(3)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitShiftRight, "Shift the flags to read the OutOfService"))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 1 to mask the bit.", New BacnetDataParameter(1)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitwiseAnd, "Mask the bit."))

                    Case port Is block.FaultOutput

                        ' Fault uses the same status-flags read with a shift of 1 instead of 3.
                        ' For example flags 10 (binary 1010) shift to 5 and mask to 1, while flags
                        ' 8 (binary 1000) shift to 4 and mask to 0.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, String.Concat("Push ", block.Index, " to specify the index of the element to read."), New BacnetDataParameter(block.Index)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the StatusFlags of the Schedule", New LiteralParameter(42, 1)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, String.Concat("Push ", 1, " to specify the number of bits to shift."), New BacnetDataParameter(1)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitShiftRight, "Shift the flags to read the Fault"))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 1 to mask the bit.", New BacnetDataParameter(1)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitwiseAnd, "Mask the bit."))

                End Select

            End If

        End Sub

        ''' <summary>
        ''' Mirrors GenerateSchedule for calendar blocks but covers only the three state outputs and
        ''' Number. It uses different literal operands for the device reads and emits nothing
        ''' outside ReadValue mode.
        ''' </summary>
        Private Sub GenerateCalendar(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)

            Dim block As BacnetCalendar = node.Block

            If generationMode = InstructionGenerationMode.ReadValue Then

                Select Case True

                    Case port Is block.CurrentStateOutput

                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, String.Concat("Push ", block.Index, " to specify the index of the element to read."), New BacnetDataParameter(block.Index)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the Current State value.", New LiteralParameter(33, 1)))

                    Case port Is block.NextStateOutput

                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, String.Concat("Push ", block.Index, " to specify the index of the element to read."), New BacnetDataParameter(block.Index)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the Next State value.", New LiteralParameter(34, 1)))

                    Case port Is block.TimeToNextStateOutput

                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, String.Concat("Push ", block.Index, " to specify the index of the element to read."), New BacnetDataParameter(block.Index)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the Time To Next State value.", New LiteralParameter(35, 1)))

                    Case port Is block.NumberOutput

                        ' The index plus one is pushed as a constant, for example Index 0 pushes
                        ' 1.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, String.Concat("Push ", block.Index + 1, " to specify the index for the Number output."), New BacnetDataParameter(block.Index + 1)))

                End Select

            End If

        End Sub

        ''' <summary>
        ''' Each function block compiles to a single opcode with no parameters, so its operands must
        ''' already be on the stack from the block's inputs. The port is not examined, and only
        ''' ReadValue mode emits code.
        ''' </summary>
        Private Sub GenerateAdvancedMath(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)

            If generationMode = InstructionGenerationMode.ReadValue Then

                ' Cases use TypeOf, which also matches derived types; the first matching case
                ' wins, so the order matters if any of these block types derives from another.
                Select Case True

                    Case TypeOf node.Block Is Power
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.Power))
                    Case TypeOf node.Block Is NaturalLog
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.NaturalLog))
                    Case TypeOf node.Block Is Log
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.Log))
                    Case TypeOf node.Block Is Sine
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.Sine))
                    Case TypeOf node.Block Is Cosine
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.Cosine))
                    Case TypeOf node.Block Is Tangent
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.Tangent))
                    Case TypeOf node.Block Is ArcSine
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.ArcSine))
                    Case TypeOf node.Block Is ArcCosine
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.ArcCosine))
                    Case TypeOf node.Block Is ArcTangent
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.ArcTangent))

                End Select

            End If

        End Sub

        ''' <summary>
        ''' Works like GenerateAdvancedMath: one parameterless opcode per block type in ReadValue
        ''' mode, chosen by the block's runtime type, with operands taken from the stack.
        ''' </summary>
        Private Sub GeneratePsychrometric(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)

            If generationMode = InstructionGenerationMode.ReadValue Then

                Select Case True

                    Case TypeOf node.Block Is RelativeHumidity
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.RelativeHumidity))
                    Case TypeOf node.Block Is AbsoluteHumidity
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.AbsoluteHumidity))
                    Case TypeOf node.Block Is HumidityRatio
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.HumidityRatio))
                    Case TypeOf node.Block Is AirDensity
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.AirDensity))
                    Case TypeOf node.Block Is SaturationVaporPressure
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.SaturationVaporPressure))
                    Case TypeOf node.Block Is ActualVaporPressure
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.ActualVaporPressure))
                    Case TypeOf node.Block Is HeatIndex
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.HeatIndex))
                    ' The block types WetBulb2, Enthalpy2 and DewPoint2 map to the opcodes
                    ' WetBulb, Enthalpy and DewPoint, so a renamed or added block type needs its
                    ' own case here to emit any code.
                    Case TypeOf node.Block Is WetBulb2
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.WetBulb))
                    Case TypeOf node.Block Is Enthalpy2
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.Enthalpy))
                    Case TypeOf node.Block Is DewPoint2
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.DewPoint))

                End Select

            End If

        End Sub

    End Class

End Namespace
