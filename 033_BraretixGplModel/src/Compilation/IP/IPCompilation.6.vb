' Generates stack-machine instructions for Timer, Schedule and Calendar device blocks and for the
' advanced-math and psychrometric function blocks, as part of IPCompilation. Each generator gets
' one compilation node, a generation mode and the port being compiled. WriteValue mode handles
' values flowing into a block's inputs, and ReadValue mode emits the code that leaves an output's
' value on the stack. Device blocks must pass VerifyResourceIndex first, then address their
' element by pushing the block index before a PushDevice, PopDevice or SetTimerValue. A persisted
' Timer's start-up restore goes to the init section once per index resource, tracked through the
' compiler's compilation state.
Imports RALNEZO.Gpl.Info

Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Containers
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.IP

Namespace Compilation.IP

    Partial Public Class IPCompilation

#Region " 'Wires' blocks generation (Timer, Schedule, Calendar) "

        ''' <summary> 
        ''' Generates the instructions for a 'Timer'.
        ''' </summary>
        Protected Overridable Sub GenerateTimer(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)

            ' The assignment converts node.Block to BacnetIPTimer, so this generator is only meant
            ' for timer nodes; every instruction below is addressed through block.Index.
            Dim block As BacnetIPTimer = node.Block

            ' Make sure that the index was set.
            If VerifyResourceIndex(compiler, block) = False Then
                ' Without a valid index no instruction could address the timer, so nothing is
                ' emitted for this port, in either mode.
                Return
            End If

            'INIT
            If generationMode = InstructionGenerationMode.WriteValue Then
                ' Generate instructions for input ack binding
                Select Case True
                    ' The InitValue port emits no code of its own. The only SetTimerValue in this
                    ' mode is emitted for the Reset port, so the check below rejects a wired
                    ' InitValue whose value nothing would consume.
                    Case port Is block.InitValueInput
                        ' First, handle the initialization.

                        ' When "InitValue" is connected, "Reset" must be connected too.
                        If block.ResetInput.IsConnectedPhysically = False Then
                            ' The error goes through the compiler parameter and names the Reset
                            ' input as the port to fix, while the instructions in this file go
                            ' through the m_Compiler field.
                            compiler.Output.AddError(node.Block, Nothing, block.ResetInput, block.Document, _
                                    "When ""InitValue"" is connected, ""Reset"" must be connected too.")
                            Return
                        End If

                    ' Only the index is pushed before SetTimerValue. The persistent sequences
                    ' further down push a reset flag, a value and then the index before the same
                    ' opcode, so here the reset flag and the initial value are expected to be on
                    ' the stack already from the wired inputs.
                    Case port Is block.ResetInput
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction( _
                                IPInstructionCode.PushData, _
                                "Push " & block.Index & " to specify the index of the timer to set.", _
                               New IPDataParameter(block.Index)))
                        'TIMER RESET
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction( _
                                IPInstructionCode.SetTimerValue, _
                                "Set value of timer #" & block.Index))

                    Case port Is block.InputInput
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction( _
                                IPInstructionCode.PushData, _
                                "Push " & block.Index & " to specify the index of the element to enable.", _
                               New IPDataParameter(block.Index)))
                        ' PopDevice writes the Input wire's value into the timer element selected
                        ' by the index just pushed. The literal is a two-byte parameter passed as
                        ' it stands.
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction( _
                                IPInstructionCode.PopDevice, _
                                "Enable value of timer #" & block.Index, _
                               New LiteralParameter(56, 2)))

                End Select
            Else
                ' Then, the right wire value is sent to the left wire.
                Select Case True
                    ' Reading Output yields the timer's current value. With Persist set, the code
                    ' also restores that value at start-up and rewrites the stored copy on every
                    ' pass.
                    Case port Is block.OutputOutput

                        ' The compilation state for the index resource acts as a once-only flag.
                        ' The first Output read of a persisted timer adds the restore to the init
                        ' section and sets the flag. Later reads for the same resource find True
                        ' and add no second restore.
                        If block.Persist AndAlso Me.m_Compiler.GetCompilationState(Of Boolean)(block.IndexProperty.Resource) = False Then
                            ' Read persistent value and set the timer value accordingly.
                            m_Compiler.Output.AddInitInstruction(New IPInstruction( _
                                    IPInstructionCode.PushData, _
                                    "Push 1 for the ResetInput (must be 1 to write).", _
                                   New IPDataParameter(1)))
                            ' The restore builds the same stack layout that SetTimerValue gets on
                            ' the reset path below: 1 as the reset flag, the stored value read
                            ' from PersistentValueIndex, then the timer index.
                            m_Compiler.Output.AddInitInstruction(New IPInstruction( _
                                    IPInstructionCode.ReadPersistentData, _
                                    "Read persistent value #" & block.PersistentValueIndex & " for the timer #" & block.Index, _
                                   New LiteralParameter(block.PersistentValueIndex, 2)))

                            m_Compiler.Output.AddInitInstruction(New IPInstruction( _
                                    IPInstructionCode.PushData, _
                                    "Push " & block.Index & " to specify the index of the element to write.", _
                                   New IPDataParameter(block.Index)))
                            m_Compiler.Output.AddInitInstruction(New IPInstruction( _
                                    IPInstructionCode.SetTimerValue, _
                                    "Write value of timer #" & block.Index))

                            ' The flag is set only after the init instructions are queued, so
                            ' exactly one restore exists per timer resource.
                            Me.m_Compiler.SetCompilationState(Of Boolean)(block.IndexProperty.Resource, True)
                        End If

                        ' Push index, then PushDevice, reads the live timer value onto the stack.
                        ' This is the value the Output wire carries unless the reset path below
                        ' replaces it.
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction( _
                                IPInstructionCode.PushData, _
                                "Push " & block.Index & " to specify the index of the element to read.", _
                               New IPDataParameter(block.Index)))

                        m_Compiler.Output.AddCodeInstruction(New IPInstruction( _
                               IPInstructionCode.PushDevice, _
                               "Read value of timer #" & block.Index, _
                               New LiteralParameter(46, 2)))

                        ' Add instructions to persist values.
                        If block.Persist Then

                            ' copyTimerValue is built before the branch because
                            ' CreateBranchInstruction needs the target instruction object. It is
                            ' only added to the output near the end, so the skip path and the
                            ' reset path meet at it.
                            Dim copyTimerValue As New IPInstruction( _
                                    IPInstructionCode.Push, _
                                    "Copy TOS for persisting timer value.", _
                                    m_Compiler.CreateStackPointerParameter(0))

                            Dim readReset As New IPInstruction( _
                                    IPInstructionCode.ReadResetPersistentValueFlag, _
                                    "Read the reset flag for persistent value #" & block.PersistentValueIndex, _
                                    New LiteralParameter(block.PersistentValueIndex, 2))

                            ' BranchZero jumps to copyTimerValue when the reset flag just read is
                            ' zero, skipping drop and the whole reset sequence. A nonzero flag
                            ' falls through into the reset.
                            Dim ifReset As IPInstruction = m_Compiler.CreateBranchInstruction( _
                                    InstructionCode.BranchZero, _
                                    "If the reset flag is not set, skip the next instructions.", _
                                    copyTimerValue)

                            ' On reset the timer reading is discarded. Drop removes it, then 1, 0
                            ' and the index are pushed and SetTimerValue restarts the timer from
                            ' 0.
                            Dim drop As New IPInstruction( _
                                    IPInstructionCode.Drop, _
                                    "Drop the value that is currently on TOS.", _
                                   m_Compiler.CreateStackPointerParameter(0))

                            Dim pushSet As New IPInstruction( _
                                    IPInstructionCode.PushData, _
                                    "Push 1 for the Reset input of the timer.", _
                                   m_Compiler.CreateDataParameter(1))

                            Dim pushInit As New IPInstruction( _
                                    IPInstructionCode.PushData, _
                                    "Push 0 for the initial value of the timer.", _
                                   m_Compiler.CreateDataParameter(0))

                            Dim setValue As New IPInstruction( _
                                    IPInstructionCode.PushData, _
                                    "Push " & block.Index & " to specify the index of the element to write.", _
                                   New IPDataParameter(block.Index))

                            Dim setTimer As New IPInstruction( _
                                    IPInstructionCode.SetTimerValue, _
                                    "Set value of timer #" & block.Index)

                            ' This push is reached only on the reset path and stands in for the
                            ' dropped reading. After a reset, both the Output value and the
                            ' persisted value are therefore 0.
                            Dim pushValue As New IPInstruction( _
                                    IPInstructionCode.PushData, _
                                    "Push 0 for the value to perist.", _
                                   m_Compiler.CreateDataParameter(0))

                            Dim persist As New IPInstruction( _
                                    IPInstructionCode.WritePersistentData, _
                                    "Persist value of timer #" & block.Index & " to persistent value #" & block.PersistentValueIndex, _
                                   New LiteralParameter(block.PersistentValueIndex, 2))

                            ' Emission order differs from construction order and matters:
                            ' readReset, the branch, the reset path from drop to pushValue, then
                            ' the shared tail copyTimerValue and persist. With the flag clear, the
                            ' timer reading is on the stack, the branch reaches the copy, and the
                            ' duplicated reading goes to the persistent slot, leaving the original
                            ' for the Output wire.
                            m_Compiler.Output.AddCodeInstruction(readReset)
                            m_Compiler.Output.AddCodeInstruction(ifReset)
                            m_Compiler.Output.AddCodeInstruction(drop)
                            m_Compiler.Output.AddCodeInstruction(pushSet)
                            m_Compiler.Output.AddCodeInstruction(pushInit)
                            m_Compiler.Output.AddCodeInstruction(setValue)
                            m_Compiler.Output.AddCodeInstruction(setTimer)
                            m_Compiler.Output.AddCodeInstruction(pushValue)
                            m_Compiler.Output.AddCodeInstruction(copyTimerValue)
                            m_Compiler.Output.AddCodeInstruction(persist)

                        End If

                    ' The Number output is a constant computed at compile time, Index + 1, not a
                    ' device read. For a timer with Index 4 the wire carries 5.
                    Case port Is block.NumberOutput

                        m_Compiler.Output.AddCodeInstruction(New IPInstruction( _
                               IPInstructionCode.PushData, _
                               "Push " & (block.Index + 1) & " to specify the index for the Number output.", _
                              New IPDataParameter(block.Index + 1)))

                End Select

            End If

        End Sub

        ''' <summary> 
        ''' Generates the instructions for a 'Schedule'.
        ''' </summary>
        Protected Overridable Sub GenerateSchedule(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)

            ' The assignment converts node.Block to BacnetIPSchedule. Schedules are only read
            ' here: WriteValue mode emits nothing, and every output starts by pushing the index
            ' and then issuing PushDevice with a two-byte property literal.
            Dim block As BacnetIPSchedule = node.Block

            ' Check the "index" property value.
            If VerifyResourceIndex(compiler, block) = False Then
                ' An invalid index stops generation before any instruction is added, as for
                ' timers.
                Return
            End If

            'INIT
            If generationMode = InstructionGenerationMode.WriteValue Then


            Else
                ' Then, the right wire value is sent to the left wire.
                Select Case True
                    ' Current State, Next State and Time To Next State differ only in the property
                    ' literal passed to PushDevice.
                    Case port Is block.CurrentStateOutput

                        m_Compiler.Output.AddCodeInstruction(New IPInstruction( _
                               IPInstructionCode.PushData, _
                               "Push " & block.Index & " to specify the index of the element to read.", _
                              New IPDataParameter(block.Index)))

                        m_Compiler.Output.AddCodeInstruction(New IPInstruction( _
                               IPInstructionCode.PushDevice, _
                               "Read the Current State value.", _
                               New LiteralParameter(39, 2)))

                    Case port Is block.NextStateOutput

                        m_Compiler.Output.AddCodeInstruction(New IPInstruction( _
                               IPInstructionCode.PushData, _
                               "Push " & block.Index & " to specify the index of the element to read.", _
                              New IPDataParameter(block.Index)))

                        m_Compiler.Output.AddCodeInstruction(New IPInstruction( _
                               IPInstructionCode.PushDevice, _
                               "Read the Next State value.", _
                               New LiteralParameter(40, 2)))

                    Case port Is block.TimeToNextStateOutput

                        m_Compiler.Output.AddCodeInstruction(New IPInstruction( _
                               IPInstructionCode.PushData, _
                               "Push " & block.Index & " to specify the index of the element to read.", _
                              New IPDataParameter(block.Index)))

                        m_Compiler.Output.AddCodeInstruction(New IPInstruction( _
                               IPInstructionCode.PushDevice, _
                               "Read the Time To Next State value.", _
                               New LiteralParameter(41, 2)))

                    ' Like the Timer's Number output, this is the constant Index + 1. A schedule
                    ' with Index 7 pushes 8.
                    Case port Is block.NumberOutput

                        m_Compiler.Output.AddCodeInstruction(New IPInstruction( _
                               IPInstructionCode.PushData, _
                               "Push " & (block.Index + 1) & " to specify the index for the Number output.", _
                              New IPDataParameter(block.Index + 1)))

                    ' Reliability is read straight from the device, with no bit extraction.
                    Case port Is block.ReliabilityOutput

                        m_Compiler.Output.AddCodeInstruction(New IPInstruction( _
                               IPInstructionCode.PushData, _
                               "Push " & block.Index & " to specify the index of the element to read.", _
                              New IPDataParameter(block.Index)))

                        m_Compiler.Output.AddCodeInstruction(New IPInstruction( _
                               IPInstructionCode.PushDevice, _
                               "Read the Reliability of the Schedule", _
                               New LiteralParameter(44, 2)))

                    ' OutOfService is one bit of StatusFlags: the flags are shifted right by 3 and
                    ' ANDed with 1. For flags 10 (binary 1010) the shift gives 1, and 1 AND 1
                    ' gives 1. For flags 6 (binary 0110) the shift gives 0 and the result is 0.
                    Case port Is block.OutOfServiceOutput

                        m_Compiler.Output.AddCodeInstruction(New IPInstruction( _
                               IPInstructionCode.PushData, _
                               "Push " & block.Index & " to specify the index of the element to read.", _
                              New IPDataParameter(block.Index)))

                        m_Compiler.Output.AddCodeInstruction(New IPInstruction( _
                               IPInstructionCode.PushDevice, _
                               "Read the StatusFlags of the Schedule", _
                               New LiteralParameter(42, 2)))

                        ' The shift count is pushed as data, so BitShiftRight takes both the flags
                        ' and the count from the stack. BitwiseAnd does the same with the mask
                        ' pushed after it.
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction( _
                              IPInstructionCode.PushData, _
                              "Push " & 3 & " to specify the number of bits to shift.", _
                              New IPDataParameter(3)))

                        m_Compiler.Output.AddCodeInstruction(New IPInstruction( _
                              IPInstructionCode.BitShiftRight, _
                              "Shift the flags to read the OutOfService"))

                        m_Compiler.Output.AddCodeInstruction(New IPInstruction( _
                              IPInstructionCode.PushData, _
                              "Push 1 to mask the bit.", _
                              New IPDataParameter(1)))

                        m_Compiler.Output.AddCodeInstruction(New IPInstruction( _
                              IPInstructionCode.BitwiseAnd, _
                              "Mask the bit."))

                    ' Fault uses the same StatusFlags read as OutOfService but shifts by 1. For
                    ' flags 10 the shift gives 5, and 5 AND 1 gives 1. For flags 8 the shift gives
                    ' 4, and 4 AND 1 gives 0.
                    Case port Is block.FaultOutput

                        m_Compiler.Output.AddCodeInstruction(New IPInstruction( _
                               IPInstructionCode.PushData, _
                               "Push " & block.Index & " to specify the index of the element to read.", _
                              New IPDataParameter(block.Index)))

                        m_Compiler.Output.AddCodeInstruction(New IPInstruction( _
                               IPInstructionCode.PushDevice, _
                               "Read the StatusFlags of the Schedule", _
                               New LiteralParameter(42, 2)))

                        m_Compiler.Output.AddCodeInstruction(New IPInstruction( _
                              IPInstructionCode.PushData, _
                              "Push " & 1 & " to specify the number of bits to shift.", _
                              New IPDataParameter(1)))

                        m_Compiler.Output.AddCodeInstruction(New IPInstruction( _
                              IPInstructionCode.BitShiftRight, _
                              "Shift the flags to read the Fault"))

                        m_Compiler.Output.AddCodeInstruction(New IPInstruction( _
                              IPInstructionCode.PushData, _
                              "Push 1 to mask the bit.", _
                              New IPDataParameter(1)))

                        m_Compiler.Output.AddCodeInstruction(New IPInstruction( _
                              IPInstructionCode.BitwiseAnd, _
                              "Mask the bit."))

                End Select

            End If

        End Sub

        ''' <summary> 
        ''' Generates the instructions for a 'Calendar'.
        ''' </summary>
        Protected Overridable Sub GenerateCalendar(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)

            ' The assignment converts node.Block to BacnetIPCalendar. Calendars follow the
            ' schedule pattern with their own property literals and offer no reliability or
            ' status-flag outputs. WriteValue mode again emits nothing.
            Dim block As BacnetIPCalendar = node.Block

            ' Check the "index" property value.
            If VerifyResourceIndex(compiler, block) = False Then
                Return
            End If

            'INIT
            If generationMode = InstructionGenerationMode.WriteValue Then


            Else
                ' Then, the right wire value is sent to the left wire.
                Select Case True
                    ' Each state output pushes the calendar index, then reads one property through
                    ' PushDevice. Only the literal changes between the three cases.
                    Case port Is block.CurrentStateOutput

                        m_Compiler.Output.AddCodeInstruction(New IPInstruction( _
                              IPInstructionCode.PushData, _
                              "Push " & block.Index & " to specify the index of the element to read.", _
                             New IPDataParameter(block.Index)))

                        m_Compiler.Output.AddCodeInstruction(New IPInstruction( _
                              IPInstructionCode.PushDevice, _
                              "Read the Current State value.", _
                              New LiteralParameter(33, 2)))

                    Case port Is block.NextStateOutput

                        m_Compiler.Output.AddCodeInstruction(New IPInstruction( _
                              IPInstructionCode.PushData, _
                              "Push " & block.Index & " to specify the index of the element to read.", _
                             New IPDataParameter(block.Index)))

                        m_Compiler.Output.AddCodeInstruction(New IPInstruction( _
                              IPInstructionCode.PushDevice, _
                              "Read the Next State value.", _
                              New LiteralParameter(34, 2)))

                    Case port Is block.TimeToNextStateOutput

                        m_Compiler.Output.AddCodeInstruction(New IPInstruction( _
                              IPInstructionCode.PushData, _
                              "Push " & block.Index & " to specify the index of the element to read.", _
                             New IPDataParameter(block.Index)))

                        m_Compiler.Output.AddCodeInstruction(New IPInstruction( _
                              IPInstructionCode.PushDevice, _
                              "Read the Time To Next State value.", _
                              New LiteralParameter(35, 2)))

                    ' As for timers and schedules, the Number output is the constant Index + 1.
                    Case port Is block.NumberOutput

                        m_Compiler.Output.AddCodeInstruction(New IPInstruction( _
                              IPInstructionCode.PushData, _
                              "Push " & (block.Index + 1) & " to specify the index for the Number output.", _
                             New IPDataParameter(block.Index + 1)))

                End Select

            End If

        End Sub

#End Region

#Region " Advanced Math Blocks "
        ''' <summary> 
        ''' Generates the instructions for a 'AdvancedMath' block
        ''' </summary>
        Protected Overridable Sub GenerateAdvancedMath(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
            ' Only ReadValue produces code. Each block maps to one opcode with no parameter, so
            ' its inputs must already be on the stack when the opcode runs.
            If generationMode = InstructionGenerationMode.ReadValue Then
                ' The TypeOf tests run in order and the first match wins. A block matching none of
                ' these types gets no instruction, and the port argument is not consulted.
                Select Case True
                    Case TypeOf node.Block Is Power
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Power))
                    Case TypeOf node.Block Is NaturalLog
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.NaturalLog))
                    Case TypeOf node.Block Is Log
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Log))
                    Case TypeOf node.Block Is Sine
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Sine))
                    Case TypeOf node.Block Is Cosine
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Cosine))
                    Case TypeOf node.Block Is Tangent
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Tangent))
                    Case TypeOf node.Block Is ArcSine
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.ArcSine))
                    Case TypeOf node.Block Is ArcCosine
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.ArcCosine))
                    Case TypeOf node.Block Is ArcTangent
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.ArcTangent))
                End Select
            End If
        End Sub

