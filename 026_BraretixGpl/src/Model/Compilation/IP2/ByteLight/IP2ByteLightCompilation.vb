' Emits stack-machine instructions for one port of an IP2 ByteLight group block, overriding the
' ByteLight group hook of the base compilation. After the block's resource index is checked, the
' port is matched by reference against the block's ports. Write ports push the zero-based element
' index and then pop into a device memory element. Read ports push the index and then push from a
' device memory element, and the status-flag outputs isolate one bit with a right shift and a mask
' of 1. Trend-log triggers go to a shared helper, and the priority port only checks that the input
' port is connected.
Imports Braretix.Gpl.Model.[Shared]
Imports Braretix.Gpl.Model.Compilation.IP
Imports Braretix.Gpl.Model.Compilation.IP.ByteLight
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP2.ByteLight
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.IP2.ByteLight

Namespace Model.Compilation.IP2.ByteLight

    ''' <summary>
    ''' Overrides only CompileByteLightGroup and inherits everything else from ByteLightCompilation.
    ''' </summary>
    Public Class IP2ByteLightCompilation
        Inherits ByteLightCompilation

#Region "CompileByteLightGroup"

        ''' <summary>
        ''' Called with one port at a time. generationMode decides whether that port's value is
        ''' written to the device (WriteValue) or read onto the stack (any other mode), and a port
        ''' not matched in the chosen branch emits nothing.
        ''' </summary>
        Protected Overrides Sub CompileByteLightGroup(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)

            ' The assignment converts node.Block implicitly, so a node whose block is not an
            ' IP2ByteLightGroup fails here with a cast exception.
            Dim block As IP2ByteLightGroup = node.Block

            ' When the resource index check fails, no instructions are emitted for any port.
            If IPCompilation.VerifyResourceIndex(compiler, node.Block) Then

                ' ObjectInstance is turned into a zero-based device element index by subtracting
                ' one, e.g. ObjectInstance 3 gives elementIndex 2; the resource must be an
                ' IP2ByteLightGroupResource or the DirectCast throws.
                Dim elementIndex As Integer = DirectCast(block.IndexProperty.Resource, IP2ByteLightGroupResource).ObjectInstance - 1

                Select Case generationMode
                    Case InstructionGenerationMode.WriteValue
                        ' Select Case True takes the first Case whose Is comparison holds, so
                        ' ports are matched by object identity, not by value.
                        Select Case True
                            Case port Is block.InputInput
                                ' The index is pushed immediately before the pop, so it is on top
                                ' of the stack when the device pop addresses the element.
                                compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & elementIndex & " to specify the index of the element to write.", New IPDataParameter(elementIndex)))
                                ' Only the Input write uses the priority-aware pop; the alarm
                                ' limit, deadband, broadcast and inhibit writes below use plain
                                ' PopDevice.
                                compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDeviceWithPriority, "Write the Input value.", New LiteralParameter(CInt(ByteLightMemoryElement.ByteLightGroup), 2)))
                            Case port Is block.PriorityInput
                                ' The priority port emits no instructions of its own; it only
                                ' reports an error, attached to the Input port, when Input is left
                                ' unconnected.
                                If Not block.IsInputConnected Then
                                    compiler.Output.AddError(node.Block, Nothing, block.InputInput, block.Document, "Input port must also be connected when priority port is connected", ErrorSeverity.Error)
                                End If
                            Case port Is block.AlarmLowLimitInput
                                compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & elementIndex & " to specify the index of the element to read.", New IPDataParameter(elementIndex)))
                                compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Write the AlarmLowLimit Input", New LiteralParameter(CInt(IP2ByteLightMemoryElement.ByteLightGroupAlarmValueLowLimit), 2)))
                            Case port Is block.AlarmHighLimitInput
                                compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & elementIndex & " to specify the index of the element to read.", New IPDataParameter(elementIndex)))
                                compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Write the AlarmHighLimit Input", New LiteralParameter(CInt(IP2ByteLightMemoryElement.ByteLightGroupAlarmValueHighLimit), 2)))
                            Case port Is block.AlarmDeadbandInput
                                compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & elementIndex & " to specify the index of the element to read.", New IPDataParameter(elementIndex)))
                                compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Write the AlarmDeadband Input", New LiteralParameter(CInt(IP2ByteLightMemoryElement.ByteLightGroupAlarmValueDeadband), 2)))
                            Case port Is block.TriggerTrendLogInput
                                ' Trend-log triggering is handed to the shared helper, and the
                                ' resource is cast to BacnetIPObjectResource to reach its
                                ' trend-log resource, so the index resource must also be of that
                                ' type.
                                IPCompilation.GenerateTriggerTrendLogInstructions(compiler, node, port, DirectCast(block.IndexProperty.Resource, BacnetIPObjectResource).GetTrendLogResource)
                            Case port Is block.TriggerBroadcastInput
                                compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & elementIndex & " to specify the index of the element to write.", New IPDataParameter(elementIndex)))
                                compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Writes the hardware output value broadcast trigger", New LiteralParameter(CInt(ByteLightMemoryElement.ByteLightGroupTriggerBroadcast), 2)))
                            Case port Is block.AlarmInhibitInput
                                compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & elementIndex & " to specify the index of the element to write.", New IPDataParameter(elementIndex)))
                                compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Writes the bytelight group alarm inhibit value", New LiteralParameter(CInt(ByteLightMemoryElement.ByteLightGroupAlarmInhibit), 2)))
                        End Select
                    ' Any mode other than WriteValue is handled as a read, and each case leaves
                    ' the port's value on the stack.
                    Case Else
                        Select Case True
                            Case port Is block.OutOutput
                                compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & elementIndex & " to specify the index of the element to read.", New IPDataParameter(elementIndex)))
                                compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the Output value.", New LiteralParameter(CInt(ByteLightMemoryElement.ByteLightGroup), 2)))
                            Case port Is block.NumberOutput
                                ' The Number output pushes a constant taken from the block's Index
                                ' plus one, with no device access and no use of elementIndex, e.g.
                                ' Index 4 pushes 5.
                                compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & block.Index + 1 & " to specify the index for the Number output.", New IPDataParameter(block.Index + 1)))
                            Case port Is block.OutOfServiceOutput
                                compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & elementIndex & " to specify the index of the element to read.", New IPDataParameter(elementIndex)))
                                compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the StatusFlags of the Hardware Output", New LiteralParameter(CInt(ByteLightMemoryElement.ByteLightGroupFlag), 2)))
                                ' The flag word is shifted right by 3 and masked with 1 so only
                                ' that bit remains: flags 10 (binary 1010) shift to 1, and 1 And 1
                                ' gives 1.
                                compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & 3 & " to specify the number of bits to shift.", New IPDataParameter(3)))
                                compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the OutOfService"))
                                compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push 1 to mask the bit.", New IPDataParameter(1)))
                                compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit."))
                            Case port Is block.ReliabilityOutput
                                compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & elementIndex & " to specify the index of the element to read.", New IPDataParameter(elementIndex)))
                                compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the Reliability of the Hardware Output", New LiteralParameter(CInt(ByteLightMemoryElement.ByteLightGroupReliability), 2)))
                            Case port Is block.FaultOutput
                                compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & elementIndex & " to specify the index of the element to read.", New IPDataParameter(elementIndex)))
                                compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the StatusFlags of the Hardware Output", New LiteralParameter(CInt(ByteLightMemoryElement.ByteLightGroupFlag), 2)))
                                ' Same pattern with a shift of 1: flags 10 (binary 1010) shift to
                                ' 5 (binary 101), and the mask leaves 1.
                                compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & 1 & " to specify the number of bits to shift.", New IPDataParameter(1)))
                                compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the Fault"))
                                compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push 1 to mask the bit.", New IPDataParameter(1)))
                                compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit."))
                            Case port Is block.PriorityOutput
                                compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & elementIndex & " to specify the index of the element to read.", New IPDataParameter(elementIndex)))
                                compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the Priority value.", New LiteralParameter(CInt(ByteLightMemoryElement.ByteLightGroupPriorityOverride), 2)))
                            Case port Is block.InAlarmOutput
                                compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & elementIndex & " to specify the index of the element to read.", New IPDataParameter(elementIndex)))
                                compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the StatusFlags of the ByteLight Group", New LiteralParameter(CInt(ByteLightMemoryElement.ByteLightGroupFlag), 2)))
                                ' A shift of 0 leaves the flags unchanged, so the mask alone picks
                                ' the lowest bit, e.g. flags 10 gives 0.
                                compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & 0 & " to specify the number of bits to shift.", New IPDataParameter(0)))
                                compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the InAlarm"))
                                compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push 1 to mask the bit.", New IPDataParameter(1)))
                                compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit."))
                        End Select
                End Select

            End If

        End Sub

#End Region

    End Class

End Namespace
