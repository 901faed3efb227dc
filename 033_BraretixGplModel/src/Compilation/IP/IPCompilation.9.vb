' Turns one port of one of three kinds of network object block into stack instructions for the IP
' compiler. Each generator first checks the block's resource index with VerifyResourceIndex, then
' branches on the generation mode and on which of the block's ports is being compiled. Most reads
' and writes have the same two-step shape: push the block's Index as data, then issue a device
' push or pop whose literal parameter selects the property number on that element. Instructions go
' to the output of the m_Compiler field, while connection errors go to the output of the compiler
' argument. A port that matches no case in a branch produces no instructions.
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.IP

Namespace Compilation.IP
    Partial Public Class IPCompilation

#Region "Private members"
#End Region

#Region "Code Generation Methods"

        ''' <summary>
        ''' Emits the instructions for one port of a network value block. In ReadValue mode it emits
        ''' a device push and in WriteValue mode a device pop, each preceded by the index. The
        ''' node's block must be a BacnetIPNetworkValue, since it is converted to that type on
        ''' entry.
        ''' </summary>
        Protected Overridable Sub GenerateNetworkValue(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
            Dim block As BacnetIPNetworkValue = node.Block

            ' If the resource index fails verification, the method returns before emitting
            ' anything, so no partial instruction sequence is written for this port.
            If (Not VerifyResourceIndex(compiler, block)) Then
                Return
            End If

            ' Only ReadValue and WriteValue are handled, so any other mode emits nothing after the
            ' index check.
            Select Case generationMode

                ' Every read except NumberOutput uses the same pair: PushData with block.Index,
                ' then PushDevice with a literal naming the property, so the index instruction
                ' always comes right before the device push.
                Case InstructionGenerationMode.ReadValue
                    Select Case port
                        Case block.OutputOutput '0x2D (45) Present Value
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, $"Push {block.Index} to specify the index of the element to read.",
                                                                                   New IPDataParameter(block.Index)))
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, $"Read the external point",
                                                                                   New LiteralParameter(45.0, 2)))

                        Case block.StatusOutput '0x5C (92) eStatusFlags
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, $"Push {block.Index} to specify the index of the element to read.",
                                                                                   New IPDataParameter(block.Index)))
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, $"Read the external point status",
                                                                                   New LiteralParameter(92.0, 2)))

                        Case block.UpdateOutput '0x5E (94) Update flag
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, $"Push {block.Index} to specify the index of the element to read.",
                                                                                   New IPDataParameter(block.Index)))
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, $"Read the external point update flag",
                                                                                   New LiteralParameter(94.0, 2)))

                        ' NumberOutput reads nothing from the device and only pushes the index
                        ' plus one, so a block with Index 4 yields the constant 5.
                        Case block.NumberOutput
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, $"Push {block.Index + 1} to specify the index for the Number output.",
                                                                                   New IPDataParameter(block.Index + 1)))

                        ' Priority and Reliability read properties 258 and 259 of the same
                        ' element, using the same index-then-PushDevice pattern as the outputs
                        ' above.
                        Case block.PriorityOutput
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, $"Push {block.Index} to specify the index of the element to read.",
                                                                                   New IPDataParameter(block.Index)))

                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, $"Read the remote object Priority value.",
                                                                                   New LiteralParameter(258.0, 2)))

                        Case block.ReliabilityOutput
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, $"Push {block.Index} to specify the index of the element to read.",
                                                                                   New IPDataParameter(block.Index)))

                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, $"Read the remote object Reliability value.",
                                                                                   New LiteralParameter(259.0, 2)))
                    End Select

                Case InstructionGenerationMode.WriteValue 'Only non readonly can be used in a write
                    Select Case port
                        ' The input value is written with PopDeviceWithPriority to property 45,
                        ' the same property that the OutputOutput read uses, so reads and writes
                        ' of this block target the same element and property.
                        Case block.InputInput
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, $"Push {block.Index} to specify the index of the element to read.",
                                                                                   New IPDataParameter(block.Index)))

                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDeviceWithPriority, $"Writes the external point",
                                                                                   New LiteralParameter(45.0, 2)))

                        Case block.PriorityInput
                            'priority is an optional port
                            'if it is linked the input port must be linked
                            If (Not block.InputInput.IsConnectedPhysically) Then
                                ' The check uses IsConnectedPhysically and reports the error
                                ' against InputInput, pointing the user at the port that needs a
                                ' link. When the input is connected, this case emits no
                                ' instructions at all.
                                compiler.Output.AddError(node.Block, Nothing, block.InputInput, node.Block.Document, "Input port must also be connected when priority port is connected")
                                ' Returning here ends generation for this port once the error is
                                ' recorded.
                                Return
                            End If

                        Case block.TriggerInput
                            'push 93 = trigger for external point update
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, $"Push {block.Index} to specify the index of the element to write.",
                                                                                   New IPDataParameter(block.Index)))

                            ' Unlike the input write, the trigger uses plain PopDevice and targets
                            ' property 93 at the same index.
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, $"Writes the external point trigger",
                                                                                   New LiteralParameter(93.0, 2)))


                        ' No index is pushed in this case; all trend log instructions come from
                        ' the delegated call.
                        Case block.TriggerTrendLogInput

                            ' The block's index resource is cast to BacnetIPNetworkValueResource
                            ' to find its trend log, and CType throws an InvalidCastException if
                            ' the resource is of another type. The trend log instructions are then
                            ' delegated to GenerateTriggerTrendLogInstructions with the same
                            ' compiler, node and port.
                            Dim trendLog As BacnetIPTrendLogResource = CType(block.IndexProperty.Resource, BacnetIPNetworkValueResource).GetTrendLogResource()
                            GenerateTriggerTrendLogInstructions(compiler, node, port, trendLog)

                    End Select
            End Select
        End Sub

        ''' <summary>
        ''' Emits instructions for one port of a multi-state value block, which must be a
        ''' BacnetIPMultiStateValue. WriteValue is handled before ReadValue. Apart from
        ''' NumberOutput, every read pushes the index and then reads a property, and the three
        ''' status-flag outputs add a shift-and-mask sequence to isolate one bit.
        ''' </summary>
        Protected Overridable Sub GenerateMultiStateValue(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
            Dim block As BacnetIPMultiStateValue = node.Block

            ' Same guard as for the network value: an unverified resource index ends generation
            ' with nothing emitted.
            If (Not VerifyResourceIndex(compiler, block)) Then
                Return
            End If

            Select Case generationMode
                Case InstructionGenerationMode.WriteValue
                    Select Case port
                        Case block.InputInput
                            'push index value
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, $"Push {block.Index} to specify the index of the element to write.",
                                                                                   New IPDataParameter(block.Index)))

                            ' The present value is written with PopDeviceWithPriority to property
                            ' 8, which OutOutput also reads, so the write and the read of this
                            ' block meet on the same property.
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDeviceWithPriority, $"Write the MultiState value",
                                                                                   New LiteralParameter(8.0, 2)))

                        Case block.PriorityInput
                            'priority is an optional port
                            'if it is linked the input port must be linked
                            If (Not block.IsInputConnected) Then
                                ' Here the connection test uses IsInputConnected and the error
                                ' points at the PriorityInput port. When the input is connected,
                                ' this case emits no instructions.
                                compiler.Output.AddError(node.Block, Nothing, block.PriorityInput, node.Block.Document, "Input port must also be connected when priority port is connected")
                                Return
                            End If

                        Case block.TriggerTrendLogInput

                            ' Here the resource is cast to BacnetIPObjectResource before the trend
                            ' log is requested, and a resource of another type makes CType throw.
                            ' As with the network value, no index is pushed before delegating.
                            Dim trendLog As BacnetIPTrendLogResource = CType(block.IndexProperty.Resource, BacnetIPObjectResource).GetTrendLogResource()
                            GenerateTriggerTrendLogInstructions(compiler, node, port, trendLog)

                        ' The broadcast trigger and the alarm inhibit are plain PopDevice writes
                        ' to properties 173 and 215, each preceded by the index.
                        Case block.TriggerBroadcastInput
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, $"Push {block.Index} to specify the index of the element to write.",
                                                                                   New IPDataParameter(block.Index)))

                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, $"Writes the MultiState value broadcast trigger",
                                                                                   New LiteralParameter(173.0, 2)))


                        Case block.AlarmInhibitInput
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, $"Push {block.Index} to specify the index of the element to write.",
                                                                                   New IPDataParameter(block.Index)))

                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, $"Writes the MultiState value alarm inhibit",
                                                                                   New LiteralParameter(215.0, 2)))
                    End Select

                ' Reads are emitted only for the listed outputs, and any other port in ReadValue
                ' mode falls through the Select Case with no output.
                Case InstructionGenerationMode.ReadValue
                    Select Case port
                        Case block.OutOutput 'Property 0x08 (8) PresentValue
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, $"Push {block.Index} to specify the index of the element to read.",
                                                                                   New IPDataParameter(block.Index)))

                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, $"Read the multi state value",
                                                                                   New LiteralParameter(8.0, 2)))

                        ' As with the network value, the Number output is the constant Index + 1
                        ' and touches no device property.
                        Case block.NumberOutput
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, $"Push {block.Index + 1} to specify the index for the Number output.",
                                                                                   New IPDataParameter(block.Index + 1)))

                        ' OutOfService, InAlarm and Fault each read the StatusFlags property 9 and
                        ' then extract a single bit from it.
                        Case block.OutOfServiceOutput
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, $"Push {block.Index} to specify the index of the element to read.",
                                                                                   New IPDataParameter(block.Index)))

                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, $"Read the StatusFlags of the MultiState Value",
                                                                                   New LiteralParameter(9.0, 2)))

                            ' The shift count is the integer value of the StatusFlags enum member,
                            ' so the bit position comes from that enum. For example, if the member
                            ' were 2 and the flags read as binary 0101, shifting right by 2 gives
                            ' 01 and the mask below yields 1.
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, $"Push {CInt(Network.Data.Bacnet.StatusFlags.OutOfService)} to specify the number of bits to shift.",
                                                                                   New IPDataParameter(CInt(Network.Data.Bacnet.StatusFlags.OutOfService))))

                            ' BitShiftRight works on the flags and the shift count pushed just
                            ' before it, moving the wanted bit into position zero.
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the OutOfService"))

                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 1 to mask the bit.",
                                                                                   New IPDataParameter(&H1)))

                            ' ANDing with 1 clears every higher bit, so the output is 0 or 1
                            ' whatever other flags are set.
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit."))

                        ' Priority for this block is read from property 86, not the 258 used by
                        ' the network value block.
                        Case block.PriorityOutput
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, $"Push {block.Index} to specify the index of the element to read.",
                                                                                   New IPDataParameter(block.Index)))

                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, $"Read the Priority value.",
                                                                                   New LiteralParameter(86.0, 2)))

                        Case block.UpdateOutput 'Property 0x61 (97) Update flag
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, $"Push {block.Index} to specify the index of the element to read.",
                                                                                   New IPDataParameter(block.Index)))

                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, $"Read the Priority value.",
                                                                                   New LiteralParameter(97.0, 2)))

                        ' Same five-step sequence as OutOfService, differing only in the enum
                        ' member used as the shift count.
                        Case block.InAlarmOutput
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, $"Push {block.Index} to specify the index of the element to read.",
                                                                                   New IPDataParameter(block.Index)))

                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, $"Read the StatusFlags of the MultiState Value",
                                                                                   New LiteralParameter(9.0, 2)))

                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, $"Push {CInt(Network.Data.Bacnet.StatusFlags.InAlarm)} to specify the number of bits to shift.",
                                                                                   New IPDataParameter(CInt(Network.Data.Bacnet.StatusFlags.InAlarm))))

                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the InAlarm"))

                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 1 to mask the bit.",
                                                                                   New IPDataParameter(&H1)))

                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit."))

                        ' Again a StatusFlags read followed by shift and mask, this time with the
                        ' Fault member as the shift count.
                        Case block.FaultOutput
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, $"Push {block.Index} to specify the index of the element to read.",
                                                                                   New IPDataParameter(block.Index)))

                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, $"Read the StatusFlags of the MultiState Value",
                                                                                   New LiteralParameter(9.0, 2)))

                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, $"Push {CInt(Network.Data.Bacnet.StatusFlags.Fault)} to specify the number of bits to shift.",
                                                                                   New IPDataParameter(CInt(Network.Data.Bacnet.StatusFlags.Fault))))

                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the Fault"))

                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 1 to mask the bit.",
                                                                                   New IPDataParameter(&H1)))

                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit."))

                    End Select
            End Select
        End Sub

        ''' <summary>
        ''' Emits read instructions for one output of a notification class block, which must be a
        ''' BacnetIPNotificationClass. Any generation mode other than WriteValue is handled as a
        ''' read. WriteValue emits nothing, because no ports are handled in that mode.
        ''' </summary>
        Protected Overridable Sub GenerateNotificationClass(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
            Dim block As BacnetIPNotificationClass = node.Block

            ' An unverified resource index ends generation before any instruction is written.
            If (Not VerifyResourceIndex(compiler, block)) Then
                Return
            End If

            ' The test excludes WriteValue instead of matching ReadValue, so every other mode
            ' value takes the read path.
            If (generationMode <> InstructionGenerationMode.WriteValue) Then
                Select Case port
                    ' The Number output pushes Index + 1 only, so a block with Index 0 yields 1.
                    Case block.NumberOutput
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, $"Push {block.Index + 1} to specify the index for the Number output.",
                                                                               New IPDataParameter(block.Index + 1)))

                    ' Each count is a read of one property at the block's index: 222, 221, 224,
                    ' 223 and 220 for the fault, off-normal and normal counts. Only ports listed
                    ' in this Select Case produce output.
                    Case block.FaultUnackCountOutput
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, $"Push {block.Index} to specify the index of the element to read.",
                                                                               New IPDataParameter(block.Index)))

                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, $"Read the notification fault unack count",
                                                                               New LiteralParameter(222.0, 2)))

                    Case block.FaultAckCountOutput
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, $"Push {block.Index} to specify the index of the element to read.",
                                                                               New IPDataParameter(block.Index)))

                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, $"Read the notification fault ack count",
                                                                               New LiteralParameter(221.0, 2)))


                    Case block.OffNormalUnackCountOutput
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, $"Push {block.Index} to specify the index of the element to read.",
                                                                               New IPDataParameter(block.Index)))

                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, $"Read the notification off normal unack count",
                                                                               New LiteralParameter(224.0, 2)))

                    Case block.OffNormalAckCountOutput
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, $"Push {block.Index} to specify the index of the element to read.",
                                                                               New IPDataParameter(block.Index)))

                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, $"Read the notification fault ack count",
                                                                               New LiteralParameter(223.0, 2)))

                    Case block.NormalUnackCountOutput
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, $"Push {block.Index} to specify the index of the element to read.",
                                                                               New IPDataParameter(block.Index)))

                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, $"Read the notification normal unack count",
                                                                               New LiteralParameter(220.0, 2)))

                    ' The two has-unack outputs use the same index-then-PushDevice pair as the
                    ' counts, reading properties 225 and 226.
                    Case block.HasUnackFaultOutput
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, $"Push {block.Index} to specify the index of the element to read.",
                                                                               New IPDataParameter(block.Index)))

                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, $"Read the notification has unack fault",
                                                                               New LiteralParameter(225.0, 2)))

                    Case block.HasUnackOffNormalOutput
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, $"Push {block.Index} to specify the index of the element to read.",
                                                                               New IPDataParameter(block.Index)))

                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, $"Read the notification has unack off normal",
                                                                               New LiteralParameter(226.0, 2)))

                End Select
            End If
        End Sub

#End Region

    End Class

End Namespace