#End Region


#Region " Psychrometric Blocks "
        ''' <summary> 
        ''' Generates the instructions for 'Psychrometric' blocks
        ''' </summary>
        Protected Overridable Sub GeneratePsychrometric(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
            ' As with the math blocks, only ReadValue emits code: one parameterless opcode that
            ' works on input values already pushed for the block.
            If generationMode = InstructionGenerationMode.ReadValue Then
                ' The first matching TypeOf wins. A block type not listed here emits nothing.
                Select Case True
                    Case TypeOf node.Block Is RelativeHumidity
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.RelativeHumidity))
                    Case TypeOf node.Block Is AbsoluteHumidity
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.AbsoluteHumidity))
                    Case TypeOf node.Block Is HumidityRatio
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.HumidityRatio))
                    Case TypeOf node.Block Is AirDensity
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.AirDensity))
                    Case TypeOf node.Block Is SaturationVaporPressure
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.SaturationVaporPressure))
                    Case TypeOf node.Block Is ActualVaporPressure
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.ActualVaporPressure))
                    Case TypeOf node.Block Is HeatIndex
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.HeatIndex))
                    ' The three last block classes map to opcodes without the trailing 2 in their
                    ' names: WetBulb2 to WetBulb, Enthalpy2 to Enthalpy and DewPoint2 to DewPoint.
                    Case TypeOf node.Block Is WetBulb2
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.WetBulb))
                    Case TypeOf node.Block Is Enthalpy2
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Enthalpy))
                    Case TypeOf node.Block Is DewPoint2
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.DewPoint))
                End Select
            End If
        End Sub

#End Region

    End Class

End Namespace
