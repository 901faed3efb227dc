' Emits stack-machine BACnet instructions for several device-specific blocks when the stack-based
' compiler needs the value of one of their ports read or written. Each generator casts node.Block
' to its concrete block type and picks a branch from the generation mode and the port being
' compiled. It then appends instructions to the shared m_Compiler.Output. Most reads push an
' element index with PushData and then a PushDevice carrying a one-byte property literal. Writes
' push the index and then a PopDevice variant, so the index is on top of the stack when the pop
' runs. Configuration problems are reported through Output.AddError and the method carries on
' rather than throwing.
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.Bacnet

Namespace Compilation.Bacnet
    Partial Public Class BacnetCompilation

#Region "Special cases"

        ''' <summary>
        ''' Runs once per port being compiled and works in two phases: it first resolves the open
        ''' and close element indices from the selected floating-pair resource, then it branches on
        ''' mode and port. Ports for the block's own position and open/close states address
        ''' block.Index. Priority, override and effective-output ports address the separate open or
        ''' close element named by the resource. A port that matches no branch produces no
        ''' instructions.
        ''' </summary>
        Private Sub GenerateFloatingOutput(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
            ' openIndex and closeIndex start at the Integer default of 0. They only receive real
            ' values when a resource is selected, so every branch that uses them depends on the
            ' first phase.
            Dim block = DirectCast(node.Block, BacnetFloatingOutput), openIndex As Integer, closeIndex As Integer

            ' The NumberOutput branch casts the resource again, so that port also checks for a
            ' selected resource and emits nothing without one.
            If block.IndexProperty.Resource IsNot Nothing Then
                ' The resource's CloseOutput and OpenOutput values are converted with CInt into
                ' element indices. For example, a pair whose OpenOutput is 2 and CloseOutput is 3
                ' makes the open-side ports push 2 and the close-side ports push 3.
                closeIndex = CInt(DirectCast(block.IndexProperty.Resource, BacnetFloatingOutputResource).CloseOutput.Value)
                openIndex = CInt(DirectCast(block.IndexProperty.Resource, BacnetFloatingOutputResource).OpenOutput.Value)
            ElseIf Not m_Compiler.GetCompilationState(Of Boolean)(block) Then
                ' The per-block Boolean compilation state is set before the error is added, and it
                ' is checked before adding. If this method runs for five ports of the same block
                ' with no resource, only the first call reports the error.
                m_Compiler.SetCompilationState(Of Boolean)(block, True)
                ' The error is attached to the block with no specific port and is marked Critical.
                ' Execution continues, so the port branches below still run, and openIndex and
                ' closeIndex remain 0.
                m_Compiler.Output.AddError(node.Block, Nothing, Nothing, node.Block.Document,
                                           "A valid floating pair must be selected.",
                                           ErrorSeverity.Critical)
            End If

            ' In WriteValue mode only the priority and position inputs are handled. Every other
            ' branch of this method belongs to reading an output.
            If generationMode = InstructionGenerationMode.WriteValue Then

                ' Connecting the priority input without the position input is an error, and it is
                ' reported against the PositionInput port so the user is pointed at the missing
                ' link. When both are connected, the priority port itself emits nothing here, and
                ' the position port's write uses the priority variant of the pop.
                If port Is block.PriorityInput AndAlso Not block.IsPositionInputConnected Then
                    m_Compiler.Output.AddError(node.Block, Nothing, block.PositionInput, node.Block.Document,
                                               "Input position port must also be connected when priority port is connected",
                                               ErrorSeverity.Critical)
                ElseIf port Is block.PositionInput Then

                    ' Push the index of the element to write.
                    m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, $"Push {block.Index} to specify the index of the element to write.",
                                                                              New InstructionParameter() {New BacnetDataParameter(block.Index)}))
                    'Write (with priority).
                    m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PopDeviceWithPriority, "Write the Position value.",
                                                                               New InstructionParameter() {New LiteralParameter(73, 1)}))

                End If

            ElseIf port Is block.PositionOutput Then

                ' The position read pushes the block's own index and then reads the property
                ' literal 73. The position write above uses the same literal.
                m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, $"Push {block.Index} to specify the index of the element to read.",
                                                                               New InstructionParameter() {New BacnetDataParameter(block.Index)}))
                m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the Position value.",
                                                                           New InstructionParameter() {New LiteralParameter(73, 1)}))

            ElseIf port Is block.NumberOutput AndAlso block.IndexProperty.Resource IsNot Nothing Then

                'The additional output references the analog output context 
                m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, $"Push {block.Index + 1} to specify the index for the Number output.",
                                                                           New InstructionParameter() {New BacnetDataParameter(DirectCast(block.IndexProperty.Resource, BacnetFloatingOutputResource).Index + 1)}))

            ElseIf port Is block.CloseStateOutput Then

                ' The close-state read uses block.Index like the position read, and only the
                ' property literal differs: 75 for the close state against 74 for the open state.
                m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, $"Push {block.Index} to specify the index of the element to read.",
                                                                           New InstructionParameter() {New BacnetDataParameter(block.Index)}))
                m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the Close state.",
                                                                           New InstructionParameter() {New LiteralParameter(75, 1)}))

            ElseIf port Is block.OpenStateOutput Then

                ' The open-state read mirrors the close-state read above with literal 74.
                m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, $"Push {block.Index} to specify the index of the element to read.",
                                                                           New InstructionParameter() {New BacnetDataParameter(block.Index)}))
                m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the Open state.",
                                                                           New InstructionParameter() {New LiteralParameter(74, 1)}))


            ElseIf port Is block.OpenPriorityOutput Then

                ' Both priority ports read property literal 88 and differ only in the element they
                ' address. With OpenOutput 2 and CloseOutput 3, the open priority emits "push 2,
                ' read 88" and the close priority emits "push 3, read 88".
                m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, $"Push {openIndex} to specify the index of the element to read.",
                                                                           New InstructionParameter() {New BacnetDataParameter(openIndex)}))
                m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the Open Priority value.",
                                                                           New InstructionParameter() {New LiteralParameter(88, 1)}))


            ElseIf port Is block.ClosePriorityOutput Then

                ' The close-side counterpart of the open priority read uses closeIndex taken from
                ' the resource's CloseOutput.
                m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, $"Push {closeIndex} to specify the index of the element to read.",
                                                                           New InstructionParameter() {New BacnetDataParameter(closeIndex)}))
                m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the Close Priority value.",
                                                                           New InstructionParameter() {New LiteralParameter(88, 1)}))


            ElseIf port Is block.OpenOverrideSwitch Then
                ' The open-side override switch, override potentiometer and effective output read
                ' literals 111, 110 and 112 from the openIndex element. The close side repeats the
                ' same three literals against closeIndex.
                m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, $"Push {openIndex} to specify the index of the element to read.",
                                                                           New InstructionParameter() {New BacnetDataParameter(openIndex)}))
                m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the override switch",
                                                                             New InstructionParameter() {New LiteralParameter(111, 1)}))

            ElseIf port Is block.OpenOverridePotentiometer Then
                ' The override potentiometer read uses literal 110 on the open element. It is
                ' distinct from the switch (111) only by that literal.
                m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, $"Push {openIndex} to specify the index of the element to read.",
                                                                           New InstructionParameter() {New BacnetDataParameter(openIndex)}))
                m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the override potentiometer",
                                                                             New InstructionParameter() {New LiteralParameter(110, 1)}))

            ElseIf port Is block.OpenEffectiveOutput Then
                ' The effective output read on the open element uses literal 112.
                m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, $"Push {openIndex} to specify the index of the element to read.",
                                                                           New InstructionParameter() {New BacnetDataParameter(openIndex)}))
                m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the effective output value",
                                                                             New InstructionParameter() {New LiteralParameter(112, 1)}))

            ElseIf port Is block.CloseOverrideSwitch Then
                ' This begins the close-side mirror of the three override and effective reads.
                ' Only the pushed index changes from openIndex to closeIndex.
                m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, $"Push {closeIndex} to specify the index of the element to read.",
                                                                       New InstructionParameter() {New BacnetDataParameter(closeIndex)}))
                m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the override switch",
                                                                         New InstructionParameter() {New LiteralParameter(111, 1)}))

            ElseIf port Is block.CloseOverridePotentiometer Then
                ' The close-side potentiometer read uses the same literal 110 as the open side.
                m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, $"Push {closeIndex} to specify the index of the element to read.",
                                                                       New InstructionParameter() {New BacnetDataParameter(closeIndex)}))
                m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the override potentiometer",
                                                                         New InstructionParameter() {New LiteralParameter(110, 1)}))


            ElseIf port Is block.CloseEffectiveOutput Then
                ' The close-side effective output read uses literal 112 against closeIndex, the
                ' last port this method handles.
                m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, $"Push {closeIndex} to specify the index of the element to read.",
                                                                           New InstructionParameter() {New BacnetDataParameter(closeIndex)}))
                m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the effective output value",
                                                                             New InstructionParameter() {New LiteralParameter(112, 1)}))
            End If

        End Sub

        ''' <summary>
        ''' Produces code for one port only: reading the reliability output. Any other port, and
        ''' every write, results in no instructions.
        ''' </summary>
        Private Sub GenerateLcdScreen(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
            Dim block = DirectCast(node.Block, BacnetLcdScreen)

            ' The LCD screen is always addressed as element 0, never through a block index, so
            ' only the property literal 164 distinguishes this read.
            If generationMode = InstructionGenerationMode.ReadValue AndAlso port Is block.ReliabilityOutput Then
                'Push 0 to specify the first element of the array.
                m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 0 to specify the index of the element to read.", New BacnetDataParameter(0)))

                'Push LiteralParameter to specify the Property identifier (164 for Reliability).
                m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the Reliability of the Lcd Screen", New LiteralParameter(164, 1)))
            End If

        End Sub

        ''' <summary>
        ''' Maps a generic extension port onto one of the extension's registers by the port's name
        ''' and the compilation direction. It then emits an index push followed by a register read
        ''' or write whose property literal depends on the register's data type.
        ''' </summary>
        Private Sub GenerateGenericExtension(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
            Dim block = DirectCast(node.Block, BacnetGenericExtension)
            Dim resource As BacnetGenericExtensionRegisterResource
            Dim index As Integer
            Dim dataType As Configuration.Common.GenericExtensionRegisterDataType
            Dim direction As Configuration.Common.GenericExtensionRegisterDirection

            ' Writing goes to registers declared with the Input direction, and reading comes from
            ' registers declared with the Output direction. The lookup below finds a register only
            ' if its declared direction matches the mode.
            direction = If(generationMode = InstructionGenerationMode.WriteValue, Configuration.Common.GenericExtensionRegisterDirection.Input, Configuration.Common.GenericExtensionRegisterDirection.Output)

            ' The block's selected resource is cast to a generic extension resource, and the
            ' register is found by port name together with the direction chosen above.
            resource = (DirectCast(block.IndexProperty.Resource, BacnetGenericExtensionResource)).GetRegisterResourceByName(port.Name, direction)
            ' The element index comes from the register resource for this particular port name, so
            ' two ports on the same register can address different elements.
            index = resource.GetPortRegisterIndex(port.Name)

            ' Both modes push the same index, and the register's data type only selects the
            ' property literal. Float writes use 175 and other types use 173, while Float reads
            ' use 176 and other types use 174.
            If generationMode = InstructionGenerationMode.WriteValue Then
                dataType = resource.DataType
                ' Any data type other than Float falls to Case Else and shares one literal per
                ' direction.
                Select Case dataType
                    Case Configuration.Common.GenericExtensionRegisterDataType.Float
                        'Push index of the element to write.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, $"Push {index} to specify the index of the element to read.", New InstructionParameter() {New BacnetDataParameter(index)}))
                        'Write the value.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PopDevice, $"Write the register {port.Name}", New InstructionParameter() {New LiteralParameter(175, 1)}))
                    ' Non-Float writes use PopDevice with literal 173 and the same index push as
                    ' the Float case.
                    Case Else
                        'Push index of the element to write.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, $"Push {index} to specify the index of the element to read.", New InstructionParameter() {New BacnetDataParameter(index)}))
                        'Write the value.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PopDevice, $"Write the register {port.Name}", New InstructionParameter() {New LiteralParameter(173, 1)}))
                End Select
            Else
                ' The data type is read again in the read branch to choose between 176 and 174.
                dataType = resource.DataType
                Select Case dataType
                    Case Configuration.Common.GenericExtensionRegisterDataType.Float
                        'Push index of the element to read.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, $"Push {index} to specify the index of the element to read.", New InstructionParameter() {New BacnetDataParameter(index)}))
                        'Read the value.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, $"Read the register {port.Name}", New InstructionParameter() {New LiteralParameter(176, 1)}))
                    ' Non-Float register reads use literal 174.
                    Case Else
                        'Push index of the element to read.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, $"Push {index} to specify the index of the element to read.", New InstructionParameter() {New BacnetDataParameter(index)}))
                        'Read the value.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, $"Read the register {port.Name}", New InstructionParameter() {New LiteralParameter(174, 1)}))
                End Select
            End If

        End Sub

        ''' <summary>
        ''' Derives both an element index and a port type from the port name. The port type decides
        ''' which property is read or written. Status-flag port types extract a single bit from the
        ''' flags value with a shift followed by a mask.
        ''' </summary>
        Private Sub GenerateWirelessModule(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
            Dim block = DirectCast(node.Block, BacnetWirelessModule)
            Dim portType As BacnetWirelessModulePortType
            Dim index As Integer

            'Determine which port this is.
            index = block.GetInputIndexFromPortName(port.Name)
            ' The port type, not the index, drives the Select Case blocks below. The name-derived
            ' index is used by every case except RSSI.
            portType = block.GetPortTypeFromPortName(port.Name)

            ' In write mode only AlarmSetpoint and AlarmValue ports emit code, and both write the
            ' same literal 114. Other port types produce nothing when written.
            If generationMode = InstructionGenerationMode.WriteValue Then
                Select Case portType
                    Case BacnetWirelessModulePortType.AlarmSetpoint, BacnetWirelessModulePortType.AlarmValue
                        'Push index of the element to write.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, $"Push {index} to specify the index of the element to read.", New InstructionParameter() {New BacnetDataParameter(index)}))
                        'Write the value.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PopDevice, "Write the AlarmValue/AlarmSetpoint Input", New InstructionParameter() {New LiteralParameter(114, 1)}))
                End Select

            Else
                ' Each read starts by pushing the element index. The flag cases then push the
                ' StatusFlags property (literal 22) and isolate one bit with "push shift,
                ' BitShiftRight, push 1, BitwiseAnd".
                Select Case portType
                    ' The fault flag sits at bit 1. With a flags value of 10 (binary 1010),
                    ' shifting right by 1 gives 5, and 5 AND 1 gives 1, so the port reads 1.
                    Case BacnetWirelessModulePortType.Fault
                        'Push the index of the element to read.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, $"Push {index} to specify the index of the element to read.", New InstructionParameter() {New BacnetDataParameter(index)}))
                        'Read the StatusFlags.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the StatusFlags of the Wireless Input", New InstructionParameter() {New LiteralParameter(22, 1)}))
                        'Push the operand to shift the flags value to get the fault flag.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 1 to specify the number of bits to shift.",
                                                                               New InstructionParameter() {New BacnetDataParameter(1)}))
                        'Shift right the flag to get the correct bit at position 0.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitShiftRight, "Shift the flags to read the Fault"))
                        'Push the operand to apply the bitwise AND operator to mask the fault bit.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 1 to mask the bit.",
                                                                           New InstructionParameter() {New BacnetDataParameter(1)}))
                        'Apply the bitwise AND operator on the flags.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitwiseAnd, "Mask the bit."))

                    ' The out-of-service flag sits at bit 3. With flags 10 (binary 1010), a shift
                    ' of 3 gives 1, and 1 AND 1 gives 1. With flags 2 (binary 0010), the shift
                    ' gives 0, so the result is 0.
                    Case BacnetWirelessModulePortType.OutOfService
                        'Push the index of the element to read.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, $"Push {index} to specify the index of the element to read.", New InstructionParameter() {New BacnetDataParameter(index)}))
                        'Read the StatusFlags.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the StatusFlags of the Wireless Input", New InstructionParameter() {New LiteralParameter(22, 1)}))
                        'Push the operand to shift the flags value to get the out of service flag.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 3 to specify the number of bits to shift.",
                                                                               New InstructionParameter() {New BacnetDataParameter(3)}))
                        'Shift right the flag to get the correct bit at position 0.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitShiftRight, "Shift the flags to read the OutOfService"))
                        'Push the operand to apply the bitwise AND operator to mask the out of service bit.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 1 to mask the bit.",
                                                                           New InstructionParameter() {New BacnetDataParameter(1)}))
                        'Apply the bitwise AND operator on the flags.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitwiseAnd, "Mask the bit."))

                    ' Reliability is a separate property (literal 24), so it is pushed directly
                    ' without any shifting or masking.
                    Case BacnetWirelessModulePortType.Reliability
                        'Push the index of the element to read.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, $"Push {index} to specify the index of the element to read.", New InstructionParameter() {New BacnetDataParameter(index)}))
                        'Read the Reliability.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the Reliability of the Wireless Input", New InstructionParameter() {New LiteralParameter(24, 1)}))

                    ' InAlarm is bit 0, so the shift by 0 leaves the value unchanged and the mask
                    ' alone isolates it. With flags 10 (binary 1010), 10 AND 1 gives 0.
                    Case BacnetWirelessModulePortType.InAlarm
                        'Push the index of the element to read.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, $"Push {index} to specify the index of the element to read.", New InstructionParameter() {New BacnetDataParameter(index)}))
                        'Read the StatusFlags
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the StatusFlags of the Wireless Input", New InstructionParameter() {New LiteralParameter(22, 1)}))
                        'Push the operand to shift the flags value to get the InAlarm flag.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 0 to specify the number of bits to shift.",
                                                                           New InstructionParameter() {New BacnetDataParameter(0)}))
                        'Shift right the flag to get the in alarm bit at position 0.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitShiftRight, "Shift the flags to read the InAlarm"))
                        'Push the operand to apply the bitwise AND operator to mask the in alarm bit.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 1 to mask the bit.",
                                                                           New InstructionParameter() {New BacnetDataParameter(1)}))
                        'Apply the bitwise AND operator on the flags.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitwiseAnd, "Mask the bit."))

                    ' The Update port reads literal 128 at the name-derived index.
                    Case BacnetWirelessModulePortType.Update
                        'Push the index of the element to read.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, $"Push {index} to specify the index of the element to read.", New InstructionParameter() {New BacnetDataParameter(index)}))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the port Update value.", New InstructionParameter() {New LiteralParameter(128, 1)}))

                    ' RSSI does not use the index taken from the port name. It uses the block's
                    ' RSSI input index instead, where -1 means no element is available.
                    Case BacnetWirelessModulePortType.RSSI
                        index = block.GetRSSIInputIndex
                        ' When no index is available, a Critical error is reported against the
                        ' block.
                        If index = -1 Then
                            m_Compiler.Output.AddError(node.Block, Nothing, Nothing, node.Block.Document,
                                                       "No more resource available for 'wireless input'. Maximum number of the wireless module resources are already in use.",
                                                       ErrorSeverity.Critical)
                            ' The method returns before any instruction is emitted, so no index
                            ' push is left without its matching device read.
                            Return
                        End If
                        'Push the index of the element to read.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, $"Push {index} to specify the index of the element to read.", New InstructionParameter() {New BacnetDataParameter(index)}))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the port RSSI value.", New InstructionParameter() {New LiteralParameter(170, 1)}))

                    ' Any port type not listed above reads the wireless input value itself with
                    ' literal 21.
                    Case Else
                        'Push the index of the element to read.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, $"Push {index} to specify the index of the element to read.", New InstructionParameter() {New BacnetDataParameter(index)}))
                        'Read the value.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the wireless input", New InstructionParameter() {New LiteralParameter(21, 1)}))
                End Select

            End If
        End Sub

        ''' <summary>
        ''' Handles only reads. Writing to a scan-time block produces no instructions.
        ''' </summary>
        Private Sub GenerateCodeScanTime(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
            If generationMode = InstructionGenerationMode.ReadValue Then
                ' The block's ScanTimeUnit enum is cast to its integer value and carried as a
                ' one-byte literal of the single GetScanTime instruction. No element index is
                ' pushed beforehand.
                Dim block = DirectCast(node.Block, CodeScanTime)

                'Push a literal to specify the unit to use.
                m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.GetScanTime, "Read code scan time", New LiteralParameter(CInt(block.ScanTimeUnit), 1)))
            End If
        End Sub

        ''' <summary>
        ''' Maps the output port to an RTC component and emits one ReadRealTimeClock instruction
        ''' that carries that component. No index is pushed first.
        ''' </summary>
        Private Sub GenerateRealTimeClock(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
            Dim block = DirectCast(node.Block, BacnetRealTimeClock)
            Dim component As BacnetRealTimeClockComponent
            Dim instruction As BacnetInstruction

            'Read the right part of the RTC.
            Select Case True
                ' Select Case True tests each Case in order and takes the first port whose
                ' identity matches. If none matches, component keeps the zero default of its enum
                ' type.
                Case port Is block.YearOutput
                    component = BacnetRealTimeClockComponent.Year
                Case port Is block.MonthOutput
                    component = BacnetRealTimeClockComponent.Month
                Case port Is block.DayOutput
                    component = BacnetRealTimeClockComponent.Day
                Case port Is block.HourOutput
                    component = BacnetRealTimeClockComponent.Hour
                Case port Is block.MinuteOutput
                    component = BacnetRealTimeClockComponent.Minute
                Case port Is block.SecondOutput
                    component = BacnetRealTimeClockComponent.Second
                Case port Is block.DayOfWeekOutput
                    component = BacnetRealTimeClockComponent.DayOfWeek
            End Select

            ' The component's enum name goes into the instruction's description text, and its
            ' numeric value becomes the one-byte literal that selects the part of the clock to
            ' read.
            instruction = New BacnetInstruction(BacnetInstructionCode.ReadRealTimeClock, $"Read the {component.ToString} from the RTC", New LiteralParameter(CInt(component), 1))

            ' Exactly one instruction is appended for every port passed in, including a port that
            ' matched none of the cases above.
            m_Compiler.Output.AddCodeInstruction(instruction)
        End Sub

#End Region

    End Class
End Namespace
