' Turns device-related blocks (SmartVue condition selectors, internal timers, timers, the
' real-time clock and schedules) into ShortStack instructions appended to the shared compiler's
' output. Each generator converts the node's block to its expected type and then branches on the
' generation mode. WriteValue code consumes a value already on the stack. Read code leaves the
' port's value on the stack. Indexed variants push the block index before a device access that
' carries a one-byte literal, while the generic variants emit the device access alone. Persistent
' timers use a per-resource compilation-state flag so their restore-from-persistence code goes
' into the init section once, and their read path writes the value back and honors the persistent
' reset flag.
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.ShortStack

Namespace Compilation.ShortStack
    Partial Public Class ShortStackCompilation

#Region "Fields"
#End Region

#Region "Private functions"
        ''' <summary>
        ''' Generates the instructions for the smartVue selector condition selector block.
        ''' </summary>
        ''' <param name="compiler">The code compiler used to compile the program.</param>
        ''' <param name="node">The node that represents the block being generated.</param>
        ''' <param name="generationMode">The mode in which to generate the instructions.</param>
        ''' <param name="port">The port for which to generate the instructions.</param>
        Private Sub GenerateSmartVueConditionSelector(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
            ' The node's block is assumed to be a ShortStackSmartVueConditionSelector; the
            ' assignment converts it at run time, as in every generator here, so a node of another
            ' block type fails on this line.
            Dim block As ShortStackSmartVueConditionSelector = node.Block

            ' A SmartVue resource is requested from the project's resource manager on every call,
            ' whatever the generation mode, and only its scene manager is used, to resolve the
            ' condition named by the block.
            Dim resource As SmartVueResource = block.Project.ResourceManager.CreateNextResource(GetType(SmartVueResource), Nothing)
            ' The lookup is by the block's Condition value; Nothing means the scene manager has no
            ' such condition.
            Dim condition As Configuration.Common.SmartVueCondition = resource.SceneManager.GetCondition(block.Condition)

            ' A missing condition is reported as a critical error against this block and port
            ' rather than thrown.
            If (condition Is Nothing) Then
                m_Compiler.Output.AddError(node.Block, Nothing, port, node.Block.Document, $"The condition '{block.Condition}' cannot be found.", ErrorSeverity.Critical)
                ' A freshly constructed condition replaces the missing one so the rest of the
                ' method can still run without dereferencing Nothing.
                condition = New Configuration.Common.SmartVueCondition()
            End If

            If (generationMode = InstructionGenerationMode.ReadValue) Then
                ' The pushed value is the condition's Index plus one; for a condition whose Index
                ' is 2 the instruction pushes 3. Only ReadValue mode emits anything; other modes
                ' produce no instruction.
                Dim index As Integer = CInt(condition.Index) + 1
                m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {index} for the index of the SmartVue condition.", New ShortStackDataParameter(index)))

            End If
        End Sub

        ''' <summary>
        ''' Generates the instructions for the internal timer block.
        ''' </summary>
        ''' <param name="compiler">The code compiler used to compile the program.</param>
        ''' <param name="node">The node that represents the block being generated.</param>
        ''' <param name="generationMode">The mode in which to generate the instructions.</param>
        ''' <param name="port">The port for which to generate the instructions.</param>
        Private Sub GenerateInternalTimer(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
            Dim block As InternalTimer = node.Block

            ' In WriteValue mode the value to store is expected on the stack already; the index is
            ' pushed on top of it so the PopDevice with literal &H2F can take both.
            If (generationMode = InstructionGenerationMode.WriteValue) Then
                m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {block.Index} to specify the index of the element to read.", New ShortStackDataParameter(block.Index)))
                m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopDevice, $"Write value of internal timer #{block.Index}", New LiteralParameter(&H2F, 1)))
            Else
                ' The Case True branch runs when the requested port is OutputOutput.
                Select Case (port Is block.OutputOutput)
                    Case True
                        ' The restore from persistent storage is emitted into the init section,
                        ' not the code section, and only while the Boolean compilation state for
                        ' IndexProperty.Resource is not yet True. That state is set right after,
                        ' so further reads of this output, or other blocks sharing that resource,
                        ' add no second restore.
                        If (block.Persist AndAlso Not m_Compiler.GetCompilationState(Of Boolean)(block.IndexProperty.Resource)) Then
                            ' Init sequence: the persisted value is read onto the stack, the timer
                            ' index is pushed above it, and PopDevice &H2F stores it into the
                            ' timer, the same write pattern as WriteValue mode.
                            m_Compiler.Output.AddInitInstruction(New ShortStackInstruction(ShortStackInstructionCode.ReadPersistentData, $"Read persistent value #{block.PersistentValueIndex} for the internal timer #{block.Index}", New LiteralParameter(block.PersistentValueIndex, 1)))
                            m_Compiler.Output.AddInitInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {block.Index} to specify the index of the element to write.", New ShortStackDataParameter(block.Index)))
                            m_Compiler.Output.AddInitInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopDevice, $"Write value of internal timer #{block.Index}", New LiteralParameter(&H2F, 1)))
                            m_Compiler.SetCompilationState(Of Boolean)(block.IndexProperty.Resource, True)
                        End If

                        ' The normal read pushes the index and then PushDevice &H2F, leaving the
                        ' timer's current value on top of the stack. For a non-persistent timer
                        ' nothing more is emitted.
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {block.Index} to specify the index of the element to read.", New ShortStackDataParameter(block.Index)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, $"Read value of internal timer #{block.Index}", New LiteralParameter(&H2F, 1)))

                        If (Not block.Persist) Then
                            Exit Select
                        End If

                        ' copyValue is built before the branch because the branch instruction
                        ' needs its target object; it is emitted later, so the branch jumps
                        ' forward over the reset part to it.
                        Dim copyValue As New ShortStackInstruction(ShortStackInstructionCode.Push, "Copy TOS for persisting internal timer value.", m_Compiler.CreateStackPointerParameter(0))
                        Dim readResetFlag As New ShortStackInstruction(ShortStackInstructionCode.ReadResetPersistentValueFlag, $"Read the reset flag for persistent value #{block.PersistentValueIndex}", New LiteralParameter(block.PersistentValueIndex, 1))
                        ' BranchZero jumps to copyValue when the reset flag read just before is
                        ' zero, so dropValue, pushZero and the timer write run only when the flag
                        ' is set.
                        Dim skipReset As ShortStackInstruction = m_Compiler.CreateBranchInstruction(InstructionCode.BranchZero, "If the reset flag is not set, skip the next instructions.", copyValue)
                        Dim dropValue As New ShortStackInstruction(ShortStackInstructionCode.Drop, "Drop the value that is currently on TOS.", m_Compiler.CreateStackPointerParameter(0))
                        Dim pushZero As New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 0 to reset the value", m_Compiler.CreateDataParameter(0D))
                        Dim duplicateValue As New ShortStackInstruction(ShortStackInstructionCode.Push, "Copy TOS for writing the timer.", m_Compiler.CreateStackPointerParameter(0))
                        Dim pushIndex As New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {block.Index} to specify the index of the element to write.", New ShortStackDataParameter(block.Index))
                        Dim writeValue As New ShortStackInstruction(ShortStackInstructionCode.PopDevice, $"Write value of internal timer #{block.Index}", New LiteralParameter(&H2F, 1))
                        Dim persistValue As New ShortStackInstruction(ShortStackInstructionCode.WritePersistentData, $"Persist value of internal timer #{block.Index} to persistent value #{block.PersistentValueIndex}", New LiteralParameter(block.PersistentValueIndex, 1))

                        ' Stack trace with timer value v and flag f, taking the branch and each
                        ' write as consuming their operands. After the read the stack is [v], and
                        ' reading the flag gives [v, f]. If f is 0, the branch goes to copyValue,
                        ' giving [v, v], and persistValue stores v, ending at [v]. Otherwise the
                        ' drop leaves [], pushZero gives [0], the duplicate gives [0, 0], and
                        ' pushIndex plus the write store 0 into the timer, leaving [0]. The copy
                        ' and persist then store 0, ending at [0].
                        m_Compiler.Output.AddCodeInstruction(readResetFlag)
                        m_Compiler.Output.AddCodeInstruction(skipReset)
                        m_Compiler.Output.AddCodeInstruction(dropValue)
                        m_Compiler.Output.AddCodeInstruction(pushZero)

                        m_Compiler.Output.AddCodeInstruction(duplicateValue)
                        m_Compiler.Output.AddCodeInstruction(pushIndex)
                        m_Compiler.Output.AddCodeInstruction(writeValue)
                        ' copyValue is the branch target, so both paths meet here: whichever value
                        ' is on top, v or 0, is copied and the copy written to persistent value
                        ' PersistentValueIndex, leaving one instance as the port's value.
                        m_Compiler.Output.AddCodeInstruction(copyValue)
                        m_Compiler.Output.AddCodeInstruction(persistValue)

                    Case port Is block.NumberOutput
                        ' This branch emits no device access, only the constant Index + 1; a block
                        ' with Index 4 pushes 5.
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {block.Index + 1} to specify the index for the Number output.", New ShortStackDataParameter(block.Index + 1)))
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Generates the instructions for the Generic internal timer block.
        ''' </summary>
        ''' <param name="compiler">The code compiler used to compile the program.</param>
        ''' <param name="node">The node that represents the block being generated.</param>
        ''' <param name="generationMode">The mode in which to generate the instructions.</param>
        ''' <param name="port">The port for which to generate the instructions.</param>
        Private Sub GenerateGenericInternalTimer(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
            Dim block As GenericInternalTimer = node.Block

            ' Unlike GenerateInternalTimer, no index is pushed before the device access in either
            ' mode, so the PopDevice and PushDevice with literal &H2F work on what the stack
            ' already holds.
            If (generationMode = InstructionGenerationMode.WriteValue) Then
                ' Only InputInput produces a write and only OutputOutput produces a read; any
                ' other port, in either mode, emits nothing.
                Select Case (port Is block.InputInput)
                    Case True
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopDevice, "Write value of internal timer", New LiteralParameter(&H2F, 1)))
                End Select
            Else
                Select Case (port Is block.OutputOutput)
                    Case True
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read value of internal timer", New LiteralParameter(&H2F, 1)))
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Generates the instructions for the real time clock block.
        ''' </summary>
        ''' <param name="compiler">The code compiler used to compile the program.</param>
        ''' <param name="node">The node that represents the block being generated.</param>
        ''' <param name="generationMode">The mode in which to generate the instructions.</param>
        ''' <param name="port">The port for which to generate the instructions.</param>
        Private Sub GenerateRealTimeClock(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
            Dim block As ShortStackRealTimeClock = node.Block
            ' rtcComponent is set by the Select below and then used both as the one-byte operand
            ' and, through ToString, in the instruction's text.
            Dim rtcComponent As ShortStackRealTimeClockComponent

            Select Case (port Is block.YearOutput)
                Case True
                    rtcComponent = ShortStackRealTimeClockComponent.Year
                Case port Is block.MonthOutput
                    rtcComponent = ShortStackRealTimeClockComponent.Month
                Case port Is block.DayOutput
                    rtcComponent = ShortStackRealTimeClockComponent.Day
                Case port Is block.HourOutput
                    rtcComponent = ShortStackRealTimeClockComponent.Hour
                Case port Is block.MinuteOutput
                    rtcComponent = ShortStackRealTimeClockComponent.Minute
                Case port Is block.SecondOutput
                    rtcComponent = ShortStackRealTimeClockComponent.Second
                Case port Is block.DayOfWeekOutput
                    rtcComponent = ShortStackRealTimeClockComponent.DayOfWeek
            End Select

            ' The component's enum value itself is the operand of ReadRealTimeClock and its name
            ' goes into the listing text, so renumbering or renaming
            ' ShortStackRealTimeClockComponent changes the generated code and its text. The
            ' instruction is emitted for every generation mode.
            Dim readComponent As New ShortStackInstruction(ShortStackInstructionCode.ReadRealTimeClock, $"Read the {rtcComponent.ToString()} from the RTC", New LiteralParameter(rtcComponent, 1))
            m_Compiler.Output.AddCodeInstruction(readComponent)
        End Sub

        ''' <summary>
        ''' Generates the instructions for the Timer block.
        ''' </summary>
        ''' <param name="compiler">The code compiler used to compile the program.</param>
        ''' <param name="node">The node that represents the block being generated.</param>
        ''' <param name="generationMode">The mode in which to generate the instructions.</param>
        ''' <param name="port">The port for which to generate the instructions.</param>
        Private Sub GenerateTimer(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
            Dim block As ShortStackTimer = node.Block

            ' In WriteValue mode the value being written is expected on the stack; the branches
            ' below add the index and the instruction that consumes it.
            If (generationMode = InstructionGenerationMode.WriteValue) Then
                Select Case (port Is block.InitValueInput)
                    Case True
                        ' InitValue on its own is rejected: without a physically connected Reset,
                        ' a critical error is reported on the Reset port and nothing is generated.
                        ' When Reset is connected this branch emits no instruction, since Select
                        ' Case never falls through into the next Case.
                        If (Not block.ResetInput.IsConnectedPhysically()) Then
                            m_Compiler.Output.AddError(node.Block, Nothing, block.ResetInput, node.Block.Document, "When ""InitValue"" is connected, ""Reset"" must be connected too.", ErrorSeverity.Critical)
                            Exit Sub
                        End If

                    Case port Is block.ResetInput
                        ' The index goes on top of the value, and SetTimerValue, which carries no
                        ' literal, takes both.
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {block.Index} to specify the index of the timer to set.", New ShortStackDataParameter(block.Index)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.SetTimerValue, $"Set value of timer #{block.Index}"))

                    Case port Is block.InputInput
                        ' Same index-then-PopDevice pattern as the timer write, but with literal
                        ' &H38 instead of &H2E.
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {block.Index} to specify the index of the element to enable.", New ShortStackDataParameter(block.Index)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopDevice, $"Enable value of timer #{block.Index}", New LiteralParameter(&H38, 1)))

                End Select
            Else
                ' The read side mirrors GenerateInternalTimer, with &H2E as the device literal for
                ' the timer value; Case True runs for OutputOutput.
                Select Case (port Is block.OutputOutput)
                    Case True
                        ' The once-only restore guard works as in GenerateInternalTimer: the state
                        ' is keyed by IndexProperty.Resource, so the init-section restore is added
                        ' on the first read only.
                        If (block.Persist AndAlso Not m_Compiler.GetCompilationState(Of Boolean)(block.IndexProperty.Resource)) Then
                            m_Compiler.Output.AddInitInstruction(New ShortStackInstruction(ShortStackInstructionCode.ReadPersistentData, $"Read persistent value #{block.PersistentValueIndex} for the timer #{block.Index}", New LiteralParameter(block.PersistentValueIndex, 1)))
                            m_Compiler.Output.AddInitInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {block.Index} to specify the index of the element to write.", New ShortStackDataParameter(block.Index)))
                            m_Compiler.Output.AddInitInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopDevice, $"Write value of timer #{block.Index}", New LiteralParameter(&H2E, 1)))
                            m_Compiler.SetCompilationState(Of Boolean)(block.IndexProperty.Resource, True)
                        End If

                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {block.Index} to specify the index of the element to read.", New ShortStackDataParameter(block.Index)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, $"Read value of timer #{block.Index}", New LiteralParameter(&H2E, 1)))

                        If (Not block.Persist) Then
                            Exit Select
                        End If

                        ' As in GenerateInternalTimer, copyValue is created first to serve as the
                        ' forward branch target. The emitted order below has the same stack
                        ' effect: on reset the timer is written with 0, and the value read, or 0,
                        ' is persisted and left on top.
                        Dim copyValue As New ShortStackInstruction(ShortStackInstructionCode.Push, "Copy TOS for persisting timer value.", m_Compiler.CreateStackPointerParameter(0))
                        Dim readResetFlag As New ShortStackInstruction(ShortStackInstructionCode.ReadResetPersistentValueFlag, $"Read the reset flag for persistent value #{block.PersistentValueIndex}", New LiteralParameter(block.PersistentValueIndex, 1))
                        Dim skipReset As ShortStackInstruction = m_Compiler.CreateBranchInstruction(InstructionCode.BranchZero, "If the reset flag is not set, skip the next instructions.", copyValue)
                        Dim dropValue As New ShortStackInstruction(ShortStackInstructionCode.Drop, "Drop the value that is currently on TOS.", m_Compiler.CreateStackPointerParameter(0))
                        Dim pushZero As New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 0 to reset the value", m_Compiler.CreateDataParameter(0D))
                        Dim duplicateValue As New ShortStackInstruction(ShortStackInstructionCode.Push, "Copy TOS for writing the timer.", m_Compiler.CreateStackPointerParameter(0))
                        Dim pushIndex As New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {block.Index} to specify the index of the element to write.", New ShortStackDataParameter(block.Index))
                        Dim writeValue As New ShortStackInstruction(ShortStackInstructionCode.PopDevice, $"Write value of timer #{block.Index}", New LiteralParameter(&H2E, 1))
                        Dim persistValue As New ShortStackInstruction(ShortStackInstructionCode.WritePersistentData, $"Persist value of timer #{block.Index} to persistent value #{block.PersistentValueIndex}", New LiteralParameter(block.PersistentValueIndex, 1))

                        ' Emission order matters: placing copyValue or persistValue before the
                        ' reset part would persist the value before the reset is applied, and the
                        ' branch target would no longer skip only the reset.
                        m_Compiler.Output.AddCodeInstruction(readResetFlag)
                        m_Compiler.Output.AddCodeInstruction(skipReset)
                        m_Compiler.Output.AddCodeInstruction(dropValue)
                        m_Compiler.Output.AddCodeInstruction(pushZero)
                        m_Compiler.Output.AddCodeInstruction(duplicateValue)

                        m_Compiler.Output.AddCodeInstruction(pushIndex)
                        m_Compiler.Output.AddCodeInstruction(writeValue)
                        m_Compiler.Output.AddCodeInstruction(copyValue)
                        m_Compiler.Output.AddCodeInstruction(persistValue)

                    Case port Is block.NumberOutput
                        ' Constant Index + 1 only; no device read is emitted.
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {block.Index + 1} to specify the index for the Number output.", New ShortStackDataParameter(block.Index + 1)))
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Generates the instructions for the generic Timer block.
        ''' </summary>
        ''' <param name="compiler">The code compiler used to compile the program.</param>
        ''' <param name="node">The node that represents the block being generated.</param>
        ''' <param name="generationMode">The mode in which to generate the instructions.</param>
        ''' <param name="port">The port for which to generate the instructions.</param>
        Private Sub GenerateGenericTimer(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
            Dim block As GenericShortStackTimer = node.Block

            If (generationMode = InstructionGenerationMode.WriteValue) Then
                ' The Case True branch runs for NumberInput and emits nothing.
                Select Case (port Is block.NumberInput)
                    Case True


                    Case port Is block.InitValueInput
                        ' Same InitValue rule as GenerateTimer: a critical error on the Reset port
                        ' when Reset is not physically connected, otherwise no instruction here.
                        If (Not block.ResetInput.IsConnectedPhysically()) Then
                            m_Compiler.Output.AddError(node.Block, Nothing, block.ResetInput, node.Block.Document, "When ""InitValue"" is connected, ""Reset"" must be connected too.", ErrorSeverity.Critical)
                            Exit Sub
                        End If

                    Case port Is block.ResetInput
                        ' No index is pushed, unlike GenerateTimer; SetTimerValue works on what
                        ' the stack already holds.
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.SetTimerValue, "Set value of timer"))

                    Case port Is block.InputInput
                        ' Enable write with literal &H38, again without an index.
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopDevice, "Enable value of timer", New LiteralParameter(&H38, 1)))

                End Select
            Else
                ' Read with literal &H2E; the generic timer has no persistence handling.
                Select Case (port Is block.OutputOutput)
                    Case True
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read value of timer", New LiteralParameter(&H2E, 1)))
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Generates the instructions for the schedule block.
        ''' </summary>
        ''' <param name="compiler">The code compiler used to compile the program.</param>
        ''' <param name="node">The node that represents the block being generated.</param>
        ''' <param name="generationMode">The mode in which to generate the instructions.</param>
        ''' <param name="port">The port for which to generate the instructions.</param>
        Private Sub GenerateSchedule(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
            Dim block As ShortStackSchedule = node.Block

            ' Schedules are only read here: WriteValue mode emits nothing for any port.
            If (generationMode = InstructionGenerationMode.ReadValue) Then
                ' Each read pushes the schedule Index and then a PushDevice whose one-byte literal
                ' chooses the value read; Case True is the CurrentStateOutput port.
                Select Case (port Is block.CurrentStateOutput)
                    Case True
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {block.Index} to specify the index of the element to read.", New ShortStackDataParameter(block.Index)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Current State value.", New LiteralParameter(39, 1)))

                    Case port Is block.NextStateOutput
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {block.Index} to specify the index of the element to read.", New ShortStackDataParameter(block.Index)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Next State value.", New LiteralParameter(40, 1)))

                    Case port Is block.TimeToNextStateOutput
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {block.Index} to specify the index of the element to read.", New ShortStackDataParameter(block.Index)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Time To Next State value.", New LiteralParameter(41, 1)))

                    Case port Is block.NumberOutput
                        ' Constant Index + 1 with no device read; Index 2 pushes 3.
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {block.Index + 1} to specify the index for the Number output.", New ShortStackDataParameter(block.Index + 1)))

                    Case port Is block.ReliabilityOutput
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {block.Index} to specify the index of the element to read.", New ShortStackDataParameter(block.Index)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Reliability of the Schedule", New LiteralParameter(&H2C, 1)))

                    Case port Is block.FaultOutput
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {block.Index} to specify the index of the element to read.", New ShortStackDataParameter(block.Index)))
                        ' Fault is bit 1 of the status flags, taken by shifting right by 1 and
                        ' then masking with 1. For flags 6 (binary 110) the shift gives 3 and the
                        ' mask gives 1; for flags 4 (binary 100) the shift gives 2 and the mask
                        ' gives 0.
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the StatusFlags of the Schedule", New LiteralParameter(42, 1)))
                        ' The shift count is pushed after the flags, so it sits on top when
                        ' BitShiftRight runs.
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {1} to specify the number of bits to shift.", New ShortStackDataParameter(1)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitShiftRight, "Shift the flags to read the Fault"))
                        ' The mask is pushed after the shifted flags in the same way, so
                        ' BitwiseAnd combines the two top values and leaves one 0 or 1 as the
                        ' port's value.
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 1 to mask the bit.", New ShortStackDataParameter(1)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitwiseAnd, "Mask the bit."))
                End Select
            End If
        End Sub
#End Region

    End Class
End Namespace
