' Emits stack-machine BACnet instructions for a set of block shapes (multi-state value, external
' point, internal variable, generic memory reader and writer, generic timer) whenever the compiler
' visits one of their ports. Each Generate method casts node.Block to its shape type, compares the
' visited port by reference against that shape's ports and appends instructions to
' m_Compiler.Output. WriteValue mode consumes a value already on the stack; ReadValue mode leaves
' one on it. Most element accesses push the shape's Index just before the PushDevice or PopDevice,
' which names the element through a LiteralParameter. Per-shape facts that must survive between
' port visits are kept with GetCompilationState and SetCompilationState.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Threading
Imports DC.Network.Data.Bacnet.Definitions
Imports Braretix.Common
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.Bacnet

Namespace Compilation.Bacnet
    Partial Public Class BacnetCompilation


#Region " Code Generation "

#Region " Shapes "

        ''' <summary>
        ''' In write mode only InputInput emits code, and PriorityInput only validates. In read mode
        ''' each output port pushes Index and then reads one element at that index; the three status
        ''' ports then reduce the read flags to a single bit.
        ''' </summary>
        Private Sub GenerateMultiStateValue(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)

            Dim currentShape As BacnetMultiStateValue = DirectCast(node.Block, BacnetMultiStateValue)

            ' Any other generation mode falls to the read branch; the code does not tell modes
            ' apart beyond WriteValue.
            If generationMode = InstructionGenerationMode.WriteValue Then
                ' WriteValue
                Select Case True
                    ' Index is pushed on top of the value being written. Literal 8 is the same
                    ' element OutOutput reads, so a written value is what Out later returns.
                    ' PopDeviceWithPriority is used whether or not the priority port is connected.
                    Case port Is currentShape.InputInput
                        ' Configure the index
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, $"Push {currentShape.Index} to specify the index of the element to write.", New BacnetDataParameter(currentShape.Index)))

                        ' Write to the output port
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PopDeviceWithPriority, "Write the analog value", New LiteralParameter(8, 1)))
                    ' Priority emits no instructions here. It only requires the input to be
                    ' connected as well, and AddError records a critical error on the priority
                    ' port instead of throwing, so generation goes on.
                    Case port Is currentShape.PriorityInput
                        If Not currentShape.IsInputConnected() Then
                            m_Compiler.Output.AddError(node.Block, Nothing, currentShape.PriorityInput, node.Block.Document, "Input port must also be connected when priority port is connected", ErrorSeverity.Critical)
                        End If
                    Case Else
                        ' Nothing to do.
                End Select
            Else
                ' ReadValue
                Select Case True
                    Case port Is currentShape.OutOutput
                        ' Configure the index
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, $"Push {currentShape.Index} to specify the index of the element to read.", New BacnetDataParameter(currentShape.Index)))

                        ' Read the Output
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the multi state value", New LiteralParameter(8, 1)))
                    ' Only the index is pushed and no device read follows, so the port's value is
                    ' Index + 1 itself; for example, Index 4 yields 5.
                    Case port Is currentShape.NumberOutput
                        ' Configure the index
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, $"Push {currentShape.Index + 1} to specify the index for the Number output.", New BacnetDataParameter(currentShape.Index + 1)))
                    ' Reads the flag word (literal 9), shifts it right by 3 and masks with 1,
                    ' leaving bit 3 as 0 or 1. For example, flags 10 (binary 1010) give 10 >> 3 =
                    ' 1 and 1 And 1 = 1.
                    Case port Is currentShape.OutOfServiceOutput
                        ' Configure the index
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, $"Push {currentShape.Index} to specify the index of the element to read.", New BacnetDataParameter(currentShape.Index)))

                        ' Read the Output
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the StatusFlags of the MultiState Value", New LiteralParameter(9, 1)))
                        ' The shift count is pushed after the flag word, so the flags lie directly
                        ' below it when BitShiftRight runs.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 3 to specify the number of bits to shift.", New BacnetDataParameter(3)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitShiftRight, "Shift the flags to read the OutOfService"))
                        ' The mask of 1 drops every higher flag bit, so the result is always 0 or
                        ' 1.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 1 to mask the bit.", New BacnetDataParameter(1)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitwiseAnd, "Mask the bit."))
                    ' Same index-then-read pattern as OutOutput, but it reads the element selected
                    ' by literal 86.
                    Case port Is currentShape.PriorityOutput
                        ' Configure the index
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, $"Push {currentShape.Index} to specify the index of the element to read.", New BacnetDataParameter(currentShape.Index)))

                        ' Read the Output
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the Priority value.", New LiteralParameter(86, 1)))
                    ' Reads literal 97 at the shape's index; the pattern matches the other plain
                    ' reads.
                    Case port Is currentShape.Update
                        ' Configure the index
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, $"Push {currentShape.Index} to specify the index of the element to read.", New BacnetDataParameter(currentShape.Index)))

                        ' Read the Output
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the Priority value.", New LiteralParameter(97, 1)))
                    ' Shift 0 keeps bit 0 of the same flag word. For example, flags 6 (binary 110)
                    ' give 6 And 1 = 0.
                    Case port Is currentShape.InAlarm
                        ' Configure the index
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, $"Push {currentShape.Index} to specify the index of the element to read.", New BacnetDataParameter(currentShape.Index)))

                        ' Read the Output
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the StatusFlags of the MultiState Value", New LiteralParameter(9, 1)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 0 to specify the number of bits to shift.", New BacnetDataParameter(0)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitShiftRight, "Shift the flags to read the InAlarm"))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 1 to mask the bit.", New BacnetDataParameter(1)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitwiseAnd, "Mask the bit."))
                    ' Shift 1 selects bit 1. For flags 6 (binary 110): 6 >> 1 = 3, 3 And 1 = 1, so
                    ' Fault reads 1 where InAlarm read 0.
                    Case port Is currentShape.Fault
                        ' Configure the index
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, $"Push {currentShape.Index} to specify the index of the element to read.", New BacnetDataParameter(currentShape.Index)))

                        ' Read the Output
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the StatusFlags of the MultiState Value", New LiteralParameter(9, 1)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 1 to specify the number of bits to shift.", New BacnetDataParameter(1)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitShiftRight, "Shift the flags to read the Fault"))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 1 to mask the bit.", New BacnetDataParameter(1)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitwiseAnd, "Mask the bit."))
                    ' Ports with no case, such as Input in read mode, emit nothing.
                    Case Else
                        ' Nothing to do.
                End Select
            End If

        End Sub

        ''' <summary>
        ''' Handles an external point. Reads push the index once and pick the element by port.
        ''' Writes go through Input (with priority) or Trigger (without).
        ''' </summary>
        Private Sub GenerateNetworkPoint(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)

            Dim currentShape As ExternalPoint = DirectCast(node.Block, ExternalPoint)

            ' The index push sits ahead of the Select, so the three read cases share it and each
            ' needs only its own PushDevice.
            If generationMode = InstructionGenerationMode.ReadValue Then
                ' ReadValue
                m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, $"Push {currentShape.Index} to specify the index of the element to read.", New BacnetDataParameter(currentShape.Index)))

                Select Case True
                    Case port Is currentShape.OutOutput
                        ' Literal 45 is also the element Input writes, so Out returns the last
                        ' value written to this point.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the external point", New LiteralParameter(45, 1)))
                    Case port Is currentShape.StatusOutput
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the external point status", New LiteralParameter(92, 1)))
                    Case port Is currentShape.UpdateOutput
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the external point update flag", New LiteralParameter(94, 1)))
                End Select
            Else
                ' WriteValue
                Select Case True
                    ' The index is pushed above the value, mirroring the read path, and literal 45
                    ' matches OutOutput.
                    Case port Is currentShape.InputInput
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, $"Push {currentShape.Index} to specify the index of the element to read.", New BacnetDataParameter(currentShape.Index)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PopDeviceWithPriority, "Writes the external point", New LiteralParameter(45, 1)))
                    ' This uses InputInput.IsConnectedPhysically rather than a shape-level check,
                    ' and the error is attached to InputInput, not to the priority port.
                    Case port Is currentShape.PriorityInput
                        If Not currentShape.InputInput.IsConnectedPhysically() Then
                            m_Compiler.Output.AddError(node.Block, Nothing, currentShape.InputInput, node.Block.Document, "Output port must also be connected when priority port is connected", ErrorSeverity.Critical)
                        End If
                    ' The trigger write uses plain PopDevice with literal 93, so it consumes no
                    ' priority operand.
                    Case port Is currentShape.TriggerInput
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, $"Push {currentShape.Index} to specify the index of the element to write.", New BacnetDataParameter(currentShape.Index)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PopDevice, "Writes the external point trigger", New LiteralParameter(93, 1)))
                End Select
            End If

        End Sub

        ''' <summary>
        ''' Internal variables live in element 48 at their Index. With Persist set, they are also
        ''' mirrored to the persistent slot PersistentValueIndex. Writes persist before storing, and
        ''' reads restore once at init and honour a reset flag on every read.
        ''' </summary>
        Private Sub GenerateInternalVariable(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)

            Dim currentShape As InternalVariable = DirectCast(node.Block, InternalVariable)

            ' The persist copy must be taken before the index push; otherwise TOS would be the
            ' index and that would be persisted instead of the value.
            If generationMode = InstructionGenerationMode.WriteValue Then
                ' WriteValue

                ' Write the internal variable value.
                If currentShape.Persist Then
                    ' Copy the value on top (TOS) of the stack
                    m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.Push, "Copy TOS for persisting internal variable value.", m_Compiler.CreateStackPointerParameter(0)))

                    ' Persist the value on top of the stack
                    m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.WritePersistentData, $"Persist value of internal variable #{currentShape.Index} to persistent value #{currentShape.PersistentValueIndex}", New LiteralParameter(currentShape.PersistentValueIndex, 1)))
                End If
                ' After WritePersistentData has consumed the copy, the original value is again
                ' TOS; the index goes on top of it for PopDevice.
                m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, $"Push {currentShape.Index} to specify the index of the element to write.", New BacnetDataParameter(currentShape.Index)))
                m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PopDevice, "Write the internal variable value", New LiteralParameter(48, 1)))
            Else
                ' ReadValue
                Select Case True
                    ' The init sequence is emitted once per IndexProperty.Resource. The Boolean
                    ' compilation state starts False, and later Out reads with the same key skip
                    ' the restore.
                    Case port Is currentShape.OutputOutput
                        ' Read the value on the pin only once to initialize a new CompilationState variable.
                        If currentShape.Persist AndAlso Not m_Compiler.GetCompilationState(Of Boolean)(currentShape.IndexProperty.Resource) Then
                            ' These three init instructions read the persisted value, push the
                            ' index and store it in element 48, so the variable starts from its
                            ' persisted value before the main code runs.
                            m_Compiler.Output.AddInitInstruction(New BacnetInstruction(BacnetInstructionCode.ReadPersistentData, $"Read persistent value #{currentShape.PersistentValueIndex} for the internal variable #{currentShape.Index}", New LiteralParameter(currentShape.PersistentValueIndex, 1)))
                            m_Compiler.Output.AddInitInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, $"Push {currentShape.Index} to specify the index of the element to write.", New BacnetDataParameter(currentShape.Index)))
                            m_Compiler.Output.AddInitInstruction(New BacnetInstruction(BacnetInstructionCode.PopDevice, "Write the internal variable value", New LiteralParameter(48, 1)))
                            ' The flag is set only after the init instructions are added, so the
                            ' current visit still emits them once.
                            m_Compiler.SetCompilationState(Of Boolean)(currentShape.IndexProperty.Resource, True)
                        End If

                        ' This is the plain read. Without Persist, nothing else follows and the
                        ' variable value stays on TOS.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, $"Push {currentShape.Index} to specify the index of the element to read.", New BacnetDataParameter(currentShape.Index)))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the internal variable", New LiteralParameter(48, 1)))

                        ' If the block keeps its value after a restart of the device read the persisted reset flag indicating whether
                        ' the value should be reset as the device was updated and restarted.
                        If currentShape.Persist Then
                            ' Copy the internal variable value on top (TOS) of the stack
                            ' memoryInstruction
                            Dim memoryInstruction = New BacnetInstruction(BacnetInstructionCode.Push, "Copy TOS for persisting internal variable value.", m_Compiler.CreateStackPointerParameter(0))

                            ' Read the reset flag for the variable value.
                            ' Will push the value on top if the stack.
                            ' updateFlagInstruction
                            Dim updateFlagInstruction = New BacnetInstruction(BacnetInstructionCode.ReadResetPersistentValueFlag, $"Read the reset flag for persistent value #{currentShape.PersistentValueIndex}", New LiteralParameter(currentShape.PersistentValueIndex, 1))


                            ' If the reset flag is zero(0) jump to memoryInstruction
                            ' jumpInstruction
                            Dim jumpInstruction As BacnetInstruction = DirectCast(m_Compiler.CreateBranchInstruction(InstructionCode.BranchZero, "If the reset flag is not set, skip the next instructions.", memoryInstruction), BacnetInstruction)


                            ' Drop the internal variable value on TOS.
                            ' dropInstruction
                            Dim dropInstruction = New BacnetInstruction(BacnetInstructionCode.Drop, "Drop the value that is currently on TOS.", m_Compiler.CreateStackPointerParameter(0))

                            ' Push the default value (0) of the internal variable to reset the persistent value
                            ' defaultValueInstruction
                            Dim defaultValueInstruction = New BacnetInstruction(BacnetInstructionCode.PushData, "Push 0 to reset the value", m_Compiler.CreateDataParameter(0))

                            ' Copy the new value on top (TOS) of the stack because it will be written to the internal variable
                            ' and then persisted.
                            ' copyValueInstruction
                            Dim copyValueInstruction = New BacnetInstruction(BacnetInstructionCode.Push, "Copy TOS for writing the internal variable.", m_Compiler.CreateStackPointerParameter(0))

                            ' Specify the index of the internal variable to write in devickeStack.
                            ' pushIndexInstruction
                            Dim pushIndexInstruction = New BacnetInstruction(BacnetInstructionCode.PushData, $"Push {currentShape.Index} to specify the index of the element to write.", New BacnetDataParameter(currentShape.Index))

                            ' Write the new value of the internal variable.
                            ' writeValueInstruction
                            Dim writeValueInstruction = New BacnetInstruction(BacnetInstructionCode.PopDevice, $"Write value of internal variable #{currentShape.Index}", New LiteralParameter(48, 1))

                            ' Persist the new value of the internal variable.
                            ' persistNewValueInstruction
                            Dim persistNewValueInstruction = New BacnetInstruction(BacnetInstructionCode.WritePersistentData, $"Persist value of internal variable #{currentShape.Index} to persistent value #{currentShape.PersistentValueIndex}", New LiteralParameter(currentShape.PersistentValueIndex, 1))

                            ' The instructions were built before emission so that the branch could
                            ' point at memoryInstruction; the emission order here is what runs.
                            ' Starting with [v], reading the flag gives [v, f]. If f is 0, the
                            ' branch goes to the copy and persist, leaving [v]. Otherwise the drop
                            ' removes v, then 0 is pushed, copied and written to the variable, and
                            ' the same copy and persist leave [0].
                            m_Compiler.Output.AddCodeInstruction(updateFlagInstruction)
                            m_Compiler.Output.AddCodeInstruction(jumpInstruction)
                                ' The indented instructions form the reset path, which runs only
                                ' when the flag is nonzero; they replace the variable's value with
                                ' 0 in the device.
                                m_Compiler.Output.AddCodeInstruction(dropInstruction)
                                m_Compiler.Output.AddCodeInstruction(defaultValueInstruction)
                                m_Compiler.Output.AddCodeInstruction(copyValueInstruction)
                                m_Compiler.Output.AddCodeInstruction(pushIndexInstruction)
                                m_Compiler.Output.AddCodeInstruction(writeValueInstruction)
                            ' Both paths meet at this branch target, so every persisted read
                            ' writes back either the unchanged value or the reset 0, and exactly
                            ' one value stays on TOS for the reader.
                            m_Compiler.Output.AddCodeInstruction(memoryInstruction)
                            m_Compiler.Output.AddCodeInstruction(persistNewValueInstruction)
                        End If
                    ' As with the multi-state value, the Number port yields Index + 1 with no
                    ' device access.
                    Case port Is currentShape.NumberOutput
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, $"Push {currentShape.Index + 1} to specify the index for the Number output.", New BacnetDataParameter(currentShape.Index + 1)))
                End Select
            End If

        End Sub

        ''' <summary>
        ''' Reads need no index: MemoryElement alone selects the element. Write mode emits nothing
        ''' here.
        ''' </summary>
        Private Sub GenerateGenericValueReader(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)

            If generationMode = InstructionGenerationMode.ReadValue Then
                Dim currentShape As GenericMemoryElementReader = DirectCast(node.Block, GenericMemoryElementReader)

                ' The block name appears only in the instruction description; MemoryElement is
                ' what drives the read.
                m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, $"Read the {DirectCast(currentShape, Block).Name} output value.", New LiteralParameter(currentShape.MemoryElement, 1)))
            End If

        End Sub

        ''' <summary>
        ''' Only WriteValue mode on Input or Number emits code. No index is pushed, because
        ''' MemoryElement alone addresses the target.
        ''' </summary>
        Private Sub GenerateGenericValueWriter(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)

            If generationMode = InstructionGenerationMode.WriteValue Then
                Dim currentShape As GenericMemoryElementWriter = DirectCast(node.Block, GenericMemoryElementWriter)
                ' The opcode follows the physical connection of PriorityInput: with priority,
                ' PopDeviceWithPriority consumes the extra priority operand, otherwise plain
                ' PopDevice is used.
                If port Is currentShape.InputInput Then
                    If currentShape.PriorityInput.IsConnectedPhysically() Then
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PopDeviceWithPriority, $"Write the {DirectCast(currentShape, Block).Name} input value.", New LiteralParameter(currentShape.MemoryElement, 1)))
                    Else
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PopDevice, $"Write the {DirectCast(currentShape, Block).Name} input value.", New LiteralParameter(currentShape.MemoryElement, 1)))
                    End If
                ElseIf port Is currentShape.NumberInput Then
                    ' When Input is not connected, no PopDevice will consume the stacked operands,
                    ' so they are dropped here. One Drop is always emitted, and a second is added
                    ' when Priority is also connected.
                    If Not currentShape.InputInput.IsConnectedPhysically() Then
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.Drop, "Drop the unused input Number.", New LiteralParameter(0, 1)))
                        If currentShape.PriorityInput.IsConnectedPhysically() Then
                            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.Drop, "Drop the unused input Number.", New LiteralParameter(0, 1)))
                        End If
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' The timer's connected inputs are sorted once and cached. Write mode then handles each
        ''' input port separately, and read mode always reads OutputMemoryElement whatever the port.
        ''' </summary>
        Private Sub GenerateGenericTimer(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)

            Dim currentShape As GenericBacnetTimer = DirectCast(node.Block, GenericBacnetTimer)

            If generationMode = InstructionGenerationMode.WriteValue Then
                ' WriteValue

                Dim connectedPorts As PortCollection = m_Compiler.GetCompilationState(Of PortCollection)(currentShape)
                ' The cache is keyed by the shape itself, so every later port visit of the same
                ' timer sees the same sorted list that OrderStack receives.
                If connectedPorts Is Nothing Then
                    ' Order inputs by priority
                    connectedPorts = New PortCollection()
                    ' GetConnectedPorts replaces the empty collection created just above, and
                    ' SortByPriority(False) fixes the order before it is stored.
                    connectedPorts = currentShape.InputPorts.GetConnectedPorts()
                    connectedPorts.SortByPriority(False)

                    m_Compiler.SetCompilationState(Of PortCollection)(currentShape, connectedPorts)
                End If

                Select Case True
                    ' InitValue emits nothing; it only demands that Reset is connected, reporting
                    ' a critical error on ResetInput otherwise.
                    Case port Is currentShape.InitValueInput
                        If Not currentShape.ResetInput.IsConnectedPhysically() Then
                            '  ResetInput is mandatory.
                            m_Compiler.Output.AddError(node.Block, Nothing, currentShape.ResetInput, node.Block.Document, "When ""InitValue"" is connected, ""Reset"" must be connected too.", ErrorSeverity.Critical)
                        End If
                    ' SetTimerValue carries no parameter, so whatever it uses must already be on
                    ' the stack when Reset is visited.
                    Case port Is currentShape.ResetInput
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.SetTimerValue, "Set value of timer"))
                    ' The value is written to element 56 with no index pushed, unlike the
                    ' multi-state and external point writes.
                    Case port Is currentShape.InputInput
                        ' Activate/deactivate the timer
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PopDevice, "Enable value of timer", New LiteralParameter(56, 1)))
                    ' If the block is not connected, only an error on InputInput is recorded and
                    ' no code is emitted.
                    Case port Is currentShape.NumberInput
                        If Not currentShape.IsBlockConnected() Then
                            m_Compiler.Output.AddError(node.Block, Nothing, currentShape.InputInput, node.Block.Document, "Either input or output port must be connected", ErrorSeverity.Critical)
                        Else
                            ' Linked inputs compare code is used to generate the instruction for each
                            ' with the proper index
                            ' Index use for a specific timer is the value of the prop of the input port "Index"
                            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.Decrement, "Decrement the index by 1 to match code", m_Compiler.CreateStackPointerParameter(0)))
                            ' After the decrement (for example an index of 3 becomes 2),
                            ' OrderStack receives the cached sorted inputs, the connected outputs
                            ' and the inputs needing no index, with a final argument of 0.
                            OrderStack(currentShape.NumberInput, False, connectedPorts, currentShape.OutputPorts.GetConnectedPorts(), currentShape.ListOfInputsNotNeedingIndex, 0)
                        End If
                End Select
            Else
                ' ReadValue
                m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the Generic Timer Output value.", New LiteralParameter(currentShape.OutputMemoryElement, 1)))
            End If

        End Sub

#End Region

#End Region

    End Class

End Namespace
